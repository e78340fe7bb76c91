' Runs an X-ray fluorescence instrument through Ralvinor.DeviceXRF and feeds the readings into the
' shared DataSPC spectrum and result objects. Menu items are cAction fields bound with WithEvents,
' and their handlers open dialogs or start one of the measurement routines. Every acquisition
' follows the same path: StartXRF turns the filter names into slot positions and starts the MCA,
' DataMeasure and ReadXRF poll the counts, and DataSPC.Spectrum and DataSPC.Result then compute
' peaks and concentrations. The host UI is kept informed through events such as LockMeasure,
' Progress and Status2, and it answers the questions in AbortEvent, QuickEvent and DemoEvent
' through ByRef flags. DataSPC must be assigned before any measurement or analysis action runs,
' because every one of those actions dereferences it without a check.
Imports System.IO
Public Class cMachine
    Inherits cCore
    Implements IDisposable

    '------------------------------------------------------------------------
    Public WithEvents ModeMenu As New cAction(mTool.MsgY("モード", Nothing), , , , True)
    ''' <summary>
    ''' The trailing constructor argument on these items (1 to 9, and 10 for the manual item) lines
    ''' up with the mode numbers that the AnalysisMode setter tests in its Select Case and in its
    ''' Checked assignments.
    ''' </summary>
    Public WithEvents ModeAnalysis1 As New cAction(mTool.MsgY("分析モード1", Nothing), , , , True, , 1)
    Public WithEvents ModeAnalysis2 As New cAction(mTool.MsgY("分析モード2", Nothing), , , , True, , 2)
    Public WithEvents ModeAnalysis3 As New cAction(mTool.MsgY("分析モード3", Nothing), , , , True, , 3)
    Public WithEvents ModeAnalysis4 As New cAction(mTool.MsgY("分析モード4", Nothing), , , , True, , 4)
    Public WithEvents ModeAnalysis5 As New cAction(mTool.MsgY("分析モード5", Nothing), , , , True, , 5)
    Public WithEvents ModeAnalysis6 As New cAction(mTool.MsgY("分析モード6", Nothing), , , , True, , 6)
    Public WithEvents ModeAnalysis7 As New cAction(mTool.MsgY("分析モード7", Nothing), , , , True, , 7)
    Public WithEvents ModeAnalysis8 As New cAction(mTool.MsgY("分析モード8", Nothing), , , , True, , 8)
    Public WithEvents ModeAnalysis9 As New cAction(mTool.MsgY("分析モード9", Nothing), , , , True, , 9)
    Public WithEvents ModeManualMode As New cAction(mTool.MsgY("手動モード", Nothing), , , , True, , 10)

    ''' <summary>
    ''' One handler serves all ten mode items. Tag is converted with CInt and assigned to
    ''' AnalysisMode, so everything a mode change involves (icon, title, check marks, event) happens
    ''' in the property setter, not here.
    ''' </summary>
    Private Sub ModeAnalysis1_Click(ByVal button As System.Windows.Forms.MouseButtons, ByVal Control As System.Windows.Forms.Control, ByVal Form As System.Windows.Forms.Form, ByVal Tag As Object) Handles ModeAnalysis8.Click, ModeAnalysis7.Click, ModeAnalysis6.Click, ModeAnalysis5.Click, ModeAnalysis4.Click, ModeAnalysis3.Click, ModeAnalysis2.Click, ModeAnalysis1.Click, ModeManualMode.Click, ModeAnalysis9.Click
        AnalysisMode = CInt(Tag)
    End Sub

    ''' <summary>
    ''' Handlers must accept Image as Nothing when no icon file was found, and Title as Nothing for
    ''' any mode outside 1 to 10.
    ''' </summary>
    Public Event ModeChangeEvent(ByVal mode As Integer, ByVal Image As System.Drawing.Bitmap, ByVal Title As String)
    Private AnalysisMode_ As Integer
    Public Property AnalysisMode() As Integer
        Get
            Return AnalysisMode_
        End Get
        Set(ByVal Value As Integer)
            ' The backing field is stored before anything else, so a ModeChangeEvent handler that
            ' reads AnalysisMode already sees the new value.
            AnalysisMode_ = Value

            Dim mode As Integer = Value
            ' The settings section key is built from the mode with two digits. For example, mode 3
            ' reads the Icon entry of "Analysis03", and mode 10 reads "Analysis10" before the next
            ' lines replace the icon name.
            Dim File As New cAnalysisFile("Analysis", "Analysis" + Format(mode, "00"))
            Dim name As String = GetSystemPath(File("Icon", ""))
            ' Modes 10 and 11 use fixed icon files instead of the Icon entry. Mode 11 has no menu
            ' item, so its Title stays Nothing and no item ends up checked.
            If mode = 10 Then : name = GetSystemPath("Manual.ico") : End If
            If mode = 11 Then : name = GetSystemPath("Analysis.ico") : End If
            Dim img As Bitmap = Nothing

            Dim ic As Icon
            ' The icon is loaded only when the file exists. ToBitmap gives a separate bitmap,
            ' which lets the Icon be disposed at once; when the file is missing, img stays
            ' Nothing.
            If IO.File.Exists(name) Then
                ic = New Icon(name)
                img = ic.ToBitmap()
                ic.Dispose()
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
                    Title = ModeManualMode.Access.Title

            End Select
            ' For modes 1 to 10 exactly one item ends up checked, so the items behave like a radio
            ' group. Any other value unchecks all of them.
            ModeAnalysis1.Access.Checked = (mode = 1)
            ModeAnalysis2.Access.Checked = (mode = 2)
            ModeAnalysis3.Access.Checked = (mode = 3)
            ModeAnalysis4.Access.Checked = (mode = 4)
            ModeAnalysis5.Access.Checked = (mode = 5)
            ModeAnalysis6.Access.Checked = (mode = 6)
            ModeAnalysis7.Access.Checked = (mode = 7)
            ModeAnalysis8.Access.Checked = (mode = 8)
            ModeAnalysis9.Access.Checked = (mode = 9)
            ModeManualMode.Access.Checked = (mode = 10)

            ' The event is raised on every assignment, even when the value equals the previous
            ' mode.
            RaiseEvent ModeChangeEvent(mode, img, Title)
        End Set
    End Property

    '------------------------------------------------------------------------
    Sub New()
        ' The new instance and its type are handed to mProgram.Program.CustomAction under the name
        ' "Main" while the object is being constructed.
        mProgram.Program.CustomAction("Main", Me, GetType(cMachine))
    End Sub

    Public WithEvents RecalcStartButton As New ToolStripButton("解析")
    Public WithEvents RecalcSaveButton As New ToolStripButton("登録")
    ''' <summary>
    ''' DataSPC carries the sample, spectrum and result that every measurement and analysis routine
    ''' below reads and rewrites. Its DrawXRFEvent is passed on through this class's own
    ''' DrawXRFEvent.
    ''' </summary>
    Public WithEvents DataSPC As cDataSPC
    Public ManualGroup As String
    ''' <summary>
    ''' Defaults to a single pass; MeasureSub treats -1 as repeating until the user stops at the
    ''' sample-change prompt.
    ''' </summary>
    Public Repeat As Integer = 1
    Public PutSample As Boolean
    Public Measure As Integer

    '------------------------------------------------------------------------
    Public WithEvents SetupMenu As New cAction(mTool.MsgY("設定", Nothing))
    Public WithEvents SetupXRD As New cAction(mTool.MsgY("スキャン条件", Nothing))

    ''' <summary>
    ''' This is Overridable so that a subclass can release what it holds; the base class has nothing
    ''' to free.
    ''' </summary>
    Public Overridable Sub Dispose() Implements IDisposable.Dispose
    End Sub

    ''' <summary>
    ''' Opens the high-voltage work dialog; ShowWorkDialog controls how long it stays open.
    ''' </summary>
    Private Sub MeasureHV_Action() Handles MeasureHV.Action
        Dim Form As cMeasureHV = New cMeasureHV
        Form.ShowWorkDialog()
    End Sub

    ''' <summary>
    ''' Opens the pulse-height work dialog in the same way as MeasureHV_Action.
    ''' </summary>
    Private Sub MeasurePHA_Action() Handles MeasurePHA.Action
        Dim Form As cMeasurePHA = New cMeasurePHA
        Form.ShowWorkDialog()
    End Sub

    Private Sub SetupNormalScan_Action() Handles SetupXRD.Action
    End Sub

    ''' <summary>
    ''' Unlike the MsgY-labelled items, these actions are built from entries in mSpectrum.spc. Field
    ''' initialisers run during construction, so it does not matter that these fields are declared
    ''' after the handlers that use them.
    ''' </summary>
    Public WithEvents MeasureHV As New cAction(mSpectrum.spc.MeasureHV)
    Public WithEvents MeasurePHA As New cAction(mSpectrum.spc.MeasurePHA)

    '------------------------------------------------------------------------
    Public WithEvents MeasureMenu As New cAction(mTool.MsgY("測定", Nothing))
    Public WithEvents MeasureNormal As New cAction(mTool.MsgY("通常測定", Nothing))
    Public WithEvents MeasureSpecial As New cAction(mTool.MsgY("拡張測定", Nothing))

    '------------------------------------------------------------------------
    Public WithEvents AnlyMenu As New cAction(mTool.MsgY("解析", Nothing))
    Public WithEvents AnlyNormal As New cAction(mTool.MsgY("通常解析", Nothing))
    Public WithEvents AnlySpecial As New cAction(mTool.MsgY("拡張解析", Nothing))

    '------------------------------------------------------------------------
    Public WithEvents CalcMenu As New cAction(mTool.MsgY("解析", Nothing))
    Public WithEvents CalcZoom As New cAction(mTool.MsgY("元素ズーム", Nothing))
    Public WithEvents CalcStart As New cAction(mTool.MsgY("再解析", Nothing))
    Public WithEvents CalcEditGroup As New cAction(mTool.MsgY("グループ編集", Nothing))
    Public WithEvents CalcNewGroup As New cAction(mTool.MsgY("グループ作成", Nothing))

    '------------------------------------------------------------------------
    Public WithEvents MachineMenu As New cAction(mTool.MsgY("装置", Nothing))
    Public WithEvents MachineControl As New cAction(mTool.MsgY("管理測定", Nothing))
    Public WithEvents MachineAging As New cAction(mTool.MsgY("エージング", Nothing))

    '------------------------------------------------------------------------
    Public WithEvents ServiceMenu As New cAction(mTool.MsgY("サービス", Nothing))
    Public WithEvents ServicePointAnalysis As New cAction(mTool.MsgY("１点解析", Nothing))
    Public WithEvents ServiceAutoMeasure As New cAction(mTool.MsgY("連続測定", Nothing))
    Public WithEvents ServiceMaintenance As New cAction(mTool.MsgY("メンテナンス", Nothing))
    Public WithEvents ServiceAutoXRFData As New cAction(mTool.MsgY("XRF解凍", Nothing))

    Public Function Ready(Optional ByVal Flag As Boolean = True) As Boolean
        Return Nothing
    End Function
    ''' <summary>
    ''' Only continues when Ready() returns True. It then asks for a recipe file with the
    ''' AutoMeasure extension, derives an output folder from the current sample name, and starts
    ''' AutoMeasure after a confirmation.
    ''' </summary>
    Private Sub mnuAutoMeasure_Click() Handles ServiceAutoMeasure.Action
        If Ready() = False Then Exit Sub
        Dim Path As String = OpenDialog(SystemPath("*." + "AutoMeasure"), "XtecRF.frmMeasure.AutoMeasure")
        If Path = "" Then Exit Sub
        ' The output folder is DataPath Auto\ followed by the sample's active file name, so
        ' successive runs for the same sample go to the same folder.
        Dim Data As String = mTool.DataPath("Auto\" + ActiveFileName(DataSPC.Sample.Sample))
        ' An existing folder is deleted recursively, with all earlier results in it, once the user
        ' agrees. Answering No leaves the folder as it is and cancels the run.
        If System.IO.Directory.Exists(Data) Then
            If MsgBox(Resource.msg.AskFileOverwrite, MsgBoxStyle.YesNo, "Message") = MsgBoxResult.No Then Exit Sub
            Directory.Delete(Data, True)
        End If
        If MsgBox(Resource.msg.AskProcessStart, MsgBoxStyle.YesNo, "Message") = MsgBoxResult.Yes Then
            AutoMeasure(Data, Path)
        End If
    End Sub

    ''' <summary>
    ''' This handler is bound to Click, whereas the other menu handlers here are bound to Action.
    ''' </summary>
    Private Sub mnuMaintenance_Click() Handles ServiceMaintenance.Click
        Ralvinor.DeviceXRF.ShowMaintenance()
    End Sub

    ''' <summary>
    ''' Asks for confirmation before the cover check. XGAging2 then checks the cover again in its
    ''' own loop before it switches the generator on.
    ''' </summary>
    Private Sub mnuXGAging_Click() Handles MachineAging.Action
        If MsgBox(Resource.msg.askXGAgingStart, MsgBoxStyle.YesNo, "Message") = MsgBoxResult.Yes Then
            If Not CheckCover() Then Exit Sub
            XGAging2()
        End If
    End Sub

    '------------------------------------------------------------------------
    Public WithEvents MaintenanceMenu As New cAction(mSpectrum.spc.MaintenanceMenu)
    Public WithEvents MaintenanceSCRead As New cAction(mSpectrum.spc.MaintenanceSCRead)
    Public WithEvents MaintenanceXGSet As New cAction(mSpectrum.spc.MaintenanceXGSet)
    Public WithEvents MaintenanceXGAging As New cAction(mSpectrum.spc.MaintenanceXGAging)
    Public WithEvents MaintenanceInitialize As New cAction(mSpectrum.spc.MaintenanceInitialize)
    Public WithEvents MaintenanceMachine As New cAction(mSpectrum.spc.MaintenanceMachine)
    Public WithEvents VoltageAccess As cAccess
    Public WithEvents CurrentAccess As cAccess
    Public WithEvents TargetAccess As cAccess


    ''' <summary>
    ''' The order is: confirmation, then the cover check, then Ready(False). ControlMeasure only
    ''' starts when all three pass.
    ''' </summary>
    Private Sub mnuControlMeasure_Click() Handles MachineControl.Action
        If MsgBox(Resource.msg.AskControlMeasure, MsgBoxStyle.YesNo, "Message") = MsgBoxResult.Yes Then
            If Not CheckCover() Then Exit Sub
            If Ready(False) Then ControlMeasure()
        End If
    End Sub

    ''' <summary>
    ''' This is the unprompted route into a control measurement. It runs only when the debug value
    ''' "Control" (default "True") is true and the device is active, and unlike the menu route it
    ''' makes no cover check.
    ''' </summary>
    Sub CheckControlMeasure()
        If GetDebugValue("Control", "True") And Ralvinor.DeviceXRF.Active Then
            If MsgBox(Resource.msg.AskControlMeasure, MsgBoxStyle.YesNo, "Message") = MsgBoxResult.Yes Then
                If Ready(False) Then ControlMeasure()
            End If
        End If
    End Sub


    Private Sub MainteSCRead_Action() Handles MaintenanceSCRead.Action
        Dim Form As cSCRead = New cSCRead
        Form.ShowWorkDialog()
    End Sub

    ''' <summary>
    ''' The base version waits for the given Time through DoSleep and returns Rnd(1) scaled by
    ''' 10000, which is a value from 0 up to but not including 10000. Overriding classes supply the
    ''' real reading.
    ''' </summary>
    Public Overridable Function ReadSC(ByVal Time As String, ByVal Target As String) As Double
        Dim v As Double = Rnd(1) * 10000
        DoSleep(Time)
        Return v
    End Function

    Private Sub MainteXGSet_Action() Handles MaintenanceXGSet.Action
        Dim Form As cXGSet = New cXGSet
        Form.ShowWorkDialog()
    End Sub
    ''' <summary>
    ''' The base version only shows the three values in a message box; it is Overridable so that a
    ''' subclass can drive the generator.
    ''' </summary>
    Public Overridable Sub XGSet(ByVal Voltage As String, ByVal Current As String, ByVal Target As String)
        MsgBox("XGSet " + Voltage + " " + Current + " " + Target)
    End Sub

    Private Sub MainteXGAging_Action() Handles MaintenanceXGAging.Action
        Dim Form As cXGAging = New cXGAging
        Form.ShowWorkDialog()
    End Sub

    ''' <summary>
    ''' The text returned by Initialze goes to Prompt, which shows it only when it is not Nothing.
    ''' The base Initialze returns Nothing, so a confirmed initialisation shows nothing.
    ''' </summary>
    Private Sub MainteInitialize_Action() Handles MaintenanceInitialize.Action
        If MsgBox(Resource.msg.AskInitialize, MsgBoxStyle.YesNo, "Message") = MsgBoxResult.Yes Then
            Prompt(Initialze())
        End If
    End Sub

    Public Overridable Function Initialze() As String
        Return Nothing
    End Function

    ''' <summary>
    ''' Nothing means success and produces no sound or box. Any other string produces a beep
    ''' followed by a message box.
    ''' </summary>
    Sub Prompt(ByVal Text As String)
        If isObject(Text) Then
            Beep()
            MsgBox(Text)
        End If
    End Sub

    ''' <summary>
    ''' Base versions return Nothing, which means an empty result for BusyWait and False for Busy.
    ''' </summary>
    Public Overridable Function BusyWait() As String
        Return Nothing
    End Function

    Public Overridable Function Busy() As Boolean
        Return Nothing
    End Function

    '------------------------------------------------------------------------
    Private Sub mnuGroupEdit_Click() Handles CalcEditGroup.Action
        ' The group name is the chosen recipe file name without its cResult extension. Cancelling
        ' returns "", and no editor opens.
        Dim Path As String = OpenDialog(RecipePath("*" + cResult.Extension), "ZaldefenTo.GroupEdit")
        If Path <> "" Then ShowGroup(System.IO.Path.GetFileNameWithoutExtension(Path))
    End Sub

    Private Sub mnuGroupNew_Click() Handles CalcNewGroup.Action
        ' CreateGroup returns "" when no group was made, and in that case no editor opens.
        Dim Name As String = cResult.CreateGroup()
        If Name <> "" Then ShowGroup(Name)
    End Sub

    ''' <summary>
    ''' Only one group editor exists at a time. While FormGroup is open, further calls do nothing,
    ''' even when they ask for a different group name.
    ''' </summary>
    Sub ShowGroup(ByVal Name As String)
        If IsNothing(FormGroup) Then
            FormGroup = New EXMEditGroup
            FormGroup.Base = Me
            FormGroup.GroupName = Name
            ' The editor opens modeless with this object as owner. Its FormClosed event clears
            ' FormGroup, and only then can a new editor be created.
            FormGroup.Show(Me)
        End If
    End Sub

    Private Sub FormGroup_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles FormGroup.FormClosed
        FormGroup = Nothing
    End Sub
    ''' <summary>
    ''' WithEvents is required so that FormGroup_FormClosed gets the close event and resets the
    ''' reference.
    ''' </summary>
    Public WithEvents FormGroup As EXMEditGroup

    ''' <summary>
    ''' Looks up a system setting with "Machine." in front of the name. For example, Custom("Port",
    ''' "1") reads "Machine.Port" and returns "1" when that key is not present.
    ''' </summary>
    Function Custom(ByVal Name As String, ByVal Value As String) As String
        Return GetSystemValue("Machine." + Name, Value)
    End Function

    Private Sub mnuGroupSetup_Click(sender As System.Object, e As System.EventArgs)

    End Sub


    '------------------------------------------------------------------------
    Private Sub mnuReCalc_Click() Handles CalcStart.Action
        ' Reloads the recipe named by the sample into a new result, runs the analysis again on the
        ' existing spectrum, and rebuilds the display. The Using block closes the wait display
        ' even if one of these steps throws.
        Using New cWait(Resource.msg.Processing)
            DataSPC.Result = cResult.LoadRecipe(DataSPC.Sample.Recipe)
            DataSPC.Execute()
            Build()
        End Using
    End Sub

    ''' <summary>
    ''' The zoom dialog gets the live DataSPC object, not a copy, and is shown modally.
    ''' </summary>
    Private Sub mnuZoomProfile_Click() Handles CalcZoom.Action
        Dim Form As EXMZoomProfile = New EXMZoomProfile
        Form.DataXRF = DataSPC
        Form.ShowDialog()
    End Sub

    Private Sub mnuCurveMeasure_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If Ready(False) = False Then Exit Sub
        Dim Form As EXMEditGroup = New EXMEditGroup
        Form.Base = Me
        Form.Show(Me)
    End Sub

    ''' <summary>
    ''' When the current spectrum has a data name, the point-analysis window opens on a copy loaded
    ''' from that spectrum's path. Otherwise it opens on an empty cSpectrum.
    ''' </summary>
    Private Sub mnuPointAnalysis_Click_1() Handles ServicePointAnalysis.Action
        If DataSPC.Spectrum.DataName <> "" Then
            Dim tech As cSpectrum = cSpectrum.Load3(DataSPC.Spectrum.Path)
            tech.ShowDialog()
        Else
            Dim tech As cSpectrum = New cSpectrum
            tech.ShowDialog()
        End If
    End Sub

    ''' <summary>
    ''' The user picks a single file, but every file with the cDataSPC extension in that folder is
    ''' processed. After each load, the spectrum file at WorkPath Data\Data plus the spectrum
    ''' extension is copied next to the source under the spectrum extension.
    ''' </summary>
    Private Sub mnuAutoXRFData_Click() Handles ServiceAutoXRFData.Action
        Dim Path As String = OpenDialog(mTool.DataPath("*" + cDataSPC.Extension), "AutoAnalysis")
        If Path <> "" Then
            Using Wait As New cWait("Auto XRF Data")
                Dim files As String() = IO.Directory.GetFiles(System.IO.Path.GetDirectoryName(Path), "*" + cDataSPC.Extension)

                For Each line As String In files
                    Path = line
                    ' DoEvents runs before each file so that the wait window can repaint and
                    ' receive a cancel. Wait.Status returning True stops the loop, and files
                    ' already converted stay converted.
                    Application.DoEvents()
                    If Wait.Status(System.IO.Path.GetFileName(Path)) Then Exit For
                    DataSPC.Load(Path)
                    Dim Lorbevio As String = WorkPath("Data\Data" + cSpectrum.Extension)
                    FileCopy(Lorbevio, System.IO.Path.ChangeExtension(Path, cSpectrum.Extension))
                Next
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Draws the title in the bottom-right corner as white text with a black outline. The eight
    ''' black copies, each one pixel off in a different direction, form the outline. For example, a
    ''' 640x480 bitmap and text measuring 200x46 put the text origin at 440, 434.
    ''' </summary>
    Public Sub DrawTitle(ByVal Bitmap As Bitmap, ByVal Title As String)
        ' A bitmap of Nothing is silently ignored.
        If isObject(Bitmap) Then
            Using Graphics As Graphics = Graphics.FromImage(Bitmap)
                Dim Font As New Font("", 30)
                Dim Size2 As SizeF = Graphics.MeasureString(Title, Font)
                Dim y, x As Integer
                x = CInt(Bitmap.Width - Size2.Width)
                y = CInt(Bitmap.Height - Size2.Height)

                Graphics.DrawString(Title, Font, Brushes.Black, x - 1, y - 1)
                Graphics.DrawString(Title, Font, Brushes.Black, x + 1, y + 1)
                Graphics.DrawString(Title, Font, Brushes.Black, x - 1, y + 1)
                Graphics.DrawString(Title, Font, Brushes.Black, x + 1, y - 1)

                Graphics.DrawString(Title, Font, Brushes.Black, x - 1, y)
                Graphics.DrawString(Title, Font, Brushes.Black, x, y - 1)
                Graphics.DrawString(Title, Font, Brushes.Black, x + 1, y)
                Graphics.DrawString(Title, Font, Brushes.Black, x, y + 1)
                Graphics.DrawString(Title, Font, Brushes.White, x, y)
                ' The Font is disposed by hand because it is created outside any Using block.
                Font.Dispose()
            End Using
        End If
    End Sub


    Public Event LoadDataEvent(ByVal Path As String)
    ''' <summary>
    ''' Passes the path to the LoadDataEvent handlers; this class does no loading itself.
    ''' </summary>
    Sub LoadData(ByVal Path As String)
        RaiseEvent LoadDataEvent(Path)
    End Sub

    Public WordDataPath As Object = WorkPath("Data")

    ''' <summary>
    ''' Started only by MakeRecipe while its confirmation box is open, with a 1000 ms interval, and
    ''' stopped as soon as the box is answered.
    ''' </summary>
    Public WithEvents IdleTimer As New Timer

    Public XGDate As Date
    Public Machine As String

    ''' <summary>
    ''' These cStore values persist across runs and start from the defaults given. ControlFile holds
    ''' the name of the last saved control measurement. An empty XGAgingDate tells CheckXGAging that
    ''' no aging time has been recorded yet.
    ''' </summary>
    Public SequenceNumber As New cStore("SequenceNumber", "1")
    Public ControlFile As New cStore("ControlFile")
    Public XGTotal As New cStore("XGTotal", "0")
    Public CameraTargetValue As New cStore("CameraTarget", "True")
    Public XGAgingDate As New cStore("XGAgingDate", "")
    Public MultiProfile2 As Boolean

    ''' <summary>
    ''' Reads a recipe CSV into a table that maps each name to a list of values. A row with a key in
    ''' its first cell stores one value. A row whose first cell is empty is either the header, if no
    ''' header has been seen yet, or a row of values for the header's columns.
    ''' </summary>
    Public Class cCSVList
        Public Data As New Dictionary(Of String, List(Of String))

        Sub New(ByVal Path As String)
            Load(Path)
        End Sub

        Sub Load(ByVal Path As String)
            Dim List As New List(Of String)
            Using File As New cFile(Path, OpenMode.Input)
                For Each Line As String In File
                    ' Trimmed lines that are empty or start with an apostrophe are skipped, so
                    ' they can be used for comments.
                    Line = Trim(Line)
                    If Not (Left(Line, 1) = "'" Or Line = "") Then
                        Dim v As String() = Split(Line, ",")
                        If Trim(v(0)) <> "" Then
                            ' A keyed row needs at least two cells. If a key appears twice, in a
                            ' keyed row or in a header, Dictionary.Add raises an
                            ' ArgumentException.
                            Data.Add(Trim(v(0)), New List(Of String))
                            Data(Trim(v(0))).Add(Trim(v(1)))
                        Else
                            If List.Count = 0 Then
                                For i As Integer = 1 To v.Count - 1
                                    List.Add(Trim(v(i)))
                                    Data.Add(Trim(v(i)), New List(Of String))
                                Next
                            Else
                                ' Resizing to List.Count + 1 lines up index i with header column i
                                ' - 1. Short rows are padded with Nothing, which Trim turns into
                                ' "", and long rows are cut off. For example, with the header
                                ' ",Voltage,Current" the row ",40" stores "40" under Voltage and
                                ' "" under Current.
                                ReDim Preserve v(List.Count)
                                For i As Integer = 1 To v.Count - 1
                                    Data(List(i - 1)).Add(Trim(v(i)))
                                Next
                            End If
                        End If
                    End If
                Next
            End Using
        End Sub

        ''' <summary>
        ''' A missing name returns "". An index past the end of the list returns the first value, so
        ''' a single keyed row such as "Voltage,40" gives "40" for every step.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Name As String, Optional ByVal no As Integer = 0) As String
            Get
                If Data.ContainsKey(Name) Then
                    Dim v As List(Of String) = Data(Name)
                    If v.Count > no Then
                        Return v(no)
                    Else
                        Return v(0)
                    End If
                Else
                    Return ""
                End If
            End Get
        End Property

        ''' <summary>
        ''' The name must exist, because Data(Name) is read directly. AutoMeasure uses this to
        ''' decide which settings change between steps and so belong in the output name.
        ''' </summary>
        Public Function isSingle(ByVal Name As String) As Boolean
            Dim v As List(Of String) = Data(Name)
            Return v.Count = 1
        End Function

        ''' <summary>
        ''' Returns the length of the longest list, which is the number of steps. For example, a
        ''' single-value Voltage and three header rows of Current values give 3.
        ''' </summary>
        Public Function Count() As Integer
            Dim n As Integer
            Dim v As List(Of String)
            For Each v In Data.Values
                n = Math.Max(n, v.Count)
            Next
            Return n
        End Function
    End Class

#Region "1.1 XRF Lorbevio Data Load X"
    ''' <summary>
    ''' Copies the archive to WorkPath Data.zip and passes it to MakeZipFile, then reads the
    ''' spectrum from WorkPath Data\Data plus the spectrum extension and builds it before returning.
    ''' </summary>
    Public Function LoadLorbevio(ByVal Path As String) As cSpectrum
        Dim Work As String = WorkPath("Data.zip")
        ' LoadLorbevio and LoadSample share the same Data.zip and Data folder. Each call replaces
        ' the work copy left by the previous one.
        FileCopy(Path, Work)
        MakeZipFile(Work)

        Dim Lorbevio As String = WorkPath("Data\Data" + cSpectrum.Extension)
        Dim Tech As cSpectrum = cSpectrum.Load3(Lorbevio)
        Tech.Build()
        Return Tech
    End Function

    Function LoadSample(ByVal Path As String) As cSample
        Dim Work As String = WorkPath("Data.zip")
        FileCopy(Path, Work)
        MakeZipFile(Work)

        ' Reads the sample in the same way from WorkPath Data\Data plus the cSample extension.
        ' DirectCast throws if LoadXML returns any type other than cSample.
        Dim Sample As cSample = DirectCast(LoadXML(WorkPath("Data\Data" + cSample.Extension), GetType(cSample)), cSample)
        Return Sample
    End Function
#End Region

    Public Event StartButtonEvent(ByVal Flag As Boolean)
    ''' <summary>
    ''' Only raises StartButtonEvent; enabling the button is left to the handlers.
    ''' </summary>
    Sub EnabledStartButton(ByVal Flag As Boolean)
        RaiseEvent StartButtonEvent(Flag)
    End Sub

    ''' <summary>
    ''' Runs a recipe-driven series of measurements. The series repeats Repeat times, each pass
    ''' walks through every column step of the CSV, and each step's spectrum is saved under
    ''' DataPath.
    ''' </summary>
    Sub AutoMeasure(ByVal DataPath As String, ByVal RecipePath As String)
        If CheckMeasure() = False Then Exit Sub      'Coverチェック

        Using Wait As New cWait("Auto Measurement")
            Dim csv As New cCSVList(RecipePath)
            ' Sample, Repeat and Idle are read from index 0, so a single keyed row for each of
            ' them is enough.
            Dim isSample As Boolean = CBool(csv("Sample", 0))
            Dim cnt As Integer = CInt(csv("Repeat", 0))
            Dim Idle As Boolean = CBool(csv("Idle", 0))

            ' One XRF entry is added, and every step reuses the first entry, XRF(0), overwriting
            ' its settings and data each time.
            DataSPC.Spectrum.AddXRF()
            With DataSPC.Spectrum
                DataSPC.Sample.Recipe = Nothing
                .Machine = Machine
                Dim x As cXRF = .XRF(0)
                For n1 As Integer = 0 To cnt - 1
                    ' Before every pass after the first, when the Sample flag is set, the device
                    ' is set idle and a blocking message box waits for the sample to be changed.
                    If isSample And n1 <> 0 Then
                        Ralvinor.DeviceXRF.Idle(True)
                        MsgBox(Resource.msg.reqSampleChange)
                    End If

                    For n2 As Integer = 0 To csv.Count - 1
                        ' The progress counter runs across all passes. For example, with 2 passes
                        ' of 3 steps, the first step of the second pass shows "4/6".
                        Wait.Status(csv.Count * n1 + n2 + 1 & "/" & cnt * csv.Count)
                        ' The name starts with the pass number in eight digits and the sample
                        ' name. The value of each setting that changes between steps is then
                        ' added, for example " 40kV" or " 100sec", so that step outputs do not
                        ' overwrite each other.
                        Dim Name As String = Format(n1 + 1, "00000000") + " " + ActiveFileName(DataSPC.Sample.Sample)

                        With x
                            .Voltage = csv("Voltage", n2)
                            .Current = csv("Current", n2)
                            .Filter1 = csv("Filter1", n2)
                            .Filter2 = csv("Filter2", n2)
                            .MeasureTime = csv("Time", n2)

                            If csv.isSingle("Voltage") = False Then Name = Name & " " & .Voltage & "kV"
                            If csv.isSingle("Current") = False Then Name = Name & " " & .Current & "mA"
                            If csv.isSingle("Filter1") = False Then Name = Name & " " & .Filter1
                            If csv.isSingle("Filter2") = False Then Name = Name & " " & .Filter2
                            If csv.isSingle("Time") = False Then Name = Name & " " & .MeasureTime & "sec"

                            ' A non-empty CheckXG message ends the whole run, not just the current
                            ' step.
                            Dim message As String = cXRF.CheckXG(CDbl(.Voltage), CDbl(.Current))
                            If isObject(message) Then
                                MsgBox(message)
                                GoTo Exit_Measure
                            End If
                        End With

                        DataSPC.Sample.DateTime = NowDate()
                        Dim mca As cMCA = StartXRF(x)
                        If IsNothing(mca) Then GoTo Exit_Measure

                        ' Polls with Flag False, which only updates timing, until ReadXRF returns
                        ' False. Cancelling in the wait window jumps to the shared exit.
                        While ReadXRF(mca, x, False)
                            If Wait.Status(x.LiveTime & "/" & x.MeasureTime, x.LiveTime / x.MeasureTime * 100) Then GoTo Exit_Measure
                            DoSleep(0.1)
                        End While
                        ' The final read with Flag True copies the raw counts into x.Raw before
                        ' calibration and saving.
                        ReadXRF(mca, x, True)
                        x.GetSystemCalibrate(DataSPC.Spectrum)
                        DataSPC.Spectrum.Make()
                        ' Each step goes to its own folder, DataPath\Name\Name plus the spectrum
                        ' extension.
                        DataSPC.Spectrum.Save(DataPath + "\" & Name & "\" & Name + cSpectrum.Extension)
                    Next
                    ' When the recipe's Idle flag is set, every pass ends with
                    ' DeviceXRF.Idle(False), whereas every exit path below ends with Idle(True).
                    If Idle Then
                        Ralvinor.DeviceXRF.Idle(False)
                    End If
                Next
            End With
' Normal completion, a generator error, a start failure and a cancel all reach this label, so
' Idle(True) runs before the wait display closes.
Exit_Measure:
            Ralvinor.DeviceXRF.Idle(True)
        End Using
    End Sub

    ''' <summary>
    ''' Makes the same cover test as CheckCover, but with the close-door message.
    ''' </summary>
    Function CheckMeasure() As Boolean
        If Ralvinor.DeviceXRF.isCover Then
            MsgBox(Resource.msg.reqCloseDoor)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Raises MeasureXRF, turns the filter names into slot numbers, then sets up and starts the
    ''' MCA. It returns Nothing after showing an error when a filter name matches no slot, and
    ''' callers treat Nothing as an aborted start.
    ''' </summary>
    Function StartXRF(ByVal XRF As cXRF) As cMCA
        RaiseEvent MeasureXRF(XRF)

        Dim n1 As Integer      'フィルター
        Dim n2 As Integer               '２次

        Dim x As cXRF = XRF
        ' Slot n holds the comma list in setting "Machine.System.Filter1" followed by n, for
        ' example "Machine.System.Filter12" for slot 2. If that list is "primaryA,primaryB" and
        ' Filter1 is "primaryB", n1 ends up as 2, because the GoTo leaves the loop variable at the
        ' matching slot.
        For n1 = 1 To 4
            For Each k As String In Split(GetSystemValue("Machine.System.Filter1" & n1, ""), ",")
                If k = XRF.Filter1 Then GoTo Exit_Loop1
            Next
        Next
        MsgBox("Filter1 Error")
        Return Nothing
Exit_Loop1:

        ' Filter2 is resolved in the same way from "Machine.System.Filter21" to
        ' "Machine.System.Filter24".
        For n2 = 1 To 4
            For Each k As String In Split(GetSystemValue("Machine.System.Filter2" & n2, ""), ",")
                If k = XRF.Filter2 Then GoTo Exit_Loop2
            Next
        Next
        MsgBox("Filter2 Error")
        Return Nothing
Exit_Loop2:

        ' The order is: cover, both filter moves, generator voltage and current, then waiting for
        ' the filters to settle before the MCA starts with the requested measure time.
        Ralvinor.DeviceXRF.Cover(True)
        Ralvinor.DeviceXRF.MoveFilter1(n1)
        Ralvinor.DeviceXRF.MoveFilter2(n2)
        Ralvinor.DeviceXRF.SetXG(CDbl(x.Voltage), CDbl(x.Current))
        Ralvinor.DeviceXRF.WaitFilter()
        Return Ralvinor.DeviceXRF.MCAStart(CDbl(x.MeasureTime), True)
    End Function

    ''' <summary>
    ''' Returns MCARead's Boolean3 unchanged; callers keep polling while it is true. Timing values
    ''' are stored as formatted strings, so a live time of 12.3456 becomes "12.35", and DeadRate5
    ''' keeps five decimals.
    ''' </summary>
    Function ReadXRF(ByVal MCA As cMCA, ByVal XRF As cXRF, ByVal Flag As Boolean) As Boolean3
        Dim isMCA As Boolean3 = Ralvinor.DeviceXRF.MCARead(MCA, XRF, Flag)
        ' DataMeasure may pass XRF as Nothing; in that case only the device read takes place.
        If isObject(XRF) Then
            With XRF
                .LiveTime = Format(MCA.LiveTime, "0.00")
                .RealTime = Format(MCA.RealTime, "0.00")
                .DeadRate = Format(MCA.DeadRate, "0.00")
                .DeadRate5 = Format(MCA.DeadRate, "0.00000")
                .ICR = MCA.ICR
                .OCR = MCA.OCR

                ' With Flag True, the MCA data replaces any earlier Raw list entirely instead of
                ' being added to it.
                If Flag Then
                    Dim raw As Integer() = MCA.Data
                    Dim mt As Double = Math.Max(1, MCA.LiveTime)
                    .Raw = New List(Of Integer)

                    For n As Integer = 0 To raw.Count - 1
                        .Raw.Add(raw(n))
                    Next
                End If
            End With
        End If
        Return isMCA
    End Function

    ''' <summary>
    ''' Text is the DataMeasure status line, and Progress is the live time as a percentage of the
    ''' measure time.
    ''' </summary>
    Public Event Progress(ByVal Text As String, ByVal Progress As Double)

#Region "2006/08/10　測定状態表示"
    Public Event Status2(ByVal Group As String, ByVal Page As String)     'Recipe名とPage名
#End Region
    Public Event MeasureXRF(ByVal XRF As cXRF)
    Public Event LockMeasure2()
    Public Event LockMeasure(ByVal Lock As Boolean)
    Public Event ShowMesaureEnd()

    Public MeasureStatus As String
    Public MeasureGroup As String
    Public MeasureTime As Double     'Exposiaonの積算時間 ms
    Public MeasureLive As Double    'Measureされた積算時間 ms
    Public MeasureTotal As Double    'Measureの積算時間 ms

    ''' <summary>
    ''' Mode 10 measures the given Group directly. Any other mode first runs a pre-measurement with
    ''' that mode's settings, lets MakeRecipe choose the group from the result, and forces Repeat to
    ''' 1. LockMeasure(True) at the start is always matched by LockMeasure(False) at Exit_Measure.
    ''' </summary>
    Sub NormalMeasure(ByVal Mode As Integer, ByVal Group As String, ByVal Repeat As Integer)
        MeasureStatus = ""
        MeasureGroup = ""

        DataSPC.Result.ClearResult()
        ' Clearing the result and the XRF list means the main measurement starts from nothing.
        DataSPC.Result.Identify2 = Nothing      'Peakが再度同定される

        DataSPC.Spectrum.XRF = New List(Of cXRF)

        MeasureLive = 0
        MeasureTime = 0
        MeasureTotal = 0

        RaiseEvent LockMeasure(True)

        If Mode <> 10 Then
            MeasureGroup = Resource.msg.PreMeasure
            RaiseEvent Status2("Pre", "")

            Dim file As New cAnalysisFile("Analysis", "Analysis" + Format(Mode, "00"))
            DataSPC.Spectrum.Machine = Machine
            DataSPC.Spectrum.AddXRF()
            Dim x As cXRF = DataSPC.Spectrum.XRF(0)
            With x
                ' When the analysis file lacks a key, the second argument is the value used. For
                ' example, a file without "Time" gives a 10-second pre-measurement.
                .Voltage = file("Voltage", "48")
                .Current = file("Current", "0.15")
                .Filter1 = file("Filter1", "primaryA")
                .Filter2 = file("Filter2", "secondaryA")
                .MeasureTime = file("Time", "10")

                MeasureLive = 0
                MeasureTime = 0
                ' MeasureTotal only holds the pre-measurement time here; MeasureSub sums the
                ' recipe's times again for the main measurement.
                MeasureTotal = CDbl(.MeasureTime)

                DataSPC.Spectrum.Build()
                Build()

                Dim mca As cMCA = StartXRF(x)
                If IsNothing(mca) Then GoTo Exit_Measure
                ' Each one-second poll copies the raw counts, so Make and Update redraw the
                ' growing spectrum. The loop ends once DataMeasure returns False, and then one
                ' last Make runs.
                While DataMeasure(mca, x, Nothing, True)
                    .Make()
                    Update()
                    DoSleep(1)
                End While
                .Make()

                Group = MakeRecipe(file, x)
                ' An empty group, because the user declined or no flow rule matched, skips the
                ' main measurement, and only the unlock event is raised.
                If Group = "" Then GoTo Exit_Measure
                Repeat = 1
            End With
        End If

        ' LockMeasure2 is raised in both cases; ShowMesaureEnd is raised only when MeasureSub
        ' finished without an abort.
        If MeasureSub(Group, Repeat) Then   'メインスペクトル測定を一通り実施
            RaiseEvent LockMeasure2()
            RaiseEvent ShowMesaureEnd()
        Else
            RaiseEvent LockMeasure2()
        End If

Exit_Measure:
        RaiseEvent LockMeasure(False)
    End Sub

    '-----------------------------------------------------------------------------------------
    '測定(管理) 
    '-----------------------------------------------------------------------------------------
    Sub ControlMeasure()
        While True
            RaiseEvent LockMeasure(True)

            With DataSPC.Spectrum
                DataSPC.Sample.Sample = Nothing
                DataSPC.Sample.Comment = Nothing

                .Control = Nothing
                .XRF = New List(Of cXRF)
            End With
            DataSPC.Result = New cResult
            DataSPC.Sample.DateTime = NowDate()

            ' A failed or aborted MeasureSub goes through RaiseLockMeasure(False), so that
            ' LockMeasure2 is raised before LockMeasure(False), the same order as the success
            ' path.
            If Not MeasureSub("Control", 1) Then      'メインスペクトル測定を一通り実施
                RaiseLockMeasure(False)
                Exit While
            End If

            ' The file name is "Control\" followed by the measurement date and time to the second.
            ' ControlFile keeps it so that Measure2 can stamp later spectra with it.
            Dim name As String = "Control\" + Format(CDate(DataSPC.Sample.DateTime), "yyyyMMdd_HHmmss")
            ControlFile.Text = name
            ' The extension is taken from the current DataSPC.Path, so the saved file has the same
            ' type as the one loaded.
            DataSPC.Save(mTool.DataPath(name) + System.IO.Path.GetExtension(DataSPC.Path))
            DataSPC.SaveDataBase(False)

            RaiseEvent LockMeasure2()
            RaiseEvent LockMeasure(False)
            ' Another run starts only when the result dialog returns Retry.
            If ShowControlResult() = False Then Exit While
        End While
    End Sub

    ''' <summary>
    ''' Returns False, which ends the control loop, when there are no peaks at all. Otherwise it
    ''' shows the Pb and Cd values next to their configured ranges and returns True only when the
    ''' user chooses Retry.
    ''' </summary>
    Function ShowControlResult() As Boolean
        If IsNothing(DataSPC.Spectrum.Peak) Then Return False

        Dim Dialog As XRFControlResult = New XRFControlResult()

        Dim Pb As String = "", Cd As String = ""
        For Each Peak As cPeakXRF In DataSPC.Spectrum.Peak
            ' A missing Pb or Cd peak leaves "", which Val turns into 0 for the range check.
            If Peak.Name = "Pb" Then Pb = Peak.Value
            If Peak.Name = "Cd" Then Cd = Peak.Value
        Next
        Dim x As Double
        Dim b As Boolean

        ' "PbRange" and "CdRange" are "low,high" strings, defaulting to "0,1", and need at least
        ' two fields because v(1) is read.
        Dim v As String() = Split(GetSpecialValue("PbRange", "0,1"), ",")
        Dim m1 As String = v(0)
        Dim m2 As String = v(1)
        v = Split(GetSpecialValue("CdRange", "0,1"), ",")
        Dim c1 As String = v(0)
        Dim c2 As String = v(1)

        Dialog.ResultMessage1.Visible = True
        Dialog.ResultMessage1.Text = "Pb  " + Pb + "   (" + m1 + " < x < " + m2 + ")"
        x = Val(Pb)
        ' When RangeCheck returns True for a value, its line turns yellow and b is set. Any such
        ' value shows the error message and the Retry button instead of the success message.
        If RangeCheck(Val(m1), x, Val(m2)) Then
            Dialog.ResultMessage1.BackColor = Color.Yellow
            b = True
        End If
        Dialog.ResultMessage2.Visible = True
        Dialog.ResultMessage2.Text = "Cd  " + Cd + "   (" + c1 + " < x < " + c2 + ")"
        x = Val(Cd)
        If RangeCheck(Val(c1), x, Val(c2)) Then
            Dialog.ResultMessage2.BackColor = Color.Yellow
            b = True
        End If
        Dialog.SuccessMessage.Visible = Not b

        Dialog.ErrorMessage.Visible = b
        Dialog.RetryButton.Visible = b
        Return Dialog.ShowDialog() = DialogResult.Retry
    End Function
    '-----------------------------------------------------------------------------------------
    '管理測定２
    '-----------------------------------------------------------------------------------------
    Function Measure2(ByVal Group As String, ByVal Repeat As Integer) As Boolean
        DataSPC.Spectrum.Control = ControlFile.Text
        DataSPC.Sample.DateTime = NowDate()
        DataSPC.Spectrum.XRF = New List(Of cXRF)
        Measure = CInt(MeasureSub(Group, Repeat))
    End Function

    '-----------------------------------------------------------------------------------------
    'サブ測定
    '-----------------------------------------------------------------------------------------
    Sub GetPicture()
        If isObject(DataSPC.Picture) Then DataSPC.Picture.Dispose()
        For i As Integer = 0 To 9
            DataSPC.Picture = Ralvinor.DeviceXRF.GetCamera
            If isObject(DataSPC.Picture) Then Exit For
            DoSleep(0.1)
        Next
    End Sub

    Public Event Camera2(ByVal Active As Boolean)
    Public Event Wait(ByVal Wait As Boolean)
    ''' <summary>
    ''' Unlocking raises LockMeasure2 before LockMeasure(False); locking raises only
    ''' LockMeasure(True).
    ''' </summary>
    Sub RaiseLockMeasure(ByVal Flag As Boolean)
        If Flag = False Then RaiseEvent LockMeasure2()
        RaiseEvent LockMeasure(Flag)
    End Sub

    ''' <summary>
    ''' Builds a table with nine quantity rows in AddY order and one column per XRF entry, followed
    ''' by a column of units. The last argument of each Add is the row index. When the spectrum has
    ''' no XRF list, the list comes back empty.
    ''' </summary>
    Function MakeMonitor() As cList
        Dim List As cList = New cList
        If isObject(DataSPC.Spectrum.XRF) Then
            With List
                .AddY("", "Live Time", True)
                .AddY("", "Real Time", True)
                .AddY("", "Dead Rate", True)
                .AddY("", "ICR", True)
                .AddY("", "OCR", True)
                .AddY("", "Voltage", True)
                .AddY("", "Current", True)
                .AddY("", "Filter1", True)
                .AddY("", "Filter2", True)

                Dim n As Integer = 1
                For Each Xrf As cXRF In DataSPC.Spectrum.XRF
                    .AddX("", Xrf.Name, Nothing, Nothing, True)
                    .Add(Xrf.LiveTime, , , , , , 0)
                    .Add(Xrf.RealTime, , , , , , 1)
                    .Add(Xrf.DeadRate, , , , , , 2)
                    .Add(Xrf.ICR, , , , , , 3)
                    .Add(Xrf.OCR, , , , , , 4)
                    .Add(Xrf.Voltage, , , , , , 5)
                    .Add(Xrf.Current, , , , , , 6)
                    .Add(Xrf.Filter1, , , , , , 7)
                    .Add(Xrf.Filter2, , , , , , 8)
                Next
                .AddX("", "", Nothing, Nothing, True)
                .Add("sec", , , , , , 0)
                .Add("sec", , , , , , 1)
                .Add("%", , , , , , 2)
                .Add("cps", , , , , , 3)
                .Add("cps", , , , , , 4)
                .Add("kV", , , , , , 5)
                .Add("mA", , , , , , 6)
                .Add("", , , , , , 7)
                .Add("", , , , , , 8)
            End With
        End If
        Return List
    End Function

    ''' <summary>
    ''' Monitor, Element and Engine are shared with DataMeasure. Element being Nothing or not drives
    ''' the alternation between acquisition and analysis in MeasureSub.
    ''' </summary>
    Public Monitor As cList
    Public Element As cXRFElement
    Public Engine As cXRFEngine()
    ''' <summary>
    ''' Loads the group's recipe and measures every XRF entry that has no raw data yet. Analysis
    ''' runs repeatedly while counts are still coming in. At the end it finalises calibration, runs
    ''' the spectrum and result analysis, and returns True; it returns False on a start failure or
    ''' an abort.
    ''' </summary>
    Function MeasureSub(ByVal GroupName As String, ByVal Repeat As Integer) As Boolean

        'ここからはGroupごとの測定

#Region "2006/08/10　測定状態表示"
        MeasureGroup = Resource.msg.MainMeasure + ":" + GroupName
#End Region

        DataSPC.Result = cResult.LoadRecipe(GroupName)
        DataSPC.Spectrum.Recipe = GroupName

        DataSPC.Spectrum.Machine = Machine
        ' Repeat 3 gives passes 0 to 2, and Repeat -1 gives up to 10001 passes, ended by the
        ' sample-change prompt. Repeat 0 gives no passes but still reaches the final analysis.
        For n1 As Integer = 0 To CInt(IIf(Repeat = -1, 10000, Repeat - 1))
            ' MakeLorbevio runs first in each pass, and the entries iterated below are whatever it
            ' leaves in DataSPC.Spectrum.XRF.
            DataSPC.MakeLorbevio()

            MeasureTotal = 0
            MeasureTime = 0
            For Each x As cXRF In DataSPC.Spectrum.XRF
                ' MeasureTotal is the sum of the measure times of all entries in the pass,
                ' including entries that already have data and are skipped below.
                MeasureTotal = MeasureTotal + Val(x.MeasureTime)
            Next

            DataSPC.Result.ClearResult()
            DataSPC.Result.Identify2 = Nothing
            DataSPC.Sample.Recipe = GroupName             'ResultからばらないようにResultをしぼる

            Build()
            Element = Nothing

            For Each Xrf As cXRF In DataSPC.Spectrum.XRF             'メインスペクトル測定を一通り実施

                ' Entries that already hold raw counts are not measured again, but their time is
                ' still added to MeasureTime.
                If Xrf.Raw.Count = 0 Then       '---------------これは、新しい物質を見つけたら、Xrfを増やして測定
                    Dim First As Boolean = True
                    RaiseEvent Status2(GroupName, Xrf.Name)      '2006/08/10

                    System.Windows.Forms.Application.DoEvents()

                    Dim mca As cMCA = StartXRF(Xrf)
                    If IsNothing(mca) Then
                        Ralvinor.DeviceXRF.Idle(True)
                        Return False
                    End If
                    Dim Live As Double = 3
                    Dim mt As Double
                    Xrf.GetSystemCalibrate(DataSPC.Spectrum)         '機器較正取り込み
                    Dim Fast As Boolean = True

                    ' The first pass has Element Nothing, so DataMeasure copies the raw counts,
                    ' its return value becomes Fast, and a new Element starts Execute. Later
                    ' passes read again and skip ahead while Element.Busy. Once the analysis is
                    ' done, its results are applied and Element is cleared. If the data that
                    ' analysis used came after acquisition had ended, with Fast False, the loop
                    ' stops; otherwise a fresh analysis starts.
                    While True
                        ' This read passes XRF as Nothing, so it updates timing and progress
                        ' without touching the raw counts.
                        DataMeasure(mca, Nothing, DataSPC.Spectrum, False)
                        If isObject(Element) Then
                            If Element.Busy Then GoTo Check_Abort
                            DataSPC.Spectrum.ResultExecute(Element, Engine)   '----------------spc.Result 最初の物質
                            DataSPC.Result.Identify2 = ""
                            DataSPC.Result.Execute(DataSPC.Spectrum, DataSPC.Sample)
                            Update()

                            Element = Nothing

                            If Fast = False Then Exit While
                        End If

                        If IsNothing(Element) Then
                            Fast = DataMeasure(mca, Xrf, DataSPC.Spectrum, True)
                            Element = DataSPC.Spectrum.NewElement
                            Engine = DataSPC.Spectrum.NewEngine
                            Element.Execute(Engine, DataSPC.Spectrum.Balance)
                        End If

Check_Abort:
                        ' The abort check runs on every pass of the loop. An abort sets the device
                        ' idle and returns False without the final analysis.
                        If Abort() Then
                            Ralvinor.DeviceXRF.Idle(True)
                            Return False
                        End If
                        DoSleep(0.1)
                    End While
                End If

                ' MeasureTime holds the measure time of the entries that are finished, which lets
                ' progress displays add MeasureLive for the entry in progress.
                MeasureTime += CDbl(Xrf.MeasureTime)
                MeasureLive = 0
            Next

            If Repeat <> 1 Then
            End If
            ' In endless mode, each pass ends with the device idle and the camera shown. No ends
            ' all passes, and Yes takes a new picture before the next pass.
            If Repeat = -1 Then
                Ralvinor.DeviceXRF.Idle(True)
                RaiseEvent Camera2(True)

                If MsgBox(Resource.msg.askPutSampleChange, MsgBoxStyle.YesNo) = MsgBoxResult.No Then GoTo Exit_Loop

                GetPicture()
                RaiseEvent Camera2(False)
            End If
        Next
Exit_Loop:

        ' With more than one pass, each entry's DeadRate is recalculated from its final LiveTime
        ' and RealTime.
        If Repeat <> 1 Then
            Dim tech As New cSpectrum
            For i As Integer = 0 To Repeat - 1
            Next

            Dim xx As cXRF
            For Each xx In DataSPC.Spectrum.XRF
                xx.DeadRate = MakeDeadRate(CDbl(xx.LiveTime), CDbl(xx.RealTime))
            Next
        End If

        ' Energy calibration is written from the first entry unless the spectrum carries a control
        ' file name. ControlMeasure clears Control to Nothing, which compares equal to "", so it
        ' is still calibrated.
        If DataSPC.Spectrum.Control = "" Then DataSPC.Spectrum.XRF(0).DataEnergyCalibration(False, DataSPC.Spectrum)          'Dataに入力
        Monitor = Nothing
        DataSPC.Spectrum.Execute()
        DataSPC.Result.Execute(DataSPC.Spectrum, DataSPC.Sample)
        Update()
        DataSPC.Spectrum.Build()

        Ralvinor.DeviceXRF.Idle(True)
        Return True
    End Function

    '-----------------------------------------------------------------------------------------
    '特殊処理
    '-----------------------------------------------------------------------------------------
    Public Event AbortEvent(ByRef Flag As Boolean)
    ''' <summary>
    ''' Returns False unless an AbortEvent handler sets the ByRef flag, so with no handler a
    ''' measurement never aborts.
    ''' </summary>
    Function Abort() As Boolean
        Dim b As Boolean
        RaiseEvent AbortEvent(b)
        Return b
    End Function
    Public Event QuickEvent(ByRef Flag As Boolean)
    ''' <summary>
    ''' Works like Abort. DataMeasure copies the answer into MCA.Quick on every read.
    ''' </summary>
    Function Quick() As Boolean
        Dim b As Boolean
        RaiseEvent QuickEvent(b)
        Return b
    End Function
    ''' <summary>
    ''' Computes features from the pre-measured spectrum as set out in the analysis file, writes
    ''' them to ROI.txt, and then checks the Flow00 to Flow99 rules in order. The group name of the
    ''' first rule that passes is returned, and "" is returned when none pass or the user declines.
    ''' </summary>
    Function MakeRecipe(ByVal AnalysisFile As cAnalysisFile, ByVal XRF As cXRF) As String
        Dim Name As String = ""
        'ここからはArg
        '------------重要！
        'Scatter

        Dim v() As String
        Dim List As New Dictionary(Of String, String)

        v = Split(AnalysisFile("Scatter", ""), ",")
        ' Scatter is the background over the "low,high" range. Every later ROI and peak value
        ' except CompB is divided by it, so a net 500 over a scatter of 2000 is stored as 0.25.
        Dim Scatter As Double = XRF.CalcBGROI(CDbl(v(0)), CDbl(v(1)))
        List.Add("Scatter", CStr(Scatter))

        Dim AllPeak As Double = 0

        v = Split(AnalysisFile("AllPeak", ""), ",")
        ' AllPeak holds "low,high" pairs whose net counts are summed; four numbers give two
        ' ranges, i = 0 and 1.
        For i As Integer = 0 To CInt((v.Count / 2) - 1)
            AllPeak = AllPeak + XRF.CalcNetROI(CDbl(v(i * 2)), CDbl(v(i * 2 + 1)))
        Next
        List.Add("AllPeak", CStr(AllPeak / Scatter))

        '------------重要！
        'CompB
        Dim CmopB As Double = 0

        v = Split(AnalysisFile("CompB", ""), ",")
        ' CompB is the ratio of two net ranges given as four numbers and is not divided by
        ' Scatter.
        List.Add("CompB", CStr(XRF.CalcNetROI(CDbl(v(0)), CDbl(v(1))) / XRF.CalcNetROI(CDbl(v(2)), CDbl(v(3)))))

        '------------重要！
        'ROI
        Dim MaxValue As Double = 0
        Dim MaxPeak As String = ""

        ' Keys ROI00 to ROI100 are read. Only entries with exactly three fields, name,low,high,
        ' are used. A name that repeats a key already in List makes Dictionary.Add throw.
        For n1 As Integer = 0 To 100
            v = Split(Trim(AnalysisFile("ROI" & Format(n1, "00"), "")), ",")
            If v.Length = 3 Then List.Add(v(0), CStr(XRF.CalcNetROI(CDbl(v(1)), CDbl(v(2))) / Scatter))
        Next

        'Peak
        For n1 As Integer = 0 To 100
            Dim w As String() = Split(Trim(AnalysisFile("Peak" & Format(n1, "00"), "")), ",")

            ' Peaks are read in the same way, and the largest normalised value is tracked. MaxPeak
            ' stays "" unless some peak value is above 0.
            If w.Length = 3 Then                          '何もないものは無視  無限ﾙｰﾌﾟ
                Dim PeakValue As Double = XRF.CalcNetROI(CDbl(w(1)), CDbl(w(2))) / Scatter
                List.Add(w(0), CStr(PeakValue))

                If MaxValue < PeakValue Then
                    MaxPeak = w(0)
                    MaxValue = PeakValue
                End If
            End If
        Next

        List.Add("MaxPeak", MaxPeak)
        List.Add("MaxValue", CStr(MaxValue))

        ' Every computed key and value is written as one CSV line in WorkPath ROI.txt, replacing
        ' the file's earlier contents.
        Using File As New cFile(WorkPath("ROI.txt"), OpenMode.Output)
            For Each Key As String In List.Keys
                File.Write(CSV(Key, List(Key)))
            Next
        End Using

        '------------重要！
        'Flow

        For n0 As Integer = 0 To 99
            ' A rule has the form "Group;Peak;key,min,max;...". For example,
            ' "GroupA;Fe;Scatter,100,;CompB,,0.5" is chosen when Scatter is at least 100, CompB is
            ' at most 0.5 and the largest peak is Fe.
            Dim Line As String = Trim(AnalysisFile("Flow" & Format(n0, "00"), ""))
            If Line <> "" Then
                Dim W As String() = Split(Line, ";")
                ' A rule with one field selects its group unconditionally but asks for
                ' confirmation first, with IdleTimer ticking during the prompt. Answering No makes
                ' the whole function return "".
                If W.Count = 1 Then     'フローの１行目が１個なら各自起動

                    Name = W(0)       'Line
                    IdleTimer.Interval = 1000
                    IdleTimer.Start()
                    If MsgBox(Resource.msg.XRFAutoAlDetect, MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                        IdleTimer.Stop()
                        Return ""
                    End If
                    IdleTimer.Stop()
                    Exit For
                End If
                For n1 As Integer = 2 To W.Count - 1
                    Dim w1 As String() = Split(W(n1), ",")
                    Dim vv As String = ""

                    ' Conditions that name a key missing from List, or that leave min or max
                    ' blank, are ignored. The value must be at least min and at most max,
                    ' otherwise the next rule is tried.
                    If List.TryGetValue(w1(0), vv) Then
                        If Trim(w1(1)) <> "" Then
                            If CDbl(vv) < Val(w1(1)) Then
                                GoTo Exit_Loop
                            End If
                        End If
                        If Trim(w1(2)) <> "" Then
                            If CDbl(vv) > Val(w1(2)) Then
                                GoTo Exit_Loop
                            End If
                        End If
                    End If
                Next
                ' A blank peak field accepts any largest peak; otherwise it must equal MaxPeak
                ' exactly.
                If (W(1) <> MaxPeak) And (W(1) <> "") Then GoTo Exit_Loop
                If W.Count >= 1 Then
                    Name = W(0)       'Line
                    Exit For
                End If
            End If
Exit_Loop:
        Next
        Return Name
    End Function


    Public Event DemoEvent(ByRef Demo As String)
    ''' <summary>
    ''' Returns the demo data name set by a DemoEvent handler, or "" when no handler sets one.
    ''' </summary>
    Function DemoData() As String
        Dim Demo As String = ""
        RaiseEvent DemoEvent(Demo)
        Return Demo
    End Function
    ''' <summary>
    ''' Called by DataMeasure after every read that has an XRF entry; the base version does nothing.
    ''' </summary>
    Public Overridable Sub SetDataMeasure(ByVal Lorbevio As cSpectrum, ByVal xrf As cXRF)

    End Sub

    '-----------------------------------------------------------------------------------------
    '任意用の定義 Fast=True Without Read
    '-----------------------------------------------------------------------------------------
    Function DataMeasure(ByVal MCA As cMCA, ByVal XRF As cXRF, ByVal Lorbevio As cSpectrum, ByVal Flag As Boolean) As Boolean
        ' The MCA index is the number after the first three characters of the XRF name, minus 1.
        ' For example, a name whose tail is "2" gives index 1.
        If isObject(Lorbevio) Then MCA.Recipe = Lorbevio.Recipe
        If isObject(XRF) Then MCA.Index = CInt(XRF.Name.Substring(3) - 1)

        ' The raw counts are always requested here. Whether they reach an entry depends on XRF
        ' being Nothing or not, because ReadXRF only copies into a non-null entry.
        Dim isMCA As Boolean = ReadXRF(MCA, XRF, True)
        If isObject(XRF) Then SetDataMeasure(Lorbevio, XRF)
        '------------------------------------------------------------------------
        '実測定
        '------------------------------------------------------------------------
        MCA.Quick = Quick()
        ' For example, a live time of 5.4 s out of 10, a dead rate of 12.3, ICR 3000 and OCR 2600
        ' give "5/10sec (12.30%) ICR:3000 OCR:2600".
        Dim text As String = Format(Val(MCA.LiveTime), "0") + "/" + Format(Val(MCA.MeasureTime), "0") + "sec"
        text = text + " (" + Format(MCA.DeadRate, "0.00") + "%)"
        text = text + " ICR:" + CStr(MCA.ICR)
        text = text + " OCR:" + CStr(MCA.OCR)

        ' The monitor table is rebuilt on every read, so it always shows the latest timing of
        ' every entry.
        Monitor = MakeMonitor()
        RaiseEvent Progress(text, MCA.LiveTime / MCA.MeasureTime * 100)

        MeasureStatus = Resource.msg.Measure + " " + CStr(MCA.LiveTime) + "/" + CStr(MCA.MeasureTime) + "sec"
        MeasureLive = MCA.LiveTime

        ' With Flag set and a demo name supplied by DemoEvent, the entry's raw counts and
        ' calibration are replaced by those of the same-named entry in the demo spectrum, falling
        ' back to its first entry. The spectrum's comment, machine, certify and balance are also
        ' copied. Without a demo name, the system calibration is applied through SetCalibration.
        If Flag And isObject(XRF) Then
            Dim Path As String = ""
            RaiseEvent DemoEvent(Path)
            If Path <> "" Then
                Dim Tech As cSpectrum = cSpectrum.Load3(BasePath(Path + cSpectrum.Extension))
                XRF.Raw.Clear()
                Dim x1 As cXRF = Tech.XRF(0)
                For Each x2 As cXRF In Tech.XRF 'Name 含水率A13などを発見。A1の測定を繰り返して測定する為。
                    If XRF.Name = x2.Name Then
                        x1 = x2
                    End If
                Next
                Dim rate As Double = Math.Max(0.1, MCA.LiveTime) / CDbl(x1.LiveTime)
                For i As Integer = 0 To x1.Raw.Count - 1
                    XRF.Raw.Add(x1.Raw(i))
                Next
                XRF.CalibrateEA = x1.CalibrateEA
                XRF.CalibrateEB = x1.CalibrateEB
                XRF.CalibrateRA = x1.CalibrateRA
                XRF.CalibrateRB = x1.CalibrateRB
                XRF.BuildEngine(DataSPC.Spectrum)

                If isObject(Lorbevio) Then
                    Lorbevio.Comment = Tech.Comment
                    Lorbevio.Machine = Tech.Machine
                    Lorbevio.Certify = Tech.Certify
                    Lorbevio.Balance = Tech.Balance
                End If
            Else
                SetCalibration(XRF)    '機械の較正値をxrfから代入
            End If
        End If
        Return isMCA
    End Function

    ''' <summary>
    ''' Overridable hook; the base version loads the system calibration into the entry for the
    ''' current spectrum.
    ''' </summary>
    Public Overridable Sub SetCalibration(ByVal XRF As cXRF)
        XRF.GetSystemCalibrate(DataSPC.Spectrum)    '普段はShowSystemCalibrationで。
    End Sub

    '----------------------------------------------------------------------------------
    'Check
    '----------------------------------------------------------------------------------
    Function CheckCover() As Boolean
        If Ralvinor.DeviceXRF.isCover() Then
            MsgBox(Resource.msg.CloseCover)
            Return False
        End If
        Return True
    End Function


    ''' <summary>
    ''' The interval in days comes from "Machine.XGAging.Day", default 7. With a last date 3 days
    ''' ago it returns at once; after 8 days it records the current time and offers aging. Exactly 7
    ''' days still counts as within the interval, because the test is &lt;=.
    ''' </summary>
    Sub CheckXGAging()
        Dim xrd As Integer = CInt(Val(GetSystemValue("Machine.XGAging.Day", CStr(7))))      '基本は1週間（7日）に１度

        ' The current time is stored once the interval has passed, before the prompt. A declined
        ' prompt is therefore not repeated until the interval has passed again.
        Dim Last As String = XGAgingDate.Text

        ' An empty stored date means aging has never been recorded, so the prompt is offered at
        ' once.
        If Last <> "" Then       '以前にTrialとかあった時の為チェック
            If Now.Subtract(CDate(Last)).TotalDays <= xrd Then Exit Sub
        End If
        XGAgingDate.Text = CStr(Now)

        If MsgBox(Resource.msg.askXGAging, MsgBoxStyle.YesNo, "Message") = MsgBoxResult.Yes Then
            XGAging2()
        End If
    End Sub

    ''' <summary>
    ''' Runs the aging programme from settings Item00 to Item99, each holding "kV,mA,minutes", and
    ''' holds each step for its time while showing progress. The device goes idle with the result,
    ''' which is False only when the user cancels.
    ''' </summary>
    Sub XGAging2()
        ' The close-door prompt repeats for as long as the cover stays open, and answering No
        ' cancels aging before the generator is set.
        While Ralvinor.DeviceXRF.isCover
            If MsgBox(Resource.msg.reqCloseDoor, MsgBoxStyle.YesNo, "Message") = MsgBoxResult.No Then Exit Sub
        End While

        Dim kvList As New List(Of Double)
        Dim maList As New List(Of Double)
        Dim timeList As New List(Of Double)
        Dim total As Double
        For i As Integer = 0 To 99
            Dim value As String = GetSystemValue("Machine.XGAging.Item" + Format(i, "00"), "")
            If value <> "" Then
                Dim xxx As String() = Split(value, ",")
                kvList.Add(CDbl(xxx(0)))
                maList.Add(CDbl(xxx(1)))
                timeList.Add(CDbl(xxx(2)))
                ' total is the whole programme in seconds. For example, the items "30,0.1,5" and
                ' "50,0.2,10" give 900.
                total = total + (Val(xxx(2)) * 60)
            End If
        Next

        Using Wait As New cWait(Resource.msg.XGAging, False)
            Dim isAgingOK As Boolean = True
            Dim st As Date = Now

            For i As Integer = 0 To timeList.Count - 1
                Ralvinor.DeviceXRF.SetXG(kvList(i), maList(i))
                Dim message As String = CStr(i + 1) + "/" + CStr(timeList.Count) + " " + CStr(kvList(i)) + "kV " + CStr(maList(i)) + "mA " + CStr(timeList(i)) + "min"
                Dim st2 As Date = Now
                ' Each step is timed from its own start, while the progress shown is the time
                ' elapsed since the whole programme began. Readings are taken once a second from
                ' GetXG.
                While Now.Subtract(st2).TotalSeconds < timeList(i) * 60
                    Dim Seconds As Integer = CInt(Now.Subtract(st).TotalSeconds)
                    Dim kv, ma As Double
                    Ralvinor.DeviceXRF.GetXG(kv, ma)
                    If Wait.Status(message + "  " + CStr(Seconds) + "/" + CStr(total) + "sec " + CStr(kv) + "kV " + CStr(ma) + "mA", Seconds / total * 100) Then
                        isAgingOK = False
                        GoTo Exit_Loop
                    End If
                    DoSleep(1)
                End While
            Next
' A programme with no items skips the loop and goes straight to Idle(True).
Exit_Loop:
            Ralvinor.DeviceXRF.Idle(isAgingOK)
        End Using
    End Sub

    '-----------------------------------------------------------------------------------------
    '波形チェック
    '-----------------------------------------------------------------------------------------
    Public Event DrawXRFEvent(ByVal Canvas As cCanvas, ByVal Graph As cGraph, ByVal XRF As cXRF)

    ''' <summary>
    ''' Passes the spectrum's draw requests to this class's handlers, so the UI only has to
    ''' subscribe to cMachine.
    ''' </summary>
    Private Sub Lorbevio_DrawXRFEvent(ByVal Canvas As cCanvas, ByVal Graph As cGraph, ByVal XRF As cXRF) Handles DataSPC.DrawXRFEvent
        RaiseEvent DrawXRFEvent(Canvas, Graph, XRF)
    End Sub

    ''' <summary>
    ''' Runs once a second while MakeRecipe's confirmation box is open, making one GetXG call to the
    ''' device on each tick.
    ''' </summary>
    Private Sub IdleTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
                   IdleTimer.Tick
        Dim Kv, Ma As Double
        Ralvinor.DeviceXRF.GetXG(Ma, Kv)
    End Sub
End Class
