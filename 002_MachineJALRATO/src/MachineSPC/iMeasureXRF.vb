Imports MachineJALRATO
Namespace Global.MachineSPC
Public Class iMeasureXRF
    Inherits iMeasureSPC
    Public Filter1 As String
    Public Filter2 As String
    Public Time As String
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Buzzer defaults to True here but to False in the iMeasureXRD constructor. Mode and the
    ''' Custom fields keep their defaults.
    ''' </summary>
    Public Sub New(
        ByVal Voltage As String,
        ByVal Current As String,
        Optional ByVal Target As String = Nothing,
        Optional ByVal Filter1 As String = Nothing,
        Optional ByVal Filter2 As String = Nothing,
        Optional ByVal Time As String = Nothing,
        Optional ByVal Turret As String = Nothing,
        Optional ByVal Buzzer As Boolean = True)
        Me.Voltage = Voltage
        Me.Current = Current
        ' The Target parameter is stored in the Targer field.
        Me.Targer = Target
        Me.Filter1 = Filter1
        Me.Filter2 = Filter2
        Me.Time = Time
        Me.Turret = Turret
        Me.Buzzer = Buzzer
    End Sub
End Class
End Namespace
