''' <summary>
''' One table column: key, header title, unit, width and visibility, stored as text.
''' </summary>
Public Class cColumn
	Inherits cCore

	Public Name As String
	Public Title As String
	Public Unit As String
	Public Size As String
	Public Visible As String

End Class
