''' <summary>
''' Drives one XRD measurement on a cMachineXRD: it moves the turret, goniometer and pole axes, sets
''' the X-ray generator and the PHA, and then collects counts into Result.ResultXRD. If any scan has
''' a Speed, MeasureXRD runs one continuous sweep and reads the points by index. Otherwise it steps
''' point by point: it moves, waits, counts and records each point. Each setter compares the request
''' with the machine's current values and sends only real changes. It sets an Active flag when it
''' does, and Dispose uses these flags to return only the parts that were touched.
''' </summary>
Public Class cSequenceXRD
    Inherits cSequence
    ''' <summary>
    ''' Set when this sequence actually changed the PHA, moved the goniometer or moved the pole
    ''' axes. Dispose and the abort path read them to decide what to reset or wait on.
    ''' </summary>
    Public ActivePHA As Boolean
    Public ActiveGonio As Boolean
    Public ActivePole As Boolean

    ''' <summary>
    ''' Holds the hardware this sequence commands and caches its last positions and settings, which
    ''' the setters compare against.
    ''' </summary>
    Public Machine As cMachineXRD

    Public Sub New(Machine As cMachineXRD)
        ' Called on the parameter before it is stored in the field.
        Machine.RaiseShowError(Nothing)
        Me.Machine = Machine
    End Sub

    ''' <summary>
    ''' The lock is taken once per sequence, because SetLock is guarded by ActiveLock.
    ''' </summary>
    Public Overrides Sub Start()
        MyBase.Start()
        SetLock()
    End Sub

    ''' <summary>
    ''' Gives the value of a scan point. Index 0 returns Start unformatted. Any other index returns
    ''' Start + sign(Stop-Start)*index*Step. For example, Start 10, Stop 20, Step 0.5 at index 4
    ''' gives 12, and Start 20, Stop 10 gives 18. If Stop equals Start, every index gives Start.
    ''' Without a scan it returns Value, or 0 if that is absent too.
    ''' </summary>
    Public Function MakeScanValue(Scan As iScanXRD, Value As String, Optional index As Integer = 0, Optional Change As String = Nothing) As String
        If isObject(Scan) Then
            If index = 0 Then
                Return Scan.Start
            Else
                Return Format(Scan.Start + Math.Sign(Scan.Stop - Scan.Start) * (index * Val(Scan.Step)), Change)
            End If
        ElseIf isObject(Value) Then
            Return Value
        Else
            Return 0
        End If
    End Function

    '★装置系処理　サブルーチン

    Public Sub DoSleep(Optional Time As Double = 1)
        Machine.DoSleep(Time)
    End Sub

    Public Overrides Sub CheckXRD(Measure As iMeasureXRD)
        With Measure
            ' The fixed settings are checked first. Then both ends of each scan range go through
            ' the same check in the slot of their axis, with Nothing in the other slots.
            Machine.Check(.Voltage, .Current, .ThetaS, .ThetaD, .PoleA, .PoleB)

            If isObject(.ScanTS) Then
                Machine.Check(Nothing, Nothing, .ScanTS.Start, Nothing, Nothing, Nothing)
                Machine.Check(Nothing, Nothing, .ScanTS.Stop, Nothing, Nothing, Nothing)
            End If
            If isObject(.ScanTD) Then
                Machine.Check(Nothing, Nothing, Nothing, .ScanTD.Start, Nothing, Nothing)
                Machine.Check(Nothing, Nothing, Nothing, .ScanTD.Stop, Nothing, Nothing)
            End If
            If isObject(.ScanPA) Then
                Machine.Check(Nothing, Nothing, Nothing, Nothing, .ScanPA.Start, Nothing)
                Machine.Check(Nothing, Nothing, Nothing, Nothing, .ScanPA.Stop, Nothing)
            End If
            If isObject(.ScanPB) Then
                Machine.Check(Nothing, Nothing, Nothing, Nothing, Nothing, .ScanPB.Start)
                Machine.Check(Nothing, Nothing, Nothing, Nothing, Nothing, .ScanPB.Stop)
            End If
        End With
    End Sub
    Public Overrides Sub MeasureXRD(Measure As iMeasureXRD)
        ' An aborted sequence skips every later measurement.
        If Abort Then Exit Sub

        Dim SpeedSet As Boolean
        With Measure
            Result.Result = iResult.enmResult.Working
            Result.ResultXRD = New iResultXRD
            ' Offsets are applied before any move, and Dispose puts them back to zero.
            Machine.SetOffset(.OffsetTS, .OffsetTD, .OffsetPA, .OffsetPB)

            Dim Custom01 = .Custom01
            Dim Custom02 = .Custom02
            Dim Custom03 = .Custom03
            Dim Custom04 = .Custom04
            Dim Custom05 = .Custom05

            ' Only turns the buzzer on, never off. Dispose sounds it once at the end.
            If .Buzzer Then ActiveBuzzer = True

            ' The turret, goniometer and pole moves are all started before any wait, so they
            ' travel at the same time.
            MoveTurret(.Turret)
            If isObject(.ScanTS) Or isObject(.ScanTD) Then
                ' These hold the start positions of the two theta scans, or the fixed angles when
                ' an axis has no scan.
                Dim SpeedTD As Double = MakeScanValue(.ScanTS, .ThetaS, 0)
                Dim SpeedTS As Double = MakeScanValue(.ScanTD, .ThetaD, 0)
                MoveGonio(SpeedTD, SpeedTS)
            Else
                MoveGonio(.ThetaS, .ThetaD)
            End If

            If isObject(.ScanPA) Or isObject(.ScanPB) Then
                Dim SpeedPA As String = MakeScanValue(.ScanPA, .PoleA, 0)
                Dim SpeedPB As String = MakeScanValue(.ScanPB, .PoleB, 0)
                MovePole(SpeedPA, SpeedPB)
            Else
                MovePole(Val(.PoleA), Val(.PoleB))
            End If

            ' The goniometer must arrive before the generator and PHA are set. The pole and turret
            ' are waited for only afterwards.
            WaitGonio()
            SetXG(.Voltage, .Current)
            SetPHA(MakeScanValue(.ScanHV, .HighVoltage, 0), MakeScanValue(.ScanPHA, .PHALower, 0), .PHAWindow)
            WaitPole()
            WaitTurret()
            '測定待機

            If isObject(.ScanTS) Then SpeedSet = SpeedSet Or isObject(.ScanTS.Speed)
            If isObject(.ScanTD) Then SpeedSet = SpeedSet Or isObject(.ScanTD.Speed)
            If isObject(.ScanPA) Then SpeedSet = SpeedSet Or isObject(.ScanPA.Speed)
            If isObject(.ScanPB) Then SpeedSet = SpeedSet Or isObject(.ScanPB.Speed)

            ' With Count 0 the instrument is positioned and set up, but no data is taken and the
            ' result stays Working.
            If .Count = 0 Then Exit Sub

            Machine.SetSimulation(.Count)


            If SpeedSet Then
                ' The counter is armed before the sweep moves are issued, and SetSync follows
                ' them.
                ReadyScanSC(.FixTime, .Count)
                ' One call moves both axes when both scan. Otherwise each axis gets its own call
                ' with Nothing for the other.
                If isObject(.ScanTS) And isObject(.ScanTD) Then
                    MoveGonio(.ScanTS.Stop, .ScanTD.Stop, .ScanTS.Speed, .ScanTD.Speed)
                Else
                    If isObject(.ScanTS) Then MoveGonio(.ScanTS.Stop, Nothing, .ScanTS.Speed)
                    If isObject(.ScanTD) Then MoveGonio(Nothing, .ScanTD.Stop, Nothing, .ScanTD.Speed)
                End If
                If isObject(.ScanPA) And isObject(.ScanPB) Then
                    MovePole(.ScanPA.Stop, .ScanPB.Stop, .ScanPA.Speed, .ScanPB.Speed)
                Else
                    If isObject(.ScanPA) Then MovePole(.ScanPA.Stop, Nothing, .ScanPA.Speed)
                    If isObject(.ScanPB) Then MovePole(Nothing, .ScanPB.Stop, Nothing, .ScanPB.Speed)
                End If
                Machine.SetSync()

                ' Counts delivered points so that DoSleep(0) yields once every 101 points even
                ' when data keeps arriving.
                Dim Sleep_ = 0
                Dim Result As String
                For index As Integer = 0 To .Count - 1

                    Do
                        ' On abort or cancel, the counter and both axes are stopped, and the moved
                        ' axes are waited on before the loop is left. Exit For also leaves the
                        ' enclosing Do.
                        If Abort Or Cancel Then
                            Machine.StopScanSC()
                            Machine.StopGonio()
                            Machine.StopPole()
                            If ActiveGonio Then WaitGonio()
                            If ActivePole Then WaitPole()
                            Exit For
                        End If
                        ' Nothing means the point is not ready yet, so the loop yields and asks
                        ' again for the same index.
                        Result = GetScanSC(index)
                        If isObject(Result) Then
                            Me.Result.ResultXRD.Data.Add(Result)
                            GetStatus(Me.Result.ResultXRD)

                            If Sleep_ > 100 Then Sleep_ = 0 : DoSleep(0)
                            Sleep_ += 1
                            Exit Do
                        Else
                            DoSleep(0)
                        End If
                    Loop
                    ' These run after every point, so machine errors and axis states are polled
                    ' during the sweep.
                    Machine.ErrorCheck()
                    Machine.BusyGonio()
                    Machine.BusyPole()
                Next

                WaitGonio()
                WaitPole()
            Else
                ' These receive the elapsed count and time from BusyStepSC while each point is
                ' being counted.
                Dim FC As Integer = Nothing
                Dim FT As Double = Nothing
                Dim StepTS As Double
                Dim StepTD As Double
                Dim StepPA As Double
                Dim StepPB As Double
                For index As Integer = 0 To .Count - 1

                    If isObject(.ScanTS) Or isObject(.ScanTD) Then
                        ' Positions are recomputed per index with the machine's display formats.
                        ' MoveGonio and MovePole skip the move when the value already matches.
                        StepTS = MakeScanValue(.ScanTS, .ThetaS, index, Machine.ThetaFormat)
                        StepTD = MakeScanValue(.ScanTD, .ThetaD, index, Machine.ThetaFormat)
                        MoveGonio(StepTS, StepTD)
                    End If

                    If isObject(.ScanPA) Or isObject(.ScanPB) Then
                        StepPA = MakeScanValue(.ScanPA, .PoleA, index, Machine.PoleAFormat)
                        StepPB = MakeScanValue(.ScanPB, .PoleB, index, Machine.PoleBFormat)
                        MovePole(StepPA, StepPB)
                    End If

                    WaitGonio()
                    WaitPole()

                    ' HV and PHA lower level are stepped only when they are scanned. Nothing keeps
                    ' the other PHA settings.
                    If isObject(.ScanHV) Then SetPHA(MakeScanValue(.ScanHV, .HighVoltage, index, Machine.HVFormat), Nothing, Nothing)
                    If isObject(.ScanPHA) Then SetPHA(Nothing, MakeScanValue(.ScanPHA, .PHALower, index, Machine.PHAFormat), Nothing)

                    StartStepSC(.FixTime, .FixCount)
                    Dim Result As String = Nothing
                    Do While BusyStepSC(Result, FC, FT)
                        ' Once more than one second has passed, the status shows elapsed time over
                        ' FixTime, shaped by Machine.FTFormat.
                        If FT > 1 Then Me.Result.Status = "(" & Format(FT, Machine.FTFormat) & "/" & .FixTime & ")"

                        DoSleep(0.001)
                    Loop
                    Me.Result.ResultXRD.Data.Add(Result)
                    GetStatus(Me.Result.ResultXRD)
                    DoSleep(0.1)

                    ' Abort and cancel are checked only after the current point has been recorded.
                    If Abort Or Cancel Then Exit For

                Next
            End If
        End With
    End Sub


    Public Overrides Sub Dispose()
        ' Cleanup runs only for an active sequence whose machine reports no error.
        If Active And Machine.ErrorText = "" Then
            With Machine
                Machine.SetOffset("0", "0", "0", "0")
                ' Abort and Cancel are cleared so the moves and waits below run to completion, and
                ' no buzzer sounds for an aborted run.
                If Abort Then ActiveBuzzer = False : Abort = False
                Cancel = False
                ' Only parts this sequence changed are returned to zero.
                If ActiveTurret Then MoveTurret(0)
                If ActivePole Then MovePole(0, 0)
                If ActivePHA Then SetPHA(0, 0, 0)
                If ActiveXG Then SetXG(0, 0)
                If ActiveGonio Then
                    ' A nonzero TestLastTheta2 is split evenly, so 40 sends both axes to 20.
                    ' Otherwise both go to IdleGonioPos.
                    If .TestLastTheta2 <> 0 Then
                        MoveGonio(.TestLastTheta2 / 2, .TestLastTheta2 / 2)
                    Else
                        MoveGonio(.IdleGonioPos, .IdleGonioPos)
                    End If
                End If

                ' All parking moves must finish before the lock is released and the buzzer sounds.
                WaitGonio()
                WaitPole()
                WaitTurret()

                If ActiveLock Then SetUnlock()
                If ActiveBuzzer Then Buzzer()
            End With
        End If
    End Sub


    Public Overridable Sub SetLock()
        'SetUnlock,Buzzer,Dispose　で　解除
        If Not ActiveLock Then
            ActiveLock = True
            Machine.SetLock()
        End If
    End Sub

    Public Overridable Sub SetUnlock()
        Machine.SetUnlock()
    End Sub

    Public Overridable Sub Buzzer()
        Machine.Buzzer()
    End Sub

    Public Overridable Sub GetStatus(Result As iResultXRD)
        Machine.GetStatus(Result)
    End Sub

    Public Overridable Sub SetPHA(HV As String, LL As String, WW As String)
        With Machine
            ' Missing arguments take the machine's cached values, so one setting can change alone.
            ' The cache is updated after sending, so a repeated identical call does nothing.
            HV = IIf(isObject(HV), HV, .HighVoltage)
            LL = IIf(isObject(LL), LL, .PHALower)
            WW = IIf(isObject(WW), WW, .PHAWindow)
            If .HighVoltage <> HV Or .PHALower <> LL Or .PHAWindow <> WW Then
                ActivePHA = True
                .SetPHA(HV, LL, WW)
                .HighVoltage = HV
                .PHALower = LL
                .PHAWindow = WW
            End If
        End With
    End Sub
    Public Overridable Sub SetXG(Voltage As String, Current As String)
        'XG,JG 電圧をセット
        With Machine
            ' Both voltage and current are required; if either is missing, nothing is sent.
            If isObject(Voltage) And isObject(Current) Then
                If .Voltage <> Voltage Or .Current <> Current Then
                    ActiveXG = True
                    .SetXG(Voltage, Current, "")
                    .Voltage = Voltage
                    .Current = Current
                End If
            End If
        End With
    End Sub
    Public Overridable Sub MoveTurret(Turret As Integer)
        With Machine
            If isObject(Turret) Then
                ' The turret moves only when the requested position differs from the machine's
                ' current one.
                If .Turret <> Turret Then
                    ActiveTurret = True
                    .MoveTurret(Turret)
                End If
            End If
        End With
    End Sub
    Public Overridable Sub WaitTurret()
        With Machine
            ' Abort stops the turret on each poll, while Cancel does not. The loop still lasts
            ' until the turret reports not busy.
            Do While .BusyTurret
                If Abort Then .StopTurret()
                DoSleep(WaitSleepTime)
            Loop
        End With
    End Sub


    Public Overridable Sub MoveGonio(ThetaS As String, ThetaD As String,
                        Optional SpeedS As String = Nothing, Optional SpeedD As String = Nothing)
        With Machine
            If isObject(ThetaS) Or isObject(ThetaD) Then
                ' A missing axis keeps its current angle. The comparison uses Val, so "10" and
                ' "10.0" count as equal and cause no move.
                ThetaS = IIf(isObject(ThetaS), Val(ThetaS), .ThetaS)
                ThetaD = IIf(isObject(ThetaD), Val(ThetaD), .ThetaD)
                If Val(ThetaS) <> Val(.ThetaS) Or Val(ThetaD) <> Val(.ThetaD) Then
                    ActiveGonio = True
                    .MoveGonio(ThetaS, ThetaD, SpeedS, SpeedD)
                End If
            End If
        End With
    End Sub
    Public Overridable Sub WaitGonio()
        With Machine
            ' StopGonio is reissued on every poll while abort or cancel is set, and the loop ends
            ' only when the axis is idle.
            Do While .BusyGonio
                If Abort Or Cancel Then .StopGonio()
                DoSleep(WaitSleepTime)
            Loop
        End With
    End Sub


    Public Overridable Sub MovePole(PoleA As String, PoleB As String,
                        Optional SpeedA As String = Nothing, Optional SpeedB As String = Nothing)
        With Machine
            If isObject(PoleA) Or isObject(PoleB) Then
                ' This follows the same rule as MoveGonio: a missing axis keeps its position, and
                ' the comparison is numeric.
                PoleA = IIf(isObject(PoleA), Val(PoleA), .PoleA)
                PoleB = IIf(isObject(PoleB), Val(PoleB), .PoleB)
                If Val(PoleA) <> Val(.PoleA) Or Val(PoleB) <> Val(.PoleB) Then
                    ActivePole = True
                    .MovePole(PoleA, PoleB, SpeedA, SpeedB)
                End If
            End If
        End With
    End Sub
    Public Overridable Sub WaitPole()
        With Machine
            Do While .BusyPole
                If Abort Or Cancel Then .StopPole()
                DoSleep(WaitSleepTime)
            Loop
        End With
    End Sub

    Public Overridable Sub StartStepSC(FT As String, FC As String)
        ' Without a fix time no count is started.
        If isObject(FT) Then Machine.StartStepSC(FT, FC)
    End Sub
    Public Overridable Function BusyStepSC(ByRef Value As String, ByRef Count As Integer, ByRef Time As Double) As Boolean
        ' Cancel stops the step counter and ends the caller's polling loop, leaving Value as it
        ' was.
        If Cancel Then
            Machine.StopStepSC()
            Return False
        Else
            Return Machine.BusyStepSC(Value, Count, Time)
        End If
    End Function
    Public Overridable Sub ReadyScanSC(FT As String, Count As Integer)
        ' Without a fix time the continuous counter is not armed.
        If isObject(FT) Then Machine.ReadyScanSC(FT, Count)
    End Sub
    Public Overridable Function GetScanSC(Index As Integer) As String
        ' Returns Nothing on cancel, the same as a point that is not ready yet. The caller tells
        ' the two apart through its own Cancel check.
        If Cancel Then
            Machine.StopScanSC()
            Return Nothing
        Else
            Return Machine.GetScanSC(Index)
        End If
    End Function
End Class
