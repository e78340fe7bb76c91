''' <summary>
''' Simulated XRF machine built on cMachine. Its control calls only Print a CSV command line, and
''' its measurement is derived from elapsed time. StartMCA stores the start instant and the
''' requested seconds. Each BusyMCA call then rebuilds a 1024-channel spectrum and the live, real
''' and dead-time strings from the seconds elapsed, formatted with the *Style fields. It reports
''' busy until the requested time has passed.
''' </summary>
Public Class cMachineXRF
    Inherits cMachine

    Public Turret As Integer                 'ターレット
    Public Voltage, Current As String        'XG制御用電圧値/電流値
    Public Target As String                  'ターゲット名
    Public Filter1, Filter2 As Integer       'フィルタ
    Public LiveTime, RealTime, DeadRate, ICR, OCR As String     'MCA情報計算値
    Public Overridable Sub Check(Optional Voltage As String = Nothing, Optional Current As String = Nothing)
        ' Val gives 0 for Nothing or non-numeric text, so the check is skipped when both values
        ' are zero or missing.
        If Val(Voltage) = 0 And Val(Current) = 0 Then Exit Sub
        Print(CSV("CheckXG", Voltage, Current))
    End Sub

    Public Overridable Function GetCamera() As Bitmap
        Return Nothing
    End Function

    'フィルタ制御
    Public Overridable Sub MoveFilter(Filter1 As String, Filter2 As String)
        WorkFilter = True
        Print(CSV("MoveFilter", Filter1, Filter2))
    End Sub

    Public Overridable Function BusyFilter() As Boolean
        ' Nothing converts to False, so WaitFilter loops end at once.
        Return Nothing
    End Function

    Public Overridable Sub StopFilter()
        Print("StopFilter")
    End Sub

    Public WorkFilter As Boolean

    '測定制御

    Public VoltageStyle = "0"
    Public CurrentStyle = "0.00"
    Public LiveTimeStyle As String = "0"
    Public RealTimeStyle As String = "0"
    Public DeadRateStyle As String = "0.00"
    Public ICRStyle As String = "0"
    Public OCRStyle As String = "0"

    Public WorkSimDate As Date
    Public WorkSimTime As Integer
    Public Overridable Sub StartMCA(Time As String)
        WorkSimDate = Now()
        ' The string is converted implicitly to whole seconds; non-numeric text throws here.
        WorkSimTime = Time
        Print(CSV("StartMCA", Time))
    End Sub

    Public Overridable Function BusyMCA(Result As iResult) As Boolean
        Dim d = Now().Subtract(WorkSimDate).TotalSeconds
        With Result.ResultXRF
            .Data.Clear()
            For i = 0 To 1023
                .Data.Add(SimulationCount(i, d))
            Next
            .Voltage = "10"
            .Current = "20"
            .LiveTime = Format(d, LiveTimeStyle)
            ' Real time is always two seconds ahead of live time, so the dead rate is positive: d
            ' = 8 gives Live "8", Real "10" and Dead "20.00".
            .RealTime = Format(d + 2, RealTimeStyle)
            .DeadRate = Format(CalcDeadRate(Result.ResultXRF.LiveTime, Result.ResultXRF.RealTime), DeadRateStyle)
            .ICR = "1000"
            .OCR = "2000"
            Result.Status = CSV("Live:" & .LiveTime, "Real:" & .RealTime, "Dead:" & .DeadRate, "ICR:", .ICR, "OCR:", .OCR)
        End With
        ' Busy while elapsed seconds are below the requested time; with Time "10" it turns False
        ' from the tenth second.
        Return d < WorkSimTime
    End Function

    Public Overridable Sub StopMCA()
        Print("StopMCA")
    End Sub

    ''' <summary>
    ''' The simulated count of one of the 1024 channels d seconds after StartMCA: one broad peak at
    ''' channel 512 that grows linearly with time.
    ''' </summary>
    Public Function SimulationCount(Channel As Integer, d As Double) As Double
        ' The count is scaled by elapsed seconds, so every channel is 0 at d = 0.
        Return SingleGauss(Channel, 512, 512) * 10000 * d
    End Function

    Public Function CalcDeadRate(Live As Double, Real As Double) As Double
        ' Percentage of real time that was not live, e.g. 8 and 10 give 20; Real = 0 yields
        ' Infinity or NaN through Double division.
        Return (1 - Live / Real) * 100
    End Function

End Class
