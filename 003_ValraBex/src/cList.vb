' Builds a simple table in memory and saves it as CSV. Columns are declared with AddX and rows
' with AddY, then Add appends cells to a row, so a cell's column is its position among that row's
' Add calls. Indexed accessors take (px, py) as (column, row) and read Rows(py).Cell(px). CSVSave
' writes one header line per level counted by TitleCountY, then one line per row, led by a
' row-title field when TitleCountX is 1.
Imports System.Text
Public Class cList
	Inherits cCore

	Public Columns As New List(Of cColumn)
	Public Rows As New List(Of cRow)

	Public Sub AddX(ByVal Name As String, Optional ByVal Title As String = Nothing, Optional ByVal Unit As String = Nothing, Optional ByVal Size As String = Nothing, Optional ByVal Visible As Boolean = True)
		Dim nCol As New cColumn
		nCol.Name = Name
		nCol.Title = Title
		nCol.Unit = Unit
		nCol.Size = Size
		nCol.Visible = cTrue(Visible)
		Columns.Add(nCol)
	End Sub

	Public Sub AddY(Optional ByVal Name As String = Nothing, Optional ByVal Title As String = Nothing, Optional ByVal Visible As Boolean = True)
		Dim nRow As New cRow
		nRow.Name = Name
		nRow.Title = Title
		nRow.Visible = cTrue(Visible)
		Rows.Add(nRow)
	End Sub

	''' <summary>
	''' With Index left at -1 the cell goes to the last row, so AddY must come first; with no rows
	''' the index becomes -1 and the list lookup throws. Nothing ties a row's cell count to the
	''' number of Columns.
	''' </summary>
	Public Sub Add(ByVal Text As String, Optional ByVal Align As String = Nothing, Optional ByVal Title As String = Nothing, Optional ByVal Unit As String = Nothing, Optional ByVal Color As String = Nothing, Optional ByVal Back As String = Nothing, Optional ByVal Index As Integer = -1)
		Dim ncell As New cCell
		ncell.Value = Text
		ncell.Align = Align
		ncell.Title = Title
		ncell.Unit = Unit
		ncell.Color = Color
		ncell.Back = Back
		If Index = -1 Then Index = CountY() - 1
		Rows(Index).Cell.Add(ncell)
	End Sub

	Public Function CountX() As Integer
		Return Columns.Count
	End Function

	Public Function CountY() As Integer
		Return Rows.Count
	End Function

	<DebuggerStepThrough()> Public Function Cell(ByVal px As Integer, ByVal py As Integer) As cCell
		Return Rows(py).Cell(px)
	End Function

	''' <summary>
	''' A py of 0 gives the column title and any other py gives its unit, matching the two header
	''' lines CSVSave may write.
	''' </summary>
	<DebuggerStepThrough()> Public Function TitleX(ByVal px As Integer, Optional ByVal py As Integer = 0) As String
		If py = 0 Then
			Return Columns(px).Title
		Else
			Return Columns(px).Unit
		End If
	End Function

	<DebuggerStepThrough()> Public Function TitleY(ByVal px As Integer, ByVal py As Integer) As String
		If Rows.Count > py Then
			Return Rows(py).Title
		Else
			Return ""
		End If
	End Function

	''' <summary>
	''' Yields only 0 or 1, the number of leading row-title fields in each CSV line; VB string
	''' comparison treats a Nothing title as empty.
	''' </summary>
	<DebuggerStepThrough()> Public Function TitleCountX() As Integer
		Dim nValue As Integer = 0
		For Each nRow In Rows
			If nRow.Title <> "" Then nValue = 1
		Next
		Return nValue
	End Function

	''' <summary>
	''' Counts header lines: 2 if any column has a unit, else 1 if any has a title, else 0.
	''' </summary>
	<DebuggerStepThrough()> Public Function TitleCountY() As Integer
		Dim nValue As Integer = 0
		For Each nRow In Columns
			If nRow.Title <> "" Then nValue = Math.Max(nValue, 1)
			If nRow.Unit <> "" Then nValue = Math.Max(nValue, 2)
		Next
		Return nValue
	End Function

	<Xml.Serialization.XmlIgnore()> Default Public Property Value(ByVal px As Integer, ByVal py As Integer) As String
		Get
			Return Rows(py).Cell(px).Value
		End Get
		Set(value As String)
			Rows(py).Cell(px).Value = value
		End Set
	End Property

	Public Property Align(ByVal px As Integer, ByVal py As Integer) As Integer
		Get
			Return cNumber(Rows(py).Cell(px).Align)
		End Get
		Set(value As Integer)
			Rows(py).Cell(px).Align = value
		End Set
	End Property

	Public Property Color(ByVal px As Integer, ByVal py As Integer) As String
		Get
			Return Rows(py).Cell(px).Color
		End Get
		Set(value As String)
			Rows(py).Cell(px).Color = value
		End Set
	End Property

	Public Property Back(ByVal px As Integer, ByVal py As Integer) As String
		Get
			Return Rows(py).Cell(px).Back
		End Get
		Set(value As String)
			Rows(py).Cell(px).Back = value
		End Set
	End Property

	Public Sub CSVSave(ByVal Path As String)
		Using sw As New cFile(Path, OpenMode.Output, False)
			For I As Integer = 0 To TitleCountY() - 1
				Dim nRow As New StringBuilder
				' These TitleCountX commas leave the row-title field blank, so with titles A and B
				' and one title column this line is ",A,B", above data lines such as "r1,1,2".
				nRow.Append(New String(",", TitleCountX()))
				For II As Integer = 0 To CountX() - 1
					nRow.Append(IIf(II <> 0, ",", "") & TitleX(II, I))
				Next
				sw.Write(nRow.ToString)
			Next
			For I As Integer = 0 To CountY() - 1
				Dim nRow As New StringBuilder
				For II As Integer = 0 To TitleCountX() - 1
					nRow.Append(IIf(nRow.Length <> 0, ",", "") & TitleY(II, I))
				Next
				For II As Integer = 0 To CountX() - 1
					' Each row must hold at least CountX cells, or this lookup throws.
					nRow.Append(IIf(nRow.Length <> 0, ",", "") & Value(II, I))
				Next
				sw.Write(nRow.ToString)
			Next
		End Using
	End Sub

End Class
