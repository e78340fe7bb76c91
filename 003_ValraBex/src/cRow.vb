''' <summary>
''' A table row: name, header title, visibility text and its cells in column order.
''' </summary>
Public Class cRow
	Inherits cCore

	Public Name As String
	Public Title As String
	Public Visible As String
	Public Cell As New List(Of cCell)

End Class
