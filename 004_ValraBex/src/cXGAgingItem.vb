''' <summary>
''' Holds one aging step: voltage, current and duration in minutes, all as text.
''' </summary>
Public Class cXGAgingItem
    Inherits cData
    Public Voltage As String
    Public Current As String
    Public MinuteTime As String
End Class
