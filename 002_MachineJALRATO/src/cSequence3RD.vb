''' <summary>
''' Runs the start sequence for a cMachine3RD. Start checks that the link, the sample door, the
''' emergency button and the interlocks are in a usable state through Start2. It then runs the base
''' start and homes the goniometer and pole axes through Initialize and InitSub2. Three machine
''' flags carry the decision about what to home between these calls. PortHID.Status is set to 0
''' while homing runs and to 1 once it completes, and Start2 treats any value below 1 as needing a
''' full initialization.
''' </summary>
Public Class cSequence3RD
    Inherits cSequencePHA
    Public Machine3RD As cMachine3RD

    Public Sub New(ByVal Machine As cMachine3RD)
        MyBase.New(Machine)
        Machine.ErrorText = Nothing
        Machine3RD = Machine
    End Sub
    Public Overrides Sub Start()
        With Machine3RD
            If .InitialzeFlag Then
                If Not .DebugMode Then
                    Machine.RaiseTopForm()
                    ' Choosing No throws an empty exception, which aborts the start before any
                    ' hardware is touched.
                    If MsgBox(Basic.msg.AskInitialize, vbYesNo, Basic.msg.Initialize) = vbNo Then Throw New Exception("")
                End If
            End If

            Start2()
            ' Start2 may have set the flag too (the board lost its initialization).
            If .InitialzeFlag Then
                .InitGonioFlag = True
                .InitPoleFlag = True
            End If
            MyBase.Start()
            Initialize()

            ' The flags are cleared only when everything above returns. After an exception they
            ' stay set, so the next Start homes again.
            .InitialzeFlag = False
            .InitGonioFlag = False
            .InitPoleFlag = False
        End With
    End Sub

    Public Sub Start2()
        With Machine3RD
            If Not .DebugMode Then
                If Not .PortHID.Active Or Not .PortPHA.Active Then Throw New Exception(Basic.msg.errCommunication)
            End If
            If .PoleSample.GetPort <> 0 Then Throw New Exception(Basic.msg.errCloseSampleDoor)
            If .StopButton.GetPort = 1 Then Throw New Exception(Basic.msg.errEMButton3RD)

            ' Status reaches 1 only at the end of InitSub2, so any lower value forces a full
            ' initialization.
            If .PortHID.Status < 1 Then .InitialzeFlag = True
            If .PoleCounter.GetPort <> 0 Then .InitPoleFlag = True

            ' Pulses the reset output high for 0.1 seconds and then low again before the
            ' interlocks are checked.
            .XGReset.SetPort(1)
            DoSleep(0.1)
            .XGReset.SetPort(0)

            Dim ErrorText As String = .CheckInterlock
            If ErrorText <> "" Then Throw New Exception(ErrorText)
        End With
    End Sub

    Public Sub Initialize()
        With Machine3RD
            ' Status is marked 0 before homing, so a sequence that fails partway is detected by
            ' Start2 next time.
            .PortHID.Status = 0
            Dim N As Integer = .PortHID.Status
            Machine3RD.PoleAMotor.InitFlag = True
            InitSub2(.InitGonioFlag, .InitPoleFlag)
            Machine3RD.PoleAMotor.InitFlag = False
        End With
    End Sub

    Public Sub InitSub2(Optional ByVal Angle As Boolean = True, Optional ByVal Pole As Boolean = True)
        With Machine3RD
            .MotorPower(True)
            .XGFlag = False
            ' Debug mode skips the physical origin moves, but the idle positions and the pole
            ' counter are still written below.
            If .DebugMode Then
            Else
                If Angle Then
                    .ThetaSMotor.MoveOrigion(1)
                    .ThetaDMotor.MoveOrigion(1)
                End If
                If Pole Then
                    .PoleAMotor.MoveOrigion(1)
                    .InitPoleAFlag = True
                    .PoleBMotor.SideCircleOrigin()
                End If
                ' Waits for the goniometer origin moves to finish before the idle positions are
                ' commanded.
                If Angle Then WaitGonio()
            End If
            If Angle Then
                .ThetaSMotor.Position = .IdleGonioPos
                .ThetaDMotor.Position = .IdleGonioPos
            End If
            If Pole Then .PoleAMotor.Position = 0
            If Angle Then WaitGonio()
            If Pole Then
                .PoleAMotor.BusyWait()
                Machine.PoleA = 0
                Machine.PoleB = 0
            End If
            ' Marks the board as initialized and zeroes the pole counter, which Start2 reads to
            ' decide on pole homing.
            .PortHID.Status = 1
            .PoleCounter.SetPort(0)
        End With
    End Sub

End Class
