''' <summary>
''' Wraps a device reached through the inherited Command, GetPort and SetPort calls, exposing its
''' numbered ports and modules as typed properties and methods. The constructor sends the port and
''' module setup commands only when the base reports Active, then calls Reset. Level settings are
''' clamped with RangeLimit and turned into integer port values with CalcLine before writing.
''' Counting runs StartCounter, then ReadCounter polls, then StopCounter, with times sent to the
''' device multiplied by 1000 and read back divided by 1000.
''' </summary>
Public Class cPortPHA
    Inherits cPortHID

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
    Public Const MaxHV As Integer = 1250
    Public Const MaxLL As Integer = 5
    Public Const MaxUL As Integer = 5

    Public Sub New()

        MyBase.New(10011, &HD001I)
        If Active Then
            Dim Response As String
            Command("INI", LLDPort, "0,4,0xFFFF68,0xFFFF6A,0x40,0xFFFF6B")
            Command("INI", ULDPort, "0,4,0xFFFF69,0xFFFF6A,0x80,0xFFFF6B")
            Command("INI", GatePort, "0,2,0xFFFF51,0x01,0xFFFB81")
            Command("INI", TestPort, "0,2,0xFFFF51,0x40,0xFFFB81")
            Command("INI", CounterPort, "0,5,0xFFFFE6,0xFFFFE0,0x04, 0xFFFFBC,0x06, 0xFFFB90,0x10, 0xFFFFD6,0xFFFFD0,0x07")
            Command("INM", TestModule, TestPort)
            Command("INM", CounterModule, CounterPort)
            Response = Command("INI", ScanSyncPort, "0,1,0xFFFF40,0x40")
            Reset()
        End If

    End Sub

    Public Property HV() As Double
        Get
            Return CalcLine(0, 0, 10000, MaxHV, GetPort(HVRatio))
        End Get
        Set(ByVal Value As Double)
            ' Clamping to 0..MaxHV comes first, so the ratio passed to CalcLine uses the pairs
            ' (0,0) and (MaxHV,10000), the reverse of the getter's pairs. The Integer assignment
            ' rounds the result.
            Value = RangeLimit(0, Value, MaxHV)
            Dim Ratio As Integer
            Ratio = CalcLine(0, 0, MaxHV, 10000, Value)
            ' The port is written, and the 2.5 pause taken, only when the ratio actually changes.
            If Ratio <> GetPort(HVRatio) Then
                SetPort(HVRatio, Ratio)
                DoSleep(2.5)
            End If
        End Set
    End Property

    Public Function CalcPHA(ByVal Value As Double) As Integer
        Dim LLV_V As Double = 0.414
        Dim ULV_V As Double = 3.1
        ' Integer conversion rounds: 0.414/3.3*1023 gives about 128.3, so LLVi is 128, and ULVi is
        ' 961. CalcLine then gets the points (0,128) and (5,961), matching the 0..5 range of MaxLL
        ' and MaxUL.
        Dim LLVi As Integer = LLV_V / 3.3 * 1023
        Dim ULVi As Integer = ULV_V / 3.3 * 1023
        Return CalcLine(0, LLVi, 5, ULVi, Value)
    End Function

    Public WriteOnly Property LLD() As Double
        Set(ByVal Value As Double)
            Value = RangeLimit(0, Value, MaxLL)
            SetPort(LLDPort, CalcPHA(Value))
        End Set
    End Property

    Public WriteOnly Property ULD() As Double
        Set(ByVal Value As Double)
            Value = RangeLimit(0, Value, MaxUL)
            SetPort(ULDPort, CalcPHA(Value))
        End Set
    End Property

    Public WriteOnly Property TestPulse() As Boolean
        Set(ByVal Value As Boolean)
            If Value Then
                Command("PGM", TestModule, "5,5")
            Else
                Command("PGM", TestModule)
            End If
        End Set
    End Property
    Public Property Gate() As Boolean
        Get
            ' Gate reads True only for a port value of exactly 1.
            Return (GetPort(GatePort) = 1)
        End Get
        Set(ByVal Value As Boolean)
            SetPort(GatePort, IIf(Value, 1, 0))
        End Set
    End Property
    Public Sub StartCounter(ByVal FixTime As Double, Optional ByVal FixCount As Long = 0)
        ' The gate is opened before the counter module is started.
        Gate = True
        Command("CTM", CounterModule, FixTime * 1000, FixCount)
    End Sub
    Public Function ReadCounter(ByRef Count As Integer, ByRef Time As Double) As Boolean
        Dim Response As String()
        ' Count and time are read in one combined command whose reply is split on ";". Field 0 is
        ' the busy state, field 1 the count and field 2 the time, so the reply needs at least
        ' three fields.
        Response = Split(Command("BSY " & CounterModule & _
                            ";GET " & CountPort & ";GET " & TimePort), ";")
        Count = Val(Response(1))
        ' Dividing by 1000 undoes the scaling StartCounter applies to FixTime.
        Time = Val(Response(2)) / 1000
        Return Response(0) = "1"
    End Function
    Public Sub StopCounter()
        Command("STP", CounterModule)
    End Sub
End Class
