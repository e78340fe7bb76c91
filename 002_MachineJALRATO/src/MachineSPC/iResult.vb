Imports MachineJALRATO
Namespace Global.MachineSPC
Public Class iResult
    Public Result As Integer
    Public Message As String
    Public Status As String
#Disable Warning SA0006 ' Field names must begin with upper-case letter
    Public ResultXRF As iResultXRF
#Enable Warning SA0006 ' Field names must begin with upper-case letter
    Public ResultXRD As iResultXRD
    '結果コード
    Public Enum enmResult
        Failed = -1
        Succeed = 0
        Working = 1
    End Enum
    '===============================================================================================
    'Title：生成
    '-----------------------------------------------------------------------------------------------
    Public Sub New()
    End Sub
    ''' <summary>
    ''' The parameterless constructor leaves Result at 0 and Message Nothing.
    ''' </summary>
    Public Sub New(ByVal Result As Integer)
        Me.Result = Result
    End Sub
    ''' <summary>
    ''' Sets Result to -1 together with the message text.
    ''' </summary>
    Public Sub New(ByVal Text As String)
        Me.Result = -1
        Me.Message = Text
    End Sub
End Class
End Namespace
