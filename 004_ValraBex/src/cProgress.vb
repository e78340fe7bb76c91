' Drives measurements on an external MachineSPC process by exchanging XML files: each request is
' saved to Command.xml and the reply is read back from Result.xml. Constructing an instance
' disables the owning dialog, starts the monitor process if needed and claims the shared machine
' flag. Until Start is called, the measurement methods send only Check commands; after it, they
' send Execute and poll with Busy commands until the reply's Result is 0. Dispose releases the
' flag and restores the dialog and buttons, so callers wrap the whole run in Using.
Imports System.IO

Public Class cProgress
    Implements IDisposable
    ''' <summary>
    ''' Process-wide claim on the machine, set by Ready2 and cleared first thing in Dispose.
    ''' </summary>
    Public Shared Use As Boolean
    ''' <summary>
    ''' Refuses while any instance holds the machine; otherwise asks a running monitor to close.
    ''' </summary>
    Public Shared Sub CloseCheck()
        If Use Then
            Throw New Exception(Resource.msg.errUseMachine)
        Else
            CloseMonitor()
        End If
    End Sub
    Public WithEvents Master As cDialog
    Public WithEvents StartButton As cAction
    Public WithEvents StopButton As cAction
    Public WithEvents Profile As cProfileSPC
    ''' <summary>
    ''' Both defaults are overridden in Ready2 by per-form language settings, and both are forced
    ''' off in debug mode.
    ''' </summary>
    Public AskStart As Boolean = False
    Public AskStop As Boolean = False


    ''' <summary>
    ''' Filled lazily by Active on its first call. MachineSPCPath is reset to Nothing when the
    ''' executable is missing, so the next call builds the paths again.
    ''' </summary>
    Public Shared MachineSPCPath As String
    Public Shared MachinePath, CommandPath, ResultPath, WatchDogPath As String

    'Form//////////////////////////////////////////////////////

    Public Sub New(ByVal Name As String, ByVal Title As String, ByVal Form As Windows.Forms.Form)
        ' This constructor only builds a wait dialog with a fixed width of 500; it neither calls
        ' Ready2 nor sets Master.
        WaitForm = New cDialog(Name, Title, 500, 0)
    End Sub
    Public Sub New(ByVal Master As cDialog, Optional ByVal StartButton As cAction = Nothing, Optional ByVal StopButton As cAction = Nothing, Optional ByVal Profile As cProfile = Nothing)
        NewSub(Master, StartButton, StopButton, Profile)
    End Sub
    ''' <summary>
    ''' The dialog is disabled and Stop is enabled for the duration of the run. Dispose reverses
    ''' each of these settings.
    ''' </summary>
    Public Sub NewSub(ByVal Master As cDialog, Optional ByVal StartButton As cAction = Nothing, Optional ByVal StopButton As cAction = Nothing, Optional ByVal Profile As cProfile = Nothing)
        Me.Master = Master
        Me.Master.Active = False
        Me.StartButton = StartButton
        Me.StopButton = StopButton
        Me.Profile = Profile
        If isObject(StartButton) Then StartButton.Active = False
        If isObject(StopButton) Then StopButton.Active = True
        ' Starts the monitor when it is missing. Ready2 then throws if another instance holds the
        ' machine, and in that case Dispose has already run.
        Active()
        Ready2()
    End Sub

    Public Overridable Sub Dispose() Implements System.IDisposable.Dispose
        ' Cleared before anything else, so the machine is released even if a later step throws.
        Use = False
        ' ActiveLock is true only after Ready2 succeeded and while the monitor process was still
        ' found, so this closing Action is never sent to a process known to be gone.
        If ActiveLock Then Action(Nothing, False)
        Master.Active = True
        If isObject(StartButton) Then StartButton.Active = True
        If isObject(StopButton) Then StopButton.Active = False
        Master.Status = ""
        Master = Nothing
        StartButton = Nothing
        StopButton = Nothing
        ' WaitForm is only set by the three-argument constructor; closing it hands focus back to
        ' its owner form.
        If isObject(WaitForm) Then
            Dim Owner As Windows.Forms.Form = WaitForm.Form.Owner
            WaitForm.Form.Close()
            Owner.Enabled = True
            Owner.Activate()
        End If
    End Sub
    'Machine///////////////////////////////////////////////////

    Public Shared Function Active() As Boolean
        ' Returns True only when MachineSPC.exe exists, launching it with /Monitor if no such
        ' process is found. Shell is called without waiting, so the process may still be starting
        ' when this returns.
        If isNothing(MachineSPCPath) Then
            MachineSPCPath = Path.Combine(Path.GetDirectoryName(ProgramPath("")), "MachineSPC", "MachineSPC.exe")
            MachinePath = ProgramPath("Machine")
            CreateDirectory(MachinePath, True)
            CommandPath = Path.Combine(MachinePath, "Command.xml")
            ResultPath = Path.Combine(MachinePath, "Result.xml")
            WatchDogPath = Path.Combine(MachinePath, "WatchDog.txt")
            If Not File.Exists(MachineSPCPath) Then MachineSPCPath = Nothing
        End If
        If isObject(MachineSPCPath) Then
            If Not isProcess() Then Shell(MachineSPCPath & " /Monitor", AppWinStyle.NormalFocus, False, -1)
            Return True
        End If
    End Function
    ''' <summary>
    ''' True when a process named MachineSPC exists. Under /proc, a read that fails (for example
    ''' because the process already exited) is ignored and the scan moves on.
    ''' </summary>
    Public Shared Function isProcess() As Boolean
        Dim p() As Process = Process.GetProcessesByName("MachineSPC")
        ' mono では MachineSPC.exe も mono のプロセスなので、コマンド行（/proc/*/cmdline）で探す
        If p.Count = 0 AndAlso Directory.Exists("/proc") Then
            For Each Folder As String In Directory.GetDirectories("/proc")
                Try
                    If File.ReadAllText(Path.Combine(Folder, "cmdline")).Contains("MachineSPC.exe") Then Return True
                Catch ex As Exception
                End Try
            Next
        End If
        Return p.Count <> 0
    End Function
    ''' <summary>
    ''' Unlike Command, this writes the request without clearing or waiting for Result.xml.
    ''' </summary>
    Public Shared Function ShowMonitor() As Boolean
        If Active() Then
            Dim Item As New iCommand(iCommandEnum.ShowMonitor, Nothing)
            SaveXML(CommandPath, Item)
            Return True
        End If
    End Function
    ''' <summary>
    ''' Returns False without writing anything when no monitor process is running.
    ''' </summary>
    Public Shared Function CloseMonitor() As Boolean
        If isProcess() Then
            If Active() Then
                Dim Item As New iCommand(iCommandEnum.CloseMonitor, Nothing)
                SaveXML(CommandPath, Item)
                Return True
            End If
        End If
    End Function

    'Progress////////////////////////////////////////////////////////////
    Private Sub StopButton_Click() Handles StopButton.Action
        ' With AskStop, the button stays active when the user answers No, so Abort keeps returning
        ' False.
        If AskStop Then
            If Master.YesNoBox(Resource.msg.AskProcessStop) Then
                StopButton.Active = False
            End If
        Else
            StopButton.Active = False
        End If
    End Sub
    ''' <summary>
    ''' True once the Stop button has been deactivated by its click handler. It is False when no
    ''' Stop button was given.
    ''' </summary>
    Public Function Abort() As Boolean
        If isObject(StopButton) Then
            Return Not StopButton.Active
        End If
    End Function
    Public Sub Status(ByVal Text As String)
        Master.Status = Text
    End Sub
    Public Sub DoSleep(Optional ByVal Time As Double = 1)
        Basic.DoSleep(Time)
    End Sub
    ''' <summary>
    ''' Stamp taken by MakeNowDate; MakeAutoPath formats it, so MakeNowDate must run first.
    ''' </summary>
    Public DateTime As Date
    ''' <summary>
    ''' Set at the end of a successful Ready2 and cleared by Command when the monitor process has
    ''' vanished; Dispose checks it.
    ''' </summary>
    Public ActiveLock As Boolean
    ''' <summary>
    ''' Set by Start. Before that, Action, MeasureXRD and MeasureXRF only send Check commands.
    ''' </summary>
    Public ActiveStart As Boolean
    ''' <summary>
    ''' Use is shared, so only one progress can hold the machine at a time. The check and Use =
    ''' True must stay before the prompts, and Dispose clears it; a start that fails after Use is
    ''' set disposes here, since the caller's Using never gets the object.
    ''' </summary>
    Public Overridable Sub Ready2()
        If Use Then Throw New Exception(Resource.msg.errUseMachine)
        Use = True
        Try
            ' The setting keys are built from the dialog's form name, for example
            ' Progress.<FormName>.AskStart; the current field value is passed as the fallback.
            AskStart = Ralvinor.prg.GetLanguage("Progress." & Master.Form.Name & ".AskStart", AskStart, True)
            AskStop = Ralvinor.prg.GetLanguage("Progress." & Master.Form.Name & ".AskStop", AskStop, True)
            If Ralvinor.prg.DebugMode Then
                AskStart = False
                AskStop = False
            End If
            If AskStart Then
                ' Declining throws an exception with an empty message, which the Catch below turns
                ' into Dispose followed by a rethrow.
                If Not Master.YesNoBox(Resource.msg.AskProcessStart) Then Throw New Exception("")
            End If
            ' Cancels any job left running on the monitor and waits until it reports idle, before
            ' the opening Execute with no measurement is sent.
            Command(New iCommand(iCommandEnum.Abort, Nothing))
            WaitLoop()
            Action(Nothing, True)
            ActiveLock = True
        Catch
            Dispose()
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' SetLimit is skipped when there is no profile; after this call the measurement methods
    ''' execute instead of checking.
    ''' </summary>
    Public Sub Start()
        If isObject(Profile) Then Profile.SetLimit()
        ActiveStart = True
    End Sub
    ''' <summary>
    ''' Before Start and without Execute, this only sends Check and returns Nothing. Otherwise it
    ''' blocks in WaitLoop and returns that loop's single value.
    ''' </summary>
    Public Function Action(ByVal Item As iMeasureSPC, Optional ByVal Execute As Boolean = False) As String
        If ActiveStart Or Execute Then
            Command(New iCommand(iCommandEnum.Execute, Item))
            Return WaitLoop()
        Else
            Command(New iCommand(iCommandEnum.Check, Item))
            Exit Function
        End If
    End Function

    ''' <summary>
    ''' Polls Busy every 10 ms and shows each status. When Result reaches 0, it returns the lone XRD
    ''' value if exactly one came back and Nothing in every other case.
    ''' </summary>
    Public Function WaitLoop() As String
        Do While True
            Dim Item As iResult = Command(New iCommand(iCommandEnum.Busy, Nothing))
            Me.Status(Item.Status)
            If Item.Result = 0 Then
                If isObject(Item.ResultXRD) Then
                    If Item.ResultXRD.Data.Count = 1 Then Return Item.ResultXRD.Data(0)
                End If
                Exit Do
            Else
                Me.DoSleep(0.01)
            End If
        Loop
    End Function

    ''' <summary>
    ''' Streams an XRD scan point by point. DataX holds the planned angles, DataY grows as the
    ''' reply's data count grows, and FullX and FullY, when given, receive each point at its
    ''' matching position in the full spectrum.
    ''' </summary>
    Public Sub Action(ByVal Item As iMeasureXRD, ByVal Title As String, ByVal DataX As List(Of Double), ByVal DataY As List(Of Double), Optional ByVal Action As ActionResult = Nothing, Optional ByVal FullX As List(Of Double) = Nothing, Optional ByVal FullY As List(Of Double) = Nothing)
        If ActiveStart Then
            Profile.SetLimit()
            DoSleep(0.01)
            Command(New iCommand(iCommandEnum.Execute, Item))
            Do While True
                Dim Result As iResult = Command(New iCommand(iCommandEnum.Busy, Nothing))
                If isObject(Result.ResultXRD) Then
                    ' Only the new points are processed: DataY.Count marks how many have already
                    ' been copied, so a reply carrying 7 values after 5 adds indexes 5 and 6.
                    If DataY.Count <> Result.ResultXRD.Data.Count Then
                        Do While (DataY.Count < Result.ResultXRD.Data.Count)
                            Dim ix As Integer = DataY.Count
                            Dim V As String = Profile.ScaleY.ValueToText(Result.ResultXRD.Data(ix))
                            If isObject(FullX) Then
                                For i As Integer = 0 To FullX.Count - 1
                                    ' The match uses exact Double equality, so the range angles
                                    ' and the full-spectrum angles must come from the same
                                    ' ValueToText rounding.
                                    If FullX(i) = DataX(DataY.Count) Then
                                        FullY(i) = V
                                        GoTo Found
                                    End If
                                Next
                                ' A range angle that is missing from the full grid stops the
                                ' measurement.
                                Throw New Exception("CH Error:" & DataX(DataY.Count))
Found:
                            End If
                            DataY.Add(V)
                            ' The callback is called once per point; returning True sends Cancel
                            ' to the monitor.
                            If isObject(Action) Then If Action.Invoke Then Command(New iCommand(iCommandEnum.Cancel, Nothing))
                            Dim ScaleX As cAccess = Profile.ScaleX
                            Dim ScaleY As cAccess = Profile.ScaleY
                            Dim P As String = ScaleX.Title & ":" & ScaleX.ValueToText(Val(DataX(ix))) & "," & ScaleY.Title & ":" & ScaleY.ValueToText(Val(DataY(ix)))
                            Status(Title & P)
                        Loop
                        ' The Stop button is checked only after new points arrived. The loop still
                        ' runs until the monitor reports Result 0.
                        If Abort() Then Command(New iCommand(iCommandEnum.Abort, Nothing))
                        Profile.SetLimit()
                        DoSleep(0.01)
                    End If
                    If Result.ResultXRD.Data.Count = 0 Then Status(Result.Status)
                Else
                    Status(Result.Status)
                End If
                DoSleep(0.1)
                ' The exit test comes after the data handling, so points carried by the final
                ' reply are still copied.
                If Result.Result = 0 Then
                    Exit Do
                End If
            Loop
            Status("")
        Else
            Command(New iCommand(iCommandEnum.Check, Item))
        End If
    End Sub

    ''' <summary>
    ''' Deleting the old reply first keeps a stale Result.xml from being read as the answer. The
    ''' wait has no overall limit: every second the process is looked up again, and only its absence
    ''' throws Time Out. A reply with Result -1 is raised as an exception carrying its message.
    ''' </summary>
    Public Function Command(ByVal Item As iCommand) As iResult
        DeleteFile(ResultPath)
        SaveXML(CommandPath, Item)
        Dim StartDate As Date = Now()
        Do While Not CheckInterfaceFile(ResultPath)
            If Now().Subtract(StartDate).TotalSeconds > 1 Then
                If Not isProcess() Then
                    ActiveLock = False
                    Throw New Exception("Time Out")
                Else
                    StartDate = Now()
                End If
            End If
            DoSleep(0.01)
        Loop
        Dim R As iResult = LoadXML(ResultPath, GetType(iResult))
        If R.Result = -1 Then
            Throw New Exception(R.Message)
        End If
        Return R
    End Function
    'Machine/////////////////////////////////////////////////////////
    Public Function DataCount(ByRef Start As Double, ByRef [Stop] As Double, ByVal [Step] As Double) As Integer
        ' Rounds Stop down onto the step grid and returns the point count. Example: Start 10,
        ' Stop 10.95, Step 0.2 gives Floor(4.75)+1 = 5 points and Stop 10.8. Step must be
        ' positive and Stop ≥ Start for a non-empty range. A Stop on the grid stays (a floating-point
        ' quotient such as 6.9999999 counts as 7).
        Dim Res As Integer = Math.Floor(([Stop] - Start) / [Step] + 0.000001) + 1
        ' Stop is ByRef, so the caller's end value is moved onto the grid.
        [Stop] = (Res - 1) * [Step] + Start
        ' Counts above 100001 throw with a message built by MsgX.
        If Res > 100001 Then
            Throw New Exception(MsgX("データ個数は100001以下にしてください。現在:" & Res, Nothing))
        End If
        Return Res
    End Function
    ''' <summary>
    ''' Fills DataX with the grid from Start to the rounded Stop and leaves DataY empty for the
    ''' measurement to fill. With Scan, the range is widened by half a step on each side: Start 10,
    ''' Stop 10.8 and Step 0.2 become 9.9 to 10.9.
    ''' </summary>
    Public Sub ReadyData(ByVal DataX As List(Of Double), ByVal DataY As List(Of Double), ByRef Start As Double, ByRef [Stop] As Double, ByVal [Step] As Double, ByVal Access As cAccess, Optional ByVal Scan As Boolean = True)
        DataX.Clear()
        DataY.Clear()
        Dim Res As Integer = DataCount(Start, [Stop], [Step])
        For i As Integer = 0 To Res - 1
            DataX.Add(Access.ValueToText(i * [Step] + Start))
        Next
        If Scan Then
            Start = Start - [Step] / 2
            [Stop] = [Stop] + [Step] / 2
        End If
    End Sub
    Public Sub ReadyData2(ByVal DataX As List(Of Double), ByVal DataY As List(Of Double), ByRef Start As Double, ByRef [Stop] As Double, ByVal [Step] As Double, ByVal Access As cAccess, Optional ByVal Scan As Boolean = True)
        DataX.Clear()
        DataY.Clear()
        ' The last grid point is left out: Start 10, Stop 10.95 and Step 0.2 give 10 to 10.6,
        ' while Stop is still set to 10.8.
        Dim Res As Integer = DataCount(Start, [Stop], [Step]) - 1
        For i As Integer = 0 To Res - 1
            DataX.Add(Access.ValueToText(i * [Step] + Start))
        Next
        If Scan Then
            Start = Start - [Step] / 2
            [Stop] = [Stop] + [Step] / 2
        End If
    End Sub
    Public Function MakeNowDate() As String
        DateTime = Now()
        Return Format(DateTime, "yyyy/MM/dd HH:mm:ss")
    End Function
    ''' <summary>
    ''' Produces yyyy_MM\yyyyMMdd_HHmmss from the stored DateTime. The _name part is added only when
    ''' ActiveFileName returns text, and an Index of 0 adds _1.
    ''' </summary>
    Public Function MakeAutoPath(ByVal Sample As String, Optional ByVal Index As Integer = -1) As String
        Dim FileName As String = ActiveFileName(Sample)
        FileName = Format(DateTime, "yyyyMMdd_HHmmss") & IIf(FileName <> "", "_" & FileName, "")
        FileName = Format(DateTime, "yyyy_MM") & "\" & FileName
        If Index <> -1 Then FileName &= "_" & Index + 1
        Return FileName
    End Function
    ''' <summary>
    ''' Throws when the recipe cannot be loaded. Otherwise the first measurement of the first XRD
    ''' spectrum takes its high voltage and PHA window from the Master PHA recipe.
    ''' </summary>
    Public Function LoadDataXRD(ByVal Name As String) As cDataSPC
        Dim Data As New cDataSPC
        Data = Data.RecipeLoad(Name)
        If isNothing(Data) Then
            Throw New Exception(Resource.msg.errExistRecipeFile)
        Else
            Dim Recipe As cRecipePHA = LoadRecipePHA("Master")
            If Data.Spectrum.XRD.Count <> 0 Then
                Data.Spectrum.XRD(0).Measure(0).HighVoltage = Recipe.HighVoltage
                Data.Spectrum.XRD(0).Measure(0).PHALower = Recipe.PHALower
                Data.Spectrum.XRD(0).Measure(0).PHAWindow = Recipe.PHAWindow
            End If
            Return Data
        End If
    End Function
    ''' <summary>
    ''' Nothing and an omitted name both fall back to Master; a failed load throws.
    ''' </summary>
    Public Function LoadRecipePHA(Optional ByVal Name As String = "Master") As cRecipePHA
        If isNothing(Name) Then Name = "Master"
        Dim R As New cRecipePHA
        R = R.Load(Name)
        If isNothing(R) Then
            Throw New Exception(Resource.msg.errExistPHARecipeFile)
        Else
            Return R
        End If
    End Function
    ''' <summary>
    ''' Copies high voltage, PHA lower level, PHA window, fixed time and fixed count from the recipe
    ''' into a new measurement.
    ''' </summary>
    Public Function NewMeasure(ByVal Sample As String, ByVal Recipe As cRecipePHA, Optional ByVal Buzzer As Boolean = False) As iMeasureXRD
        Dim Res As New iMeasureXRD(Sample, Buzzer)
        With Res
            .SetPHA(Recipe.HighVoltage, Recipe.PHALower, Recipe.PHAWindow)
            .FixTime = Recipe.FixTime
            .FixCount = Recipe.FixCount
        End With
        Return Res
    End Function

    Public Sub SetXG(ByVal Data As iMeasureXRD, ByVal Voltage As String, ByVal Current As String)
        Data.SetXG(Voltage, Current)
    End Sub
    Public Sub SetPHA(ByVal Data As iMeasureXRD, ByVal HV As String, ByVal Lower As String, ByVal Window As String)
        Data.SetPHA(HV, Lower, Window)
    End Sub
    ''' <summary>
    ''' No fixed ThetaS is passed, so both axes get half the angle: 2θ = 40 gives ThetaS 20 and
    ''' ThetaD 20.
    ''' </summary>
    Public Sub SetTheta2(ByVal Measure As iMeasureXRD, ByVal Theta2 As Double)
        Dim ThetaS, ThetaD As Double
        CalcGonio(ThetaS, ThetaD, Theta2, Nothing)
        Measure.ThetaS = ThetaS
        Measure.ThetaD = ThetaD
    End Sub
    Public Sub SetPole(ByVal Data As iMeasureXRD, ByVal PoleA As String, ByVal PoleB As String)
        Data.PoleA = PoleA
        Data.PoleB = PoleB
    End Sub
    ''' <summary>
    ''' In step mode, speed is cleared on every scan axis that exists before the time settings are
    ''' applied.
    ''' </summary>
    Public Sub SetTime(ByVal Data As iMeasureXRD, ByVal Scan As iScanXRD, ByVal Move As MoveModeXRDEnum, ByVal FT As String, ByVal FC As String)
        If Move = MoveModeXRDEnum.Step Then
            If isObject(Data.ScanTS) Then Data.ScanTS.Speed = Nothing
            If isObject(Data.ScanTD) Then Data.ScanTD.Speed = Nothing
            If isObject(Data.ScanPA) Then Data.ScanPA.Speed = Nothing
            If isObject(Data.ScanPB) Then Data.ScanPB.Speed = Nothing
        End If
        Data.SetTime(Scan, FT, FC)
    End Sub
    Public Sub SetOffset(ByVal Item As iMeasureXRD, Optional ByVal Theta2 As Boolean = True)
        Item.OffsetTS = mSpectrum.str.AxisThetaS
        Item.OffsetTD = mSpectrum.str.AxisThetaD
        ' Each axis also takes half of the 2θ axis offset, since each covers half of 2θ.
        If Theta2 Then
            With Item
                .OffsetTS += mSpectrum.str.AxisTheta2 / 2
                .OffsetTD += mSpectrum.str.AxisTheta2 / 2
            End With
        End If
    End Sub

    ''' <summary>
    ''' Measures every configured range of the first measurement into one spectrum. The full angle
    ''' grid and a zero-filled Raw list are built first, then each range is run through Action,
    ''' which writes its points into Raw at their matching angles.
    ''' </summary>
    Public Sub MeasureXRD(ByVal Turret As String, ByVal XRD As cXRD)
        With XRD
            .Angle.Clear()
            .Raw.Clear()
            .Graph.Clear()
            .Graph.Build()
            Dim Measure As cMeasureXRD = XRD.Measure(0)
            With Measure
                Dim Start As Double = .Start
                Dim Stop_ As Double = .Stop
                ReadyData(XRD.Angle, XRD.Raw, Start, Stop_, .Step, mSpectrum.spc.AngleXRD, False)
                ' Raw needs one slot per angle so that Action can write FullY(i) directly.
                For i As Integer = 0 To XRD.Angle.Count - 1
                    XRD.Raw.Add(0)
                Next
                XRD.CalcAngle()
                Dim RangeItem As List(Of cMeasureItemXRD)
                ' With no range items, the whole Start to Stop span is measured as one range.
                If .Item.Count = 0 Then
                    Dim Item As New cMeasureItemXRD
                    Item.Start = .Start
                    Item.Stop = .Stop
                    RangeItem = New List(Of cMeasureItemXRD)
                    RangeItem.Add(Item)
                Else
                    RangeItem = .Item
                End If
                For Each Item As cMeasureItemXRD In RangeItem
                    Start = Item.Start
                    Stop_ = Item.Stop
                    Dim A As New List(Of Double)
                    Dim D As New List(Of Double)
                    ReadyData(A, D, Start, Stop_, .Step, mSpectrum.spc.AngleXRD, False)
                    ' The measurement settings are passed as the PHA recipe, so fixed time and
                    ' count come from them.
                    Dim M As iMeasureXRD = NewMeasure(Turret, Measure, False)
                    With M
                        SetOffset(M, True)
                        .SetXG(Measure.Voltage, Measure.Current)
                        Dim ThetaSs, ThetaSe, ThetaDs, ThetaDe As Double
                        CalcGonio(ThetaSs, ThetaDs, Start, .ThetaS)
                        CalcGonio(ThetaSe, ThetaDe, Stop_, .ThetaS)
                        ' Each axis moves half the 2θ step: a 2θ step of 0.02 gives 0.01 per axis.
                        Dim Step2 As Double = Measure.Step / 2
                        .PoleA = Measure.PoleA
                        .PoleB = Measure.PoleB
                        ' In scan mode, each axis range is widened by half an axis step (0.005 for
                        ' a 2θ step of 0.02) and driven at half the configured speed. Count is set
                        ' to the number of points in this range.
                        If Measure.Move = MoveModeXRDEnum.Scan Then
                            ThetaSs -= Step2 / 2
                            ThetaSe += Step2 / 2
                            ThetaDs -= Step2 / 2
                            ThetaDe += Step2 / 2
                            .ScanTS = New iScanXRD(ThetaSs, ThetaSe, Step2, Val(Measure.Speed) / 2)
                            .ScanTD = New iScanXRD(ThetaDs, ThetaDe, Step2, Val(Measure.Speed) / 2)
                            .SetTime(.ScanTS, Nothing, Nothing)
                            .Count = A.Count
                        Else
                            .ScanTS = New iScanXRD(ThetaSs, ThetaSe, Step2, Nothing)
                            .ScanTD = New iScanXRD(ThetaDs, ThetaDe, Step2, Nothing)
                            .SetTime(.ScanTS, Measure.FixTime, Measure.FixCount)
                        End If
                        Action(M, "", A, D, Nothing, XRD.Angle, XRD.Raw)
                        ' Stop ends the whole measurement and skips any remaining ranges.
                        If Abort() Then Exit Sub
                    End With
                Next
            End With
        End With
    End Sub
    ''' <summary>
    ''' One XRF spectrum from the monitor: the tab's tube, filters and time. The spectrum and the
    ''' detector times are copied into the tab as each Busy reply brings them.
    ''' </summary>
    Public Sub MeasureXRF(ByVal Turret As String, ByVal XRF As cXRF)
        Dim M As New iMeasureXRF(XRF.Voltage, XRF.Current, Nothing, XRF.Filter1, XRF.Filter2, XRF.MeasureTime, Turret)
        ' Before Start, only a Check is sent, and no data is collected.
        If Not ActiveStart Then Command(New iCommand(iCommandEnum.Check, M)) : Exit Sub
        Command(New iCommand(iCommandEnum.Execute, M))
        Do
            Dim Result As iResult = Command(New iCommand(iCommandEnum.Busy, Nothing))
            Status(Result.Status)
            If isObject(Result.ResultXRF) Then
                With Result.ResultXRF
                    ' Each reply carries the whole spectrum, so Raw is replaced rather than
                    ' appended.
                    XRF.Raw.Clear()
                    For Each Count As String In .Data
                        XRF.Raw.Add(CInt(Val(Count)))
                    Next
                    XRF.LiveTime = .LiveTime : XRF.RealTime = .RealTime : XRF.DeadRate = .DeadRate : XRF.ICR = .ICR : XRF.OCR = .OCR
                End With
            End If
            If Result.Result = 0 Then Exit Do
            ' Abort is sent on every poll while Stop is inactive; the loop ends only when the
            ' monitor reports Result 0.
            If Abort() Then Command(New iCommand(iCommandEnum.Abort, Nothing))
            DoSleep(0.1)
        Loop
        Status("")
    End Sub
    ''' <summary>
    ''' Each measurement is cloned and given MakeItem with the first measurement, including the
    ''' first measurement itself, so the originals in XRD are left untouched.
    ''' </summary>
    Public Function MakeMeasure(ByVal XRD As cXRD) As List(Of cMeasureXRD)
        Dim Res As New List(Of cMeasureXRD)
        Dim Measure As cMeasureXRD = XRD.Measure(0)
        For Each Item As cMeasureXRD In XRD.Measure
            Dim Measure2 As cMeasureXRD = Item.Clone
            Measure2.MakeItem(Measure)
            Res.Add(Measure2)
        Next
        Return Res
    End Function

    Public Sub CalcGonio(ByRef ThetaS As Double, ByRef ThetaD As Double, ByVal Theta2 As String, Optional ByVal FixThetaS As String = Nothing)
        ThetaS = Theta2 / 2
        ThetaD = Theta2 / 2
        ' A fixed ThetaS keeps ThetaS + ThetaD equal to 2θ: 2θ = 40 with a fixed value of 15 gives
        ' ThetaS 15 and ThetaD 25. Nothing and 0 both mean no fixed value.
        If Val(FixThetaS) <> 0 Then
            ThetaD = ThetaD + (ThetaS - Val(FixThetaS))
            ThetaS = FixThetaS
        End If
    End Sub

    'Dialog////////////////////////////////////////////////
    Public WaitForm As cDialog

End Class
