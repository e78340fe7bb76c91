''' <summary>
''' Collects records from tab-separated .db files that fall within a date range, shows them in a
''' sortable list, and exports or prints the same rows. LoadData fills the ListData grid and the
''' row-parallel ListPath, ListDate and ListVisible lists, which must stay the same length.
''' UpdateControl then rebuilds both the ListView and ListPrint from those rows. Squeeze uses
''' ListChoice, which holds one filter per title column, to switch ListVisible entries and redraw.
''' DateTime1, DateTime2 and SqueezeFlag are read on Load, so the caller sets them before the form
''' is shown.
''' </summary>
Public Class DataBaseForm
    Public WithEvents PrintButton As New System.Windows.Forms.ToolStripButton(Resource.acs.Print.Title)
    Public WithEvents CSVButton As New System.Windows.Forms.ToolStripButton(Resource.acs.CSVSave.Title)
    Public WithEvents LoadButton As New System.Windows.Forms.ToolStripButton(Resource.acs.Load.Title)
    Public WithEvents SqueezeButton As New System.Windows.Forms.ToolStripButton(Resource.msg.Squeeze)
    Public FilePath As String
    Public DateTime1 As Date
    Public DateTime2 As Date
    Public LineData As String
    Public ListData As cListViewYY
    Public ListPath As New List(Of String)
    Public ListDate As New List(Of String)
    Public ListVisible As New List(Of Boolean)
    Public ListTitle As New List(Of String)
    Public ListChoice As New List(Of String)
    Public ListPrint As New cList
    Public TitleList() As String
    Public ValueList() As String

    Public Event DataLoad(ByVal Path As String)
    Public SqueezeFlag As Boolean
    Public WithEvents Master As cMaster

    Public Sub New()
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()
        ' InitializeComponent() 呼び出しの後で初期化を追加します。
    End Sub
 
    Private Sub frmDataBase_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Master = New cMaster(Me, Nothing)
        StatusStrip.Items.Add(LoadButton)
        StatusStrip.Items.Add(CSVButton)
        StatusStrip.Items.Add(PrintButton)
        StatusStrip.Items.Add(SqueezeButton)
        ' The data is loaded before the squeeze dialog opens, because that dialog works with
        ' ListTitle and ListChoice, which LoadData fills.
        Call LoadData(DateTime1, DateTime2)
        If Me.SqueezeFlag Then ShowSqueeze(Resource.msg.Squeeze)
        Call UpdateControl()
    End Sub

    Public Sub Reload()
        Call LoadData(DateTime1, DateTime2)
        Call UpdateControl()
    End Sub

    Public Sub LoadData(ByVal DateTime1_ As Date, ByVal DateTime2_ As Date)
        Dim Dummy1, Dummy2, Dummy3, Dummy4, StartDate, FinalDate As String
        Dim L, LC, LK, LW, LY As Integer

        ListData = New cListViewYY
        ListPath.Clear()
        ListDate.Clear()
        ListVisible.Clear()
        ListTitle.Clear()
        ListChoice.Clear()
        Dummy1 = Format(DateTime1_, "yyyy/MM/dd")
        Dummy3 = Format(DateTime2_, "yyyy/MM/dd")
        TitleList = mTool.CustomList("Custom", "DatabaseTitle")
        ValueList = mTool.CustomList("Custom", "DatabaseValue")
        ' Grid columns are the title names followed by the value names. If a name appears in both
        ' lists, IndexOf later maps it to the first occurrence only.
        Dim Dummy5(TitleList.Count + ValueList.Count - 1) As String
        For Each Dummy2 In TitleList
            Dummy5(LC) = Dummy2
            LC += 1
        Next
        For Each Dummy2 In ValueList
            Dummy5(LC) = Dummy2
            LC += 1
        Next
        For Each Dummy2 In Dummy5
            ListData.AddX(Dummy2)
        Next
        ' The files are first filtered by a year_month key taken from the range. The rows inside
        ' them are then filtered by the full yyyy/MM/dd date.
        Dim Dummy9() As String = Split(Dummy1, "/")
        StartDate = Dummy9(0) & "_" & Dummy9(1)
        Dummy9 = Split(Dummy3, "/")
        FinalDate = Dummy9(0) & "_" & Dummy9(1)
        For Each Dummy4 In System.IO.Directory.GetFiles(Basic.DatabasePath(""), "*.db")
            Dummy2 = System.IO.Path.GetFileNameWithoutExtension(Dummy4)
            ' Plain string comparison works here because the keys are zero-padded and fixed-width,
            ' so text order matches date order.
            If StartDate <= Dummy2 And Dummy2 <= FinalDate Then
                Using File As New cFile(Dummy4, OpenMode.Input, False)
                    ' The first line of each file is its header. Each header name is matched
                    ' against the grid columns, and fields whose name is not among them are
                    ' dropped.
                    Dim Dummy6() As String = Split(File.Read, ControlChars.Tab)
                    For Each Dummy8 As String In File
                        Dim Dummy7() As String = Split(Dummy8, ControlChars.Tab)
                        ' The first 10 characters of field 0 give the row's date. Field 1 is the
                        ' record path that is later passed on by DataLoad.
                        Dummy2 = Strings.Left(Dummy7(0), 10)
                        If Dummy1 <= Dummy2 And Dummy2 <= Dummy3 Then
                            ListPath.Add(Dummy7(1))
                            ListDate.Add(Dummy2)
                            ListVisible.Add(True)
                            ' Field 2 must parse as a Boolean, or CType throws. Rows whose value
                            ' is False are counted as NG.
                            If Not CType(Dummy7(2), Boolean) Then L += 1
                            For LK = 0 To Dummy6.Length - 1
                                LW = Array.IndexOf(Dummy5, Dummy6(LK))
                                If Not LW = -1 Then
                                    ' A row shorter than the header leaves the missing cells
                                    ' unset.
                                    If LK < Dummy7.Count Then
                                        ListData.Text(LW, LY) = Dummy7(LK)
                                    End If
                                End If
                            Next
                            ' LY is the row index shared by the grid and the parallel lists, and
                            ' it keeps counting across all files.
                            LY += 1
                        End If
                    Next
                End Using
            End If
        Next
        ' For example, 10 accepted rows with 2 False flags give "NG :2/10", while 10 rows with no
        ' False flags give "OK :10".
        If L = 0 Then
            LineData = "OK :" & LY
        Else
            LineData = "NG :" & L & "/" & LY
        End If
        StatusBar.Text = LineData
        ListData.ArrangeY()
        ' Each grid column whose header is a title name gets an entry in ListTitle, with an empty
        ' ListChoice that means no filter.
        For LK = 0 To ListData.LengthX - 1
            If Not Array.IndexOf(TitleList, ListData.TitleX(LK, 0)) = -1 Then
                ListTitle.Add(ListData.TitleX(LK, 0))
                ListChoice.Add("")
            End If
        Next
    End Sub

#Region "表示"
    Public Sub UpdateControl()
        Dim L, LC As Integer

        Cursor = Cursors.WaitCursor
        ' The print list is recreated on every redraw, so CSV export and printing always match the
        ' rows currently shown.
        ListPrint = ListPrint.Create
        With Me.lstView
            .Clear()
            .FullRowSelect = True
            .BeginUpdate()
            For LC = 0 To ListData.LengthX - 1
                ' The leading space is a placeholder for the sort marker that lstView_ColumnClick
                ' writes into the first character.
                .Columns.Add(" " & ListData.TitleX(LC, 0))
                ListPrint.AddX("", ListData.TitleX(LC, 0), Nothing, Nothing, True)
            Next
            Dim lvItem As System.Windows.Forms.ListViewItem
            For L = 0 To ListData.LengthY - 1
                If ListVisible(L) Then
                    ' The row number is the row's index in the full data, so rows hidden by
                    ' Squeeze leave gaps in the numbering.
                    ListPrint.AddY("", L + 1, True)
                    ListPrint.Add(ListData.Text(0, L), Nothing, Nothing, Nothing, Nothing, Nothing, -1)
                    lvItem = New System.Windows.Forms.ListViewItem(ListData.Text(0, L))
                    ' The Tag carries the record path that LoadAction raises with DataLoad.
                    lvItem.Tag = ListPath(L)
                    .Items.Add(lvItem)
                    For LC = 1 To ListData.LengthX - 1
                        ListPrint.Add(ListData.Text(LC, L), Nothing, Nothing, Nothing, Nothing, Nothing, -1)
                        lvItem.SubItems.Add(ListData.Text(LC, L))
                    Next
                End If
            Next
            .EndUpdate()
            ' The last row is selected and scrolled into view.
            If .Items.Count <> 0 Then
                .Items(.Items.Count - 1).Selected = True
                .EnsureVisible(.Items.Count - 1)
            End If
        End With
        StatusBar.Text = LineData
        Cursor = Cursors.Default
    End Sub

    Private Sub lstView_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lstView.ColumnClick
        Dim L As Integer
        Dim Dummy As String = " "

        ' Only the clicked column's marker cycles, from blank to ">" and then alternating between
        ' "<" and ">". Every other column is reset to blank, so only one column ever shows a
        ' marker.
        For L = 0 To lstView.Columns.Count - 1
            If e.Column = L Then
                Dummy = lstView.Columns(L).Text.Substring(0, 1)
                Select Case Dummy
                    Case " "
                        Dummy = ">"
                    Case ">"
                        Dummy = "<"
                    Case "<"
                        Dummy = ">"
                End Select
                lstView.Columns(L).Text = Dummy & lstView.Columns(L).Text.Substring(1)
            Else
                lstView.Columns(L).Text = " " & lstView.Columns(L).Text.Substring(1)
            End If
        Next
        Select Case Dummy
            Case " "
                lstView.ListViewItemSorter = Nothing
            Case "<"
                ' A "<" marker sorts descending and a ">" marker sorts ascending, both by the
                ' clicked column's text.
                lstView.ListViewItemSorter = New ListViewItemComparer(e.Column, -1)
            Case ">"
                lstView.ListViewItemSorter = New ListViewItemComparer(e.Column, 1)
        End Select
    End Sub

    Private Sub lstView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstView.DoubleClick
        Call LoadAction()
    End Sub

    Private Sub LoadButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadButton.Click
        Call LoadAction()
    End Sub

    Public Sub LoadAction()
        ' A row is loaded only when exactly one is selected.
        If lstView.SelectedItems.Count = 1 Then
            RaiseEvent DataLoad(lstView.SelectedItems(0).Tag)
        End If
    End Sub

    Private Sub CSVButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CSVButton.Click
        Dim FileName As String = Basic.SaveDialog(mTool.DataPath("*.csv"), "DataBaseCSVFile")
        ' An empty file name skips the save.
        If FileName <> "" Then
            ListPrint.CSVSave(FileName)
        End If
    End Sub

    Private Sub PrintButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrintButton.Click
        With New cPrinter("DataBase", AddressOf PrintPage, AddressOf PrintMargin)
            .Preview(False)
        End With
    End Sub

    Public Sub PrintPage(ByVal Paper As cPaper)
        ' The page is set up first, as every print action does (cDataSPC.PrintPage).
        Call Paper.Start()
        Paper.List(ListPrint, 0, False)
    End Sub

    Public Sub PrintMargin(ByVal Paper As cPaper)
        ' The footer gets the list page and the date.
        Paper.FooterListPage()
        Paper.FooterDate()
    End Sub
#End Region

#Region "フィルター抽出"
    Private Sub SqueezeButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SqueezeButton.Click
        ShowSqueeze(Resource.msg.Squeeze)
    End Sub

    Public Sub ShowSqueeze(ByVal Title As String)
        ' The dialog is modal and receives this form as DataBase, so filters it sets go through
        ' ListChoice and Squeeze.
        Using Dlg As New SqueezeForm
            With Dlg
                .Title = Title
                .DataBase = Me
                .ShowDialog()
            End With
        End Using
    End Sub

    Public Sub Squeeze()
        Dim L, LK As Integer
        Dim Date1 As String = Format(DateTime1, "yyyy/MM/dd")
        Dim Date2 As String = Format(DateTime2, "yyyy/MM/dd")
        ' Rows outside DateTime1 to DateTime2 are always hidden. Rows inside the range stay
        ' visible unless a non-empty filter rejects them.
        For L = 0 To ListVisible.Count - 1
            ListVisible(L) = False
            If Date1 <= ListDate(L) And ListDate(L) <= Date2 Then
                ListVisible(L) = True
                ' Filter LK is compared with grid column LK, so this assumes the title columns
                ' occupy the first ListTitle.Count columns of the grid.
                For LK = 0 To ListTitle.Count - 1
                    Select Case ListChoice(LK)
                        Case ""
                        Case Else
                            ' A trailing "*" makes the filter a prefix match: "AB*" keeps any cell
                            ' that starts with "AB". Without it the cell must equal the choice
                            ' exactly.
                            If Strings.Right(ListChoice(LK), 1) = "*" Then
                                If Strings.Left(ListChoice(LK), ListChoice(LK).Length - 1) <> Strings.Left(ListData.Text(LK, L), ListChoice(LK).Length - 1) Then ListVisible(L) = False
                            Else
                                If ListChoice(LK) <> ListData.Text(LK, L) Then ListVisible(L) = False
                            End If
                    End Select
                Next
            End If
        Next
        Call UpdateControl()
    End Sub
#End Region

End Class

#Region "サブクラス"
''' <summary>
''' Compares two ListView rows by the text of one column. Flag 1 sorts ascending; any other value
''' swaps the arguments to sort descending. Because the comparison is on text, "10" sorts before
''' "9".
''' </summary>
Public Class ListViewItemComparer
    Implements System.Collections.IComparer

    Private _column As Integer
    Private Flag As Integer

    Public Sub New(ByVal col As Integer, ByVal Flag As Integer)
        _column = col
        Me.Flag = Flag
    End Sub


    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim itemX As System.Windows.Forms.ListViewItem = CType(x, System.Windows.Forms.ListViewItem)
        Dim itemY As System.Windows.Forms.ListViewItem = CType(y, System.Windows.Forms.ListViewItem)

        If Flag = 1 Then
            Return String.Compare(itemX.SubItems(_column).Text, itemY.SubItems(_column).Text)
        Else
            Return String.Compare(itemY.SubItems(_column).Text, itemX.SubItems(_column).Text)
        End If

    End Function
End Class
#End Region
