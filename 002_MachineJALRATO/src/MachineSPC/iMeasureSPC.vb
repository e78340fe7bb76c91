Imports MachineJALRATO
Namespace Global.MachineSPC
''' <summary>
''' Settings shared by XRF and XRD commands, held as text for the consumer to convert.
''' </summary>
Public Class iMeasureSPC
#Disable Warning SA0006 ' Field names must begin with upper-case letter
    Public Custom01 As String
    Public Custom02 As String
    Public Custom03 As String
    Public Custom04 As String
    Public Custom05 As String
#Enable Warning SA0006 ' Field names must begin with upper-case letter
    Public Turret As String 'SPC only
    Public Voltage As String
    Public Current As String
    ''' <summary>
    ''' Field is spelled Targer; the XRF constructor stores its Target argument here.
    ''' </summary>
    Public Targer As String
    Public Buzzer As Boolean   '測定終了ブザー有の場合はTrue
    Public Mode As Integer '0:パラメータ指定測定 1:オート測定
End Class
End Namespace
