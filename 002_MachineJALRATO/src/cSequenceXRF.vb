''' <summary>
''' Measurement sequence that drives a cMachineXRF through cSequence. Start locks the machine.
''' MeasureXRF moves the turret and filters and sets the X-ray voltage and current, waits for the
''' motions, then runs the MCA and polls BusyMCA every 0.1 s. Each setter calls the machine only
''' when the value differs, and then sets its Active* flag. When the sequence is active and the
''' machine reports no error, Dispose uses those flags to return the hardware to zero, unlock and
''' sound the buzzer.
''' </summary>
Public Class cSequenceXRF
    Inherits cSequence

    Public ActiveFilter As Boolean
    Public Machine As cMachineXRF

    Public Sub New(Machine As cMachineXRF)

        Machine.RaiseShowError()

        Me.Machine = Machine
    End Sub

    Public Overrides Sub Start()
        MyBase.Start()
        ' Base start runs before locking; the ActiveLock guard in SetLock means repeated starts
        ' lock only once.
        SetLock()
    End Sub

    Public Overrides Sub CheckXRF(Measure As iMeasureXRF)
        With Measure
            Machine.Check(.Voltage, .Current)
        End With
    End Sub

    Public Overrides Sub MeasureXRF(Measure As iMeasureXRF)

        If Abort Then Exit Sub
        With Measure
            Dim C1 = .Custom01
            Dim C2 = .Custom02
            Dim C3 = .Custom03
            Dim C4 = .Custom04
            Dim C5 = .Custom05
            If .Buzzer Then ActiveBuzzer = True
            ' All moves are issued before any wait, so turret, filters and XG settle in parallel.
            MoveTurret(.Turret)
            MoveFilter(.Filter1, .Filter2)
            SetXG(.Voltage, .Current, "")
            WaitFilter()
            WaitTurret()
            If isObject(.Time) Then
                Machine.StartMCA(.Time)
                Result.ResultXRF = New iResultXRF
                ' Result.Result stays 1 for the whole loop and drops back to 0 afterwards,
                ' including after an abort or cancel.
                Result.Result = 1
                ' Each call refills Result.ResultXRF, so the last partial spectrum remains after
                ' Exit While.
                While Machine.BusyMCA(Result)
                    DoSleep(0.1)
                    If Abort Or Cancel Then
                        Machine.StopMCA()
                        Exit While
                    End If
                End While
                Result.Result = 0
            End If
        End With
    End Sub

    Public Overrides Sub Dispose()
        If Active And Machine.ErrorText = "" Then
            With Machine
                ' In this single-line If both statements run only on Abort; clearing Abort keeps
                ' the waits below from stopping the return moves.
                If Abort Then ActiveBuzzer = False : Abort = False
                If ActiveTurret Then MoveTurret(0)
                If ActiveFilter Then MoveFilter("0", "0")
                ' The Integers 0 become the strings "0", which differ from any other setting, so
                ' XG is sent to zero.
                If ActiveXG Then SetXG(0, 0, "")
                WaitFilter()
                WaitTurret()
                If ActiveLock Then SetUnlock()
                If ActiveBuzzer Then Buzzer()
            End With
        End If
    End Sub

    Public Overridable Sub SetLock()
        If Not ActiveLock Then
            Machine.SetLock()
            ActiveLock = True
        End If
    End Sub

    Public Overridable Sub SetUnlock()
        Machine.SetUnlock()
    End Sub

    Public Overridable Sub Buzzer()
        Machine.Buzzer()
    End Sub

    Public Overridable Sub SetXG(Voltage As String, Current As String, Target As String)
        With Machine
            If isObject(Voltage) And isObject(Current) Then
                ' The machine's cached values are updated only here, so repeating the same setting
                ' sends nothing.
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
                If .Turret <> Turret Then
                    ActiveTurret = True
                    .MoveTurret(Turret)
                End If
            End If
        End With
    End Sub

    Public Overridable Sub WaitTurret()
        With Machine
            While .BusyTurret()
                ' While aborted, StopTurret is sent on every poll until BusyTurret reports False.
                If Abort Then .StopTurret()
                DoSleep(WaitSleepTime)
            End While
        End With
    End Sub

    Public Overridable Sub MoveFilter(Filter1 As String, Filter2 As String)
        With Machine
            If isObject(Filter1) Or isObject(Filter2) Then
                ' Val compares numerically, so "1" and "1.0" count as the same position.
                If Val(Filter1) <> Val(.Filter1) Or Val(Filter2) <> Val(.Filter2) Then
                    ActiveFilter = True
                    .MoveFilter(Filter1, Filter2)
                End If
            End If
        End With
    End Sub

    Public Overridable Sub WaitFilter()
        With Machine
            While .BusyFilter()
                If Abort Then .StopFilter()
                DoSleep(WaitSleepTime)
            End While
        End With
    End Sub

    ''' <summary>
    ''' Waits one second unless a time is given.
    ''' </summary>
    Public Sub DoSleep(Optional Time As Double = 1)
        Machine.DoSleep(Time)
    End Sub

End Class
