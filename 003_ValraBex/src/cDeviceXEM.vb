''' <summary>
''' Drives an XRF instrument through an FTDI object by sending CR-terminated text commands and
''' reading CR-terminated replies. Filters, X-ray generator, status bits and MCA spectra are all
''' handled through Command, or through IniCommand, which runs a comma-separated command list kept
''' in Store under a name. By default Command calls Flush after each reply, which closes and
''' releases FTDI. IniCommand passes False instead so the object stays in use for the whole list,
''' then flushes once at the end.
''' </summary>
Public Class cDeviceXEM
    Inherits cDeviceXRF

    ''' <summary>
    ''' ComLog records every sent command, each reply and each requested voltage or current, while
    ''' ErrLog records each failed attempt.
    ''' </summary>
    Public ComLog As New cLog("Com")
    Public ErrLog As New cLog("Err")
    Public FTDI As Object
    Public Parameter As String

    Public Function Validate2() As Boolean
        ' Validate2 returns the result of Start and then releases the FTDI object through Flush.
        Dim Result As Boolean = Start()
        Flush()
        Return Result
    End Function

    Public Overrides Function Active2() As Boolean
        Return True
    End Function

    Sub New()
        MyBase.New("XEM", Nothing)
    End Sub

    Public Overrides Sub Initialize()
        ' Initialization is skipped entirely when status bit &H4000 is set. Otherwise WaitFilter
        ' must come after both homing calls so that light, cover and flag are only set once both
        ' filters report idle.
        If CheckBit(&H4000) = True Then Exit Sub
        MCAParameter()
        InitMachine()
        SetXG(0, 0)
        MoveFilter1(-1)
        MoveFilter2(-1)
        WaitFilter()
        Light(True)
        Cover(False) '遮蔽板を収納位置へ
        SetFlag(True)
    End Sub

    Public Sub InitMachine()
        IniCommand("InitMachine")
    End Sub

    Public Overrides Sub ShowMaintenance()
        Dim f As New MaintenanceEXM With {.XZaldefenRF = Me}
        f.ShowDialog()
    End Sub

    Public Sub Light(ByVal Flag As Boolean)
        Command(IIf(Flag = True, "}J1", "}J0"))
    End Sub

    Public Sub Lamp(ByVal Flag As Boolean)
        ' Lamp is inverted compared with Light and SetFlag: True sends "}A0".
        Command(IIf(Flag = True, "}A0", "}A1"))
    End Sub

    Public Sub SetFlag(ByVal Flag As Boolean)
        Command(IIf(Flag = True, "}O1", "}O0"))
    End Sub

    Public Function CheckBit(ByVal Code As Integer) As Boolean
        CheckBit = False
        Dim Value As String
        Value = Command("{{")
        Trace.WriteLine(Hex(Val(Value)))
        ' The reply is parsed with Val, and the result is True only when every bit of Code is set.
        ' For example, a reply of "17408" (&H4400) passes both &H4000 and &H400.
        CheckBit = (Val(Value) And Code) = Code
    End Function

    Public Overrides Sub Cover(ByVal Flag As Boolean)
        Command(IIf(Flag = True, "}@1", "}@0"))
    End Sub

    Public Overrides Function isCover() As Boolean
        ' The cover counts as present when status bit &H400 is clear.
        isCover = Not CheckBit(&H400)
    End Function

    Public Overrides Sub PlayBuzzer()
        Command("}K1")
        DoSleep(1)
        Command("}K0")
    End Sub

    Public Overrides Sub MoveFilter1(ByVal Pos As Integer)
        ' A Pos of -1 homes the filter. Any other Pos indexes the stored pulse list: "0,500,1000"
        ' with Pos 2 sends 1000, and a Pos past the end of the list raises an index error.
        If Pos = -1 Then
            IniCommand("InitFilter1")
            Command("[H")
        Else
            Dim Buffer() As String = Split(Store("PosFilter1", "", False), ",")
            PulseFilter1(Val(Buffer(Pos)))
        End If
    End Sub

    Public Overrides Sub MoveFilter2(ByVal Pos As Integer)
        ' Mirrors MoveFilter1, with lowercase command letters for the second filter.
        If Pos = -1 Then
            IniCommand("InitFilter2")
            Command("[h")
        Else
            Dim Buffer() As String = Split(Store("PosFilter2", "", False), ",")
            PulseFilter2(Val(Buffer(Pos)))
        End If
    End Sub

    Public Sub PulseFilter1(ByVal Pulse As Integer)
        IniCommand("MoveFilter1")
        Command("[D" & Pulse)
        Command("[L")
    End Sub

    Public Sub PulseFilter2(ByVal Pulse As Integer)
        IniCommand("MoveFilter2")
        Command("[d" & Pulse)
        Command("[l")
    End Sub

    Public Overrides Sub WaitFilter()
        ' Polls both filters every 0.1 until both reply "0". There is no time limit, so a status
        ' that never reaches "0" keeps the loop running.
        Do While True
            Dim Status1 As String = Command("[G")
            Dim Status2 As String = Command("[g")
            If Status1 = "0" And Status2 = "0" Then Exit Sub
            DoSleep(0.1)
        Loop
    End Sub

    Public Overrides Sub SwitchXG(ByVal Flag As Boolean)
        ' Each switch is a short pulse: the line is set, held for DoSleep(0.1), then released.
        ' Switching on calls Lamp(False).
        If Flag Then
            Command("}L1") 'XGON
            DoSleep(0.1)
            Command("}L0") 'XGON resist
            Lamp(False)
        Else
            Command("}M1") 'XGOF
            DoSleep(0.1)
            Command("}M0") 'XGOF resist
            Lamp(True)
        End If
    End Sub

    Public Overrides Sub SetVoltage(ByVal Voltage As Double)
        ComLog.Write(CSV(New String() {"Voltage", Voltage}))
        ' The voltage is clamped to 0–50 and scaled to 0–1000 with the fraction dropped, so 30
        ' becomes "SK600".
        Voltage = RangeLimit(0, Voltage, 50)
        Voltage = Math.Floor(1000 * Voltage / 50)
        Command("SK" & Voltage)
    End Sub

    Public Overrides Sub SetCurrent(ByVal Current As Double)
        ComLog.Write(CSV(New String() {"Current", Current}))
        ' The current is clamped to 0–0.2 and scaled to 0–1000, so 0.15 becomes "SM750".
        Current = RangeLimit(0, Current, 0.2)
        Current = Math.Floor(1000 * Current / 0.2)
        Command("SM" & Current)
    End Sub

    Public Overrides Sub GetXG(ByRef Voltage As Double, ByRef Current As Double)
        Dim sVoltage As String
        Dim sCurrent As String
        sVoltage = Command("MK")
        sCurrent = Command("MM")
        ' A raw count is scaled by full scale/1024 × 5/4 and rounded through Format. A raw voltage
        ' of 480 gives 29.30, and a raw current of 768 gives 0.1875.
        Voltage = Format(Val(sVoltage) * 50 / 1024 * 5 / 4, "0.00")
        Current = Format(Val(sCurrent) * 0.2 / 1024 * 5 / 4, "0.0000")
    End Sub

    Public Overrides Sub WaitXG()
        Do While isXGReady() = False
            DoSleep(0.1)
        Loop
    End Sub

    Public Function isXGReady() As Boolean
        Dim Value As String
        Value = Command("{{")
        Trace.WriteLine(Hex(Val(Value)))
        ' The generator is ready when, within mask &H7000, bits &H1000 and &H2000 are set and
        ' &H4000 (the bit Initialize checks) is clear.
        isXGReady = (Val(Value) And &H7000) = &H3000
    End Function

    Public Sub MCAParameter()
        Dim Buffer As String = Store("MCAParameter", "", False)
        ' Parameter caches the last stored text that was sent, so the resets, the list and the
        ' 2-unit wait run only when the stored parameters differ.
        If Buffer <> Parameter Then
            Command("TM0") 'M=0
            Command("PC4294967295")
            Command("RC4294967295")
            Command("TC4294967295")
            IniCommand("MCAParameter")
            DoSleep(2)
            Parameter = Buffer
        End If
    End Sub

    Public Overrides Function MCAStart(ByVal Time As Double, ByVal Clear As Boolean) As cMCA
        MCAStart = MyBase.MCAStart(Time, Clear)
        ' A clearing start stops, clears, re-checks parameters, sets the preset in milliseconds
        ' and starts (Time 2.5 sends "PR2500"). Otherwise only the preset is updated on the
        ' running acquisition.
        If Clear = True Then 'Clearで測定開始
            Command("SP")
            Command("CL")
            MCAParameter()
            Command("PR" & Time * 1000)
            Command("GO")
        Else
            Command("PR" & Time * 1000)
        End If
    End Function

    Public Overrides Sub MCAStop(ByVal MCA As cMCA)
        Command("SP")
    End Sub

    Public Overrides Function MCARead(ByVal MCA As cMCA, ByVal XRF As Object, ByVal Flag As Boolean) As Boolean3
        With MCA
            ' An "AP" reply of "1" marks the acquisition as finished. Live and real times arrive
            ' in milliseconds and are converted to seconds.
            Dim isEnd As Boolean = Command("AP") = "1"
            .LiveTime = Command("LT") / 1000
            .RealTime = Command("RT") / 1000
            .DeadRate = MakeDeadRate(.LiveTime, .RealTime)
            ' When no buffer exists, 4096 channels are allocated.
            If IsNothing(.Data) Then .Data = New Integer(4095) {}
            Dim IC As Integer = 0
            ' After "DQ", each channel arrives as its own CR-terminated line, and their sum gives
            ' the rates: 10000 counts over live 2 and real 2.5 give an ICR of 5000.00 and an OCR
            ' of 4000.00.
            Write("DQ")
            For i = 0 To .Data.Count - 1
                .Data(i) = Read()
                IC += .Data(i)
            Next
            .ICR = Format(IC / Val(.LiveTime), "0.00")
            .OCR = Format(IC / Val(.RealTime), "0.00")
            Return isEnd
        End With
    End Function

    Public Function Command(ByVal Text1 As String, Optional ByVal Flush As Boolean = True) As String
        ComLog.Write("Send:" & Text1)
        ' Up to four attempts are made. An attempt fails when isObject rejects the reply, for
        ' example after Read times out; the port is then flushed and the failure logged before
        ' retrying. After the fourth failure the user is asked, and either answer returns Nothing.
        For i = 0 To 3
            Write(Text1)
            Dim Text2 As String = Read()
            If isObject(Text2) Then
                ComLog.Write("Recv:" & Text2)
                If Flush Then Me.Flush()
                Return Text2
            End If
            Me.Flush()
            ErrLog.Write("Err:" & Text1)
        Next
        If Basic.MsgBox(Resource.msg.AskComRetry, MsgBoxStyle.YesNo, "Message") = MsgBoxResult.No Then
        End If
        Return Nothing
    End Function

    Public Sub IniCommand(ByVal Name As String)
        ' Each entry is sent with Flush False so the FTDI object stays open across the list, then
        ' a single Flush closes it.
        Dim Text() As String = Split(Store(Name, "", False), ",")
        For Each Buffer In Text
            Command(Buffer, False)
        Next
        Flush()
    End Sub

    Public Function Start() As Boolean
        If IsNothing(FTDI) Then
        End If
        Return True
    End Function

    Public Sub Flush()
        ' Does nothing when isObject rejects FTDI, so calling it twice is harmless.
        If isObject(FTDI) = False Then Exit Sub
        FTDI.Close()
        FTDI = Nothing
    End Sub

    Public Sub Write(ByVal Text As String)
        Start()
        ' The device expects a carriage return after every command. The written count is not
        ' checked.
        Text = Text & vbCr
        Dim Written As Integer
        FTDI.Write(Text, Text.Length, Written)
    End Sub

    Public Sub Write(ByVal Data() As Byte)
        Start()
        Dim Written As Integer
        FTDI.Write(Data, Data.Length, Written)
    End Sub

    Public Function Read() As String
        Dim Code As Integer = 13
        Dim Text As String = ""
        Dim Time As DateTime = Now
        ' Collects single bytes until CR (13), which is not kept in the result. TimeSpan.Seconds
        ' gives whole seconds below a minute, so the loop stops after about 2 seconds and returns
        ' Nothing. It sleeps 1 ms whenever no byte is waiting.
        Do While Now.Subtract(Time).Seconds < 2
            Dim Data(0) As Byte, Result As Integer
            FTDI.Read(Data, 1, Result)
            If Result Then
                If Data(0) = Code Then Return Text
                Text = Text & Chr(Data(0))
            Else
                System.Threading.Thread.Sleep(1)
            End If
        Loop
        Return Nothing
    End Function

    Public Function Read(ByVal Length As Integer) As Byte()
        Dim Data(Length - 1) As Byte
        Dim Length1 As Integer, ReadLength As Integer
        FTDI.GetRxBytesAvailable(Length1)
        ' Waits until the available byte count equals Length exactly before reading, with no time
        ' limit.
        Do While Length1 <> Data.Length
            FTDI.GetRxBytesAvailable(Length1)
            System.Threading.Thread.Sleep(1)
        Loop
        FTDI.Read(Data, Length, ReadLength)
        Return Data
    End Function

    Public Sub Run()
    End Sub

End Class
