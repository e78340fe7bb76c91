''' <summary>
''' Identification outcome with its judge and score, stored as text.
''' </summary>
Public Class cResultIdentify
    Public Identify As String
    Public Judge As String
    Public Score As String
    Public Shared Extension As String = ".identify"
End Class
