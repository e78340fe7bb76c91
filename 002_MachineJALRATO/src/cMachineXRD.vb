' Simulates an X-ray diffraction machine in software. Each command is logged as a CSV line rather
' than sent to hardware. Move commands set a busy flag; the matching Busy poll logs once and
' clears it. The SC region fakes detector counts along a Gaussian curve, driven by counters that
' SetSimulation resets. BusyStepSC advances one point every five polls, and GetScanSC reuses it
' for scan reads. Numeric display formats, the idle goniometer position and a test angle read from
' the XRD ini file are shared as public fields.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Public Class cMachineXRD
    Inherits cMachine


    Public Turret As Integer
    Public Voltage As String
    Public Current As String
    Public HighVoltage As String
    Public PHALower As String
    Public PHAWindow As String

    Public ThetaS, ThetaD, PoleA, PoleB As String

    Public ThetaFormat As String = "0.000"
    Public PoleAFormat As String = "0.00"
    Public PoleBFormat As String = "0.0"
    Public HVFormat As String = "0"
    Public PHAFormat As String = "0.000"
    Public FTFormat As String = "0.00"

    Public IdleGonioPos As Integer = -5
    Public WorkGonio As Boolean
    Public WorkPole As Boolean

    Public WorkSimIndex As Integer
    Public WorkSimCount As Integer
    Public WorkSimWait As Integer

    ''' <summary>
    ''' Read from the XRD ini file once, when the instance is created, with 0 if the key is absent.
    ''' </summary>
    Public TestLastTheta2 As Double = GetIniFileXRD("TestLastTheta2", 0)

#Region "Operation"

    Public Overridable Sub Check(Optional ByVal Voltage As String = Nothing, Optional ByVal Current As String = Nothing, Optional ByVal ThetaS As String = Nothing, Optional ByVal ThetaD As String = Nothing, Optional ByVal PoleA As String = Nothing, Optional ByVal PoleB As String = Nothing)
        ' Unlike the user XRF override, this logs the X-ray check only when both voltage and
        ' current are non-zero.
        If Val(Voltage) <> 0 And Val(Current) <> 0 Then Print(CSV("CheckXG", Voltage, Current))
        If isObject(ThetaS) Or isObject(ThetaD) Then Print(CSV("CheckGonio", ThetaS, ThetaD))
        If isObject(PoleA) Or isObject(PoleB) Then Print(CSV("CheckPole", PoleA, PoleB))
    End Sub

    Public Overridable Sub SetOffset(ByVal OffsetTS As String, ByVal OffsetTD As String, ByVal OffsetPA As String, ByVal OffsetPB As String)
    End Sub

    Public Overridable Sub SetPHA(ByVal HV As String, ByVal LL As String, ByVal WW As String)
        Print(CSV("PHA", HV, LL, WW))
    End Sub

    Public Overridable Sub GetStatus(ByVal Result As iResultXRD)

    End Sub

#End Region

#Region "Gonio"

    Public Overridable Sub MoveGonio(ByVal ThetaS As String, ByVal ThetaD As String, Optional ByVal SpeedS As String = Nothing, Optional ByVal SpeedD As String = Nothing)
        WorkGonio = True
        Print(CSV("MoveGonio", ThetaS, ThetaD))
    End Sub

    ''' <summary>
    ''' There is no Return, so this always yields False. The busy flag only controls whether
    ''' "BusyGonio" is logged on the first poll after MoveGonio.
    ''' </summary>
    Public Overridable Function BusyGonio() As Boolean
        If WorkGonio Then
            Print("BusyGonio")
            WorkGonio = False
        End If
    End Function

    Public Overridable Sub StopGonio()
        Print("StopGonio")
    End Sub

#End Region

#Region "Pole"

    Public Overridable Sub MovePole(ByVal PoleA As String, ByVal PoleB As String, Optional ByVal SpeedA As String = Nothing, Optional ByVal SpeedB As String = Nothing)
        WorkPole = True
        Print(CSV("MovePole", PoleA, PoleB))
    End Sub

    Public Overridable Function BusyPole() As Boolean
        If WorkPole Then
            Print("BusyPole")
            WorkPole = False
        End If
    End Function

    Public Overridable Sub StopPole()
        Print("StopPole")
    End Sub

#End Region

#Region "SC"

    ''' <summary>
    ''' Call this before stepping, because WorkSimCount sets both the centre (Count/2) and the width
    ''' (Count/2.3) of the simulated peak.
    ''' </summary>
    Public Overridable Sub SetSimulation(ByVal Count As Integer)
        WorkSimIndex = 0
        WorkSimCount = Count
        WorkSimWait = 0
    End Sub

    Public Overridable Sub StartStepSC(ByVal FT As String, ByVal FC As String)
        Print(CSV("StartStepSC", FT, FC))
    End Sub

    Public Overridable Function BusyStepSC(ByRef Value As String, ByRef Count As Integer, ByRef Time As Double) As Boolean
        ' The Gaussian value is scaled by 10000 and stored in an Integer, which rounds it.
        Count = SingleGauss(WorkSimIndex, WorkSimCount / 2, WorkSimCount / 2.3#) * 10000

        Time = 1
        ' A one-point run has no meaningful curve, so a random value from 0 to 10000 is used
        ' instead.
        If WorkSimCount = 1 Then
            Count = CSng(Rnd(1)) * 10000
        End If

        ' IIf evaluates both branches. Time is 1 here, so Value is simply Count formatted.
        Value = Format(IIf(Time <> 0, Count / Time, Count), cMachinePHA.IntensityFormat)

        ' The wait counter gives each point five polls. The first call sets the counter to 5 and
        ' drops it to 4, returning True. The fifth call reaches 0, moves to the next index and
        ' returns False.
        If WorkSimWait = 0 Then
            WorkSimWait = 5
        End If
        WorkSimWait = WorkSimWait - 1
        If WorkSimWait <> 0 Then
            Return True
        End If

        WorkSimIndex = WorkSimIndex + 1

        Return False
    End Function

    Public Overridable Sub StopStepSC()
        Print("StopStopSC")
    End Sub

    Public Overridable Sub ReadyScanSC(ByVal FT As String, ByVal Count As Integer)
        Print(CSV("ReadyScanSC", FT))
    End Sub

    Public Overridable Function GetScanSC(ByVal Index As Integer) As String
        Dim Count As Integer
        Dim Time As Double
        Dim Result As String = Nothing
        DoSleep(0.001)
        ' While the step is still waiting this returns Nothing. On the completing poll it returns
        ' the formatted count rate, Count / Time.
        If BusyStepSC(Result, Count, Time) Then Return Nothing
        Return Format(Count / Time, cMachinePHA.IntensityFormat)
    End Function

    Public Overridable Sub StopScanSC()
        Print("StopScanSC")
    End Sub

#End Region

    Public Overridable Sub SetSync()
    End Sub
End Class
