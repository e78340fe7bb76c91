''' <summary>
''' Compares X-ray diffraction profiles against one reference profile held in Main.Data, with the
''' other profiles held as items in Main.Item. Their summed curve and their individual lines are
''' drawn over the reference. Build is the central refresh: it recomputes AddData, hands the data to
''' Graph, refills the sample grid and ends in ChangeSelect, so every change to Main.Item or to the
''' reference is followed by Build. The search button scores each file in the chosen data folder
''' against the reference and lists the results in TRDList. Picking a result opens TRDEdit, whose
''' Register event adds or replaces an item and rebuilds. The whole document is saved and loaded as
''' a zip through Common2.
''' </summary>
Public Class TRDMain2
    Public WithEvents DeleteItem As New cAction(Resource.acs.Delete, Nothing, True)
    Public WithEvents Graph As cXRDGraph2
    ''' <summary>
    ''' Folder chooser whose Path is read by cmdSearch_Click; "XRDMain.DataFolder" is the key its
    ''' value is stored under.
    ''' </summary>
    Public WithEvents Path As New cActionPathSelector("", Basic.MsgX("データフォルダ", Nothing), "XRDMain.DataFolder")
    Public Main As New cXRDMain
    Public WithEvents FormList As TRDList
    Public WithEvents FormEdit As TRDEdit
    ''' <summary>
    ''' Row last made current in the grid, recorded by ChangeSelect; it stays -1 until a row has
    ''' been selected.
    ''' </summary>
    Public BackupSelect As Integer = -1
    Public WithEvents SampleList As cDataGridView
    ''' <summary>
    ''' Element-wise sum of every item's MakeDataY, rebuilt from scratch by Build and drawn as the
    ''' composition line when CompositionPeak is on.
    ''' </summary>
    Public AddData As New List(Of Double)
    ''' <summary>
    ''' Form caption captured at load, so later captions read "file name - Title" instead of
    ''' stacking file names.
    ''' </summary>
    Public Title As String
    Public WithEvents Master As cDialog
    Public WithEvents ToolProfile As New cAction(Basic.MsgZ("波形処理"))
    Public WithEvents ToolReferance As New cAction(Basic.MsgZ("参照試料処理"))
    Public WithEvents ToolGroup As New cAction(Basic.MsgZ("グループ化"))
    Public WithEvents ToolDatXRD As New cAction(Basic.MsgZ("Dat->XRD"))
    Public WithEvents StandardPath As New cAction(Basic.MsgZ("基準データ"), Nothing, Nothing, "", False)

    Private Sub frmXRD_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The master must exist before the menu bar is built, because the File entries are taken
        ' from it.
        Me.Master = New cMaster(Me)
        Using Bar = Master.MenuBar
            With Bar

                With .Menu(Master.FileMenu)
                    .Item(Master.FileNew)
                    .Item()
                    .Item(Master.FileOpen)
                    .Item(Master.FileSaveAs)
                End With

                With .Menu(Master.ToolMenu)
                    .Item(Me.ToolProfile)
                    .Item()
                    .Item(Me.ToolReferance)
                    .Item(Me.ToolGroup)
                    .Item()
                    .Item(Me.ToolDatXRD)
                End With

            End With
        End Using
        Me.SampleList = New cDataGridView(Me.dgvSample)
        Me.dgvSample.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        Me.dgvSample.MultiSelect = False
        ' These Graph members are used here at load, so Graph has to be assigned by the time the
        ' form loads.
        Me.Graph.ShiftPanel(0)
        Me.Graph.Graph1.SetCSVButton(AddressOf CSVSave)

        ' The three marker options default to "True" when nothing is stored; setting Checked here
        ' also fires CheckedChanged, which copies each value into basXRDMain.
        Me.MarkerTitleCheck.Checked = CBool(Basic.GetSystemValue("frmXRDMain.MarkerTitle", "True"))
        Me.MarkerValueCheck.Checked = CBool(Basic.GetSystemValue("frmXRDMain.MarkerValue", "True"))
        Me.MarkerMemoCheck.Checked = CBool(Basic.GetSystemValue("frmXRDMain.MarkerMemo", "True"))

        Me.Title = Me.Text
    End Sub

    Private Sub frmXRD_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Saves the marker options under the same keys the load handler reads, so they persist
        ' between sessions.
        Basic.SetSystemValue("frmXRDMain.MarkerTitle", Me.MarkerTitleCheck.Checked)
        Basic.SetSystemValue("frmXRDMain.MarkerValue", Me.MarkerValueCheck.Checked)
        Basic.SetSystemValue("frmXRDMain.MarkerMemo", Me.MarkerMemoCheck.Checked)
    End Sub

    ''' <summary>
    ''' New
    ''' </summary>
    Private Sub mnuFileNew_Click(sender As System.Object, e As System.EventArgs)
        ' Offers to save only when the current document has items; the save goes through
        ' mnuFileSave_Click, which opens its own save dialog.
        If isObject(Me.Main) Then
            If Me.Main.Item.Count <> 0 Then
                If Basic.MsgBox(Basic.MsgX("データを保存しますか？", ""), MsgBoxStyle.YesNo, "Message") = MsgBoxResult.Yes Then
                    mnuFileSave_Click(Nothing, Nothing)
                End If
            End If
        End If

        ' Main is replaced before the open dialog is shown, so cancelling the dialog still leaves
        ' an empty document.
        Me.Main = New cXRDMain
        Dim Path As String = Basic.OpenDialog(mTool.DataPath("*" & cXRD.Extension), "frmXRDPile.FileNew")
        If Path <> "" Then
            Me.SearchButton.Enabled = True
            Me.Main.Data = cXRD.Load2(Path)
            ' Clearing Peak means the new reference starts with no markers.
            Me.Main.Data.Peak = Nothing
            Build()
            Me.Text = System.IO.Path.GetFileNameWithoutExtension(Path) & " - " & Title
        End If
    End Sub

    ''' <summary>
    ''' ファイル読み込み
    ''' </summary>
    Private Sub mnuFileLoad_Click(sender As System.Object, e As System.EventArgs)
        Dim Path As String = Basic.OpenDialog(mTool.DataPath("*" & cXRDMain.Extension), "frmXRDMain.XRDMain")

        ' Parsed as (Path = "") = False, so the block runs only when a path was chosen.
        If Path = "" = False Then
            Me.Main = Common2.LoadZip(Path, GetType(cXRDMain))
            Me.Main.Path = Path
            ' The full graph of the loaded reference is recalculated before Build hands it to
            ' Graph.
            Me.Main.Data.CalcFullGraph()
            Build()
            Me.SearchButton.Enabled = True
            Me.Text = System.IO.Path.GetFileNameWithoutExtension(Path) & " - " & Title
        End If
    End Sub

    ''' <summary>
    ''' ファイル保存
    ''' </summary>
    Private Sub mnuFileSave_Click(sender As System.Object, e As System.EventArgs)
        ' The suggested name is taken from the reference file shown in the graph, with the
        ' cXRDMain extension in place of its own.
        Dim Path As String = mTool.DataPath(System.IO.Path.GetFileNameWithoutExtension(Me.Graph.Data1.Path) & cXRDMain.Extension)

        Path = Basic.SaveDialog(Path, Nothing)

        If Path = "" = False Then
            Me.Main.Path = Path
            Common2.SaveZip(Path, Me.Main)
            Me.Text = System.IO.Path.GetFileNameWithoutExtension(Path) & " - " & Title
        End If
    End Sub

    ''' <summary>
    ''' データを作成
    ''' </summary>
    Public Sub Build()
        ' Shows the reference file name without its extension on the standard-data action.
        Me.StandardPath.Text(True) = System.IO.Path.GetFileNameWithoutExtension(Me.Main.Data.Path)
        Me.AddData.Clear()

        ' Lists of different lengths are summed position by position, and the longer list extends
        ' the total, e.g. [1,2] and [3,4,5] give [4,6,5]; with no items AddData stays empty.
        For Each Item In Me.Main.Item
            Dim Data = Item.Data.MakeDataY()

            For i = 0 To Data.Count - 1
                If i < Me.AddData.Count Then
                    Me.AddData(i) += Data(i)
                Else
                    Me.AddData.Add(Data(i))
                End If
            Next
        Next

        Me.Graph.SetData(Me.Main.Data)
        Me.Graph.AddData(Me.AddData)
        ' Clears any second Y series left over from an earlier build.
        Me.Graph.DataY2 = Nothing

        Dim Table As New cList
        With Table
            .AddX("Show")
            .AddX("Color", "色")
            .AddX("Name", "ファイル名")
            .AddX("fi", "fi")

            ' One grid row per item, in the same order as Main.Item, which the grid handlers rely
            ' on when they use RowIndex to reach an item.
            For i = 0 To Me.Main.Item.Count - 1
                .AddY()
                Dim Color As String = Me.Main.Item(i).Color
                ' An item with no stored colour takes the program colour for its position. Code is
                ' refreshed on every build from the colour string, and the drawing code uses Code.
                If Color = "" Then
                    Color = Program.GetColor(i)
                End If

                Dim Code = basColor.ConvColor(Color)
                Me.Main.Item(i).Code = Code

                ' The Show column holds "○" when the item is visible; dgvSample_CellClick toggles
                ' it in place.
                .Add(IIf(Me.Main.Item(i).Show, "○", ""))
                .Add("", , , Color)
                .Add(System.IO.Path.GetFileNameWithoutExtension(Me.Main.Item(i).Data.Path), -1)
                ' The fi column shows the RatioY value that the search step set on the item's
                ' data.
                .Add(Me.Main.Item(i).Data.RatioY)
            Next
        End With
        mTool.SetDataGridView(Table, Me.dgvSample)

        Me.Master.FileSaveAs.Active = True
        Me.Graph.Graph1.ToolCSV.Enabled = True

        ' Ends by re-applying the current row, so the view is set up again after the grid is
        ' refilled.
        ChangeSelect()
    End Sub

    ''' <summary>
    ''' Writes two rows per item, one with the d values of its peaks and one with their memos, then
    ''' a blank line. After that comes a table whose first two columns are the graph's angle and
    ''' reference Y, followed by one column per item's MakeDataY, with the Y unit appended to each
    ''' header. Nothing is written unless FileWriteLock returns True for the chosen path.
    ''' </summary>
    Public Sub CSVSave()
        Dim Path As String = Basic.SaveDialog(mTool.DataPath("*.csv"), "frmXRDMain.CSVSave")
        If FileWriteLock(Path) Then
            Using File = New cFile(Path, OpenMode.Output)
                With File
                    For Each Item In Me.Main.Item
                        ' Each row starts with the file name and a label cell; peak values and
                        ' memos are then appended cell by cell.
                        Dim s0 = Basic.CSV(System.IO.Path.GetFileNameWithoutExtension(Item.Data.Path), "d値(Å)")
                        Dim s1 = Basic.CSV(System.IO.Path.GetFileNameWithoutExtension(Item.Data.Path), "メモ")

                        For Each Peak In Item.Data.Peak
                            s0 = Basic.CSV(s0, Peak.Value)
                            s1 = Basic.CSV(s1, Peak.Memo)
                        Next

                        .Write(s0)
                        .Write(s1)
                    Next

                    .Write("")
                    Dim unit As String = "(" & Me.Graph.Graph1.ScaleYAccess.Unit & ")"

                    Dim s As String = Basic.CSV("Angle(deg)", System.IO.Path.GetFileNameWithoutExtension(Me.Graph.Data1.Path) & unit)

                    For Each Item In Me.Main.Item
                        s = Basic.CSV(s, System.IO.Path.GetFileNameWithoutExtension(Item.Data.Path) & unit)
                    Next
                    .Write(s)

                    ' The rows are first built from the graph's X and Y and then extended column
                    ' by column for each item, so they can only be written once every item is
                    ' added.
                    Dim buf As New List(Of String)
                    For i = 0 To Me.Graph.Graph1.DataX.Count - 1
                        buf.Add(Basic.CSV(Me.Graph.Graph1.DataX(i), Me.Graph.Graph1.DataY(i)))
                    Next
                    For Each Item In Me.Main.Item
                        Dim Cus = Item.Data.MakeDataY

                        For i = 0 To Cus.Count - 1
                            buf(i) = Basic.CSV(buf(i), Cus(i))
                        Next
                    Next

                    For i = 0 To Me.Graph.Graph1.DataX.Count - 1
                        .Write(buf(i))
                    Next
                End With
            End Using
        End If
    End Sub

    Private Sub mnuToolDatConvert_Click() Handles ToolDatXRD.Action
        Using Wait As New cWait(Resource.msg.Processing)
            ' FileActionLoop receives the wait dialog, the *.dat pattern and DatToXRD as the
            ' action to run on each file.
            FileActionLoop(Wait, mTool.DataPath("*.dat"), AddressOf DatToXRD)
        End Using
    End Sub
    ''' <summary>
    ''' Converts one tab-separated .dat file into an XRD file beside it, and skips the file when
    ''' that target already exists. Column 0 becomes the angle and column 1 fills Raw, Smoothing and
    ''' Profile, while Background is set to 0. For example, a line "10.02&lt;tab&gt;153" adds angle
    ''' 10.02 and value 153 to all three series.
    ''' </summary>
    Sub DatToXRD(Wait As cWait, Path1 As String)
        Dim Path2 As String = System.IO.Path.ChangeExtension(Path1, cXRD.Extension)
        If System.IO.File.Exists(Path2) = False Then
            Wait.Status(Path2)
            Dim Data = New cXRD

            Data.Analysis = Nothing
            Using File = New cFile(Path1)
                Do Until File.Eof
                    Dim s = Split(File.Read, vbTab)
                    Data.Angle.Add(CDbl(s(0)))
                    Data.Raw.Add(CDbl(s(1)))
                    Data.Smoothing.Add(CDbl(s(1)))
                    Data.Profile.Add(CDbl(s(1)))
                    Data.Background.Add(0)
                Loop
            End Using
            Data.Save(Path2)
        End If
    End Sub

    Private Sub cmdSearch_Click(sender As System.Object, e As System.EventArgs) Handles SearchButton.Click
        ' The local Path hides the Path field; only its directory part is used when the folder is
        ' listed.
        Dim Path As String = Me.Path.Path & "\*" & cXRD.Extension
        If Me.Path.Path <> "" Then
            Dim List As New List(Of cXRDList)
            Using Wait = New cWait(Resource.msg.Processing)
                ' GetFiles is evaluated once, before the loop starts, so reusing Path as the loop
                ' variable does not change which files are visited.
                For Each Path In IO.Directory.GetFiles(System.IO.Path.GetDirectoryName(Path), "*" & cXRD.Extension)
                    Wait.Status(System.IO.Path.GetFileName(Path))
                    Dim Data = cXRD.Load2(Path)
                    ' Files with no peak list get an empty one, and files with no peaks get
                    ' automatic markers before they are scored.
                    If IsNothing(Data.Peak) Then
                        Data.Peak = New List(Of cPeakXRD)
                    End If
                    If Data.Peak.Count = 0 Then
                        Data.AutoMarker()
                    End If

                    Dim Data1 = Me.Graph.Graph1.DataY
                    Dim Data2 = Data.MakeDataY
                    Data.RatioY = basXRDMain.CalcXRDRatioYB(Data1, Data2)

                    ' m is the "fiLimit" setting taken as a percentage of CalcXRDRatioYA, and the
                    ' ratio becomes the larger of m and the CalcXRDRatioYB result. For example,
                    ' fiLimit 10 with ratio A 2 gives m = 0.2, so a ratio B of 0.05 is raised to
                    ' 0.2. A ratio that still reads as 0 through Val is set to "0.0001".
                    Dim m = Common2.GetSpecialValue("fiLimit", 0) * CalcXRDRatioYA(Data1, Data2) / 100
                    Data.SetRatioY(Math.Max(m, Val(Data.RatioY)))
                    If Val(Data.RatioY) = 0 Then
                        Data.RatioY = "0.0001"
                    End If

                    ' Each peak takes its height from the reference curve at the channel matching
                    ' its angle.
                    For Each Item In Data.Peak
                        Item.DataY = Data1(cXRD.AngleToChannel(Item.DataX, True))
                    Next

                    ' The curve is recomputed after the ratio change, so the correlation
                    ' coefficient stored in the list reflects the final ratio.
                    Data2 = Data.MakeDataY
                    List.Add(New cXRDList(basXRDMain.MakeCorrelationCoefficient(Data1, Data2), Path, Data))
                Next
            End Using

            ' Only one result list is open at a time; an existing one is closed before the new
            ' list replaces it.
            If isObject(FormList) Then
                FormList.Close()
            End If
            FormList = New TRDList

            FormList.FileNameMode = GetSpecialBool("SearchFileName")
            FormList.List = List
            FormList.Show(Me)
        End If
    End Sub

    Private Sub FormList_FormClosed(sender As Object, e As FormClosedEventArgs) Handles FormList.FormClosed
        FormList = Nothing
    End Sub

    Private Sub FormList_Active(Item As cXRDList) Handles FormList.Active
        ' Passes a clone and index -1, so edits are not made to the listed data, and Register
        ' later matches the result by file name or appends it.
        ShowXRDSub(Item.Data.Clone, -1)
    End Sub

    Private Sub dgvSample_CellContentDoubleClick(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvSample.CellContentDoubleClick
        If e.RowIndex <> -1 Then
            ChangeSelect()
            ShowXRDSub(Me.Main.Item(e.RowIndex).Data, e.RowIndex)
        End If
    End Sub

    Private Sub dgvSample_RowHeaderMouseDoubleClick(sender As System.Object, e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgvSample.RowHeaderMouseDoubleClick
        If e.RowIndex <> -1 Then
            ChangeSelect()
            ShowXRDSub(Me.Main.Item(e.RowIndex).Data, e.RowIndex)
        End If
    End Sub

    ''' <summary>
    ''' Reuses one edit window: it is created and shown only when none is open, and every call loads
    ''' the reference, the chosen data and its item index into it.
    ''' </summary>
    Public Sub ShowXRDSub(Data As cXRD, Index As Integer)
        If IsNothing(Me.FormEdit) Then
            Me.FormEdit = New TRDEdit
            Me.FormEdit.Show(Me)
        End If
        Me.FormEdit.Create(Me.Main, Me.Main.Data, Data, Index)
    End Sub

    ''' <summary>
    ''' Index -1 means the data has no row yet. A row whose file name, without extension, equals the
    ''' data's file name is replaced. Otherwise the data is appended, and Index is set to the new
    ''' position. Because Index is ByRef, the edit form sees the resulting row either way.
    ''' </summary>
    Private Sub FormSub_Register(Data As cXRD, ByRef Index As Integer) Handles FormEdit.Register
        If Index = -1 Then
            For Index = 0 To Me.Main.Item.Count - 1
                If System.IO.Path.GetFileNameWithoutExtension(Me.Main.Item(Index).Data.Path) = System.IO.Path.GetFileNameWithoutExtension(Data.Path) Then
                    GoTo Finish
                End If
            Next

            Index = Me.Main.Item.Count
            Me.Main.Item.Add(New cXRDItem(Data, Index))
        Else
Finish:
            ' When the loop found a match, Index still holds the matching position when the jump
            ' lands here.
            Me.Main.Item(Index).Data = Data
        End If

        Build()
    End Sub

    Private Sub FormSub_FormClosed(sender As System.Object, e As System.Windows.Forms.FormClosedEventArgs) Handles FormEdit.FormClosed
        Me.FormEdit = Nothing
    End Sub

    Private Sub dgvSample_CellClick(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvSample.CellClick
        If e.ColumnIndex = 0 AndAlso e.RowIndex <> -1 Then
            ' Clicking column 0 toggles visibility, and chkLine_CheckedChanged then recounts the
            ' stacked lines so the graph's offsets match the visible items.
            Me.Main.Item(e.RowIndex).Show = Not Me.Main.Item(e.RowIndex).Show
            Me.dgvSample.Rows(e.RowIndex).Cells(0).Value = IIf(Me.Main.Item(e.RowIndex).Show, "○", "")

            chkLine_CheckedChanged(Nothing, Nothing)
        End If

        If e.ColumnIndex = 1 AndAlso e.RowIndex <> -1 Then
            ' Clicking column 1 edits the colour and stores it both as Code and as the converted
            ' string that Build reads. The grid is rebuilt even when the dialog is cancelled.
            Dim Dialog = New ColorDialog
            Dialog.Color = Me.Main.Item(e.RowIndex).Code
            If Dialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                Me.Main.Item(e.RowIndex).Code = Dialog.Color
                Me.Main.Item(e.RowIndex).Color = basColor.ConvColor(Dialog.Color)
            End If
            Build()
        End If

        ChangeSelect()
    End Sub

    Private Sub dgvSample_CellContentClick(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvSample.CellContentClick
        ChangeSelect()
    End Sub

    Private Sub dgvSample_RowHeaderMouseClick(sender As System.Object, e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgvSample.RowHeaderMouseClick
        ChangeSelect()
    End Sub

    Public Sub ChangeSelect()
        If isObject(Me.dgvSample.CurrentRow) Then
            Dim Index As Integer = Me.dgvSample.CurrentRow.Index

            Me.BackupSelect = Index

            ' Unselects the cells of column 0 in every row; when offset lines are on, the graph
            ' view is then set up again.
            For i = 0 To Me.dgvSample.Rows.Count - 1
                Me.dgvSample.Rows(i).Cells(0).Selected = False
            Next
            If LineCheck.Checked Then
                Me.Graph.Graph1.View.Setup()
            End If
        End If
    End Sub

    Private Sub mnuToolProfile_Click() Handles ToolProfile.Action
        Dim Form As New TRDProfile
        Form.ShowDialog(Me)
    End Sub

    Private Sub mnuToolRefarance_Click() Handles ToolReferance.Action
        Dim Form As New TRDReference
        Form.ShowDialog(Me)
    End Sub

    Private Sub mnuToolGroup_Click() Handles ToolGroup.Action
        Dim Form As New TRDGroup
        Form.ShowDialog(Me)
    End Sub

    Private Sub Graph_GraphDraw(Canvas As cCanvas, Graph As cGraph) Handles Graph.GraphDraw
        ' StageCount numbers the drawn lines in order: the composition line first when
        ' CompositionPeak is set, then each visible item. CalcSubData receives that number, and
        ' chkLine_CheckedChanged counts the stages the same way.
        Dim StageCount As Integer

        If GetSpecialBool("CompositionPeak") Then
            Graph.DrawLine(Canvas, Me.Graph.Graph1.DataX, Me.Graph.CalcSubData(Me.AddData, StageCount), New cColor(basColor.ConvColor(Color.Aqua)), False)
            StageCount += 1
        End If

        For Each Item In Me.Main.Item
            If Item.Show Then
                Dim Data = Me.Graph.CalcSubData(Item.Data.MakeDataY, StageCount)
                Graph.DrawLine(Canvas, Me.Graph.Graph1.DataX, Data, New cColor(basColor.ConvColor(Item.Code)), False)

                StageCount += 1
            End If
        Next

        ' Peak markers are drawn for every item, including items whose lines are hidden.
        For Each Item In Me.Main.Item
            For Each Peak In Item.Data.Peak
                Me.Graph.Graph1.DrawMarker2(Peak, Canvas, Graph, Item.Code)
            Next
        Next

        Me.Graph.Graph2.DrawFrame(Canvas)
    End Sub

    ''' <summary>
    ''' Returns the index of the grid's current row, or -1 when no row is current.
    ''' </summary>
    Function SelectIndex() As Integer
        If isObject(Me.dgvSample.CurrentRow) Then
            Return Me.dgvSample.CurrentRow.Index
        Else
            Return -1
        End If
    End Function

    Private Sub chkLine_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles LineCheck.CheckedChanged
        Dim StageCount = 0
        If GetSpecialBool("CompositionPeak") Then
            StageCount += 1
        End If
        For Each Item In Me.Main.Item
            If Item.Show Then
                StageCount += 1
            End If
        Next

        ' The stage count reaches the graph only while the line check is on, but ShiftMode follows
        ' the count alone, so it stays on whenever at least one stage exists.
        Me.Graph.StageCount = IIf(Me.LineCheck.Checked, StageCount, 0)
        Me.Graph.ShiftMode = StageCount <> 0
        Me.Graph.Build()
    End Sub

    Private Sub SampleList_MakePopupMenu2(Menu As cMenu) Handles SampleList.MakePopupMenu2
        ' The delete entry is added to the grid's popup menu only while a row is current.
        If SelectIndex() <> -1 Then
            With Menu
                .Item(Me.DeleteItem)
            End With
        End If
    End Sub

    Private Sub DeleteItem_Action() Handles DeleteItem.Action
        If Basic.MsgBox(Resource.msg.AskDelete & "(" & System.IO.Path.GetFileNameWithoutExtension(Me.Main.Item(SelectIndex).Data.Path) & ")", MsgBoxStyle.YesNo, "Message") = MsgBoxResult.Yes Then
            ' Closes the edit window before removing the row, since that window may hold the index
            ' of the row being removed.
            If isObject(Me.FormEdit) Then
                Me.FormEdit.Close()
            End If
            Me.Main.Item.RemoveAt(SelectIndex)
            Build()
        End If
    End Sub

    Private Sub chkMarkerTitle_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles MarkerTitleCheck.CheckedChanged
        ' The marker flags live in basXRDMain, and the Click handlers below set the view up again
        ' so the change is redrawn.
        basXRDMain.MarkerTitle = Me.MarkerTitleCheck.Checked
    End Sub

    Private Sub chkMarkerValue_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles MarkerValueCheck.CheckedChanged
        basXRDMain.MarkerValue = Me.MarkerValueCheck.Checked
    End Sub

    Private Sub chkMarkerMemo_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles MarkerMemoCheck.CheckedChanged
        basXRDMain.MarkerMemo = Me.MarkerMemoCheck.Checked
    End Sub


    Private Sub chkMarkerTitle_Click(sender As System.Object, e As System.EventArgs) Handles MarkerTitleCheck.Click
        Me.Graph.Graph1.View.Setup()
    End Sub

    Private Sub chkMarkerValue_Click(sender As System.Object, e As System.EventArgs) Handles MarkerValueCheck.Click
        Me.Graph.Graph1.View.Setup()
    End Sub

    Private Sub chkMarkerMemo_Click(sender As System.Object, e As System.EventArgs) Handles MarkerMemoCheck.Click
        Me.Graph.Graph1.View.Setup()
    End Sub

    Private Sub mnuFile_Click(sender As Object, e As EventArgs)

    End Sub
End Class
