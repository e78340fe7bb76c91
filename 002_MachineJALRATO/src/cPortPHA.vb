' Drives a pulse-height analyzer through the inherited HID port commands. When the device is
' active, the constructor configures each logical port and module with INI and INM commands and
' then resets it. After that, HV, LLD, ULD and Gate turn physical values into integer port
' settings, and the counter runs as StartCounter, then repeated ReadCounter calls while it reports
' busy, then StopCounter.
Partial Public Class cPortPHA
    Inherits cPortHID
    Public Machine As cMachine
    Public LLDPort As Integer = 0
    Public ULDPort As Integer = 1
    Public GatePort As Integer = 2
    Public TestModule As Integer = 2
    Public TestPort As Integer = 20
    Public CounterModule As Integer = 3
    Public CounterPort As Integer = 30
    Public CountPort As Integer = 31
    Public TimePort As Integer = 32
    Public ScanSyncPort As Integer = 80
    Public ScanTimePort As Integer = 81
    Public ScanIndexPort As Integer = 82
    Public ScanValuePort As Integer = 83
    Public HVRatio As Integer = 99
    ''' <summary>
    ''' These limits bound the clamping in the setters, so out-of-range requests are pinned to
    ''' 0..limit rather than rejected.
    ''' </summary>
    Public Const MaxHV = 1250, MaxLL = 5, MaxUL = 5
    Sub New(ByVal Machine As cMachine)
        MyBase.New(&H271B, &HD001)
        Me.Machine = Machine
        If Active Then
            Command("INI", LLDPort, "0,4,0xFFFF68,0xFFFF6A,0x40,0xFFFF6B")
            Command("INI", ULDPort, "0,4,0xFFFF69,0xFFFF6A,0x80,0xFFFF6B")
            Command("INI", GatePort, "0,2,0xFFFF51,0x01,0xFFFB81")
            Command("INI", TestPort, "0,2,0xFFFF51,0x40,0xFFFB81")
            Command("INI", CounterPort, "0,5,0xFFFFE6,0xFFFFE0,0x04, 0xFFFFBC,0x06, 0xFFFB90,0x10, 0xFFFFD6,0xFFFFD0,0x07")
            Command("INM", TestModule, TestPort)
            Command("INM", CounterModule, CounterPort)
            Dim Res = Command("INI", ScanSyncPort, "0,1,0xFFFF40,0x40")
            Reset()
        End If
    End Sub
    Property HV() As Double
        Get
            ' The HVRatio port is read back on the 0..10000 scale that the setter writes.
            Return CalcLine(0, 0, 10000, MaxHV, GetPort(HVRatio))
        End Get
        Set(ByVal Value As Double)
            Value = RangeLimit(0, Value, MaxHV)
            Dim HVP As Integer = CalcLine(0, 0, MaxHV, 10000, Value)
            ' The write and the pause are skipped when the port already holds the computed value.
            If (HVP <> GetPort(HVRatio)) Then
                SetPort(HVRatio, HVP)
                ' Turning the voltage to zero never waits; only a changed nonzero setting pauses.
                If Value <> 0 Then DoSleep(2.5)
            End If
        End Set
    End Property

    Function CalcPHA(ByVal Value As Double) As Integer
        Const MINV = 0.414, MaxV = 3.1
        ' 0.414/3.3*1023 rounds to 128 and 3.1/3.3*1023 is 961, so levels 0..5 map onto counts
        ' 128..961 of a 10-bit, 3.3 V scale.
        Dim MIN As Integer = MINV / 3.3 * 1023
        Dim MAX As Integer = MaxV / 3.3 * 1023
        Return CalcLine(0, MIN, MaxLL, MAX, Value)
    End Function
    WriteOnly Property LLD() As Double
        Set(ByVal Value As Double)
            Value = RangeLimit(0, Value, MaxLL)
            SetPort(LLDPort, CalcPHA(Value))
        End Set
    End Property
    WriteOnly Property ULD() As Double
        Set(ByVal Value As Double)
            Value = RangeLimit(0, Value, MaxUL)
            SetPort(ULDPort, CalcPHA(Value))
        End Set
    End Property
    WriteOnly Property TestPulse() As Boolean
        Set(ByVal Value As Boolean)
            If Value Then
                Command("PGM", TestModule, "5,5")
            Else
                Command("PGM", TestModule)
            End If
        End Set
    End Property
    Property Gate() As Boolean
        Get
            Return GetPort(GatePort) = 1
        End Get
        Set(ByVal Value As Boolean)
            SetPort(GatePort, IIf(Value, 1, 0))
        End Set
    End Property
    Sub StartCounter(ByVal FixTime As Double, Optional ByVal FixCount As Long = 0)
        Gate = True
        ' FixTime is given in seconds and sent in milliseconds; ReadCounter divides the time by
        ' 1000 to match.
        Command("CTM", CounterModule, FixTime * 1000, FixCount)
    End Sub
    Function ReadCounter(ByRef Count As Integer, ByRef Time As Double) As Boolean
        ' The three commands go in one request, and the reply is expected to hold the busy flag,
        ' count and time separated by semicolons; fewer than three fields raises an index error.
        Dim Res() As String = Split(Command("BSY " & CounterModule & ";GET " & CountPort & ";GET " & TimePort), ";")
        Count = Val(Res(1))
        Time = Val(Res(2)) / 1000
        ' True means the counter module still reports busy.
        Return (Res(0) = "1")
    End Function
    Sub StopCounter()
        Command("STP", CounterModule)
    End Sub
    Overrides Sub SetPort(ByVal Port As Integer, ByVal Data As Integer)
        MyBase.SetPort(Port, Data)
    End Sub
End Class
