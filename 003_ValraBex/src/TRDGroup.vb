' Compares diffraction data files in a chosen folder against one reference file and moves the
' closest matches into a group folder. Build0 loads every file in the data folder into List with
' no reference set. BaseBuild takes one entry out of List as Base and calls Build. Build scores
' each remaining entry by its correlation with Base and sorts List so the best match comes first.
' The grid rows follow List order, so a row index is also a List index. The Group button then
' moves Base and the selected rows into a new folder under the save folder.
Imports System.Windows.Forms

Public Class TRDGroup
    Inherits Form
    Public WithEvents DataFolderPath As New cActionPathSelector("", MsgX("データフォルダ", Nothing), "XRDGroup.DataFolder")
    Public WithEvents SaveFolderPath As New cActionPathSelector("", MsgX("保管先フォルダ", Nothing), "XRDGroup.SaveFolder")
    Public WithEvents FolderFrame As New cFrame("", "", Nothing, 600, 400, True)
    ''' <summary>
    ''' The label of this action shows the file-name stem of Base, or is blank when no reference is
    ''' chosen.
    ''' </summary>
    Public WithEvents StandardPath As New cAction(MsgZ("基準データ"), Nothing, Nothing, "", False, True, Nothing, False, Nothing)
    ''' <summary>
    ''' The label of this action shows the file-name stem of the entry currently shown against Base.
    ''' </summary>
    Public WithEvents RefarancePath As New cAction(MsgZ("比較データ"), Nothing, Nothing, "", False, True, Nothing, False, Nothing)
    Public WithEvents PathFrame As New cFrame("", "", Nothing, 600, 400, True)
    Public WithEvents FileMenu As New cAction(MsgZ("ファイル"), Nothing, Nothing, Nothing, True, True, Nothing, False, Nothing)
    Public WithEvents FileStandard As New cAction(MsgZ("基準データ"), Nothing, Nothing, Nothing, True, True, Nothing, False, Nothing)
    Public WithEvents Graph As cXRDGraph2
    ''' <summary>
    ''' Holds the compared entries, with Base never among them after BaseBuild succeeds, and is kept
    ''' in the same order as the grid rows.
    ''' </summary>
    Public WithEvents List As New List(Of cXRDList)
    Public WithEvents Base As cXRDList
    Public WithEvents View As cDataGridView
    Public WithEvents Master As cDialog
    Public Path1, Path2 As String
    Private Sub frmXRDGroup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim PathFrame1 As cTabFrame = PathFrame.Make(PathPanel)
        With PathFrame1.Panel
            .Item(StandardPath)
            .Item(RefarancePath)
        End With
        Dim FolderFrame1 As cTabFrame = FolderFrame.Make(FolderPanel)
        With FolderFrame1.Panel
            .Item(DataFolderPath)
            .Item(SaveFolderPath)
        End With
        Master = New cMaster(Me, Nothing)
        Using Bar As cBar = Master.MenuBar(True)
            With Bar
                With .Menu(FileMenu)
                    .Item(FileStandard, True, True)
                End With
            End With
        End Using
        Graph = New cXRDGraph2(ProfilePanel)
        Graph.ShiftPanel(GetSpecialValue("ShiftPanel", "1"))
        Graph.SetCSVButton()
        Build0()
        View = New cDataGridView(dgvSample)
    End Sub
    ''' <summary>
    ''' Clears the reference and rescans the data folder, so anything grouped or copied since the
    ''' last scan is picked up. When the folder does not exist, the list is left empty and the
    ''' navigation buttons keep their previous state.
    ''' </summary>
    Public Sub Build0()
        Base = Nothing
        StandardPath.Name = ""
        GroupButton.Enabled = False
        List.Clear()
        If IO.Directory.Exists(DataFolderPath.Path) = False Then Return
        Dim Path() As String = IO.Directory.GetFiles(DataFolderPath.Path, "*" & cXRD.Extension)
        For i As Integer = 0 To Path.Length - 1
            List.Add(New cXRDList("0", Path(i), cXRD.Load2(Path(i))))
        Next
        Build()
        ' With Base cleared, selecting row 0 shows the first file on its own in the graph.
        If Path.Length <> 0 Then
            SelectIndex = 0
        Else
            RefarancePath.Name = ""
        End If
        LevelButton.Enabled = List.Count <> 0
        NextButton.Enabled = List.Count <> 0
        PrevButton.Enabled = List.Count <> 0
    End Sub
    ''' <summary>
    ''' Each entry's Value becomes its correlation with Base, and its RatioY is set from
    ''' CalcXRDRatioYA. Without a Base, Build only refreshes the grid and clears the graph.
    ''' </summary>
    Public Sub Build()
        Using Status As New cWait(Msg.Processing, False)
            Dim View1 As New cList
            With View1
                If isObject(Base) And List.Count <> 0 Then
                    Path1 = List(0).Path
                    Graph.SetData(Base.Data, Nothing)
                    For Each XRD1 In List
                        Status.Status(XRD1.Path, -1)
                        ' Base's RatioY is reset to 1 on every pass so its Y values are taken
                        ' unscaled each time.
                        Base.Data.SetRatioY(1)
                        Dim List0 As List(Of Double) = Base.Data.MakeDataY()
                        XRD1.Data.SetRatioY(1)
                        Dim List1 As List(Of Double) = XRD1.Data.MakeDataY()
                        XRD1.Value = MakeCorrelationCoefficient(List0, List1, True)
                        XRD1.Data.RatioY = CalcXRDRatioYA(List0, List1)
                    Next
                    ' Selection sort in descending Value order. For example, values 0.2, 0.9, 0.5
                    ' become 0.9, 0.2, 0.5 after i=0 and 0.9, 0.5, 0.2 after i=1.
                    For i As Integer = 0 To List.Count - 1
                        Dim Index As Integer = i
                        Dim y As Double = CDbl(List(i).Value)
                        For j As Integer = i + 1 To List.Count - 1
                            If y < Val(List(j).Value) Then
                                Index = j
                                y = CDbl(List(j).Value)
                            End If
                        Next
                        Dim Data As cXRDList = List(Index)
                        List.RemoveAt(Index)
                        List.Insert(i, Data)
                    Next
                Else
                    Graph.SetData(Nothing, Nothing)
                End If
                .AddX("Value", Msg.CorrelationCoefficient, Nothing, Nothing, True)
                .AddX("Name", Msg.FileName, Nothing, Nothing, True)
                For i As Integer = 0 To List.Count - 1
                    ' Row headers are 1-based, so header n refers to List(n-1).
                    .AddY("", CStr(i + 1), True)
                    .Add(List(i).Value, 1, Nothing, Nothing, Nothing, Nothing, -1)
                    .Add(IO.Path.GetFileNameWithoutExtension(List(i).Path), -1, Nothing, Nothing, Nothing, Nothing, -1)
                Next
                SetDataGridView(View1, dgvSample, Nothing)
                dgvSample.SelectionMode = DataGridViewSelectionMode.FullRowSelect
                dgvSample.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
                dgvSample.RowHeadersWidth = 55
                BaseButton.Enabled = List.Count > 1
            End With
        End Using
    End Sub
    Private Sub PathSelect_Update() Handles DataFolderPath.Update
        Build0()
    End Sub
    Private Sub cmdBase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BaseButton.Click
        BaseBuild(IO.Path.GetFileNameWithoutExtension(List(SelectIndex).Path))
    End Sub
    ''' <summary>
    ''' Get returns the first selected row, or 0 when no row is selected, because an Integer
    ''' property that falls through returns its default.
    ''' </summary>
    Public Property SelectIndex() As Integer
        Get
            For i As Integer = 0 To dgvSample.RowCount - 1
                If dgvSample.Rows(i).Selected Then Return i
            Next
        End Get
        Set(ByVal value As Integer)
            ' Set expects 0 <= value < List.Count whenever List is not empty.
            For i As Integer = 0 To dgvSample.RowCount - 1
                dgvSample.Rows(i).Selected = i = value
            Next
            If isObject(dgvSample.CurrentRow) Then
                ' Moving CurrentCell raises CurrentCellChanged, which sets this property again.
                ' The index check stops that from looping, because the second call finds the rows
                ' already matching.
                If dgvSample.CurrentRow.Index <> value Then dgvSample.CurrentCell = dgvSample.Rows(value).Cells(0)
            End If
            If List.Count > 0 Then
                Path2 = List(value).Path
                Dim Data As cXRD = List(value).Data
                RefarancePath.Name = IO.Path.GetFileNameWithoutExtension(Path2)
                ' The clone is taken before SetData and applied after it, so replacing the data
                ' does not reset the graph's current settings.
                Dim G As cGraph = Graph.Graph1.Graph.Clone 'サイズ保持
                If isObject(Base) Then
                    Graph.SetData(Base.Data, Data)
                Else
                    Graph.SetData(Data, Nothing)
                End If
                Graph.Graph1.SetGraph(G)
            End If
        End Set
    End Property
    Private Sub dgvSample_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvSample.CurrentCellChanged
        If isObject(dgvSample.CurrentRow) Then SelectIndex = dgvSample.CurrentRow.Index
    End Sub

    Private Sub cmdPrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrevButton.Click
        ' The index is clamped at both ends, so Prev on row 0 and Next on the last row leave the
        ' selection where it is.
        SelectIndex = Math.Max(0, SelectIndex - 1)
    End Sub

    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NextButton.Click
        SelectIndex = Math.Min(List.Count - 1, SelectIndex + 1)
    End Sub

    ''' <summary>
    ''' Because List is sorted by descending correlation, this selects the selected row and every
    ''' row above it, which is every entry scoring at least as high.
    ''' </summary>
    Private Sub cmdLevel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LevelButton.Click
        Dim i As Integer = SelectIndex
        For j As Integer = 0 To List.Count - 1
            dgvSample.Rows(j).Selected = j <= i
        Next
    End Sub

    ''' <summary>
    ''' Requires Base, which holds because only BaseBuild enables this button and Build0 disables
    ''' it. The layout written is SaveFolder\Name\&lt;base file&gt;, a .csv listing the selected
    ''' rows next to it, and SaveFolder\Name\&lt;base stem&gt;\&lt;each selected file&gt;.
    ''' </summary>
    Private Sub cmdGroup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupButton.Click
        Dim Count As Integer
        Dim CSVBuilder As New System.Text.StringBuilder
        With dgvSample
            For i As Integer = 0 To .Rows.Count - 1
                If .Rows(i).Selected Then
                    Count += 1
                    CSVBuilder.Append(CSV(CStr(i + 1), List(i).Value, List(i).Name) & vbCrLf)
                End If
            Next
        End With
        ' An empty result from the prompt, after ActiveFileName, cancels the whole operation.
        Dim Name As String = Basic.InputBox2(StandardPath.Name & "をベースに" & Count & "件のデータをグループ化します。", StandardPath.Name, Nothing)
        Name = ActiveFileName(Name)
        If Name <> "" Then
            Dim PathI As String = Base.Path
            Dim PathO As String = SaveFolderPath.Path & "\" & Name
            ' The check happens before anything is created or moved, so a name clash leaves every
            ' file in place.
            If IO.Directory.Exists(PathO) Then
                MsgBox(Msg.ErrorExistFolder & "(" & Name & ")", MsgBoxStyle.OkOnly, "Message")
                Return
            End If
            CreateDirectory(PathO, True)
            IO.File.Move(PathI, IO.Path.Combine(PathO, IO.Path.GetFileName(PathI)))
            SaveText(IO.Path.Combine(PathO, IO.Path.ChangeExtension(IO.Path.GetFileName(PathI), ".csv")), CSVBuilder.ToString)
            PathO = PathO & "\" & IO.Path.GetFileNameWithoutExtension(PathI)
            CreateDirectory(PathO, True)
            With dgvSample
                For i As Integer = 0 To .Rows.Count - 1
                    If .Rows(i).Selected = True Then
                        IO.File.Move(List(i).Path, IO.Path.Combine(PathO, IO.Path.GetFileName(List(i).Path)))
                    End If
                Next
            End With
            ' The moved files are no longer in the data folder, so the rescan drops them and
            ' clears Base.
            Build0()
        End If
    End Sub
    Private Sub mnuFileBase_Click() Handles FileStandard.Action
        Dim PathI As String = OpenDialog(mTool.DataPath("*." & cXRD.Extension), "XRDGraph.FileBase", "", Nothing)
        If PathI <> "" Then
            Dim PathO As String = DataFolderPath.Path & "\" & IO.Path.GetFileName(PathI)
            CreateDirectory(IO.Path.GetDirectoryName(PathO), False)
            ' When the chosen file is already in the data folder, the copy is skipped so the file
            ' is not copied onto itself.
            If PathI <> PathO Then
                FileCopy(PathI, PathO)
            End If
            ' The rescan puts the new copy into List before BaseBuild searches List for it by
            ' name.
            Build0()
            BaseBuild(IO.Path.GetFileNameWithoutExtension(PathI))
        End If
    End Sub
    ''' <summary>
    ''' The previous Base is put back into List first, so switching the reference keeps every file
    ''' comparable. Matching is by file-name stem, and the first match becomes Base. After Build's
    ''' sort, row 0 holds the closest match, which is then selected.
    ''' </summary>
    Public Sub BaseBuild(ByVal Name As String)
        GroupButton.Enabled = True
        If isObject(Base) Then
            List.Add(Base)
        End If
        For i As Integer = 0 To List.Count - 1
            If IO.Path.GetFileNameWithoutExtension(List(i).Path) = Name Then
                Base = List(i)
                List.RemoveAt(i)
                StandardPath.Name = IO.Path.GetFileNameWithoutExtension(Base.Path)
                Build()
                SelectIndex = 0
                BaseButton.Enabled = List.Count > 1
                Return
            End If
        Next
    End Sub
    ''' <summary>
    ''' Unlike SelectIndex, this reads the grid's current row rather than its selection, and returns
    ''' 0 when there is no current row.
    ''' </summary>
    Public Function SelectIndex2() As Integer
        If isObject(dgvSample.CurrentRow) Then
            Return (dgvSample.CurrentRow.Index)
        Else
        End If
    End Function


    Private Sub lblDataFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub
End Class
