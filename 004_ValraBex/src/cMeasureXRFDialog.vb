' Runs the XRF measurement screen: it builds actions for nine analysis modes, a manual mode and
' machine commands, along with two report grids, buttons and a result label. Clicking a mode
' action sends its number through AnalysisMode. That setter loads the mode's icon and title onto
' the start button, checks the matching action and shows the manual group only in manual mode.
' SetLorbevio refreshes the result label, report grids and sample from Data after loading,
' unlocking and report clicks. Work state loaded by WorkLoad in the constructor is written back by
' WorkSave when the dialog closes.
Imports System.Drawing.Drawing2D

Public Class cMeasureXRFDialog
    Inherits cDialog

    ''' <summary>
    ''' The analysis actions are built with the numbers 1 to 9 and the manual action with 10; the
    ''' AnalysisMode setter branches on these same numbers.
    ''' </summary>
    Public WithEvents ModeTitle As cAction
    Public WithEvents ModeAnalysis1 As cAction
    Public WithEvents ModeAnalysis2 As cAction
    Public WithEvents ModeAnalysis3 As cAction
    Public WithEvents ModeAnalysis4 As cAction
    Public WithEvents ModeAnalysis5 As cAction
    Public WithEvents ModeAnalysis6 As cAction
    Public WithEvents ModeAnalysis7 As cAction
    Public WithEvents ModeAnalysis8 As cAction
    Public WithEvents ModeAnalysis9 As cAction
    Public WithEvents ModeManual As cAction

    Public WithEvents MachineMenu As cAction
    Public WithEvents MachineControl As cAction
    Public WithEvents MachineAging As cAction


    ''' <summary>
    ''' Backing field for AnalysisMode; any integer is stored without a range check.
    ''' </summary>
    Private AnalysisMode_ As Integer

    Public MainXRF As cMainXRF

    Public WithEvents Data As cDataSPC
    Public Report1Panel As Panel
    Public Report2Panel As Panel
    Public WithEvents SaveButton As Button
    Public WithEvents PrintButton As Button
    Public WithEvents StartButton2 As Button
    Public WithEvents StopButton2 As Button
    Public WithEvents ResultMessage As Label

    ''' <summary>
    ''' Declared without a type, so calls on it such as Controls.Add are resolved at run time.
    ''' </summary>
    Public MainPanel
    Public Event ModeChangeEvent(ByVal mode As Integer, ByVal Image As Bitmap, ByVal Title As String)
    Public SequenceNumber As cStore
    Public Monitor As cList
    Public InfoFrame As cFrame
    Public BigFont As Font
    Public Panel1Font As Font
    Public Panel2Font As Font
    Public ReportX As Integer
    Public ReportY As Integer

    Public Sub New()
        MyBase.New(Nothing, "MeasureXRFDialog", "XRF", 0)

        ModeTitle = New cAction(MsgY("モード", Nothing), Nothing, Nothing, True, True, Nothing)
        ModeAnalysis1 = New cAction(MsgY("分析モード1", Nothing), Nothing, True, True, True, 1)
        ModeAnalysis2 = New cAction(MsgY("分析モード2", Nothing), Nothing, True, True, True, 2)
        ModeAnalysis3 = New cAction(MsgY("分析モード3", Nothing), Nothing, True, True, True, 3)
        ModeAnalysis4 = New cAction(MsgY("分析モード4", Nothing), Nothing, True, True, True, 4)
        ModeAnalysis5 = New cAction(MsgY("分析モード5", Nothing), Nothing, True, True, True, 5)
        ModeAnalysis6 = New cAction(MsgY("分析モード6", Nothing), Nothing, True, True, True, 6)
        ModeAnalysis7 = New cAction(MsgY("分析モード7", Nothing), Nothing, True, True, True, 7)
        ModeAnalysis8 = New cAction(MsgY("分析モード8", Nothing), Nothing, True, True, True, 8)
        ModeAnalysis9 = New cAction(MsgY("分析モード9", Nothing), Nothing, True, True, True, 9)
        ModeManual = New cAction(MsgY("手動モード", Nothing), Nothing, True, True, True, 10)

        MachineMenu = New cAction(New cAccess(MsgY("装置", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False), Nothing, True, True, Nothing)
        MachineControl = New cAction(New cAccess(MsgY("管理測定", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False), Nothing, True, True, Nothing)
        MachineAging = New cAction(New cAccess(MsgY("エージング", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False), Nothing, True, True, Nothing)

        ' The instance created here is used to call WorkLoad, and its result replaces it below;
        ' WorkSave on close writes that loaded instance back.
        MainXRF = New cMainXRF

        Report1Panel = NewPanel(0, 100)
        Report2Panel = NewPanel(200, 100)

        SaveButton = NewButton(MsgX("保存", "Save"), 70)
        PrintButton = NewButton(MsgX("印刷", "Print"), 70)
        StartButton2 = NewButton(MsgX("開始", "Start"), 70)
        StopButton2 = NewButton(MsgX("停止", "Stop"), 70)
        ResultMessage = NewLabel(40, System.Drawing.ContentAlignment.MiddleRight)
        ' A persisted store named "SequenceNumber" with a default of "1"; the load handler copies
        ' its Number into Sample.Number.
        SequenceNumber = New cStore("SequenceNumber", "1")
        ' Built here although the field is declared further down; the AnalysisMode setter makes it
        ' visible only in manual mode.
        ManualGroup = New cAction(spc.Group, "", True, True, Nothing)
        StartTimer = NewTimer(0.1, False)
        Sample = New cSample
        MainXRF = MainXRF.WorkLoad

        Dim w As New List(Of cAccess)
    End Sub

    Private Sub cMeasureXRFDialog_CloseEvent() Handles Me.CloseEvent
        ' Saves the state loaded by WorkLoad in the constructor, so changes made while the dialog
        ' was open are kept.
        MainXRF.WorkSave()
    End Sub

    Private Sub ModeAnalysis_Click(ByVal button As System.Windows.Forms.MouseButtons, ByVal Control As Control, ByVal Form As System.Windows.Forms.Form, ByVal Tag As Object) Handles ModeAnalysis1.Click, ModeAnalysis2.Click, ModeAnalysis3.Click, ModeAnalysis4.Click, ModeAnalysis5.Click, ModeAnalysis6.Click, ModeAnalysis7.Click, ModeAnalysis8.Click, ModeAnalysis9.Click, ModeManual.Click
        ' Tag holds the mode number of the clicked action and is converted implicitly to Integer.
        AnalysisMode = Tag
    End Sub

    Public Property AnalysisMode() As Integer
        Get
            Return AnalysisMode_
        End Get
        Set(ByVal value As Integer)
            ' The value is stored before any side effect, so the getter returns it even if loading
            ' the icon below throws.
            AnalysisMode_ = value
            Dim mode As Integer = value
            ' The settings file name is built from the mode padded to two digits; mode 3 gives
            ' "Analysis03", whose "Icon" entry names the icon file.
            Dim fi As New cAnalysisFile("Analysis", "Analysis" & Format(mode, "00"))
            Dim iconfile = GetSystemPath(fi("Icon", ""))

            ' Modes 10 and 11 ignore the settings file and use fixed icons; mode 11 has no action
            ' and no title case, so its title stays Nothing.
            If mode = 10 Then
                iconfile = GetSystemPath("Manual.ico")
            End If
            If mode = 11 Then
                iconfile = GetSystemPath("Analysis.ico")
            End If

            Dim bmp As Bitmap = Nothing
            ' If the icon file is missing, bmp stays Nothing and the start button's image is
            ' cleared.
            If IO.File.Exists(iconfile) Then
                ' The Using block disposes the icon, while the bitmap made by ToBitmap is a
                ' separate object that stays on the button.
                Using icon As New Icon(iconfile)
                    bmp = icon.ToBitmap
                End Using
            End If
            Dim Title As String = Nothing
            Select Case mode
                Case 1
                    Title = ModeAnalysis1.Access.Title
                Case 2
                    Title = ModeAnalysis2.Access.Title
                Case 3
                    Title = ModeAnalysis3.Access.Title
                Case 4
                    Title = ModeAnalysis4.Access.Title
                Case 5
                    Title = ModeAnalysis5.Access.Title
                Case 6
                    Title = ModeAnalysis6.Access.Title
                Case 7
                    Title = ModeAnalysis7.Access.Title
                Case 8
                    Title = ModeAnalysis8.Access.Title
                Case 9
                    Title = ModeAnalysis9.Access.Title
                Case 10
                    Title = ModeManual.Access.Title
            End Select

            ' At most one action is checked: exactly one for modes 1 to 10, and none for any other
            ' value such as 11.
            ModeAnalysis1.Value = (mode = 1)
            ModeAnalysis2.Value = (mode = 2)
            ModeAnalysis3.Value = (mode = 3)
            ModeAnalysis4.Value = (mode = 4)
            ModeAnalysis5.Value = (mode = 5)
            ModeAnalysis6.Value = (mode = 6)
            ModeAnalysis7.Value = (mode = 7)
            ModeAnalysis8.Value = (mode = 8)
            ModeAnalysis9.Value = (mode = 9)
            ModeManual.Value = (mode = 10)

            StartButton2.Image = bmp
            StartButton2.Text = Title

            ' Only the manual mode exposes the group selector.
            ManualGroup.Visible = (mode = 10)
        End Set
    End Property

    Public Sub CheckControlMeasure()
        ' And evaluates both operands, so GetDebugValue is read even when no progress is active.
        If GetDebugValue("Control", "True") And cProgress.Active() Then
            If YesNoBox(Resource.msg.AskControlMeasure) Then
            End If
        End If
    End Sub

    Private Sub StartTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles StartTimer.Tick
        ' Stopping first makes each start of the timer produce a single check.
        StartTimer.Stop()
        If cProgress.Active() Then
            cXGAgingFrame.CheckXGAging(Form)
            CheckControlMeasure()
        End If
    End Sub


    ''' <summary>
    ''' Runs aging on demand, unlike the automatic CheckXGAging call in the start timer.
    ''' </summary>
    Private Sub MachineAging_Action() Handles MachineAging.Action
        cXGAgingFrame.Execute(Form)
    End Sub

    Private Sub ManualGroup_GetTableEvent(ByRef Table As List(Of String)) Handles ManualGroup.GetTableEvent
        ' Group names starting with "_" are dropped, so {"A","_tmp","B"} gives {"A","B"}; Left on
        ' an empty name returns "", so empty names are kept.
        Dim t() As String = cResult.GetGroup()
        Table = New List(Of String)
        For i As Integer = 0 To t.Length - 1
            If Left(t(i), 1) <> "_" Then
                Table.Add(t(i))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Acts only while an identification is set and the row is a data row (header clicks give -1).
    ''' </summary>
    Private Sub dgvReport1_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles ReportPanel1.CellClick
        With Data.Result
            If .Identify <> "" AndAlso e.RowIndex >= 0 Then
                ' Row 0 takes the first identify entry unchanged, and any other row gets a "*"
                ' prefix; with row 2 holding "X", Identify becomes "*X".
                If e.RowIndex = 0 Then
                    .Identify = Data.Result.IdentifyList(0).Identify
                Else
                    .Identify = "*" & Data.Result.IdentifyList(e.RowIndex).Identify
                End If
                SetLorbevio()
            End If
        End With
    End Sub

    Private Sub ZaldefenTo_BuildEvent()
        If isObject(InfoFrame) Then
            MainPanel.Controls.Remove(InfoFrame.Control)
        End If
        ' The frame's control is removed first when present, so it is not added to MainPanel
        ' twice.
        MainPanel.Controls.Add(InfoFrame.Control)
        SetLorbevio()
    End Sub

    ''' <summary>
    ''' Refreshes the result display, and only when a spectrum exists with a non-empty XRF list;
    ''' otherwise it falls through to the reset at the end.
    ''' </summary>
    Public Sub SetLorbevio()
        Dim isMonitor As Boolean = isObject(Monitor)
        If isObject(Data.Spectrum) Then
            If isObject(Data.Spectrum.XRF) Then
                If Data.Spectrum.XRF.Count <> 0 Then
                    ' When a monitor list exists, the label is blanked instead of showing a
                    ' judgment.
                    If isMonitor Then
                        ResultMessage.Text = ""
                        ResultMessage.BackColor = Color.White
                    Else
                        ' An empty judgment text falls back to showing Identify in black; a grey
                        ' background marks that nothing is identified either.
                        ResultMessage.Text = Data.Result.MakeJudge()
                        If ResultMessage.Text = "" Then
                            ResultMessage.Text = Data.Result.Identify
                            ResultMessage.ForeColor = Color.Black
                            If ResultMessage.Text = "" Then
                                ResultMessage.BackColor = SystemColors.Control
                            Else
                                ResultMessage.BackColor = Color.White
                            End If
                        Else
                            ' A judgment shows white text on a color chosen by Judge: 1 gives the
                            ' control color, -1 blue and 0 red; any other value keeps the previous
                            ' background.
                            ResultMessage.ForeColor = Color.White
                            Select Case Data.Result.Judge
                                Case 1
                                    ResultMessage.BackColor = SystemColors.Control
                                Case -1
                                    ResultMessage.BackColor = Color.Blue
                                Case 0
                                    ResultMessage.BackColor = Color.Red
                            End Select
                        End If
                    End If

                    ' Each grid is emptied when its flag says the result should not show that
                    ' panel.
                    If Not Data.Result.ShowPanelFlag1 Then
                        ReportPanel1.Columns.Clear()
                        ReportPanel1.Rows.Clear()
                    End If
                    If Not Data.Result.ShowPanelFlag2 Then
                        ReportPanel2.Columns.Clear()
                        ReportPanel2.Rows.Clear()
                    End If

                    ' Copies the measured sample's number and recipe into the screen's sample
                    ' before refreshing it.
                    Sample.Number = Data.Sample.Number
                    Sample.Recipe = Data.Sample.Recipe
                    Sample.Update()

                    ' Returning here skips the reset below, which applies only when there is no
                    ' spectrum data.
                    Exit Sub
                End If
            End If
        End If

        ResultMessage.Text = ""
        ResultMessage.BackColor = SystemColors.Control
    End Sub

    Private Sub XtecRF_LockMeasure(ByVal [Lock] As Boolean)
        ' Locking does nothing here; only unlocking restores the idle controls: menu, print and
        ' start on, stop off, and status cleared.
        If [Lock] Then Exit Sub

        MachineMenu.Active = True

        PrintButton.Enabled = True
        StopButton2.Enabled = False
        StartButton2.Enabled = True
        Status = ""
        SetLorbevio()
    End Sub

    Private Sub ZaldefenTo_DrawXRFEvent(ByVal Canvas As cCanvas, ByVal Graph As cGraph, ByVal XRF As cXRF)
        Dim Bottom As Double
        ' Bottom is declared outside the loop, so each label's height is the largest fitting value
        ' seen so far across all drawn results.
        For Each sc In Data.Result.Result

            ' A result is drawn only if it has a color and its profile matches the spectrum being
            ' drawn.
            If sc.Color <> "" And XRF.Name = sc.Profile Then

                If sc.Fitting.Count <> 0 Then
                    Dim X2 As New List(Of Double)
                    Dim Y2 As New List(Of Double)
                    Dim X1 As New List(Of Double)
                    Dim Y1 As New List(Of Double)
                    ' Fitting and background arrays are indexed from Range1; with Range1=10 and
                    ' Range2=12, channels 10 to 12 map to indexes 0 to 2.
                    For i As Integer = sc.Range1 To sc.Range2
                        X1.Add(XRF.Engine.Energy(i))
                        Y1.Add(sc.Fitting(i - sc.Range1))
                        Bottom = Math.Max(Bottom, sc.Fitting(i - sc.Range1))
                    Next
                    ' The background runs backward from Range2 to Range1, so its points go right
                    ' to left.
                    For i As Integer = sc.Range2 To sc.Range1 Step -1
                        X2.Add(XRF.Engine.Energy(i))
                        Y2.Add(sc.Background(i - sc.Range1))
                    Next
                    ' Two zero points at Range2 and then Range1 close the fitting outline back
                    ' along the baseline; with the example range, X1 holds the energies for
                    ' channels 10, 11, 12, 12, 10.
                    X1.Add(XRF.Engine.Energy(sc.Range2))
                    Y1.Add(0)
                    X1.Add(XRF.Engine.Energy(sc.Range1))
                    Y1.Add(0)

                    Graph.DrawLine(Canvas, X1, Y1, New cColor(sc.Color), True)
                    Graph.DrawLine(Canvas, X2, Y2, ColorRed, False)


                    Dim FontColor As cColor
                    FontColor = New cColor(sc.Color)
                    ' The name is centered between the energies at Range1 and Range2 and placed at
                    ' height Bottom.
                    Graph.Text(Canvas, sc.Name, (XRF.Engine.Energy(sc.Range2) + XRF.Engine.Energy(sc.Range1)) / 2, Bottom, FontColor.NewColor(1, ContentAlignment.BottomCenter, 0, False, True), 0, 0)

                End If
            End If
        Next
    End Sub

    Public WithEvents ManualGroup As cAction

    Private Sub frmMeasure_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Font sizes come from special settings and default to 9.
        BigFont = New Font("", Common.GetSpecialValue("BigFontSize", 9))
        Panel1Font = New Font("", Common.GetSpecialValue("Panel1FontSize", 9))
        Panel2Font = New Font("", Common.GetSpecialValue("Panel2FontSize", 9))

        ReportX = Common.GetSpecialValue("ReportOffsetSizeX", "0")
        ReportY = Common.GetSpecialValue("ReportOffsetSizeY", "0")

        ' ReportX moves the border between the grids: with 20, grid 1 loses 20 px and grid 2 moves
        ' left 20 and widens 20, so its right edge stays put.
        ReportPanel1.Width -= ReportX
        ReportPanel2.Left -= ReportX
        ReportPanel2.Width += ReportX
        ReportPanel1.Height += ReportY
        ReportPanel2.Height += ReportY

        MainPanel.Anchor = AnchorStyles.Left Or AnchorStyles.Bottom Or AnchorStyles.Right
        ' This assignment replaces the one above, so the panel ends up anchored on all four sides.
        MainPanel.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Bottom Or AnchorStyles.Right
        ' Moving the panel down by ReportY and shrinking it by the same amount keeps its bottom
        ' edge fixed while the grids grow taller.
        MainPanel.Top += ReportY
        MainPanel.Height -= ReportY

        ' Panel2Width shifts the same border as ReportX, and the two offsets add up.
        Dim Panel2Width As Integer = Common.GetSpecialValue("Panel2Width", 0)
        ReportPanel1.Width -= Panel2Width
        ReportPanel2.Left -= Panel2Width
        ReportPanel2.Width += Panel2Width

        SetLorbevio()

        ' CreateDirectory does nothing if the folder already exists.
        IO.Directory.CreateDirectory(DataPath("DataBase"))
        ResultMessage.Font = BigFont

        Sample.Number = SequenceNumber.Number
        ' Start is enabled only while progress is active; print and save start disabled, and
        ' unlocking later re-enables print.
        StartButton2.Enabled = cProgress.Active()
        PrintButton.Enabled = False
        SaveButton.Enabled = False
        If Not cProgress.Active() Then
            Status = Resource.msg.MachineOffline
        End If

        Data.Spectrum.Build()
    End Sub

    Private Sub frmMeasure_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)
        ' Closing with reason None closes without asking; every other reason asks, and answering
        ' no cancels the close.
        If e.CloseReason <> CloseReason.None Then
            If Not YesNoBox(Resource.msg.AskEnd) Then
                e.Cancel = True
            End If
        End If
    End Sub

    Public WithEvents StartTimer As Timer
    Public WithEvents Sample As cSample


    Public WithEvents ReportPanel1 As DataGridView
    Public WithEvents ReportPanel2 As DataGridView

    Private Sub StartButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StartButton2.Click
    End Sub

    Private Sub PrintButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrintButton.Click
    End Sub
End Class
