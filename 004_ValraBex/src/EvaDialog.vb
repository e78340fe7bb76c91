' A database browser dialog reads tab-separated *.db files whose names fall in a year_month range
' and keeps the rows dated between two dates. The rows go into a grid and are shown in a sortable
' ListView. LoadData fills ListData and the parallel per-row lists. UpdateControl rebuilds the
' ListView and the print list from them, showing only rows flagged visible. Squeeze recomputes
' those flags from the dates and the per-title filters, then calls UpdateControl. A squeeze dialog
' edits those dates and filters, and a comparer orders items by one column's text in either
' direction.
Imports System.Math

Imports System.IO
Imports Microsoft.VisualBasic.FileIO

Public Class cDataBaseDialog
    Inherits cDialog

    Public WithEvents lstView As New ListView

    Public WithEvents PrintButton As cAction = New cAction(Resource.acs.Print.Title)
    Public WithEvents CSVButton As cAction = New cAction(Resource.acs.CSVSave.Title)
    Public WithEvents LoadButton As cAction = New cAction(Resource.acs.Load.Title)
    Public WithEvents SqueezeButton As cAction = New cAction(Resource.msg.Squeeze)

    Public FilePath As String
    Public DateTime1 As Date
    Public DateTime2 As Date
    Public LineData As String
    ''' <summary>
    ''' Grid of loaded data: X is the column, taken from the custom title names followed by the
    ''' value names, and Y is the accepted row; cells are read as Text(x, y).
    ''' </summary>
    Public ListData As cListViewYY

    ''' <summary>
    ''' ListPath, ListDate and ListVisible hold one entry per ListData row, sharing the row index;
    ''' ListTitle and ListChoice share the filter index.
    ''' </summary>
    Public ListPath As New List(Of String)
    Public ListDate As New List(Of String)
    Public ListVisible As New List(Of Boolean)
    Public ListTitle As New List(Of String)
    Public ListChoice As New List(Of String)
    Public ListPrint As New cList

    Public TitleList() As String
    Public ValueList() As String

    ''' <summary>
    ''' Raised with the path of the selected row, taken from its item Tag.
    ''' </summary>
    Public Event DataLoad2(ByVal Path As String)

    Public SqueezeFlag As Boolean

    Public Sub New()
        MyBase.New("DataBaseDialog", "データベース", 500, 400)

        With Frame()
            lstView.Dock = DockStyle.Fill
            lstView.GridLines = True
            lstView.Location = New Point(0, 0)
            lstView.UseCompatibleStateImageBehavior = False
            lstView.View = View.Details
            .Control.Controls.Add(lstView)
        End With

        With MenuBar()
            .Item(LoadButton)
            .Item(CSVButton)
            .Item(PrintButton)
            .Item(SqueezeButton)
        End With
        ' LoadData shows the OK/NG count in the status bar
        StatusBar()

        ' Loads with whatever DateTime1 and DateTime2 hold when the constructor runs.
        LoadData(DateTime1, DateTime2)
        If SqueezeFlag Then ShowSqueeze(Resource.msg.Squeeze)
        Me.UpdateControl()
    End Sub

    Public Sub Reload()
        LoadData(DateTime1, DateTime2)

        Me.UpdateControl()
    End Sub

    ''' <summary>
    ''' Rebuilds every shared list from scratch, so repeated calls never append to earlier results.
    ''' </summary>
    Public Sub LoadData(ByVal DateTime1_ As Date, ByVal DateTime2_ As Date)
        Dim i As Integer, c As Integer, r As Integer, y As Integer
        Dim Path1 As String, Path2 As String
        Dim DateLabel1 As String, DateLabel2 As String
        Dim DateA() As String, DateB() As String
        Dim Line As String, DateStr As String
        Dim F As cFile
        Dim FilePaths() As String
        Dim p() As String

        ListData = New cListViewYY
        ListPath.Clear()
        ListDate.Clear()
        ListVisible.Clear()
        ListTitle.Clear()
        ListChoice.Clear()

        ' The yyyy/MM/dd form makes plain string comparison follow date order, e.g. "2023/03/05"
        ' <= "2023/11/01".
        DateLabel1 = Format(DateTime1_, "yyyy/MM/dd")
        DateLabel2 = Format(DateTime2_, "yyyy/MM/dd")

        TitleList = CustomList("Custom", "DatabaseTitle")
        ValueList = CustomList("Custom", "DatabaseValue")
        ' Title names come first, then value names; if both lists are empty the array is empty and
        ' no columns are added.
        Dim ll(TitleList.Count + ValueList.Count - 1) As String

        For Each Line In TitleList
            ll(r) = Line
            r += 1
        Next
        For Each Line In ValueList
            ll(r) = Line
            r += 1
        Next
        For Each Line In ll
            ListData.AddX(New String() {Line})
        Next

        ' A date of 2023/03/05 gives "2023_03", so a file named 2023_03.db is within range by
        ' string comparison of its name.
        DateA = Split(DateLabel1, "/")
        Path1 = DateA(0) & "_" & DateA(1)
        DateB = Split(DateLabel2, "/")
        Path2 = DateB(0) & "_" & DateB(1)

        FilePaths = Directory.GetFiles(Common.DatabasePath(""), "*.db")
        For Each FilePath As String In FilePaths
            Line = Path.GetFileNameWithoutExtension(FilePath)
            If Path1 <= Line And Line <= Path2 Then
                F = New cFile(FilePath, OpenMode.Input, False)
                Try
                    ' The first line of each file is a header naming the fields; the remaining
                    ' lines are data.
                    p = Split(F.Read, Chr(9))
                    For Each Line In F
                        ' Field 0 starts with the 10-character date, field 1 is the path, and
                        ' field 2 is a Boolean result whose False values are counted as NG in c.
                        Dim dt() As String = Split(Line, Chr(9))
                        DateStr = Left(dt(0), 10)
                        If DateLabel1 <= DateStr And DateStr <= DateLabel2 Then
                            ListPath.Add(dt(1))
                            ListDate.Add(DateStr)
                            ListVisible.Add(True)
                            If Not CBool(dt(2)) Then c += 1
                            For i = 0 To p.Length - 1
                                ' A header field whose name is not in ll is dropped; the i <
                                ' dt.Count check skips fields missing from short lines.
                                Dim l As Integer = Array.IndexOf(ll, p(i))
                                If l <> -1 Then
                                    If i < dt.Count Then ListData.Text(l, y) = dt(i)
                                End If
                            Next
                            ' y keeps counting across files, so rows from later files continue
                            ' after earlier ones.
                            y += 1
                        End If
                    Next
                Finally
                    If F IsNot Nothing Then DirectCast(F, IDisposable).Dispose()
                End Try
            End If
        Next

        ' For example, 10 rows with 2 False results give "NG :2/10"; with no False results the
        ' text is "OK :10".
        If c = 0 Then
            LineData = "OK :" & y
        Else
            LineData = "NG :" & c & "/" & y
        End If
        Me.Status = LineData

        ListData.ArrangeY()

        ' c is reused as the column index here; only columns named in TitleList become filter
        ' entries, each starting with an empty choice.
        For c = 0 To ListData.LengthX - 1
            If Array.IndexOf(Of String)(TitleList, ListData.TitleX(c, 0)) <> -1 Then
                ListTitle.Add(ListData.TitleX(c, 0))
                ListChoice.Add("")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Clears and refills the ListView and ListPrint, so it must run after LoadData or Squeeze have
    ''' changed the data or visibility.
    ''' </summary>
    Public Sub UpdateControl()
        Dim i As Integer, r As Integer, c As Integer
        Dim sItem As ListViewItem

        Form.Cursor = Cursors.WaitCursor

        ListPrint = ListPrint.Create

        With lstView
            .Clear()
            .FullRowSelect = True
            .BeginUpdate()

            For i = 0 To ListData.LengthX - 1
                ' The leading space is a placeholder that the column-click handler replaces with a
                ' sort marker.
                .Columns.Add(" " & ListData.TitleX(i, 0))
                ListPrint.AddX("", ListData.TitleX(i, 0))
            Next
            For r = 0 To ListData.LengthY - 1
                If ListVisible(r) Then
                    ' Print rows are labelled with the original row number r+1, so rows that are
                    ' hidden leave gaps in the numbering.
                    ListPrint.AddY("", CStr(r + 1))
                    ListPrint.Add(ListData.Text(0, r))

                    sItem = New ListViewItem(ListData.Text(0, r))
                    ' The Tag keeps the row's path for LoadAction.
                    sItem.Tag = ListPath(r)
                    .Items.Add(sItem)
                    For i = 1 To ListData.LengthX - 1
                        ListPrint.Add(ListData.Text(i, r))
                        sItem.SubItems.Add(ListData.Text(i, r))
                    Next

                    c += 1
                End If
            Next
            .EndUpdate()

            ' Selects and scrolls to the last item, so the newest loaded row is in view.
            If .Items.Count <> 0 Then
                .Items(.Items.Count - 1).Selected = True
                .EnsureVisible(.Items.Count - 1)
            End If
        End With

        Me.Status = LineData

        Form.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' The first header character cycles " " to "&gt;" to "&lt;" to "&gt;" on repeated clicks of
    ''' the same column; every other column is reset to " ".
    ''' </summary>
    Private Sub lstView_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lstView.ColumnClick
        Dim i As Integer
        Dim flag As String

        i = e.Column
        flag = " "
        For j As Integer = 0 To lstView.Columns.Count - 1
            If i = j Then
                flag = lstView.Columns(j).Text.Substring(0, 1)
                Select Case flag
                    Case " "
                        flag = ">"
                    Case ">"
                        flag = "<"
                    Case "<"
                        flag = ">"
                End Select
                lstView.Columns(j).Text = flag & lstView.Columns(j).Text.Substring(1)

            Else
                lstView.Columns(j).Text = " " & lstView.Columns(j).Text.Substring(1)
            End If
        Next

        ' flag ends as the clicked column's new marker: ">" sorts ascending, "<" sorts descending.
        Select Case flag
            Case " "
                lstView.ListViewItemSorter = Nothing
            Case "<"
                lstView.ListViewItemSorter = New ListViewItemComparer(e.Column, -1)
            Case ">"
                lstView.ListViewItemSorter = New ListViewItemComparer(e.Column, 1)
        End Select
    End Sub

    Private Sub lstView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstView.DoubleClick
        LoadAction()
    End Sub

    Private Sub LoadButton_Click() Handles LoadButton.Action
        LoadAction()
    End Sub

    Public Sub LoadAction()
        ' Acts only when exactly one item is selected.
        If lstView.SelectedItems.Count = 1 Then
            RaiseEvent DataLoad2(lstView.SelectedItems(0).Tag)
        End If
    End Sub

    Private Sub CSVButton_Click() Handles CSVButton.Action
        Dim FilePath As String = Common.SaveDialog(Common.DataPath("*.csv"), "DataBaseCSVFile")
        ' An empty path from the save dialog means nothing is written.
        If FilePath <> "" Then
            ListPrint.CSVSave(FilePath)
        End If
    End Sub

    Private Sub PrintButton_Click() Handles PrintButton.Action
    End Sub

    ''' <summary>
    ''' Prints the same rows and columns that UpdateControl last built into ListPrint.
    ''' </summary>
    Public Sub PrintPage(ByVal Paper As cPaper)
        Paper.List(ListPrint, 0, False)
    End Sub

    Public Sub PrintMargin(ByVal Paper As cPaper)
        Paper.FooterListPage()
        Paper.FooterDate()
    End Sub

    Private Sub SqueezeButton_Click() Handles SqueezeButton.Action
        ShowSqueeze(Resource.msg.Squeeze)
    End Sub

    Public Sub ShowSqueeze(ByVal Title As String)
        ' Modal; the squeeze dialog reads DateTime1, DateTime2, ListTitle and ListChoice from this
        ' dialog.
        Dim d As New cSqueezeDialog(Title, Me)
        d.ShowDialog()
    End Sub

    ''' <summary>
    ''' Hides rows outside DateTime1..DateTime2, then applies every non-empty choice; a row stays
    ''' visible only if all choices match.
    ''' </summary>
    Public Sub Squeeze()
        Dim i As Integer, c As Integer
        Dim str1 As String, str2 As String

        str1 = Format(DateTime1, "yyyy/MM/dd")
        str2 = Format(DateTime2, "yyyy/MM/dd")
        For i = 0 To Me.ListVisible.Count - 1
            ListVisible(i) = False

            If str1 <= ListDate(i) And ListDate(i) <= str2 Then
                ListVisible(i) = True
                ' c indexes both ListChoice and the ListData column, so filter entry c must
                ' correspond to column c.
                For c = 0 To ListTitle.Count - 1
                    Dim ss As String = ListChoice(c)
                    If ss <> "" Then
                        ' A trailing "*" makes a prefix match: "AB*" compares Left("AB*", 2) =
                        ' "AB" with Left("ABC", 2) = "AB", so it matches; without "*" the text
                        ' must be equal.
                        If Right(ss, 1) = "*" Then
                            If Left(ss, ss.Length - 1) <> Left(ListData.Text(c, i), ss.Length - 1) Then
                                ListVisible(i) = False
                            End If
                        Else
                            If ss <> ListData.Text(c, i) Then
                                ListVisible(i) = False
                            End If
                        End If
                    End If
                Next
            End If
        Next

        UpdateControl()
    End Sub

End Class

''' <summary>
''' Lets the user review the squeeze dates and per-title filter values of a database dialog.
''' </summary>
Public Class cSqueezeDialog
    Inherits cDialog

    Public WithEvents DateTimePicker1 As DateTimePicker = New DateTimePicker
    Public WithEvents DateTimePicker2 As DateTimePicker = New DateTimePicker
    Public WithEvents dgvList As DataGridView = New DataGridView
    Public Title As String
    Public DataBase As cDataBaseDialog

    Public Sub New(ByVal Title As String, ByVal DataBase As cDataBaseDialog)
        MyBase.New("SqueezeDialog", Title, 400, 300)
        Me.DataBase = DataBase

        With Frame()
            With .FrameX(LineSize, 1)
                ' The date pickers sit in the blue-backed frame; the grid gets its own frame.
                .Control.BackColor = Color.Blue

                With .Frame(0, 0.5)
                    DateTimePicker1.Dock = DockStyle.Fill
                    .Control.Controls.Add(DateTimePicker1)
                End With
                With .Frame(0, 0.5)
                    DateTimePicker2.Dock = DockStyle.Fill
                    .Control.Controls.Add(DateTimePicker2)
                End With
            End With
            With .Frame(0, 1)
                dgvList.Dock = DockStyle.Fill
                .Control.Controls.Add(dgvList)
            End With
        End With

        ' The pickers start from the database dialog's current date range.
        DateTimePicker1.Value = DataBase.DateTime1
        DateTimePicker2.Value = DataBase.DateTime2

        With dgvList
            .Columns.Clear()
            .Rows.Clear()

            .AllowUserToAddRows = False

            ' Title and Select are read-only, so only the Value column can be edited.
            .Columns.Add("Title", Resource.msg.SqueezeName)
            With .Columns(.Columns.Count - 1)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
                .ReadOnly = True
            End With
            .Columns.Add("Value", Resource.msg.SqueezeInput)
            With .Columns(.Columns.Count - 1)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            End With
            .Columns.Add("Select", Resource.msg.SqueezeSelect)
            With .Columns(.Columns.Count - 1)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
                .ReadOnly = True
            End With
            ' One row per filter entry in ListTitle order, so grid row i pairs with ListChoice(i).
            For i As Integer = 0 To DataBase.ListTitle.Count - 1
                .Rows.Add()
                With .Rows(.RowCount - 1)
                    .Cells(0).Value = DataBase.ListTitle(i)
                    .Cells(1).Value = DataBase.ListChoice(i)
                End With
            Next
        End With
    End Sub

    Private Sub dgvList_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvList.CellClick
    End Sub
End Class

''' <summary>
''' Sorts ListView items by the text of one sub-item column.
''' </summary>
Public Class ListViewItemComparer
    Implements IComparer

    Private _column As Integer
    Private Flag As Integer

    Public Sub New(ByVal col As Integer, ByVal Flag As Integer)
        _column = col
        Me.Flag = Flag
    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        ' x と y を 比 較 す る 
        Dim itemX As ListViewItem = CType(x, ListViewItem)
        Dim itemY As ListViewItem = CType(y, ListViewItem)

        ' Flag 1 sorts ascending; any other value swaps the operands to sort descending.
        If Flag = 1 Then
            ' Compares text, not numbers, so "10" sorts before "9".
            Return String.Compare(itemX.SubItems(_column).Text, itemY.SubItems(_column).Text)
        Else
            Return String.Compare(itemY.SubItems(_column).Text, itemX.SubItems(_column).Text)
        End If
    End Function
End Class
