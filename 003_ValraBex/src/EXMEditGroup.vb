' A form that builds a calibration curve for each element of a measurement group and shows it as a
' grid and a graph. Reload loads the group recipe and its curve data. Ready then rebuilds the
' element list, the grid and each element's page, fits a linear or quadratic equation and fills
' the computed column. Search finds the next sample and repetition with no stored value, and
' SetMessage selects that cell and enables Start. A measurement is saved under the path from
' MakePath, and its results enter CurveData through SetValue. Save copies the fitted coefficients
' back into the group recipe.
Option Strict Off

Imports System.IO

Public Class EXMEditGroup
    ''' <summary>
    ''' PosX is a 0-based repetition index and PosY is a sample row. PosX = -1 means nothing is
    ''' pending. Search and grid clicks set them, and SetMessage, MakePath and cmdStart_Click read
    ''' them.
    ''' </summary>
    Public Base As cMachine, PosX As Integer, PosY As Integer
    Public WithEvents Graph As New cGraph
    Public WithEvents Profile As cProfile
    ''' <summary>
    ''' Path is the recipe file that Reload was given. GroupPath is the data folder holding one
    ''' numbered subfolder per repetition.
    ''' </summary>
    Public GroupPath As String, Path As String, Recipe As cSpectrum
    ''' <summary>
    ''' Ready rebuilds Sample from CurveData.Sample. Grid row I, Sample(I) and CurveData.Certify(I)
    ''' are all treated as the same sample, so their orders must agree.
    ''' </summary>
    Public Group As cResult, GroupName As String, Sample As New List(Of String)
    Public WithEvents View As cDataGridView3
    ''' <summary>
    ''' UpdateFlag stays True while Ready rewrites the grid and element list, so the selection and
    ''' cell-change handlers ignore the events the rebuild raises.
    ''' </summary>
    Public Page As cCurvePage, UpdateFlag As Boolean, CurveData As New cCurveData
    Public WithEvents Master As cDialog
    ''' <summary>
    ''' Grid columns are 0 Active, 1 Certify and 2 computed value, with repetitions after them.
    ''' Repetition n (0-based) sits in column n + 3.
    ''' </summary>
    Public ValueIndex As Integer = 3
    Public WithEvents SetupMenu As New cAction(MsgY("設定"))
    Public WithEvents SetupGroup As New cAction(MsgY("グループ設定"))
    Public WithEvents SetupStandard As New cAction(MsgY("標準試料設定"))
    Public WithEvents SetupCertify As New cAction(MsgY("認証値設定"))
    Public WithEvents CalcMenu As New cAction(MsgY("計算"))
    Public WithEvents CalcStart As New cAction(MsgY("再計算"))
    Public WithEvents ToolMenu As New cAction(MsgY("ツール"))
    Public WithEvents ToolDataClear As New cAction(MsgY("データクリア"))
    ''' <summary>
    ''' Builds the menu bar, binds the grid and loads the group named by GroupName. GroupName must
    ''' therefore be set before the form loads.
    ''' </summary>
    Private Sub frmCurve_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Master = New cMaster(Me)
        Using Bar As cBar = Master.MenuBar(True)
            With Bar
                With .Menu(SetupMenu)
                    .Item(SetupGroup, True)
                    .Item(SetupStandard, True)
                    .Item(SetupCertify, True)
                End With
                With .Menu(CalcMenu)
                    .Item(CalcStart, True)
                End With
                With .Menu(ToolMenu)
                    .Item(ToolDataClear, True)
                End With
            End With
        End Using
        View = New cDataGridView3(dgvList, "GroupMeasure")
        Profile.AxisStepX = 3
        Reload(Basic.RecipePath(GroupName & cResult.Extension))
    End Sub
    ''' <summary>
    ''' Reload always enables RegisterButton, so after a load the user is asked whether to save
    ''' before closing.
    ''' </summary>
    Private Sub frmCurve_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If RegisterButton.Enabled Then
            If Basic.MsgBox(Resource.msg.AskSave, vbYesNo) = vbYes Then
                cmdRegister_Click(Nothing, Nothing)
            End If
        End If
    End Sub
    ''' <summary>
    ''' The group name is the file name without its extension. Example: a path ending in "ABC.grp"
    ''' gives group "ABC" and data folder Group\ABC. Ready runs before Search, so Search sees the
    ''' rebuilt sample list.
    ''' </summary>
    Public Sub Reload(ByVal Path As String)
        Text = System.IO.Path.GetFileNameWithoutExtension(Path) & " - " & Text
        SetupGroup.Active = True
        SetupStandard.Active = True
        CalcStart.Active = True
        RegisterButton.Enabled = True
        Me.Path = Path
        GroupName = System.IO.Path.GetFileNameWithoutExtension(Path)
        GroupPath = DataPath("Group\" & System.IO.Path.GetFileNameWithoutExtension(Path))
        Group = cResult.LoadRecipe(GroupName)
        ' If no curve data can be loaded, an empty cCurveData is used, so later code can still
        ' walk its lists.
        CurveData = LoadXML(Basic.RecipePath(GroupName & cCurveData.Extension), GetType(cCurveData))
        If IsNothing(CurveData) Then
            CurveData = New cCurveData
        End If
        Ready()
        Search()
    End Sub
    ''' <summary>
    ''' Ready(False) keeps the element list as it is and only rebuilds the grid and fit for the
    ''' newly selected element.
    ''' </summary>
    Private Sub lstElement_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ElementList.SelectedIndexChanged
        If UpdateFlag = False Then
            Ready(False)
            Search()
        End If
    End Sub
    ''' <summary>
    ''' Replaces every stored value for one sample name and repetition. It adds one value per listed
    ''' element found in the result, using its Weight. Example: Name "S1", Index 0, elements Fe,Cr
    ''' and a result with Fe, Cr, Ni store two values; Ni is dropped.
    ''' </summary>
    Public Sub SetValue(ByVal Sample As cResult, ByVal Name As String, ByVal Index As Integer)
        ' The loop runs backwards, so RemoveAt only shifts entries that have already been checked.
        For I As Integer = CurveData.Value.Count - 1 To 0 Step -1
            If CurveData.Value(I).Name = Name And CurveData.Value(I).Index = Index Then CurveData.Value.RemoveAt(I)
        Next
        For Each Row In ElementList.Items
            Dim Atom As String = Row
            For Each Item In Sample.Result
                If Item.Name = Atom Then
                    Dim Value As New cCurveValue
                    Value = New cCurveValue
                    Value.Name = Name
                    Value.Index = Index
                    Value.Element = Atom
                    Value.Value = Item.Weight
                    CurveData.Value.Add(Value)
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' A click in column 0 toggles O/x and rebuilds Hide from every row marked x. Ready then refits
    ''' without the hidden samples.
    ''' </summary>
    Private Sub dgvList_CellClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvList.CellClick
        If e.ColumnIndex = 0 Then
            View.Text(0, e.RowIndex) = IIf(View.Text(0, e.RowIndex) = "O", "x", "O")
            CurveData.Hide.Clear()
            For I As Integer = 0 To View.CountY - 1
                If View.Text(0, I) = "x" Then
                    CurveData.Hide.Add(View.TitleY(I))
                End If
            Next
            Ready()
        End If
        ' A click in column 2 gives PosX = -1, which SetMessage treats as nothing selected and so
        ' disables Start.
        If 1 < e.ColumnIndex And e.RowIndex <> -1 Then
            PosX = e.ColumnIndex - ValueIndex
            PosY = e.RowIndex
            SetMessage()
        End If
    End Sub
    ''' <summary>
    ''' Scans repetition by repetition and, within each one, sample by sample. It stops at the first
    ''' pair with no stored value for any element. Example: 2 repetitions and samples A, B, with
    ''' A/0, B/0 and A/1 stored, stops at PosX 1, PosY 1. When every pair is filled, PosX ends at
    ''' -1.
    ''' </summary>
    Public Sub Search()
        For PosX = 0 To CurveData.Number - 1
            For PosY = 0 To Sample.Count - 1
                For Each Data As cCurveValue In CurveData.Value
                    If Data.Name = Sample(PosY) And Data.Index = PosX Then
                        ' Jumping to Found moves on to the next sample without calling SetMessage.
                        GoTo Found
                    End If
                Next
                SetMessage()
                Exit Sub
Found:
            Next
        Next
        PosX = -1
        SetMessage()
    End Sub
    ''' <summary>
    ''' Clears the selection first, so at most the pending cell is highlighted. The status shows the
    ''' repetition 1-based: PosX 0 is reported as (1).
    ''' </summary>
    Public Sub SetMessage()
        dgvList.ClearSelection()
        If PosX = -1 Or dgvList.RowCount = 0 Then
            Master.Status = ""
            StartButton.Enabled = False
        Else
            dgvList.Item(PosX + ValueIndex, PosY).Selected = True
            Master.Status = Sample(PosY) & " (" & PosX + 1 & ")を測定してください。"
            StartButton.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' ElementFlag = False keeps the current element list and only redraws data. Every element gets
    ''' its page refitted, but grid cells are written only for the selected element.
    ''' </summary>
    Public Sub Ready(Optional ByVal ElementFlag As Boolean = True)
        Dim Item As String(), Element As String, Title As String(), Line As String, Text As String
        UpdateFlag = True
        ' The previous selection is kept by its text if it is still in the new list; otherwise the
        ' first element is selected.
        If ElementFlag Then
            Dim CurrentElement As String = ElementList.Text
            ElementList.Items.Clear()
            If CurveData.Element <> "" Then
                Title = Split(CurveData.Element, ",")
                For Each Element In Title
                    ElementList.Items.Add(Element)
                    If Element = CurrentElement Then
                        ElementList.SelectedIndex = ElementList.Items.Count - 1
                    End If
                Next
            End If
            If ElementList.SelectedIndex = -1 And ElementList.Items.Count <> 0 Then ElementList.SelectedIndex = 0
        End If
        Profile.RaiseBuild()
        Sample.Clear()
        Title = Split(CurveData.Sample, ",")
        For Each Line In Title
            Sample.Add(Line)
        Next
        With View
            .Clear()
            .AddX("Active", "")
            .AddX("Certify", "認証値", , True)
            .AddX("Value", "計算値")
            For I As Integer = 0 To CurveData.Number - 1
                .AddX("", I + 1)
            Next
            ' Each element's page is looked up by name and created if it is missing. The selected
            ' element's page becomes Me.Page, which the graph and the order/origin handlers use.
            For Index As Integer = 0 To ElementList.Items.Count - 1
                Element = ElementList.Items(Index)
                Dim Page As cCurvePage = Nothing
                For Each PageItem As cCurvePage In CurveData.Page
                    If PageItem.Element = Element Then
                        Page = PageItem
                    End If
                Next
                If IsNothing(Page) Then
                    Page = New cCurvePage
                    Page.Element = Element
                    CurveData.Page.Add(Page)
                End If
                If Index = ElementList.SelectedIndex Then Me.Page = Page
                ' The point lists and certified values are cleared and rebuilt on every call, so
                ' they always reflect the current Hide and Value data.
                Page.DataX.Clear()
                Page.DataY.Clear()
                Page.Certify.Clear()
                Dim ePage As New cEquation
                ' With Origin set, the point (0,0) joins the fit and counts toward the minimum
                ' number of points.
                If Page.Origin Then
                    ePage.Add(0, 0)
                End If
                ' MinX = -1 means no certified value has been seen yet. The first value found sets
                ' both bounds. MinY below works the same way.
                Dim MinX As Double = -1, MaxX As Double
                Dim CertifyList(CurveData.Certify.Count - 1) As String
                ' With no certify entries yet, one row per sample is created as "name;" with no
                ' values. Later elements and later calls then take the Else branch.
                If CurveData.Certify.Count = 0 Then
                    For Each SampleName As String In Sample
                        .AddY("", SampleName)
                        .Text(0, .CountY - 1) = "O"
                        .Value(0, .CountY - 1) = 0
                        CurveData.Certify.Add(SampleName & ";")
                    Next
                Else
                    For Row As Integer = 0 To CurveData.Certify.Count - 1
                        ' An entry has the form "name;values". Only entries with exactly one ";"
                        ' are parsed by ToolXRF.AnalysisCertify into element-to-value pairs.
                        Item = Split(CurveData.Certify(Row), ";")
                        If Index = ElementList.SelectedIndex Then
                            .AddY("", Item(0))
                            Dim Flag As Boolean = True
                            For Each Deme In CurveData.Hide
                                If Deme = Item(0) Then
                                    Flag = False
                                End If
                            Next
                            .Text(0, .CountY - 1) = IIf(Flag, "O", "x")
                            .Value(0, .CountY - 1) = 0
                        End If
                        If Item.Length = 2 Then
                            Dim Message As String = Nothing
                            Dim Result As Dictionary(Of String, String) = ToolXRF.AnalysisCertify(Message, Item(1))
                            For Each Key In Result.Keys
                                Dim Value As Double = Result(Key)
                                If Element = Key Then
                                    Page.Certify.Add(Value)
                                    If Index = ElementList.SelectedIndex Then
                                        .Text(1, .CountY - 1) = Value
                                        .Value(1, .CountY - 1) = 1
                                    End If
                                    ' CertifyList(Row) keeps this element's certified value by row
                                    ' number. It is later paired with Sample(I) using the same
                                    ' index.
                                    CertifyList(Row) = Value
                                    If MinX = -1 Then
                                        MinX = Val(Value)
                                        MaxX = Val(Value)
                                    Else
                                        MinX = Math.Min(MinX, Val(Value))
                                        MaxX = Math.Max(MaxX, Val(Value))
                                    End If
                                End If
                            Next
                        End If
                    Next
                End If
                Dim MinY As Double = -1, MaxY As Double
                ' Each stored value of this element fills its grid cell. It becomes a fit point
                ' whose x is the measured value and whose y is the certified value. DataX and
                ' DataY are stored the other way round, for plotting.
                For Each Data As cCurveValue In CurveData.Value
                    If Data.Element = Element Then
                        For ID As Integer = 0 To CurveData.Number - 1
                            For I = 0 To Sample.Count - 1
                                If Data.Name = Sample(I) And Data.Index = ID Then
                                    If Index = ElementList.SelectedIndex Then
                                        .Text(ID + ValueIndex, I) = Data.Value
                                        .Value(ID + ValueIndex, I) = 1
                                    End If
                                    ' Hidden samples and rows without a certified value still
                                    ' appear in the grid and still widen MinY/MaxY, but they are
                                    ' left out of the fit.
                                    If Not CurveData.Hide.Contains(Sample(I)) And CertifyList(I) <> "" Then
                                        Page.DataX.Add(CertifyList(I))
                                        Page.DataY.Add(Val(Data.Value))
                                        ePage.Add(Val(Data.Value), CertifyList(I))
                                    End If
                                    If MinY = -1 Then
                                        MinY = Val(Data.Value)
                                        MaxY = Val(Data.Value)
                                    Else
                                        MinY = Math.Min(MinY, Val(Data.Value))
                                        MaxY = Math.Max(MaxY, Val(Data.Value))
                                    End If
                                End If
                            Next
                        Next
                    End If
                Next
                Dim Fit As Double, A As Double, B As Double, C As Double
                Page.GraphX1 = MinX
                Page.GraphX2 = MaxX
                Page.GraphY1 = MinY
                Page.GraphY2 = MaxY
                ' Resetting the coefficients to Nothing means a page with too few points ends with
                ' an empty CurveC. The graph and Save then skip that page.
                Page.CurveA = Nothing
                Page.CurveB = Nothing
                Page.CurveC = Nothing
                ' Order 1 needs 2 points and fits a line. Any other order, including an empty one,
                ' needs 3 points and fits a quadratic. Example: linear with Origin and one sample
                ' gives 2 points, which is enough.
                Select Case Val(Page.Order)
                    Case 1
                        If ePage.Count < 2 Then
                            Page.CurveA = ""
                            GoTo Skip
                        End If
                        ePage.Answer(Fit, A, B, C, 1)
                    Case Else
                        If ePage.Count < 3 Then
                            Page.CurveA = ""
                            GoTo Skip
                        End If
                        ePage.Answer(Fit, A, B, C, 2)
                End Select
                ' For a linear fit A is 0, so CurveA stays empty and Save writes the shorter
                ' three-field entry.
                If A <> 0 Then
                    Page.CurveA = Format(A, "0.000000E+00")
                End If
                Page.CurveB = Format(B, "0.000000E+00")
                Page.CurveC = Format(C, "0.000000E+00")
                ' Only the first repetition column feeds the computed value A·v² + B·v + C,
                ' clipped at 0. Example: A empty, B 2, C 0.1 and v 1.5 give 3.1. It is formatted
                ' by a style made from the certified values.
                If Index = ElementList.SelectedIndex Then
                    For I As Integer = 0 To Sample.Count - 1
                        Text = ""
                        If .Text(ValueIndex, I) <> "" Then
                            Dim Value As Double
                            Value = Val(.Text(ValueIndex, I))
                            Value = Value * Value * Val(Page.CurveA) + Value * Val(Page.CurveB) + Val(Page.CurveC)
                            Value = Math.Max(0, Value)
                            Dim Style As String = MakeStyle(Page.Certify)
                            Text = Format(Value, Style)
                        End If
                        .Text(2, I) = Text
                        .Value(2, I) = 1
                    Next
                End If
Skip:
            Next
        End With
        ' Search runs after the rebuild so the pending cell is selected in the new grid.
        ' UpdateFlag is cleared last.
        Search()
        UpdateFlag = False
    End Sub
    ''' <summary>
    ''' Syncs the check boxes to the page, then sets the axes from the page bounds. The upper bound
    ''' is multiplied by 1.1 and the lower divided by 1.1, floored at 0. Example: X 2..10 becomes
    ''' about 1.82..11.
    ''' </summary>
    Private Sub Graph_Draw(ByVal Canvas As cCanvas, ByVal Graph As cGraph) Handles Profile.Draw
        If Basic.isObject(Page) Then
            Order1Check.Checked = Page.Order = 1
            Order2Check.Checked = Page.Order = 2
            OriginCheck.Checked = Page.Origin

            Me.Profile.GraphX1 = Math.Max(0, Me.Page.GraphX1 / 1.1)
            Me.Profile.GraphX2 = Me.Page.GraphX2 * 1.1
            Me.Profile.GraphY1 = Math.Max(0, Me.Page.GraphY1 / 1.1)
            Me.Profile.GraphY2 = Me.Page.GraphY2 * 1.1
            If Me.Profile.DrawFrame(Canvas, ScaleStyle.Scale, ScaleStyle.Scale) Then
                If Page.CurveC <> "" Then
                    Dim d As Double
                    Dim y1 As Double = Me.Profile.GraphY1
                    Dim y2 As Double = Me.Profile.GraphY2
                    ' The curve is drawn as x = f(Y) over 100 steps of the measured axis. The
                    ' 1e-12 floor keeps the step above zero when y1 equals y2.
                    Dim Range As Double = Math.Max(0.000000000001, (y2 - y1) / 100)
                    For Y As Double = y1 To y2 Step Range
                        d = Val(Page.CurveA) * Y * Y + Val(Page.CurveB) * Y + Val(Page.CurveC)
                        Me.Profile.Graph.Mark(Canvas, d, Y, GraphMark.Dot, basColor.ColorBlue, False, 1)
                    Next
                End If
                ' Red crosses are placed at (certified, measured), matching the axes that the blue
                ' curve uses.
                For I As Integer = 0 To Page.DataX.Count - 1
                    Me.Profile.Graph.Mark(Canvas, Page.DataX(I), Page.DataY(I), GraphMark.Cross, basColor.ColorRed, False, 1)
                Next
            End If
        End If
    End Sub
    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Basic.MsgBox(Resource.msg.AskNew, vbYesNo) = vbYes Then
            ' After confirmation, moves the files directly inside Path, not its subfolders, into a
            ' new Backup_yyyyMMdd_HHmmss folder under Path.
            Dim BackupPath As String = System.IO.Path.Combine(Path, "Backup_" & Format(Now, "yyyyMMdd_HHmmss"))
            Directory.CreateDirectory(BackupPath)
            For Each File As String In Directory.GetFiles(Path)
                System.IO.File.Move(File, System.IO.Path.Combine(BackupPath, System.IO.Path.GetFileName(File)))
            Next
        End If
    End Sub
    Public Function ConvText(ByVal Value As String) As String
        Return Value
    End Function
    ''' <summary>
    ''' Returns the cell text unchanged. The certify edit handler passes edited values through it.
    ''' </summary>
    Public Function ConvValue(ByVal Value As String) As String
        Return Value
    End Function
    ''' <summary>
    ''' Re-executes every stored spectrum in each folder GroupPath\n (n = 1..Number) with the
    ''' current recipe. Results are stored under the file name as sample and n-1 as repetition. One
    ''' cDataSPC object is reused for every file.
    ''' </summary>
    Private Sub mnuToolRecalc_Click() Handles CalcStart.Action
        If Basic.MsgBox(Resource.msg.AskProcessStart, vbYesNo) = vbYes Then
            Using Wait As New cWait("Analysis")
                Dim DataJALRATO As New cDataSPC
                For Index = 0 To CurveData.Number - 1
                    For Each Path As String In Directory.GetFiles(GroupPath, Index + 1 & "\*" & cDataSPC.Extension)
                        Wait.Status(IO.Path.GetFileNameWithoutExtension(Path))
                        DataJALRATO.Load(Path)
                        DataJALRATO.Result = Group
                        DataJALRATO.Execute()
                        SetValue(DataJALRATO.Result, IO.Path.GetFileNameWithoutExtension(Path), Index)
                    Next
                Next
                Ready()
            End Using
        End If
    End Sub
    Private Sub mnuGrupeSetup_Click() Handles SetupGroup.Action
    End Sub
    ''' <summary>
    ''' Saves before measuring and disables the menus and Start until it ends. SetValue runs before
    ''' Ready because Ready's Search moves PosX/PosY away from the cell just measured.
    ''' </summary>
    Private Sub cmdStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StartButton.Click
        If Not Base.CheckCover Then
            Exit Sub
        End If
        View.Control.EndEdit()
        Save()
        SetupMenu.Active = False
        CalcMenu.Active = False
        ToolMenu.Active = False
        StartButton.Enabled = False
        Base.RaiseLockMeasure(True)
        Master.Status = ""
        If Base.Measure2(GroupName, 1) Then
            Dim FileName As String = MakePath()
            Base.DataSPC.Save(FileName)
            SetValue(Base.DataSPC.Result, System.IO.Path.GetFileNameWithoutExtension(FileName), PosX)
        End If
        Ready()
        Search()
        Base.RaiseLockMeasure(False)
        SetMessage()
        SetupMenu.Active = True
        CalcMenu.Active = True
        ToolMenu.Active = True
    End Sub
    ''' <summary>
    ''' Gives GroupPath\&lt;repetition+1&gt;\&lt;sample&gt;&lt;extension&gt;, the same layout the
    ''' recalculation reads. Example: PosX 0 and sample STD1 give GroupPath\1\STD1 plus the
    ''' extension. It returns "" when nothing is pending.
    ''' </summary>
    Public Function MakePath() As String
        If PosX = -1 Then Return ""
        Return System.IO.Path.Combine(GroupPath, PosX + 1 & "\" & Sample(PosY) & cDataSPC.Extension)
    End Function
    ''' <summary>
    ''' Changing the order only affects the selected page. Ready refits it at once.
    ''' </summary>
    Private Sub rdbOrder1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Order1Check.Click
        If Basic.isObject(Page) Then
            Page.Order = 1
            Ready()
        End If
    End Sub
    Private Sub rdbOrder2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Order2Check.Click
        If Basic.isObject(Page) Then
            Page.Order = 2
            Ready()
        End If
    End Sub
    Private Sub chkOrigin_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OriginCheck.CheckedChanged
        If Basic.isObject(Page) Then
            Page.Origin = OriginCheck.Checked
            Ready()
        End If
    End Sub
    Private Sub cmdRegister_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RegisterButton.Click
        Save()
    End Sub
    ''' <summary>
    ''' An element that already has a curve in Group.Curve gets its coefficients copied there. Any
    ''' other fitted element goes into the Correct list as a ";"-separated entry of element, [A,] B
    ''' and C. Group.Correct is replaced entirely.
    ''' </summary>
    Public Sub Save()
        Dim Correct As String = ""
        For Each Page As cCurvePage In CurveData.Page
            For Each Item As cResultCurve In Group.Curve
                If Item.Element = Page.Element Then
                    Item.CurveA = Page.CurveA
                    Item.CurveB = Page.CurveB
                    Item.CurveC = Page.CurveC
                    GoTo Exist
                End If
            Next
            ' A page without a fit has an empty CurveC and adds nothing to Correct.
            If Page.CurveC <> "" Then
                If Val(Page.CurveA) = 0 Then
                    Correct = Correct & IIf(Correct <> "", ";", "") & CSV({Page.Element, Page.CurveB, Page.CurveC})
                Else
                    Correct = Correct & IIf(Correct <> "", ";", "") & CSV({Page.Element, Page.CurveA, Page.CurveB, Page.CurveC})
                End If
            End If
Exist:
        Next
        Group.Correct = Correct
        SaveGroup()
    End Sub
    ''' <summary>
    ''' Writes the recipe and then the curve data beside it. Together they are the pair Reload reads
    ''' back.
    ''' </summary>
    Public Sub SaveGroup()
        Group.SaveRecipe(GroupName)
        SaveXML(Basic.RecipePath(GroupName & cCurveData.Extension), CurveData)
    End Sub
    ''' <summary>
    ''' Only edits in column 1, the certified value, outside a rebuild are handled. The row's values
    ''' are rebuilt, with the selected element's entry replaced, or appended if it is absent, before
    ''' refitting.
    ''' </summary>
    Private Sub dgvList_CellValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvList.CellValueChanged
        If Not UpdateFlag And e.ColumnIndex = 1 Then
            Dim Line As Integer = e.RowIndex
            Dim Element As String = ElementList.Items(ElementList.SelectedIndex)
            Dim Items As String() = Split(CurveData.Certify(Line), ";")
            Dim NewValue As String = ""
            Dim Name As String = Items(0)
            If Items.Length = 2 Then
                Items = Split(Items(1), ",")
            Else
                ReDim Items(-1)
            End If
            Dim Flag As Boolean = True
            Dim Value As String = ConvValue(View.Text(1, Line))
            ' Fields after the first are each split into an atom and a value. Fields for other
            ' atoms are copied unchanged.
            For I As Integer = 1 To Items.Length - 1
                Dim Atom As String = "", Content As String = ""
                Common2.SeparateAtomValue(Atom, Content, Items(I))
                If Atom = Element Then
                    NewValue = Basic.CSV({NewValue, Element & Value})
                    Flag = False
                Else
                    NewValue = Basic.CSV({NewValue, Items(I)})
                End If
            Next
            If Flag Then
                NewValue = Basic.CSV({NewValue, Element & Value})
            End If
            CurveData.Certify(Line) = Name & ";" & NewValue
            Ready()
        End If
    End Sub
    Private Sub mnuCurveSetup_Click() Handles SetupStandard.Action
        Dim Form As cSetup = CurveData.NewSetupSample
        ' Ready runs only when the dialog returns True, so a cancelled dialog leaves the grid
        ' untouched.
        If Form.ShowDialog(Me) Then
            Ready()
        End If
    End Sub
    ''' <summary>
    ''' For folders 1 to 99 under the group, runs each spectrum with Correct cleared. Measured
    ''' values in ppm become percent by dividing by 10000 and are paired with certified values for a
    ''' linear fit per atom. File position selects the certify row.
    ''' </summary>
    Private Sub AutoResultCorrectButton_Action(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim Sample As New cSpectrum
        Dim Data(mAtom.AtomMax - 1) As cEquation
        If Path <> "" Then
            Dim Wait As New cWait("Auto Result Correct")
            Try
                For Item As Integer = 1 To 99
                    Dim TargetPath As String = DataPath("Group\" & GroupName & "\" & Item)
                    If Directory.Exists(TargetPath) Then
                        Dim Files As String() = Directory.GetFiles(TargetPath, "*" & cDataSPC.Extension)
                        For FileIndex As Integer = 0 To Files.Length - 1
                            Path = Files(FileIndex)
                            Wait.Status(IO.Path.GetFileName(Path))
                            Dim DataJALRATO As New cDataSPC
                            DataJALRATO.Load(Path)
                            DataJALRATO.Result = Group
                            DataJALRATO.Result.Correct = ""
                            DataJALRATO.Execute()
                            For Each Item2 In DataJALRATO.Result.Result
                                Dim Index As Integer = mAtom.AtomData(Item2.Name).Index
                                If IsNothing(Data(Index)) Then Data(Index) = New cEquation
                                Dim Items As String() = Split(CurveData.Certify(FileIndex), ",")
                                For I As Integer = 1 To Items.Length - 1
                                    Dim Atom As String = "", Certify As String = ""
                                    Common2.SeparateAtomValue(Atom, Certify, Items(I))
                                    If Atom = Item2.Name Then
                                        Dim Content As Double = Val(Item2.Value)
                                        If Item2.Unit = "ppm" Then Content /= 10000
                                        Data(Index).Add(Content, CDbl(Certify))
                                    End If
                                Next
                            Next
                        Next
                    End If
                Next
            Finally
                If Not Wait Is Nothing Then Wait.Dispose()
            End Try
            Dim CorrectText As String = ""
            For Index As Integer = 0 To mAtom.AtomMax - 1
                If Basic.isObject(Data(Index)) Then
                    Dim A As Double, B As Double
                    Data(Index).Answer1(A, B)
                    ' An identity fit (A 1, B 0) and a NaN slope add no entry, so those atoms get
                    ' no correction.
                    If A = 1 And B = 0 Then Continue For
                    If Not Double.IsNaN(A) Then
                        CorrectText = CorrectText & IIf(CorrectText <> "", ";", "") & Basic.CSV({mAtom.AtomBase(Index).Name, Format(A, "0.000000E+00"), Format(B, "0.000000E+00")})
                    End If
                End If
            Next
            Group.Correct = CorrectText
        End If
    End Sub
    ''' <summary>
    ''' MakeSampleElement runs before Ready so the sample and element lists follow the new certified
    ''' values.
    ''' </summary>
    Private Sub mnuSetupCertify_Click() Handles SetupCertify.Action
        Dim Form As cSetup = CurveData.NewSetupCertify
        If Form.ShowDialog(Me) Then
            CurveData.MakeSampleElement()
            Ready()
        End If
    End Sub
    ''' <summary>
    ''' Clears every stored value and recreates the group data folder. Ready then shows an empty
    ''' grid and Search restarts at the first sample.
    ''' </summary>
    Private Sub mnuToolDataClear_Click() Handles ToolDataClear.Action
        If Basic.MsgBox(Resource.msg.AskProcessStart, vbYesNo) = vbYes Then
            CurveData.Value.Clear()
            Basic.CreateDirectory(GroupPath, True)
            Ready()
        End If
    End Sub
    ''' <summary>
    ''' Loads the spectrum stored for the pending cell. With nothing pending, MakePath gives "" as
    ''' the path.
    ''' </summary>
    Private Sub cmdDataLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DataLoadButton.Click
        Base.LoadData(MakePath())
        CalcButton.Enabled = True
    End Sub
    ''' <summary>
    ''' Runs the loaded spectrum through the current group recipe. Unsaved curve changes are
    ''' included, because Group is the object that Save updates.
    ''' </summary>
    Private Sub cmdCalc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CalcButton.Click
        Using New cWait(Resource.msg.Processing)
            Base.DataSPC.Result = Group
            Base.DataSPC.Execute()
            Base.Build()
        End Using
    End Sub

    Private Sub pnlGraph_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs)
    End Sub
End Class
