''' <summary>
''' One table cell: its text and per-cell display settings, stored as strings.
''' </summary>
Public Class cCell
	Inherits cCore

	Public Value As String
	Public Align As String
	Public Title As String
	Public Unit As String
	Public Color As String
	Public Back As String

End Class
