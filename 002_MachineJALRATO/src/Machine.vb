' Runs a file-based command loop for an X-ray device. Each Tick reads a command file, deletes it,
' passes it to Action and writes the returned iResult to the result file, or writes the exception
' message there instead. Check and Execute create a cSequence through the overridable NewSequence.
' Execute hands the measurement to a one-shot Timer, so the reply is written at once and later
' Busy polls read the sequence's live Result. DoSleep lets measurement code pump messages while
' aborting on Sequence.Abort or a stored ErrorText. Ini, form-position and weekday log helpers
' round out the class.
Imports System.IO
Imports System.Drawing.Imaging
Imports Microsoft.VisualBasic.FileIO
Imports System.Net.Sockets
Imports System.Xml.Serialization

Public Class cMachine

    Public BasePath As String
    Public MachinePath As String
    Public CommandPath As String
    Public ResultPath As String
    Public BitmapPath As String
    Public WorkPath As String
    Public LogPath As String

    ''' <summary>
    ''' Nothing means idle. Check and Execute create it, and it is disposed and cleared by a Tick
    ''' exception or by an Execute carrying no measurement. Busy, Abort, Cancel, Status and Close do
    ''' nothing when it is Nothing.
    ''' </summary>
    Public Sequence As cSequence
    ''' <summary>
    ''' DoSleep and ErrorCheck throw this text while it is non-empty. Only RaiseShowError changes
    ''' it, and a Nothing value compares equal to "" in VB, so it stops the throws.
    ''' </summary>
    Public ErrorText As String

    Public DebugMode As Boolean

    ''' <summary>
    ''' Tag carries the pending Execute command between Action and Timer_Tick.
    ''' </summary>
    Public WithEvents Timer As New Timer
    ''' <summary>
    ''' Set by MoveTurret and cleared by the next BusyTurret, so "BusyTurret" is printed once per
    ''' move.
    ''' </summary>
    Public WorkTurret As Boolean

    Public Sub New()
        BasePath = Path.GetDirectoryName(Application.ExecutablePath)
        ' The machine folder sits beside the executable's folder, so an executable in C:\App\Bin
        ' gives C:\App\RalvinorJALRATO\Machine.
        MachinePath = Path.Combine(Path.GetDirectoryName(BasePath), "RalvinorJALRATO", "Machine")

        CommandPath = Path.Combine(MachinePath, "Command.xml")
        ResultPath = Path.Combine(MachinePath, "Result.xml")
        BitmapPath = Path.Combine(MachinePath, "Bitmap.jpg")
        WorkPath = Path.Combine(BasePath, "Work.ini")
        ' This is only the base. Create appends \RalvinorBackup\Log, so WeekLog writes to the right
        ' place only after Create has run once.
        LogPath = Path.GetDirectoryName(Path.GetDirectoryName(BasePath))

    End Sub

    ''' <summary>
    ''' Each step has its own Try, so one failure does not skip the rest, and errors are swallowed.
    ''' A second call would append another \RalvinorBackup\Log to LogPath.
    ''' </summary>
    Public Sub Create()
        Try
            Directory.CreateDirectory(MachinePath)
        Catch ex As Exception
        End Try

        Try
            ' The path is extended before the directory is created, so LogPath ends as
            ' ...\RalvinorBackup\Log even when creation fails.
            LogPath = LogPath & "\RalvinorBackup"
            Directory.CreateDirectory(LogPath)
        Catch ex As Exception
        End Try

        Try
            LogPath = LogPath & "\Log"
            Directory.CreateDirectory(LogPath)
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Returns False only when a sequence exists and the user answers No. The sequence is not
    ''' disposed here.
    ''' </summary>
    Public Function Close() As Boolean
        If isObject(Sequence) Then
            If MsgBox(MsgX("装置は使用中です。強制終了しますか？", "The device is used. Is it finished forcibly?"), MsgBoxStyle.YesNo, "Machine") = MsgBoxResult.No Then
                Close = False
                Exit Function
            End If
        End If
        Close = True
    End Function

    Public Event ShowMonitor()
    Public Event CloseMonitor()

    Public Event ShowError(ByVal Text As String)
    Public Event ShowStatus()
    Public Event ActiveMonitor(ByVal Active As Boolean)
    Public Event TopForm()
    Public Event TickEvent()

    Public Sub RaiseShowStatus()
        RaiseEvent ShowStatus()
    End Sub

    ''' <summary>
    ''' Storing the text lets running measurement code see it through DoSleep or ErrorCheck and stop
    ''' with the same message.
    ''' </summary>
    Public Overridable Sub RaiseShowError(Optional ByVal Text As String = Nothing)
        ErrorText = Text
        RaiseEvent ShowError(Text)
    End Sub

    Public Sub RaiseActiveMonitor(ByVal Active As Boolean)
        RaiseEvent ActiveMonitor(Active)
    End Sub

    Public Sub RaiseTopForm()
        RaiseEvent TopForm()
    End Sub

    ''' <summary>
    ''' The command file is deleted before Action runs, so a command that throws is not picked up
    ''' again on the next Tick.
    ''' </summary>
    Public Sub Tick()
        '接続チェック
        If CheckInterfaceFile(CommandPath) Then
            Dim Command As iCommand = LoadXML(CommandPath, GetType(iCommand))
            FileDelete(CommandPath)

            Try
                SaveXML(ResultPath, Action(Command))
            Catch ex As Exception
                ' Dropping the sequence makes the next Check or Execute build a fresh one.
                ' ActiveMonitor(True) reverses the False raised when the sequence was created.
                SaveXML(ResultPath, New iResult(ex.Message))

                If isObject(Sequence) Then
                    Sequence.Dispose()
                End If
                Sequence = Nothing
                RaiseActiveMonitor(True)
            End Try
        End If
        ' Raised on every call, whether or not a command arrived.
        RaiseEvent TickEvent()
    End Sub

    ''' <summary>
    ''' The Check and Execute branches dereference Sequence, so they depend on NewSequence returning
    ''' an object; the base version returns Nothing. Any exception here propagates to Tick, which
    ''' writes it as the result.
    ''' </summary>
    Public Function Action(ByVal Command As iCommand) As iResult
        Select Case Command.Command
            Case iCommandEnum.Check, iCommandEnum.Execute
                If isNothing(Sequence) Then
                    RaiseActiveMonitor(False)

                    Sequence = NewSequence()
                End If
        End Select

        Select Case Command.Command
            Case iCommandEnum.Check
                If isObject(Command.MeasureXRF) Then
                    Sequence.CheckXRF(Command.MeasureXRF)
                End If
                If isObject(Command.MeasureXRD) Then
                    Sequence.CheckXRD(Command.MeasureXRD)
                End If

            Case iCommandEnum.Execute
                Sequence.Cancel = False
                Sequence.Result.Result = iResult.enmResult.Working
                ' A Busy poll before the timer starts the measurement must not see the last data.
                Sequence.Result.ResultXRD = Nothing
                Sequence.Result.ResultXRF = Nothing

                ' A 1 ms interval runs the measurement on the next timer tick, after Tick has
                ' already written the Succeed reply. Busy polls then return Working until
                ' Timer_Tick sets Succeed or Failed.
                Timer.Tag = Command
                Timer.Interval = 1
                Timer.Start()

            Case iCommandEnum.Busy
                If isObject(Sequence) Then
                    ' Returns the sequence's own Result object, so status and data set during
                    ' measurement reach the client. With no sequence, Busy falls through to a
                    ' plain Succeed.
                    Return Sequence.Result
                End If

            Case iCommandEnum.Abort
                If isObject(Sequence) Then
                    ' The Abort flag is polled by DoSleep, which throws out of measurement code.
                    ' The Cancel flag is reset by every Execute.
                    Sequence.Abort = True
                End If

            Case iCommandEnum.Cancel
                If isObject(Sequence) Then
                    Sequence.Cancel = True
                End If

            Case iCommandEnum.ShowMonitor
                RaiseEvent ShowMonitor()

            Case iCommandEnum.CloseMonitor
                RaiseEvent CloseMonitor()
        End Select

        Return New iResult(iResult.enmResult.Succeed)
    End Function

    ''' <summary>
    ''' Stopping first makes each Execute run exactly once.
    ''' </summary>
    Private Sub Timer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer.Tick
        Dim Command As iCommand = Timer.Tag
        Timer.Stop()

        Try
            ' An Execute with neither measurement ends the session and releases the sequence.
            If isNothing(Command.MeasureXRF) And isNothing(Command.MeasureXRD) Then
                Sequence.Dispose()
                Sequence = Nothing
                RaiseActiveMonitor(True)

            Else
                ' Start runs only for the first measurement of a sequence; later Executes reuse
                ' the active one.
                If Sequence.Active = False Then
                    Sequence.Active = True

                    Sequence.Start()
                End If

                ' If both measurements are given, only XRF runs, because of the ElseIf.
                If isObject(Command.MeasureXRF) Then
                    Dim MeasureXRF As iMeasureXRF = Command.MeasureXRF

                    ' Parameters go to the weekday Command log before measuring, and a blank line
                    ' separates entries.
                    CommandLog("MeasureXRF")
                    CommandLog(CSV("Turret", MeasureXRF.Turret, MeasureXRF.Buzzer))
                    CommandLog(CSV("XG", MeasureXRF.Voltage, MeasureXRF.Current))

                    CommandLog(CSV("Time", MeasureXRF.Time))

                    CommandLog("")

                    MeasureXRF = Nothing

                    Sequence.MeasureXRF(Command.MeasureXRF)


                ElseIf isObject(Command.MeasureXRD) Then
                    Dim MeasureXRD As iMeasureXRD = Command.MeasureXRD

                    CommandLog("MeasureXRD")
                    CommandLog(CSV("Turret", MeasureXRD.Turret, MeasureXRD.Buzzer))
                    CommandLog(CSV("XG", MeasureXRD.Voltage, MeasureXRD.Current))
                    CommandLog(CSV("PHA", MeasureXRD.HighVoltage, MeasureXRD.PHALower, MeasureXRD.PHAWindow))

                    CommandLog(CSV("Time", MeasureXRD.FixTime, MeasureXRD.FixCount, MeasureXRD.Count))
                    CommandLog(CSV("Gonio", MeasureXRD.ThetaS, MeasureXRD.ThetaD))
                    CommandLog(CSV("Pole", MeasureXRD.PoleA, MeasureXRD.PoleB))
                    CommandLog(CSV("Custom", MeasureXRD.Custom01, MeasureXRD.Custom02, MeasureXRD.Custom03, MeasureXRD.Custom04, MeasureXRD.Custom05))

                    ScanLog("ScanTS", MeasureXRD.ScanTS)
                    ScanLog("ScanTD", MeasureXRD.ScanTD)
                    ScanLog("ScanPA", MeasureXRD.ScanPA)
                    ScanLog("ScanPB", MeasureXRD.ScanPB)
                    ScanLog("ScanHV", MeasureXRD.ScanHV)
                    ScanLog("ScanPHA", MeasureXRD.ScanPHA)

                    CommandLog("")

                    MeasureXRD = Nothing

                    Sequence.MeasureXRD(Command.MeasureXRD)
                End If

                ' Reached only if the measurement returns without throwing. An abort from DoSleep
                ' throws Exception(""), lands in the Catch and calls RaiseShowError(""), which
                ' leaves ErrorText empty and the Result Failed with an empty message.
                Sequence.Result.Result = iResult.enmResult.Succeed

            End If
        Catch ex As Exception
            RaiseShowError(ex.Message)

            Sequence.Result.Result = iResult.enmResult.Failed
            Sequence.Result.Message = ex.Message
        End Try
    End Sub

    Public Sub ScanLog(ByVal Name As String, ByVal Scan As iScanXRD)
        If isObject(Scan) Then
            CommandLog(CSV(Name, Scan.Start, Scan.Stop, Scan.Step, Scan.Speed))
        End If
    End Sub

    Public Sub CommandLog(ByVal Text As String)
        WeekLog("Command", Text)
    End Sub

    ''' <summary>
    ''' Subclasses override this to supply the device-specific sequence.
    ''' </summary>
    Public Overridable Function NewSequence() As cSequence
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns False when there is no sequence, the Boolean default.
    ''' </summary>
    Public Function Abort() As Boolean
        If isObject(Sequence) Then
            Abort = Sequence.Abort
        End If
    End Function

    Public Function Cancel() As Boolean
        If isObject(Sequence) Then
            Cancel = Sequence.Cancel
        End If
    End Function

    ''' <summary>
    ''' Time is in seconds and a tick is 100 ns, so Time*1000*10*1000 converts to ticks. For
    ''' example, 1 gives 10,000,000 ticks and 0.01 gives 100,000 ticks (10 ms). Math.Max keeps at
    ''' least 1 tick. Time 0 does one abort check and message pump without ErrorCheck. Otherwise the
    ''' loop checks abort and ErrorText, pumps messages and sleeps 10 ms per pass, so waits run in
    ''' roughly 10 ms steps.
    ''' </summary>
    Public Sub DoSleep(Optional ByVal Time As Double = 1)
        If Time = 0 Then
            If Abort() Then Throw New Exception("")

            Application.DoEvents()

        Else
            Dim Start As Date = Now
            Time = Math.Max(1, Time * 1000 * 10 * 1000)

            Do While Now.Subtract(Start).Ticks < Time
                If Abort() Then Throw New Exception("")

                ErrorCheck()

                Application.DoEvents()
                Threading.Thread.Sleep(10)
            Loop
        End If
    End Sub

    Public Sub ErrorCheck()
        If ErrorText <> "" Then Throw New Exception(ErrorText)
    End Sub

    ''' <summary>
    ''' Writes to the same file as BitmapPath, overwriting the previous image.
    ''' </summary>
    Public Sub SaveBitmap(ByVal Bitmap As Bitmap)
        Bitmap.Save(Path.Combine(MachinePath, "Bitmap.jpg"), ImageFormat.Jpeg)
    End Sub

    ''' <summary>
    ''' Values go to the "Work" section of Work.ini beside the executable.
    ''' </summary>
    Public Sub SetWorkFile(ByVal Name As String, ByVal Value As String)
        SetIniFileValue(Name, "Work", WorkPath, Value)
    End Sub

    Public Function GetWorkFile(ByVal Name As String, Optional ByVal Value As String = Nothing) As String
        Return GetIniFileValue(Name, "Work", WorkPath, Value)
    End Function

    ''' <summary>
    ''' The XRD and XRF settings share Machine.ini beside the executable and differ only in section.
    ''' </summary>
    Public Sub SetIniFileXRD(ByVal Name As String, ByVal Value As String)
        SetIniFileValue(Name, "XRD", Path.Combine(BasePath, "Machine.ini"), Value)
    End Sub

    Public Function GetIniFileXRD(ByVal Name As String, Optional ByVal Value As String = Nothing) As String
        Return GetIniFileValue(Name, "XRD", Path.Combine(BasePath, "Machine.ini"), Value)
    End Function

    Public Sub SetIniFileXRF(ByVal Name As String, ByVal Value As String)
        SetIniFileValue(Name, "XRF", Path.Combine(BasePath, "Machine.ini"), Value)
    End Sub

    Public Function GetIniFileXRF(ByVal Name As String, Optional ByVal Value As String = Nothing) As String
        Return GetIniFileValue(Name, "XRF", Path.Combine(BasePath, "Machine.ini"), Value)
    End Function

    ''' <summary>
    ''' Weekday returns 1 for Sunday, so the leading "" makes index 1 map to Sun. A file created on
    ''' a different day of the year is deleted first, so each weekday folder holds only the current
    ''' day's log. For example, next Monday's first write removes last Monday's file. Any failure is
    ''' swallowed, so logging never interrupts a measurement.
    ''' </summary>
    Public Sub WeekLog(ByVal Name As String, ByVal Text As String)
        Dim WeekDays() As String = {"", "Sun", "Mon", "Tue", "Wed", "Thu", "Fri", "Sat"}
        Dim Path As String = LogPath & "\" & WeekDays(Weekday(Now)) & "\" & Name & ".log"

        Try
            If File.Exists(Path) Then
                If File.GetCreationTime(Path).DayOfYear <> Now.DayOfYear Then
                    File.Delete(Path)
                End If
            End If

            Using File As New cFile(Path, OpenMode.Append, False)
                File.Write(CSV(Now, Text))
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The current position is the default when no value is stored, and the ini strings are
    ''' converted implicitly to integers.
    ''' </summary>
    Public Sub LoadForm(ByVal Form As Form, ByVal Name As String)
        Form.Left = GetWorkFile(Name & ".Left", Form.Left)
        Form.Top = GetWorkFile(Name & ".Top", Form.Top)
    End Sub

    ''' <summary>
    ''' Saves only in the Normal state, so minimized or maximized positions are not stored.
    ''' </summary>
    Public Sub SaveForm(ByVal Form As Form, ByVal Name As String)
        If Form.WindowState = FormWindowState.Normal Then
            SetWorkFile(Name & ".Left", Form.Left)
            SetWorkFile(Name & ".Top", Form.Top)
        End If
    End Sub

    Public Event PrintEvent(ByVal Text As String)
    Public Sub Print(ByVal Text As String)
        RaiseEvent PrintEvent(Text)
    End Sub

    Public Event PortPrintEvent(ByVal Text As String)
    Public Sub PortPrint(ByVal Text As String)
        RaiseEvent PortPrintEvent(Text)
    End Sub

    ''' <summary>
    ''' Writes into the shared Result, so Busy polls see the text.
    ''' </summary>
    Public Sub Status(ByVal Text As String)
        If isObject(Sequence) Then
            Sequence.Result.Status = Text
        End If
    End Sub

    ''' <summary>
    ''' The base hardware methods only raise PrintEvent; device subclasses override them.
    ''' </summary>
    Public Overridable Sub Request()
    End Sub

    Public Overridable Sub Buzzer()
        Print(CSV("Buzzer"))
        Print("")
    End Sub

    Public Overridable Sub SetLock()
        Print(CSV("Lock"))
    End Sub

    Public Overridable Sub SetUnlock()
        Print(CSV("Unlock"))
        Print("")
    End Sub

    Public Overridable Sub SetXG(ByVal Voltage As String, ByVal Current As String, ByVal Target As String)
        Print(CSV("XG", Voltage, Current, Target))
    End Sub

    Public Overridable Sub MoveTurret(ByVal Turret As Integer)
        WorkTurret = True

        Print(CSV("MoveTurret", Turret))
    End Sub

    ''' <summary>
    ''' Returns Nothing, which is False, so the base always reports the turret as not busy.
    ''' </summary>
    Public Overridable Function BusyTurret() As Boolean
        If WorkTurret Then
            Print("BusyTurret")
            WorkTurret = False
        End If

        Return Nothing
    End Function

    Public Overridable Sub StopTurret()
        Print("StopTurret")
    End Sub
End Class

''' <summary>
''' Holds the run flags and the Result shared with cMachine. All its work methods are empty, for
''' device sequences to override.
''' </summary>
Public Class cSequence
    Implements IDisposable

    Public Active As Boolean
    Public Abort As Boolean
    Public Cancel As Boolean

    ''' <summary>
    ''' Created once per sequence and handed out by reference to Busy polls.
    ''' </summary>
    Public Result As New iResult

    Public ActiveLock As Boolean
    Public ActiveTurret As Boolean
    Public ActiveXG As Boolean
    Public ActiveBuzzer As Boolean

    Public WaitSleepTime As Double = 0.01

    Public Overridable Sub Start()
    End Sub

    Public Overridable Sub CheckXRF(ByVal Measure As iMeasureXRF)
    End Sub
    Public Overridable Sub CheckXRD(ByVal Measure As iMeasureXRD)
    End Sub

    Public Overridable Sub MeasureXRF(ByVal Measure As iMeasureXRF)
    End Sub

    Public Overridable Sub MeasureXRD(ByVal Measure As iMeasureXRD)
    End Sub

    Public Overridable Sub Dispose() Implements System.IDisposable.Dispose
    End Sub
End Class
