''' <summary>
''' Drives an X-ray fluorescence instrument over two serial links: a text link (PortEDF, 38400 baud)
''' for tube, light, lock, buzzer and filter stages, and a binary link (SDDPort, 115200 baud) for
''' spectrum acquisition. Validate2 must run first, because it creates both port objects that every
''' other member uses. Each operation opens its port, exchanges commands and closes it again, so no
''' connection stays open between calls. Text requests go through Command, which waits for the first
''' reply that is neither an error nor a state notice. Binary requests go through MCACommand, which
''' frames bytes with a checksum and returns the reply payload.
''' </summary>
Public Class cDeviceEDF
    Inherits cDeviceXRF

    Public PortEDF As cPortEDF
    Public SDDPort As cPortEDF
    Public ComLog As cLog

    ''' <summary>
    ''' Snapshot taken by MoveFilter1 when leaving filter position 0; while set, GetCamera returns
    ''' copies of it.
    ''' </summary>
    Public CameraBitmap As Bitmap
    ''' <summary>
    ''' Last position passed to MoveFilter1; 0 means no snapshot is held.
    ''' </summary>
    Public CameraFilter As Integer = 0

#Region "Validate/Active/Initialize"
    Public Sub New()
        MyBase.New("EDF", Nothing)
        ComLog = New cLog("Com")
    End Sub

    Public Function Validate2() As Boolean
        ' Port names come from Store, while baud and frame settings are fixed here and parsed by
        ' the cPortEDF constructor. Opening and closing each port once checks that it is
        ' available; any exception falls through, and the function returns its default False.
        PortEDF = New cPortEDF(Store("Port1", "", False) & ",38400,N,8,1")
        SDDPort = New cPortEDF(Store("Port2", "", False) & ",115200,N,8,1")
        Try
            PortEDF.OpenPort()
            PortEDF.ClosePort()
            SDDPort.OpenPort()
            SDDPort.ClosePort()
            Return True
        Catch ex As Exception
        End Try
    End Function

    Public Overrides Function Active2() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Requires Validate2 to have created PortEDF, since Light and Idle both open it.
    ''' </summary>
    Public Overrides Sub Initialize()
        Light(True)
        Idle(False)
    End Sub
#End Region

    Public Overrides Sub Idle(ByVal Buzzer As Boolean)
        MyBase.Idle(Buzzer)
        PortEDF.OpenPort()
        Command("SETINITAMP")
        Command("SETINITVOLT")
        Command("SETLOCKOFF")
        PortEDF.ClosePort()
    End Sub

    Public Overrides Sub ShowMaintenance()
        Dim IT88 As New MaintenanceEDF
        IT88.XZaldefenRF = Me
        IT88.ShowDialog()
    End Sub

#Region "Light"
    Public Sub Light(ByVal Flag As Boolean)
        PortEDF.OpenPort()
        Command(IIf(Flag, "SETLIGHTON", "SETLIGHTOFF"))
        PortEDF.ClosePort()
    End Sub
#End Region

    Public Overrides Function GetCamera() As System.Drawing.Bitmap
        ' A new copy is returned so the caller may dispose it without destroying the cached
        ' snapshot.
        If isObject(CameraBitmap) Then Return New Bitmap(CameraBitmap) Else Return MyBase.GetCamera
    End Function

    Public Overrides Sub Cover(ByVal Flag As Boolean)
        PortEDF.OpenPort()
        Command(IIf(Flag, "SETLOCKON", "SETLOCKOFF"))
        PortEDF.ClosePort()
    End Sub

    Public Overrides Function isCover() As Boolean
        PortEDF.OpenPort()
        Dim Data As String = Command("GETDEVSTATUS")
        Dim DataAry() As String = Split(Data, " ")
        PortEDF.ClosePort()

        ' True only when the second space-separated field of the status reply equals 2; a reply
        ' with fewer than two fields throws.
        Return (DataAry(1) = 2)
    End Function

    Public Overrides Sub PlayBuzzer()
        PortEDF.OpenPort()
        Command("PLAYBUZZER")
        PortEDF.ClosePort()
    End Sub

    Public Overrides Sub MoveFilter1(ByVal Pos As Integer)
        ' Position 0 discards the snapshot. Moving from 0 to any other position first captures a
        ' live frame, so GetCamera keeps showing the image taken before the filter moved. Moves
        ' between nonzero positions keep the existing snapshot.
        If Pos = 0 Then
            If isObject(CameraBitmap) Then
                CameraBitmap.Dispose()
                CameraBitmap = Nothing
            End If
        ElseIf CameraFilter = 0 Then
            If isObject(CameraBitmap) Then
                CameraBitmap.Dispose()
                CameraBitmap = Nothing
            End If
            CameraBitmap = MyBase.GetCamera()
        End If
        CameraFilter = Pos

        PortEDF.OpenPort()
        ' Pos indexes this table, so it must be 0 to 4, and it is sent as a two-digit field: Pos 3
        ' gives "SELECTPOS_01 03 9E".
        Dim HexData() As Object = {"A8", "A8", "A8", "9E", "80"}
        Command("SELECTPOS_01 0" & Pos & " " & HexData(Pos))
        PortEDF.ClosePort()
    End Sub

    Public Overrides Sub MoveFilter2(ByVal Pos As Integer)
        PortEDF.OpenPort()
        Dim HexData() As Object = {"9E", "9E", "9E", "9E"}
        ' Positions are one-based here: 1 and 0 both map to index 0, so Pos may be at most 4.
        Pos = Math.Max(0, Pos - 1)
        Command("SELECTPOS_02 0" & Pos & " " & HexData(Pos))
        PortEDF.ClosePort()
    End Sub

    Public Overrides Sub SwitchXG(ByVal Flag As Boolean)
        PortEDF.OpenPort()
        Command(IIf(Flag, "STARTXRAY", "STOPXRAY"))
        PortEDF.ClosePort()
    End Sub

    Public Overrides Sub SetVoltage(ByVal Voltage As Double)
        ComLog.Write(CSV("Voltage", Voltage))
        ' The value is clamped to 0–50 and scaled to a 12-bit code: 50 gives 4095, hex "0FFF",
        ' sent as "SETVOLT 0F FF". Hex rounds fractional codes to a whole number.
        Voltage = RangeLimit(0, Voltage, 50)
        Voltage = 4095 * Voltage / 50
        Dim Data As String = Right("0000" & Hex(Voltage), 4)
        Data = "SETVOLT " & Left(Data, 2) & " " & Right(Data, 2)

        PortEDF.OpenPort()
        Command(Data)
        PortEDF.ClosePort()
    End Sub

    Public Overrides Sub SetCurrent(ByVal Current As Double)
        ComLog.Write(CSV("Current", Current))
        ' Same scaling over 0–0.2: 0.2 gives 4095 and "SETAMP 0F FF".
        Current = RangeLimit(0, Current, 0.2)
        Current = 4095 * Current / 0.2
        Dim Data As String = Right("0000" & Hex(Current), 4)
        Data = "SETAMP " & Left(Data, 2) & " " & Right(Data, 2)

        PortEDF.OpenPort()
        Command(Data)
        PortEDF.ClosePort()
    End Sub

    Public Overrides Sub GetXG(ByRef Voltage As Double, ByRef Current As Double)
GetXG_L1:
        PortEDF.OpenPort()
        Dim S1 As String = Command("GETVOLT")
        Dim S2 As String = Command("GETAMP")
        PortEDF.ClosePort()
        Dim Q1() As String = Split(S1, " ")
        Dim Q2() As String = Split(S2, " ")
        ' Both replies must have three space-separated fields; otherwise the whole read repeats,
        ' with no retry limit.
        If Q1.Length <> 3 Or Q2.Length <> 3 Then GoTo GetXG_L1
        ' The two hex byte fields are joined, so "x 0F FF" gives 4095, which converts back to 50
        ' (whole number) and 0.200 (three decimals).
        Voltage = Val("&H" & Q1(1) & Q1(2))
        Current = Val("&H" & Q2(1) & Q2(2))
        Voltage = Format(Voltage / 4095 * 50, "0")
        Current = Format(Current / 4095 * 0.2, "0.000")
    End Sub

#Region "Command"
    Public Function Command(ByVal Text As String) As String
        ComLog.Write("Send:" & Text)
        PortEDF.Output(Text)

        Command = ""
        ' Blocks until a usable reply arrives. ERROR lines show a message box and keep waiting,
        ' STATE lines are skipped, and the first other line is returned. An empty Input result
        ' means no complete line yet, so the loop sleeps 10 ms and polls again.
        Do While True
            Command = PortEDF.Input()
            If Command <> "" Then
                Dim Q() As String = Split(Command, " ")
                Select Case Q(0)
                    Case "ERROR" : MsgBox("ED05CommError:" & Command, MsgBoxStyle.OkOnly, "Message")
                    Case "STATE" 'XRayOn/XRayOff
                    Case Else : Exit Do
                End Select
            Else
                PortEDF.Sleep()
            End If
        Loop
        ComLog.Write("Recv:" & Command)
    End Function
#End Region

    Public Overrides Function MCAStart(ByVal Time As Double, ByVal Clear As Boolean) As cMCA
        MCAStart = MyBase.MCAStart(Time, Clear)
        SDDPort.OpenPort()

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

        ' Preset time is sent as four little-endian bytes at 2,000,000 counts per second: 10 s
        ' gives 20,000,000 = &H01312D00, sent as 0,2D,31,1. Bits above 32 are dropped.
        Dim S As String = "7,6,0,0,2"
        Time = 2000000 * Time
        S = S & "," & Hex(CLng(Time) And &HFF)
        S = S & "," & Hex((CLng(Time) And &HFFFF) \ &H100)
        S = S & "," & Hex((CLng(Time) And &HFF0000) \ &H10000)
        S = S & "," & Hex((CLng(Time) And &HFF000000L) \ &H1000000)
        MCACommand(S)

        MCACommand("0,1,0,1")

        SDDPort.ClosePort()
    End Function

    Public Overrides Sub MCAStop(ByVal MCA As cMCA)
        SDDPort.OpenPort()
        MCACommand("1,0,0")
        SDDPort.ClosePort()
    End Sub

    Public Overrides Function MCARead(ByVal MCA As cMCA, ByVal XRF As Object, ByVal Flag As Boolean) As Boolean3
        Dim V, A As Double
        GetXG(V, A)

        With MCA
            SDDPort.OpenPort()
            Dim MCAData() As Byte
            ' The status reply holds little-endian fields: live time at byte 0 and real time at
            ' byte 6 (six bytes each), then input and output rates at bytes 12 and 16 (four bytes
            ' each).
            MCAData = MCACommand("6,0,0")
            .LiveTime = CalcNanoSecToSec(Calc6(MCAData, 0))
            .RealTime = CalcNanoSecToSec(Calc6(MCAData, 6))
            .DeadRate = MakeDeadRate(.LiveTime, .RealTime)
            .ICR = Calc4(MCAData, 12)
            .OCR = Calc4(MCAData, 16)

            If Flag Then
                ' Each channel is three little-endian bytes, so 2048 channels need 6144 reply
                ' bytes, and a shorter reply throws. The array is allocated only when Data is
                ' Nothing; an existing array's length sets how many channels are read.
                MCAData = MCACommand("2,5,0,0,0,0,10,3")
                If IsNothing(.Data) Then ReDim .Data(&H7FF)
                Dim TotalCount As Integer = 0
                For I As Integer = 0 To .Data.Length - 1
                    Dim Temp As Integer = MCAData(I * 3 + 0)
                    Temp += MCAData(I * 3 + 1) * 256
                    Temp += MCAData(I * 3 + 2) * 256 * 256
                    .Data(I) = Temp
                    TotalCount = TotalCount + .Data(I)
                Next

                ' When the spectrum is read, both rates are replaced by the total count divided by
                ' live and real time respectively.
                .ICR = Format(TotalCount / Val(.LiveTime), "0.00")
                .OCR = Format(TotalCount / Val(.RealTime), "0.00")
            End If
            SDDPort.ClosePort()

            ' True while the live time is still below MeasureTime.
            Return .MeasureTime > .LiveTime
        End With
    End Function

    Private Function CalcNanoSecToSec(ByVal lSec As Long) As Single
        ' One count is 0.5 µs, matching the 2,000,000 per second used in MCAStart, so 2,000,000
        ' gives 1.0.
        Return CSng(lSec * 5 / 10000000.0)
    End Function

    Private Function Calc6(ByVal Data() As Byte, ByVal No As Integer) As Long
        ' Assembles six bytes starting at No, least significant first; Calc4 does the same for
        ' four bytes.
        Calc6 = CLng(Data(No))
        Calc6 += CLng(Data(No + 1)) * &H100
        Calc6 += CLng(Data(No + 2)) * &H10000
        Calc6 += CLng(Data(No + 3)) * &H1000000
        Calc6 += CLng(Data(No + 4)) * &H100000000
        Calc6 += CLng(Data(No + 5)) * &H10000000000
    End Function

    Private Function Calc4(ByVal Data() As Byte, ByVal No As Integer) As Long
        Calc4 = CLng(Data(No))
        Calc4 += CLng(Data(No + 1)) * &H100
        Calc4 += CLng(Data(No + 2)) * &H10000
        Calc4 += CLng(Data(No + 3)) * &H1000000
    End Function

    Public Function MCACommand(ByVal Text As String) As Byte()
        Dim C As Integer
        Dim Ary() As String = Split(Text, ",")
        ' The frame is ESC, one byte per hex field, then an XOR of the field bytes, so "1,0,0"
        ' becomes 1B 01 00 00 01.
        Dim Data(Ary.Length + 1) As Byte
        Data(0) = SDDPort.ESC
        Dim CheckSum As Byte
        For I As Integer = 0 To Ary.Length - 1
            Data(I + 1) = Val("&H" & Ary(I))
            CheckSum = CheckSum Xor Data(I + 1)
        Next
        Data(Data.Length - 1) = CheckSum
        SDDPort.Output(Data)

        While True
            ' Discards input one byte at a time until an ESC is seen; there is no timeout.
            Data = SDDPort.Input(1)
            If isObject(Data) AndAlso Data(0) = SDDPort.ESC Then Exit While
            SDDPort.Sleep()
        End While

        While True
            Data = SDDPort.Input(4)
            If isObject(Data) Then
                ' Payload length comes from header bytes 1 and 2, low byte first.
                C = Data(1) + Data(2) * 256
                Exit While
            End If
            SDDPort.Sleep()
        End While

        While True
            ' Waits until the whole payload is buffered, then returns it without the header.
            Data = SDDPort.Input(C)
            If isObject(Data) Then
                ReDim Preserve Data(C - 1)
                Return Data
            End If
            SDDPort.Sleep()
        End While
        Return Nothing
    End Function

    Public Sub Run()
    End Sub
End Class
