''' <summary>
''' Base device class for an X-ray diffraction instrument: it holds interlock flags and the latest
''' readings as strings, and declares overridable operations for the X-ray generator, counter,
''' goniometer and pole moves. Most operations have empty bodies here and return their type's
''' default. The ones with bodies simulate counter readings chosen by the cSC object's Simulation
''' mode, record requested goniometer angles, and read a scan point by taking one counter reading.
''' </summary>
Public Class cDeviceXRD : Inherits cDevice
    Public Const IdleGonio As Double = -5
    Public MaintenanceMode As Boolean = False
    Public ActivePHA As Boolean
    Public InitialzeFlag As Boolean = True
    Public InitGonioFlag As Boolean = True
    Public InitPoleFlag As Boolean = True
    Public intPanel1, intPanel2, intPanel3, intPanel4 As Boolean
    Public intXGError As Boolean
    Public intEMButton As Boolean
    Public intWaterTemp As Boolean
    Public intWaterFlow As Boolean
    Public intSampleLock As Boolean

    Public Voltage As String
    Public Current As String
    Public Temp As String
    Public Flow As String
    Public Angle1 As String
    Public Angle2 As String
    Public Theta2 As String
    Public PoleA As String
    Public PoleB As String
    Public PoleG As String

    Public HighVoltage As String
    Public PHALower As String
    Public PHAWindow As String

    Sub New(ByVal Name As String, ByVal PortHID As cPortZALDEFEN)
        MyBase.New(Name, PortHID)
        ' Status is set to -1 only when a port object was supplied.
        If isObject(Me.PortHID) Then Me.PortHID.Status = -1

    End Sub

    Public Overridable Function CheckXG(ByVal Voltage As String, ByVal Current As String) As String
    End Function
    Public Overridable Sub SetXG(ByVal Voltage As String, ByVal Current As String, ByVal Abort As Boolean)
    End Sub
    Public Overridable Function CheckError() As String
    End Function
    Public Overridable Sub SetPHA(ByVal HV As Double, ByVal Lower As Double, ByVal Window As Double)
    End Sub
    Public Overridable Sub StartCounter()
    End Sub
    Public Overridable Function ReadCounter(ByVal SC As cSC) As Boolean
        DoSleep(0.01)
        With SC
            ' Each mode sets Count and Time, and the division after the Select turns them into
            ' Value; a mode not listed here leaves Count and Time as they were and only recomputes
            ' Value.
            Select Case SC.Simulation
                Case SimulationSC.MeasureHV
                    ' The fixed-time modes set Time to 1, so Value equals this one scaled reading.
                    .Count = SingleGauss(Ralvinor.DeviceXRD.HighVoltage, 800, 300) * 10000
                    .Time = 1
                Case SimulationSC.MeasurePHA
                    .Count = SingleGauss(Ralvinor.DeviceXRD.PHALower, 3, 0.5) * 10000
                    .Time = 1
                Case SimulationSC.MeasureXRD
                    .Count = SingleGauss(SC.SimAngle, 38, 5) * 10000
                    .Time = 1
                Case SimulationSC.MeasureSC
                    .Count = .SimCount
                    .SimCount += 100
                    ' SimCount steps by 100 and wraps to 0 once it passes 1000, so it cycles 0,
                    ' 100, ..., 1000.
                    If .SimCount > 1000 Then .SimCount = 0
                    ' Rnd(1) lies in [0, 1), so Count lands in [0, 10000).
                    .Count = Rnd(1) * 10000
                    .Time = 1
                    DoSleep(0.1)
                Case SimulationSC.MeasureOmega
                    .Count = .Count + SingleGauss(SC.SimAngle, 0.9, 1) * 10000
                    ' Time grows by one on each call and Count adds this reading. Value is therefore
                    ' the mean reading over the reads since Count and Time were last reset.
                    .Time = .Time + 1
                Case SimulationSC.MeasureCalib
                    ' Accumulates exactly as MeasureOmega does, so Value is again the running
                    ' mean.
                    .Count = .Count + SingleGauss(SC.SimAngle, 0.4, 1) * 10000
                    .Time = .Time + 1
            End Select
            ' Guards the division: when Time is 0, Value becomes 0 instead.
            If SC.Time <> 0 Then
                SC.Value = .Count / .Time
            Else
                SC.Value = 0
            End If
        End With
    End Function
    Public Overridable Sub StopCounter(ByVal SC As cSC)
    End Sub
    Public Overridable Sub MoveGonio(ByVal Angle1 As String, ByVal Angle2 As String, ByVal Speed As String)
        Me.Angle1 = Angle1
        Me.Angle2 = Angle2
        Update()
    End Sub
    Public Overridable Function BusyGonio() As Boolean
    End Function
    Public Overridable Sub StopGonio()
    End Sub
    Public Overridable Sub MovePole(ByVal PoleA As Double, ByVal PoleB As Double, ByVal PoleG As Double, ByVal SpeedB As String)
    End Sub
    Public Overridable Function BusyPole() As Boolean
    End Function
    Public Overridable Sub StopPole()
    End Sub
    Public Overridable Sub StartScanSC(ByVal [Step] As Double, ByVal Speed As Double)
    End Sub
    Public Overridable Function GetScanSC(ByVal Index As Integer, ByVal SC As ValraBex.cSC) As Double
        ' Takes one counter reading and returns the Value that ReadCounter computed from it.
        ReadCounter(SC)
        Return SC.Value
    End Function

    Public Overridable Sub Initialize()
    End Sub

    Public Overridable Sub Lock()
    End Sub
    Public Overridable Sub Unlock()
    End Sub
    Public Overridable Sub Start()
    End Sub

    Public Overridable Sub StatusRequest()
    End Sub

    Public Overridable Function GetMotor(ByVal Motor As MotorXRD) As cMotor
    End Function

    Public Overridable Sub Buzzer()
    End Sub
End Class
