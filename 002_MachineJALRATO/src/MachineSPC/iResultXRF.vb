Imports MachineJALRATO
Namespace Global.MachineSPC
Public Class iResultXRF
    Inherits iResultSPC
    ''' <summary>
    ''' Detector timing and count-rate readings, kept as text.
    ''' </summary>
    Public LiveTime As String
    Public RealTime As String
    Public DeadRate As String
    Public ICR As String
    Public OCR As String
End Class
End Namespace
