Imports MachineJALRATO
Namespace Global.MachineSPC
Public Class iResultSPC
    ''' <summary>
    ''' Created empty with the instance, ready for Add. Values are kept as text.
    ''' </summary>
    Public Data As New List(Of String)
    Public Voltage As String
    Public Current As String
End Class
End Namespace
