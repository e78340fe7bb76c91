Imports MachineJALRATO
Namespace Global.MachineSPC
Public Class iResultXRD
    Inherits iResultSPC
    ''' <summary>
    ''' Cooling water readings added to the common result fields.
    ''' </summary>
    Public WaterTemp As String
    Public WaterFlow As String
End Class
End Namespace
