' Stand-in for Microsoft Word and Excel (outside programs): the print preview's Word and Excel
' buttons replay the printout into CreateObject("Word.Application") / CreateObject("Excel.Application")
' (cWord, cExcel). These classes hold only the members those callers use, keep what they are given
' (texts, table cells, lines, pictures), and Visible = True shows the document in a plain window:
' Word lists its texts and table cells in order, Excel each filled cell by its address and its text
' boxes, both with the number of lines and pictures.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

''' <summary>
''' The window of a document: Render gives its text, read again while the window is open.
''' </summary>
Public Class OfficeWindow
    Inherits Form
    Private ReadOnly Render As Func(Of String)
    Private ReadOnly Box As New TextBox With {.Multiline = True, .ReadOnly = True, .Dock = DockStyle.Fill, .ScrollBars = ScrollBars.Both}
    Private WithEvents Timer As New Timer With {.Interval = 300}

    Public Sub New(ByVal Title As String, ByVal Render As Func(Of String))
        Me.Render = Render
        Text = Title
        Width = 640
        Height = 480
        Controls.Add(Box)
        Timer.Start()
    End Sub

    Private Sub Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer.Tick
        Dim Text As String = Render()
        If Box.Text <> Text Then Box.Text = Text
    End Sub

    Private Sub OfficeWindow_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        Timer.Stop()
    End Sub
End Class

''' <summary>
''' An office program: Visible = True opens its window (Title), which shows what Render gives.
''' </summary>
Public MustInherit Class OfficeApplication
    Private ReadOnly Title As String
    Private Window As OfficeWindow

    Protected Sub New(ByVal Title As String)
        Me.Title = Title
    End Sub

    Protected MustOverride Function Render() As String

    Public Property Visible As Boolean
        Get
            Return Window IsNot Nothing AndAlso Window.Visible
        End Get
        Set(ByVal Value As Boolean)
            If Value And Not Visible Then
                Window = New OfficeWindow(Title, AddressOf Render)
                Window.Show()
            ElseIf Not Value And Window IsNot Nothing Then
                Window.Hide()
            End If
        End Set
    End Property
End Class

''' <summary>
''' What a document holds: its texts (text boxes, table cells), lines and pictures.
''' </summary>
Public Class Content
    Public Texts As New List(Of TextRange)
    Public Lines As Integer
    Public Pictures As New List(Of Byte())

    Public Function Summary() As String
        Return "Lines: " & Lines & ", Pictures: " & Pictures.Count
    End Function
End Class

Public Class TextRange
    Public Text As String = ""
    Public Font As New Font
    Public ParagraphFormat As New ParagraphFormat
End Class

Public Class Font
    Public Size As Double
    Public Color As Integer
End Class

Public Class ParagraphFormat
    Public Alignment As Integer
    Public DisableLineHeightGrid As Boolean
End Class

Public Class PageSetup
    Public LeftMargin, TopMargin, RightMargin, BottomMargin As Double
End Class

Public Class Shape
    Public Line As New LineFormat
    Public Fill As New FillFormat
    Public TextFrame As TextFrame
    Public WrapFormat As New WrapFormat
End Class

Public Class LineFormat
    ' Word sets a colour number, Excel the RGB of a colour format.
    Public ForeColor As Object = New ColorFormat
    Public Visible As Boolean = True
End Class

Public Class ColorFormat
    Public RGB As Integer
End Class

Public Class FillFormat
    Public Visible As Boolean = True
End Class

Public Class WrapFormat
    Public Type As Integer
End Class

''' <summary>
''' A text box's frame: Word writes through TextRange, Excel through Characters (the same text).
''' </summary>
Public Class TextFrame
    Public MarginLeft, MarginRight, MarginTop, MarginBottom As Double
    Public TextRange As New TextRange
    Public ReadOnly Property Characters As TextRange
        Get
            Return TextRange
        End Get
    End Property
End Class

''' <summary>
''' The shapes of a document or sheet: lines, text boxes and pictures.
''' </summary>
Public Class Shapes
    Private ReadOnly Content As Content

    Public Sub New(ByVal Content As Content)
        Me.Content = Content
    End Sub

    Public Function AddLine(ByVal BeginX As Double, ByVal BeginY As Double, ByVal EndX As Double, ByVal EndY As Double, Optional ByVal Anchor As Object = Nothing) As Shape
        Content.Lines += 1
        Return New Shape
    End Function

    Public Function AddTextBox(ByVal Orientation As Integer, ByVal Left As Double, ByVal Top As Double, ByVal Width As Double, ByVal Height As Double, Optional ByVal Anchor As Object = Nothing) As Shape
        Dim Shape As New Shape With {.TextFrame = New TextFrame}
        Content.Texts.Add(Shape.TextFrame.TextRange)
        Return Shape
    End Function

    Public Function AddPicture(ByVal FileName As String, ByVal LinkToFile As Boolean, ByVal SaveWithDocument As Boolean, ByVal Left As Double, ByVal Top As Double, ByVal Width As Double, ByVal Height As Double, Optional ByVal Anchor As Object = Nothing) As Shape
        ' The caller writes every picture to the same file, so its bytes are kept now.
        Content.Pictures.Add(IO.File.ReadAllBytes(FileName))
        Return New Shape
    End Function
End Class

'－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－
' Word

<ProgId("Word.Application"), ComVisible(True)>
Public Class WordApplication
    Inherits OfficeApplication
    Public Documents As New Documents

    Public Sub New()
        MyBase.New("Word")
    End Sub

    Public ReadOnly Property ActiveDocument As Document
        Get
            Return Documents.Last
        End Get
    End Property

    ''' <summary>
    ''' The texts and table cells in the order they were made, then the counts.
    ''' </summary>
    Protected Overrides Function Render() As String
        If Documents.Last Is Nothing Then Return ""
        With Documents.Last.Content
            Return String.Join(vbCrLf, .Texts.Select(Function(t) t.Text).Where(Function(t) t <> "").Concat({"", .Summary()}))
        End With
    End Function
End Class

Public Class Documents
    Private ReadOnly List As New List(Of Document)

    Public Function Add() As Document
        List.Add(New Document)
        Return List.Last
    End Function

    Public Function Last() As Document
        Return List.LastOrDefault
    End Function
End Class

Public Class Document
    Public Content As New Content
    Public PageSetup As New PageSetup
    Public Shapes As New Shapes(Content)
    Public Paragraphs As New Paragraphs
    Public Tables As New Tables(Content)
End Class

Public Class Paragraphs
    Public Function Add() As Paragraph
        Return New Paragraph
    End Function
End Class

Public Class Paragraph
    Public DisableLineHeightGrid As Boolean
    Public Range As New TextRange
End Class

Public Class Tables
    Private ReadOnly Content As Content

    Public Sub New(ByVal Content As Content)
        Me.Content = Content
    End Sub

    ''' <summary>
    ''' A table of NumRows by NumColumns cells at Range; its cells join the document's texts row by row.
    ''' </summary>
    Public Function Add(ByVal Range As Object, ByVal NumRows As Integer, ByVal NumColumns As Integer) As Table
        Dim Table As New Table(NumRows, NumColumns)
        For Each Row In Table.Cells
            For Each Cell In Row
                Content.Texts.Add(Cell.Range)
            Next
        Next
        Return Table
    End Function
End Class

''' <summary>
''' Rows, columns and cells count from 1, as in Word.
''' </summary>
Public Class Table
    Public Cells As New List(Of List(Of Cell))
    Public Rows As New Rows
    Private ReadOnly ColumnList As New List(Of Column)

    Public Sub New(ByVal NumRows As Integer, ByVal NumColumns As Integer)
        For r = 1 To NumRows
            Cells.Add(Enumerable.Range(1, NumColumns).Select(Function(c) New Cell).ToList)
            Rows.List.Add(New Row)
        Next
        For c = 1 To NumColumns
            ColumnList.Add(New Column)
        Next
    End Sub

    Public Function Columns(ByVal Index As Integer) As Column
        Return ColumnList(Index - 1)
    End Function

    Public Function Cell(ByVal Row As Integer, ByVal Column As Integer) As Cell
        Return Cells(Row - 1)(Column - 1)
    End Function
End Class

Public Class Rows
    Public List As New List(Of Row)
    Public HorizontalPosition As Double
    Public HeightRule As Integer
    Public Height As Double

    Public ReadOnly Property Count As Integer
        Get
            Return List.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Integer) As Row
        Get
            Return List(Index - 1)
        End Get
    End Property
End Class

Public Class Row
    Public Range As New TextRange
End Class

Public Class Column
    Public Width As Double
End Class

Public Class Cell
    Public Range As New TextRange
End Class

'－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－
' Excel

<ProgId("Excel.Application"), ComVisible(True)>
Public Class ExcelApplication
    Inherits OfficeApplication
    Public Workbooks As New Workbooks

    Public Sub New()
        MyBase.New("Excel")
    End Sub

    ''' <summary>
    ''' Each filled cell of each sheet by its address (row by row), its text boxes, then the counts.
    ''' </summary>
    Protected Overrides Function Render() As String
        Dim Lines As New List(Of String)
        For Each Sheet In Workbooks.List.SelectMany(Function(b) b.SheetList)
            Lines.Add("[" & Sheet.Name & "]")
            Lines.AddRange(Sheet.Cells.Where(Function(c) c.Value <> "").OrderBy(Function(c) Worksheet.RowOf(c.Key)).ThenBy(Function(c) Worksheet.ColumnOf(c.Key)).Select(Function(c) c.Key & ": " & c.Value))
            Lines.AddRange(Sheet.Content.Texts.Where(Function(t) t.Text <> "").Select(Function(t) "Text box: " & t.Text))
            Lines.Add(Sheet.Content.Summary())
        Next
        Return String.Join(vbCrLf, Lines)
    End Function
End Class

Public Class Workbooks
    Public List As New List(Of Workbook)

    Public Function Add() As Workbook
        List.Add(New Workbook)
        Return List.Last
    End Function
End Class

Public Class Workbook
    Public SheetList As New List(Of Worksheet)

    ''' <summary>
    ''' The sheet of that name, made on first use.
    ''' </summary>
    Public Function Sheets(ByVal Name As String) As Worksheet
        Dim Sheet = SheetList.FirstOrDefault(Function(s) s.Name = Name)
        If Sheet Is Nothing Then
            Sheet = New Worksheet With {.Name = Name}
            SheetList.Add(Sheet)
        End If
        Return Sheet
    End Function
End Class

Public Class Worksheet
    Public Name As String
    Public Content As New Content
    Public Cells As New Dictionary(Of String, String)
    Public PageSetup As New PageSetup
    Public Shapes As New Shapes(Content)

    Public Function Columns(ByVal Name As String) As ColumnRange
        Return New ColumnRange
    End Function

    ''' <summary>
    ''' A cell ("B3") or a block of cells ("B3:D3"); a value goes to its first cell.
    ''' </summary>
    Public Function Range(ByVal Name As String) As CellRange
        Return New CellRange(Me, Name.Split(":"c)(0).ToUpper)
    End Function

    Public Shared Function RowOf(ByVal Address As String) As Integer
        Return CInt(Address.TrimStart("ABCDEFGHIJKLMNOPQRSTUVWXYZ".ToCharArray))
    End Function

    Public Shared Function ColumnOf(ByVal Address As String) As Integer
        Dim Column As Integer
        For Each Letter In Address.TakeWhile(Function(c) Char.IsLetter(c))
            Column = Column * 26 + AscW(Letter) - AscW("A"c) + 1
        Next
        Return Column
    End Function
End Class

Public Class ColumnRange
    Public ColumnWidth As Double
End Class

Public Class CellRange
    Private ReadOnly Sheet As Worksheet
    Private ReadOnly Address As String
    Public MergeCells As Boolean
    Public HorizontalAlignment As Integer
    Public NumberFormatLocal As String
    Public ShrinkToFit As Boolean
    Public Font As New Font
    Public Interior As New Interior
    Private ReadOnly BorderList As New Dictionary(Of Integer, Border)

    Public Sub New(ByVal Sheet As Worksheet, ByVal Address As String)
        Me.Sheet = Sheet
        Me.Address = Address
    End Sub

    Public Property FormulaR1C1 As String
        Get
            Return If(Sheet.Cells.ContainsKey(Address), Sheet.Cells(Address), "")
        End Get
        Set(ByVal Value As String)
            Sheet.Cells(Address) = Value
        End Set
    End Property

    ''' <summary>
    ''' Excel's edges: 7 left, 8 top, 9 bottom, 10 right.
    ''' </summary>
    Public Function Borders(ByVal Index As Integer) As Border
        If Not BorderList.ContainsKey(Index) Then BorderList(Index) = New Border
        Return BorderList(Index)
    End Function
End Class

Public Class Border
    Public LineStyle As Integer
End Class

Public Class Interior
    Public Color As Integer
End Class
