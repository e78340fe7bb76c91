' Drives an X-ray fluorescence unit over two serial links: one cPortEDF carries text commands for
' the lamp, lock, buzzer, filters and X-ray tube, and the other carries binary framed commands to
' the MCA that collects the spectrum. Start must run first, because it creates both ports, checks
' that they open and puts the unit into its idle state. Each later operation opens its port, talks
' through Command or MCACommand, and closes the port again. A measurement runs StartMCA, then
' repeated BusyMCA polls, then StopMCA. DebugMode skips port traffic and simulates the replies.
Imports System.IO.Ports
Imports System.Threading

Partial Public Class cMachineEDF
    Inherits cMachineXRF
    ''' <summary>
    ''' Shared error texts go through MsgX once, when the class is first used; Start throws the
    ''' first two and Command throws the third.
    ''' </summary>
    Public Shared errNotMachineEDF As String = MsgX("装置と接続できません。(EDF)", Nothing)
    Public Shared errNotMachineSDD As String = MsgX("装置と接続できません。(SDD)", Nothing)
    Public Shared errEDF As String = MsgX("EDFからのエラーです。", Nothing)
    ''' <summary>
    ''' PortEDF carries the text commands at 38400 baud and SDDPort carries the MCA frames at 115200
    ''' baud; both stay Nothing until Start runs.
    ''' </summary>
    Public PortEDF As cPortEDF
    Public SDDPort As cPortEDF
    ''' <summary>
    ''' A camera frame captured when filter 1 leaves position 0; while it is held, GetCamera returns
    ''' copies of it instead of a live frame.
    ''' </summary>
    Public CameraBitmap As Bitmap
    Public CameraProcess As New cProcess("USBCamera")
    Public MCA As cMCA

    Sub Start()
        ' The port names come from the XRF ini file, with Com1 and Com2 as defaults, and the line
        ' settings are fixed in code.
        PortEDF = New cPortEDF(GetIniFileXRF("Port1", "Com1") & ",38400,N,8,1")
        SDDPort = New cPortEDF(GetIniFileXRF("Port2", "Com2") & ",115200,N,8,1")
        If DebugMode = False Then
            ' Each port is opened and closed once only to prove the device answers; a failure
            ' throws before any command is sent.
            If PortEDF.OpenPort() = False Then Throw New Exception(errNotMachineEDF)
            PortEDF.ClosePort()
            If SDDPort.OpenPort() = False Then Throw New Exception(errNotMachineSDD)
            SDDPort.ClosePort()
        End If
        Call Initialize()
    End Sub

    Sub Initialize()
        ' Resetting both filter fields to 0 makes the next MoveFilter1 to a nonzero position treat
        ' filter 1 as coming from position 0, so it captures a camera frame.
        Filter1 = 0
        Filter2 = 0
        Call Light(TRUE)
        Call Idle(FALSE)
    End Sub

    Sub Idle(ByVal Buzzer As Boolean)
        PortEDF.OpenPort()
        ' The Buzzer argument is not read; Idle always sends the same three commands, including
        ' the lock release.
        Command("SETINITAMP")
        Command("SETINITVOLT")
        Command("SETLOCKOFF")
        PortEDF.ClosePort()
    End Sub

    'ライトオン,オフにする
    Sub Light(ByVal Flag As Boolean)
        PortEDF.OpenPort()
        Command(IIf(Flag, "SETLIGHTON", "SETLIGHTOFF"))
        PortEDF.ClosePort()
    End Sub


    'カメラ画像を取得する
    Overrides Function GetCamera() As Bitmap
        ' A copy is returned so callers can dispose or draw on their bitmap without touching the
        ' cached frame.
        If isObject(CameraBitmap) Then
            Return New Bitmap(CameraBitmap)
        Else
            Return GetCamera2()
        End If
    End Function

    'ロックをかける
    Overrides Sub SetLock()
        Call MyBase.SetLock()
        ' Start runs again here, and its Initialize sends SETLOCKOFF through Idle, so SETLOCKON
        ' has to come after it to leave the lock set.
        Call Start()
        PortEDF.OpenPort()
        Call Command("SETLOCKON")
        PortEDF.ClosePort()
    End Sub

    'ロックを開放する
    Overrides Sub SetUnlock()
        Call MyBase.SetUnlock()
        PortEDF.OpenPort()
        Call Command("SETLOCKOFF")
        PortEDF.ClosePort()
    End Sub

    'カバーの状態を調べる
    Function isCover() As Boolean
        If DebugMode Then Return True
        PortEDF.OpenPort()
        Dim Data As String = Command("GETDEVSTATUS")
        ' The status reply is split on spaces, and the cover counts as closed only when the second
        ' field equals 2; the port is closed before the comparison.
        Dim Datas() As String = Split(Data, " ")
        PortEDF.ClosePort()
        Return Datas(1) = 2
    End Function

    'ブザー
    Overrides Sub Buzzer()
        MyBase.Buzzer()
        PortEDF.OpenPort()
        Call Command("PLAYBUZZER")
        PortEDF.ClosePort()
    End Sub

    Overrides Sub MoveFilter(ByVal Filter1 As String, ByVal Filter2 As String)
        MyBase.MoveFilter(Filter1, Filter2)
        ' Each MoveFilter call runs before its field is updated, so MoveFilter1 still sees the old
        ' Filter1 position when it decides whether to capture a frame.
        Call MoveFilter1(Filter1)
        Me.Filter1 = Filter1
        Call MoveFilter2(Filter2)
        Me.Filter2 = Filter2
        Call RaiseShowStatus()
    End Sub

    'フィルター１のポジションを移動する
    Sub MoveFilter1(ByVal Pos As Integer)
        ' Returning to position 0 drops the cached frame, so GetCamera goes back to live images.
        If Pos = 0 Then
            If isObject(CameraBitmap) Then
                CameraBitmap.Dispose()
                CameraBitmap = Nothing
            End If
        ElseIf Filter1 = 0 Then
            If isObject(CameraBitmap) Then
                CameraBitmap.Dispose()
                CameraBitmap = Nothing
            End If
            For c As Integer = 0 To 10
                CameraBitmap = GetCamera2()
                If IsObject(CameraBitmap) Then Exit For
                DoSleep(0.01)
            Next
            If IsObject(CameraBitmap) Then SaveBitmap(CameraBitmap)
        End If

        PortEDF.OpenPort()
        ' The position selects the suffix from this table, so positions 0 to 4 are accepted; for
        ' example, position 3 sends "SELECTPOS_01 03 9E".
        Dim Command2 As Object() = {"A8", "A8", "A8", "9E", "80"}
        Command("SELECTPOS_01 " & "0" & Pos & " " & Command2(Pos))
        PortEDF.ClosePort()
    End Sub

    'フィルター２にポジションを移動する
    Sub MoveFilter2(ByVal Pos As Integer)
        PortEDF.OpenPort()
        Dim Command2 As Object() = {"9E", "9E", "9E", "9E"}
        ' Positions 0 and 1 both map to index 0, so position 2 sends "SELECTPOS_02 01 9E".
        Pos = Math.Max(0, Pos - 1)
        Command("SELECTPOS_02 " & "0" & Pos & " " & Command2(Pos))
        PortEDF.ClosePort()
    End Sub

    'X線の電流・電圧をチェックする
    Overrides Sub Check(Optional ByVal Voltage As String = Nothing, Optional ByVal Current As String = Nothing)
        MyBase.Check(Voltage, Current)
        ' Limits apply only when a voltage or current is given: voltage must lie in 10 to 48 and
        ' current in 0 to 0.2, otherwise the matching min or max message is thrown.
        If Val(Voltage) <> 0 Or Val(Current) <> 0 Then
            Select Case RangeCheck(10, Val(Voltage), 48)
                Case DwMin : Throw New Exception(Basic.msg.ErrVoltageMin)
                Case DwMax : Throw New Exception(Basic.msg.ErrVoltageMax)
            End Select
            Select Case RangeCheck(0, Val(Current), 0.2)
                Case DwMin : Throw New Exception(Basic.msg.ErrCurrentMin)
                Case DwMax : Throw New Exception(Basic.msg.ErrCurrentMax)
            End Select
        End If
    End Sub

    'X線のスイッチを操作する
    Sub SwitchXG(ByVal Flag As Boolean)
        PortEDF.OpenPort()
        Call Command(IIf(Flag, "STARTXRAY", "STOPXRAY"))
        PortEDF.ClosePort()
    End Sub

    'X線の電圧をセットする
    Sub SetVoltage(ByVal Voltage As Double)
        WeekLog("XG", CSV("Voltage", Voltage))
        ' The value is clamped to 0 to 50 and scaled to 0 to 4095, then sent as four hex digits
        ' split into two byte fields; for example, 50 gives 4095, "0FFF" and "SETVOLT 0F FF".
        Voltage = RangeLimit(0, Voltage, 50)
        Voltage = 4095 * Voltage / 50
        Dim Text As String = Right("0000" & Hex(Voltage), 4)
        Text = "SETVOLT " & Left(Text, 2) & " " & Right(Text, 2)
        PortEDF.OpenPort()
        Call Command(Text)
        PortEDF.ClosePort()
    End Sub

    'X線の電流をセットする
    Sub SetCurrent(ByVal Current As Double)
        WeekLog("XG", CSV("Current", Current))
        ' Same scheme as SetVoltage over the range 0 to 0.2; for example, 0.2 gives 4095 and
        ' "SETAMP 0F FF".
        Current = RangeLimit(0, Current, 0.2)
        Current = 4095 * Current / 0.2
        Dim Text As String = Right("0000" & Hex(Current), 4)
        Text = "SETAMP " & Left(Text, 2) & " " & Right(Text, 2)
        PortEDF.OpenPort()
        Call Command(Text)
        PortEDF.ClosePort()
    End Sub

    'X線の電圧と電流を実際に取得する
    Sub GetXG(ByRef Voltage As Double, ByRef Current As Double)
        If DebugMode Then
            Voltage = 10
            Current = 10
            Exit Sub
        End If
        Dim Text As String, Text2 As String
        Dim Datas() As String, Datas2() As String
GET_RETRY:
        PortEDF.OpenPort()
        Text2 = Command("GETVOLT")
        Text = Command("GETAMP")
        PortEDF.ClosePort()
        Datas = Split(Text2, " ")
        Datas2 = Split(Text, " ")
        ' Both replies must split into exactly three fields; otherwise the two reads are repeated,
        ' with no limit on retries.
        If Datas.Length <> 3 Or Datas2.Length <> 3 Then GoTo GET_RETRY
        ' Fields two and three are joined as one hex number and scaled back; for example, "0F" and
        ' "FF" give 4095, which becomes voltage 50 or current 0.200.
        Voltage = Val("&H" & Datas(1) & Datas(2))
        Current = Val("&H" & Datas2(1) & Datas2(2))
        Voltage = Format(Voltage / 4095 * 50, "0")
        Current = Format(Current / 4095 * 0.2, "0.000")
    End Sub


    'X線の電流と電圧をセットする
    Overrides Sub SetXG(ByVal Voltage As String, ByVal Current As String, ByVal Target As String)
        MyBase.SetXG(Voltage, Current, Target)
        ' Any nonzero voltage switches the tube on and ramps toward the targets. When the current
        ' is dropping, current is lowered before voltage changes; otherwise voltage is ramped
        ' first.
        If CDbl(Voltage) Then
            SwitchXG(True)
            If CDbl(Current) < Val(Me.Current) Then
                ChangeCurrent(Val(Me.Current), CDbl(Current))
                Me.Current = Current
                ChangeVoltage(Val(Me.Voltage), CDbl(Voltage))
            Else
                ChangeVoltage(Val(Me.Voltage), CDbl(Voltage))
                ChangeCurrent(Val(Me.Current), CDbl(Current))
            End If
        Else
            ' A zero voltage drives voltage and then current to 0, with 100 ms pauses, before the
            ' tube is switched off.
            Call SetVoltage(0)
            Call Threading.Thread.Sleep(100)
            Call SetCurrent(0)
            Call Threading.Thread.Sleep(100)
            SwitchXG(False)
        End If
        Call RaiseShowStatus()
    End Sub

    'X線の電圧を切り替える
    Sub ChangeVoltage(ByVal V1 As Double, ByVal V2 As Double)
        If V1 = V2 Then Exit Sub

        ' CalcLine is evaluated at c = 0 to 10 between (0, V1) and (10, V2), and each step is sent
        ' with a 50 ms pause, so a change takes about 550 ms.
        For c As Integer = 0 To 10
            SetVoltage(CalcLine(0, V1, 10, V2, c))
            Call Threading.Thread.Sleep(50)
        Next
    End Sub

    Sub ChangeCurrent(ByVal C1 As Double, ByVal C2 As Double)
        ' Same 11-step ramp as ChangeVoltage, applied to the current through SetCurrent.
        If C1 = C2 Then Exit Sub

        For c As Integer = 0 To 10
            SetCurrent(CalcLine(0, C1, 10, C2, c))
            Call Threading.Thread.Sleep(50)
        Next
    End Sub

    Overridable Sub WaitXG()

    End Sub

    'コマンドを送り、レスポンスがくるまで待つ
    Function Command(ByVal Text As String) As String
        ' In debug mode the command is only printed, and callers get an empty reply.
        If DebugMode Then
            PortPrint(Text)
            Return ""
        End If
        Call WeekLog("COM", "Send:" & Text)
        Call PortEDF.Output(Text)
        Text = ""
        ' The loop polls until a non-empty line arrives. A reply whose first word is ERROR throws
        ' with the whole line, STATE lines are skipped, and any other line is returned as the
        ' reply.
        While True
            Text = PortEDF.Input()
            If Text <> "" Then
                Dim Texts() As String = Split(Text, " ")
                Select Case Texts(0)
                    Case "ERROR" : Throw New Exception(errEDF & ":" & Text)
                    Case "STATE"
                    Case Else : GoTo Exit_Loop
                End Select
            Else
                PortEDF.Sleep()
            End If
        End While
Exit_Loop:
        WeekLog("COM", "Recv:" & Text)
        Return Text
    End Function

    Overrides Sub StartMCA(ByVal Time As String)
        MyBase.StartMCA(Time)
        MCA = MCAStart(Time, True)
    End Sub

    Overrides Function BusyMCA(ByVal Result As iResult) As Boolean
        If DebugMode Then Return MyBase.BusyMCA(Result)
        ' MCARead fills the MCA object; this method then copies the spectrum and formatted
        ' counters into the result, reads back the tube values, and mirrors the counters onto the
        ' machine fields.
        BusyMCA = MCARead(MCA, True)

        With Result.ResultXRF
            .Data.Clear()
            For c As Integer = 0 To MCA.Data.Count - 1
                .Data.Add(MCA.Data(c))
            Next
            .LiveTime = Format(MCA.LiveTime, LiveTimeStyle)
            .RealTime = Format(MCA.RealTime, RealTimeStyle)
            .DeadRate = Format(MCA.DeadRate, DeadRateStyle)
            .ICR = Format(MCA.ICR, ICRStyle)
            .OCR = Format(MCA.OCR, OCRStyle)
            Dim Voltage As Double, Current As Double
            Call GetXG(Voltage, Current)
            .Voltage = Format(Voltage, VoltageStyle)
            .Current = Format(Current, CurrentStyle)
            LiveTime = .LiveTime
            RealTime = .RealTime
            DeadRate = .DeadRate
            ICR = .ICR
            OCR = .OCR
        End With
        Call RaiseShowStatus()
        Return MyBase.BusyMCA(Result)
    End Function

    Overrides Sub StopMCA()
        MyBase.StopMCA()
        Call MCAStop(MCA)
    End Sub
    '************************************************************************
    'MCA開始
    '************************************************************************
    Function MCAStart(ByVal Time As Double, ByVal Clear As Boolean) As cMCA
        Dim MCA As New cMCA(Time)
        If Clear Then MCA.MeasureTime = Time
        SDDPort.OpenPort()
        ' A fixed setup sequence is sent on every start, followed by the preset time and the start
        ' command.
        MCACommand("1,0,0")
        MCACommand("81,2,0,0,0")
        MCACommand("82,2,0,0,4")
        MCACommand("84,3,0,0,1,0")
        MCACommand("88,3,0,0,33,73")
        MCACommand("87,2,0,0,1")
        MCACommand("8A,2,0,0,7B")
        MCACommand("86,3,0,0,0,14")
        MCACommand("86,3,0,0,1,28")
        MCACommand("86,3,0,0,2,0")
        MCACommand("85,5,0,0,0,8,0,0")
        Dim Cmd As String = "7,6,0,0,2"
        ' The time is scaled by 2,000,000 and sent as four bytes, low byte first; for example, 1 s
        ' gives &H1E8480 and the command "7,6,0,0,2,80,84,1E,0".
        Time *= 2000000
        Cmd &= "," & Hex(Time And &HFF)
        Cmd &= "," & Hex((Time And &HFFFF&) \ &H100&)
        Cmd &= "," & Hex((Time And &HFF0000) \ &H10000)
        Cmd &= "," & Hex((Time And &HFF000000&) \ &H1000000)
        MCACommand(Cmd)
        MCACommand("0,1,0,1")         'MCAに開始を知らせる
        SDDPort.ClosePort()
        Return MCA
    End Function
    '************************************************************************
    'MCA停止
    '************************************************************************
    Sub MCAStop(ByVal MCA As cMCA)
        SDDPort.OpenPort()
        MCACommand("1,0,0")
        SDDPort.ClosePort()
    End Sub

    Function CalcDeadRate2(ByVal Live As Double, ByVal Real As Double) As Double
        ' Percentage of real time not counted as live; for example, live 9 and real 10 give 10.
        Return (1 - (Live / Real)) * 100
    End Function

    Function MakeDeadRate(ByVal Live As Double, ByVal Real As Double) As String
        Return CalcDeadRate2(Live, Real)
    End Function
    Function MCARead(ByVal MCA As cMCA, ByVal Flag As Boolean) As Boolean3
        If DebugMode Then
            ' デバッグモードでは装置の代わりに cMachineXRF と同じ模擬スペクトルを返す
            Dim d = Now().Subtract(MCA.DateTime).TotalSeconds
            MCA.LiveTime = d : MCA.RealTime = d + 2
            MCA.Data = New Int32(1023) {}
            For c As Integer = 0 To 1023 : MCA.Data(c) = SimulationCount(c, d) : Next
            Return IIf(d < MCA.MeasureTime, Boolean3.True, Boolean3.False)
        End If
        Dim Voltage As Double, Current As Double
        GetXG(Voltage, Current)
        With MCA
            SDDPort.OpenPort()
            ' The status block holds six-byte little-endian live and real counts at offsets 0 and
            ' 6, and four-byte ICR and OCR counts at offsets 12 and 16.
            Dim Data() As Byte = MCACommand("6,0,0")
            .LiveTime = CalcNanoSecToSec(Calc6(Data, 0))
            .RealTime = CalcNanoSecToSec(Calc6(Data, 6))
            .DeadRate = MakeDeadRate(.LiveTime, .RealTime)
            .ICR = Calc4(Data, 12)
            .OCR = Calc4(Data, 16)
            If Flag Then
                Data = MCACommand("2,5,0,0,0,0,10,3")
                ' The spectrum is read as three bytes per channel, low byte first, for 2048
                ' channels unless an array already exists; for example, bytes 10, 27, 00 in hex
                ' give 10000 counts.
                If IsNothing(.Data) Then .Data = New Int32(2047) {}
                Dim Sum As Integer = 0
                For c As Integer = 0 To .Data.Length - 1
                    Dim Data2 As Integer = Data(c * 3 + 0)
                    Data2 += Data(c * 3 + 1) * &H100
                    Data2 += Data(c * 3 + 2) * &H10000
                    .Data(c) = Data2
                    Sum += .Data(c)
                Next

                ' When the spectrum is read, ICR and OCR are replaced by total counts divided by
                ' live time and by real time.
                .ICR = Format(Sum / Val(.LiveTime), "0.00")
                .OCR = Format(Sum / Val(.RealTime), "0.00")
            End If
            SDDPort.ClosePort()
        End With
        ' True means the run is still busy, as long as live time has not reached the preset time.
        Return MCA.MeasureTime > MCA.LiveTime
    End Function

    Private Function CalcNanoSecToSec(ByVal lSec As Long) As Single
        ' Uses the same scale as the preset in MCAStart: 2,000,000 counts give 1.0 second.
        Return (lSec * 5) / 10000000
    End Function
    Private Function Calc6(ByVal Data() As Byte, ByVal No As Integer) As Long
        Dim Sum As Long
        Sum = Data(No + 0)
        Sum += Data(No + 1) * &H100&
        Sum += Data(No + 2) * &H10000&
        Sum += Data(No + 3) * &H1000000&
        Sum += Data(No + 4) * &H100000000&
        Sum += Data(No + 5) * &H10000000000&
        Return Sum
    End Function

    Private Function Calc4(ByVal Data() As Byte, ByVal No As Integer) As Long
        Dim Sum As Long
        Sum = Data(No + 0)
        Sum += Data(No + 1) * &H100&
        Sum += Data(No + 2) * &H10000&
        Sum += Data(No + 3) * &H1000000&
        Return Sum
    End Function


    '************************************************************************
    'MCA通信
    '************************************************************************
    Public Function MCACommand(ByVal Text As String) As Byte()
        If DebugMode Then
            PortPrint(Text)
            Return Nothing
        End If

        Dim CheckSum As Byte
        Dim Size As Integer
        Dim Texts() As String
        Texts = Split(Text, ",")

        ' The frame is ESC, then each comma field parsed as a hex byte, then the XOR of those
        ' fields; for example, "1,0,0" becomes ESC, 01, 00, 00, 01.
        Dim Send(Texts.Length + 1 + 0) As Byte
        Send(0) = SDDPort.ESC
        For c As Integer = 0 To Texts.Length - 1
            Send(c + 1) = Val("&H" & Texts(c))
            CheckSum = CheckSum Xor Send(c + 1)
        Next
        Send(Send.Length - 1) = CheckSum
        Call SDDPort.Output(Send)
        ' Incoming bytes are discarded until one equals ESC, which marks the start of the reply
        ' frame.
        Do
            Dim Datas() As Byte = SDDPort.Input(1)
            If IsObject(Datas) Then
                If Datas(0) = SDDPort.ESC Then GoTo Exit_Loop1
            End If
            Call SDDPort.Sleep()
        Loop While True
Exit_Loop1:
        Do
            Dim Datas() As Byte = SDDPort.Input(4)
            If IsObject(Datas) Then
                ' The four-byte header carries the payload length in bytes two and three, low byte
                ' first.
                Size = Datas(1) + Datas(2) * 256
                GoTo Exit_Loop2
            End If
            Call SDDPort.Sleep()
        Loop While True
Exit_Loop2:
        Do
            Dim Datas() As Byte = SDDPort.Input(Size)
            If IsObject(Datas) Then
                ' The payload is trimmed to exactly Size bytes; each wait loop polls with Sleep
                ' and has no timeout.
                ReDim Preserve Datas(Size - 1)
                Return Datas
            End If
            Call SDDPort.Sleep()
        Loop While True
        Return Nothing
    End Function

    Overridable Function GetCamera2() As Bitmap
        Dim Bitmap99 As Bitmap
        Bitmap99 = CameraProcess.GetBitmapJPG()
        If IsObject(Bitmap99) Then
            ' The ini Camera entry holds four comma fields: the RotateFlip type, then the left,
            ' top and side of a square crop taken after the rotation.
            Dim Datas() As String = Split(GetIniFileXRF("Camera", Nothing), ",")
            Dim RotateFlipType As Integer = Datas(0)
            Dim Left As Integer = Datas(1)
            Dim Top As Integer = Datas(2)
            Dim Size As Integer = Datas(3)

            Bitmap99.RotateFlip(RotateFlipType)
            Dim Bitmap2 As New Bitmap(Size, Size)
            Using MyGraphics As Graphics = Graphics.FromImage(Bitmap2)
                MyGraphics.DrawImage(Bitmap99, 0, 0, New Rectangle(Left, Top, Size, Size), GraphicsUnit.Pixel)
            End Using
            ' The source frame is disposed here, so only the cropped copy outlives this call.
            Bitmap99.Dispose()
            Return Bitmap2
        Else
            Return Nothing
        End If
    End Function

    'ターゲットを表示する
    Sub DrawTarget(ByVal Bitmap As Bitmap)
        If IsObject(Bitmap) Then
            ' The Target entry is a comma list of diameters in pixels; an empty entry draws
            ' nothing.
            Dim Value As String = GetIniFileXRF("Target", Nothing)
            If Value <> "" Then
                Dim Values() As String = Split(Value, ",")
                Using Graphics As Graphics = graphics.FromImage(Bitmap)
                    Dim CenterX As Integer = Bitmap.Width / 2
                    Dim CenterY As Integer = Bitmap.Height / 2
                    Dim BlushRed As New Pen(Color.White, 7)
                    Graphics.DrawLine(BlushRed, 0, CenterY, Bitmap.Width, CenterY)
                    Graphics.DrawLine(BlushRed, CenterX, 0, CenterX, Bitmap.Height)
                    For Each Value2 As String In Values
                        Dim Value3 As Integer = Value2
                        ' The crosshair and each circle are drawn in white, 7 px wide, centred in
                        ' the image; for example, "100,200" draws circles of diameter 100 and 200.
                        Graphics.DrawEllipse(BlushRed, CSng(CenterX - Value3 / 2), CSng(CenterY - Value3 / 2), Value3, Value3)
                    Next
                    BlushRed.Dispose()
                End Using
            End If
        End If
    End Sub

    Overrides Function NewSequence() As cSequence
        Return New cSequenceEDF(Me)
    End Function
End Class

Public Class cSequenceEDF
    Inherits cSequenceXRF
    ''' <summary>
    ''' WithEvents keeps a typed link to the EDF machine so the sequence can handle its events.
    ''' </summary>
    Public WithEvents MachineEDF As cMachineEDF

    Public Sub New(ByVal Machine As cMachineEDF)
        MyBase.New(Machine)
        Me.MachineEDF = Machine
    End Sub
End Class

Public Class cMCA
    Public MeasureTime As Double
    Public LiveTime As Double
    Public RealTime As Double
    Public DeadRate As Double
    Public ICR As Double
    Public OCR As Double
    Public Data() As Integer
    Public Status As Boolean3 = Boolean3.True
    ''' <summary>
    ''' The creation time is what debug-mode MCARead measures elapsed time from.
    ''' </summary>
    Public DateTime As Date = Now
    Public Quick As Boolean
    Public Recipe As String
    Public Index As Integer
    Sub New(ByVal Time As Double)
        Me.MeasureTime = Time
    End Sub
End Class
