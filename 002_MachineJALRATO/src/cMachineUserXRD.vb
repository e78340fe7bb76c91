''' <summary>
''' A cMachineXRD subclass whose overrides mostly pass straight to the base class. Check runs the
''' base check first, then prints extra check lines and rejects voltages below 10. The Move methods
''' store the requested turret, goniometer and pole positions in this object after the base move
''' returns. GetStatus reports fixed readings without asking the base class. NewSequence pairs each
''' new sequence with this machine, so the sequence can reach these overrides through its typed
''' reference.
''' </summary>
Public Class cMachineUserXRD
    Inherits cMachineXRD

    ''' <summary>
    ''' Both goniometer angles start at -5 until MoveGonio stores a requested position.
    ''' </summary>
    Sub New()

        ThetaS = -5
        ThetaD = -5

    End Sub

    ''' <summary>
    ''' The sequence receives this instance and keeps it as MachineUSR.
    ''' </summary>
    Overrides Function NewSequence() As cSequence
        Return New cSequenceUserXRD(Me)
    End Function

    Overrides Sub Check(Optional ByVal Voltage As String = Nothing, Optional ByVal Current As String = Nothing, Optional ByVal ThetaS As String = Nothing, Optional ByVal ThetaD As String = Nothing, Optional PoleA As String = Nothing, Optional PoleB As String = Nothing)

        ' The base check runs first, so any exception it throws skips the extra checks below.
        MyBase.Check(Voltage, Current, ThetaS, ThetaD, PoleA, PoleB)

        ' Val takes the leading number of each string, and "And" evaluates both sides; with
        ' Voltage "5" and Current "1" the CheckXG line is printed and then the low-voltage
        ' exception is thrown, because "5" converts to 5, which is below 10.
        If Val(Voltage) <> 0 And Val(Current) <> 0 Then
            Print(CSV("CheckXG", Voltage, Current))
            If isObject(Voltage) = True AndAlso Voltage < 10 Then
                Throw New Exception("電圧が低いです。")
            End If

        End If

        ' "Or" means one given angle is enough to print both values, even if the other is Nothing.
        If isObject(ThetaS) = True Or isObject(ThetaD) = True Then
            Print(CSV("CheckGonio", ThetaS, ThetaD))
        End If

        If isObject(PoleA) = True Or isObject(PoleB) = True Then
            Print(CSV("CheckPole", PoleA, PoleB))
        End If

    End Sub

    Overrides Sub SetOffset(ByVal OffsetTS As String, ByVal OffsetTD As String, ByVal OffsetPA As String, ByVal OffsetPB As String)
        MyBase.SetOffset(OffsetTS, OffsetTD, OffsetPA, OffsetPB)
    End Sub

    Overrides Sub SetLock()
        MyBase.SetLock()
    End Sub

    Overrides Sub SetUnlock()
        MyBase.SetUnlock()
    End Sub

    Overrides Sub Buzzer()
        MyBase.Buzzer()
    End Sub

    ''' <summary>
    ''' The values are constants, so the result shows the same voltage, current and water readings
    ''' whatever the machine state.
    ''' </summary>
    Overrides Sub GetStatus(ByVal Result As iResultXRD)

        With Result
            .Voltage = "30"
            .Current = "31"
            .WaterFlow = "4"
            .WaterTemp = "30"
        End With

    End Sub

    Overrides Sub Request()
        MyBase.Request()
    End Sub

    Overrides Sub SetPHA(ByVal HV As String, ByVal LL As String, ByVal WW As String)
        MyBase.SetPHA(HV, LL, WW)
    End Sub

    Overrides Sub SetXG(ByVal Voltage As String, ByVal Current As String, ByVal Target As String)
        MyBase.SetXG(Voltage, Current, Target)
    End Sub

    Overrides Sub MoveTurret(ByVal Turret As Integer)
        MyBase.MoveTurret(Turret)
        ' Turret is stored only after the base move returns, so an exception from the base call
        ' leaves the previous value in place.
        Me.Turret = Turret
    End Sub

    Overrides Function BusyTurret() As Boolean
        Return MyBase.BusyTurret()
    End Function

    Overrides Sub StopTurret()
        MyBase.StopTurret()
    End Sub

    Overrides Sub MoveGonio(ByVal ThetaS As String, ByVal ThetaD As String, Optional ByVal SpeedS As String = Nothing, Optional ByVal SpeedD As String = Nothing)
        MyBase.MoveGonio(ThetaS, ThetaD, SpeedS, SpeedD)
        ' The angles are stored as given, after the base move, in the same way as Turret in
        ' MoveTurret.
        Me.ThetaS = ThetaS
        Me.ThetaD = ThetaD
    End Sub

    Overrides Function BusyGonio() As Boolean
        Return MyBase.BusyGonio()
    End Function

    Overrides Sub StopGonio()
        MyBase.StopGonio()
    End Sub

    Overrides Sub MovePole(ByVal PoleA As String, ByVal PoleB As String, Optional ByVal SpeedA As String = Nothing, Optional ByVal SpeedB As String = Nothing)
        MyBase.MovePole(PoleA, PoleB, SpeedA, SpeedB)
        ' The pole angles follow the same rule: they are stored only if MovePole in the base class
        ' does not throw.
        Me.PoleA = PoleA
        Me.PoleB = PoleB
    End Sub

    Overrides Function BusyPole() As Boolean
        Return MyBase.BusyPole()
    End Function

    Overrides Sub StopPole()
        MyBase.StopPole()
    End Sub

    Overrides Sub StartStepSC(ByVal FT As String, ByVal FC As String)
        MyBase.StartStepSC(FT, FC)
    End Sub

    Overrides Function BusyStepSC(ByRef Value As String, ByRef Count As Integer, ByRef Time As Double) As Boolean
        Return MyBase.BusyStepSC(Value, Count, Time)
    End Function

    Overrides Sub StopStepSC()
        MyBase.StopStepSC()
    End Sub

    Overrides Sub ReadyScanSC(ByVal FT As String, ByVal Count As Integer)
        MyBase.ReadyScanSC(FT, Count)
    End Sub

    Overrides Function GetScanSC(ByVal Index As Integer) As String
        Return MyBase.GetScanSC(Index)
    End Function

    Overrides Sub StopScanSC()
        MyBase.StopScanSC()
    End Sub

End Class
