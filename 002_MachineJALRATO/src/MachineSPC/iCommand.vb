Imports MachineJALRATO
Namespace Global.MachineSPC
Public Class iCommand
    ''' <summary>
    ''' Holds the iCommandEnum value as a plain Integer.
    ''' </summary>
    Public Command As Integer
    Public MeasureXRF As iMeasureXRF
    Public MeasureXRD As iMeasureXRD
    '===============================================================================================
    'Title：生成
    '-----------------------------------------------------------------------------------------------
    Public Sub New()
    End Sub
    ''' <summary>
    ''' TryCast leaves the field of the other kind Nothing. An iMeasureSPC that is neither subclass
    ''' leaves both Nothing.
    ''' </summary>
    Public Sub New(ByVal Command As iCommandEnum, Optional ByVal MeasureSPC As iMeasureSPC = Nothing)
        Me.Command = Command
        MeasureXRF = TryCast(MeasureSPC, iMeasureXRF)
        MeasureXRD = TryCast(MeasureSPC, iMeasureXRD)
    End Sub
End Class
End Namespace
