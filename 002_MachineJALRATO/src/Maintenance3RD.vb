' A maintenance window for one cMachine3RD. It opens only when the machine's HID port is active;
' it then hands each motor's toolbar to MotorPanel, shows XGCode, and restores the layout saved
' under "Maintenance", which is written back on close. Each machine TickEvent refreshes the
' monitor labels and switch check boxes. The test-cycle buttons run blocking loops over the
' checked linear motors, the ThetaS/ThetaD pair or PoleA. All of these loops use cmdStop.Enabled
' as their shared stop flag, which the cmdStop handler clears. Other controls drive single output
' ports, reinitialise motors or step the pole motors through fixed positions.
Option Strict On
Public Class Maintenance3RD
    Inherits System.Windows.Forms.Form

    Public Counter As Integer
    ''' <summary>
    ''' Must be assigned before the form loads, because Load dereferences it at once; WithEvents is
    ''' what connects Machine_TickEvent to the machine's ticks.
    ''' </summary>
    Public WithEvents Machine As cMachine3RD

    Private Sub Maintenance3RD_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        If Machine.PortHID.Active = False Then
            MsgBox(msg.errNotMachineBoard)
            Me.Close()
            Exit Sub
        End If
        ' Motors are handed to MotorPanel from the highest index down to 0, so reversing this loop
        ' changes the order in which SetToolBar receives them.
        For i = Machine.Motor.Count - 1 To 0 Step -1
            Machine.Motor(i).SetToolBar(MotorPanel)
        Next
        lblCode.Text = Machine.XGCode
        ' The key "Maintenance" must match the one SaveForm uses in FormClosed, or saved layouts
        ' will not be found again.
        Machine.LoadForm(Me, "Maintenance")

    End Sub

    Private Sub frmMaintenance_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Machine.SaveForm(Me, "Maintenance")
    End Sub
    Private Sub Machine_TickEvent() Handles Machine.TickEvent
        ' Request is called before any value is read on each tick. Inside the With block, only the
        ' two st…Value strings use the short form; every other member is named in full.
        Machine.Request()
        With Machine
            VMON.Text = CStr(Machine.valVoltage)
            CMON.Text = CStr(Machine.valCurrent)
            WMON.Text = CStr(Machine.valTempCount)
            FMON.Text = CStr(Machine.valFlowCount)
            lblTempChange.Text = .stTempValue
            lblFlowChange.Text = .stFlowValue
            lblErrorWTemp.Text = CStr(Machine.valTempError)
            lblErrorWFlow.Text = CStr(Machine.valFlowError)

            chkXrayON.Checked = Machine.valXGSwitch
            chkILock.Checked = Machine.stInterlock
            chkXRayMon.Checked = Machine.valXGMonitor
            Dim d As Double
            Dim i As Double
            ' GetXGMonitor fills d and i through its arguments; d is shown in VMON0 and i in
            ' CMON0.
            Machine.GetXGMonitor(d, i)
            VMON0.Text = CStr(d)
            CMON0.Text = CStr(i)
        End With
    End Sub


    ''' <summary>
    ''' Despite its name, this handles cmdStop. Button4 is handled by Button4_Click_1. It stops the
    ''' motors whose LineFlag is checked, which are the same motors the cycle loops drive, and the
    ''' motors of the angle and pole loops while those run.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStop.Click
        For Each m As cMotor In Machine.Motor
            If m.LineFlag.Checked Then
                m.Stop()
            End If
        Next
        ' Button3 stays disabled for as long as the angle loop runs, so its disabled state shows
        ' that ThetaS and ThetaD are in use. Button6 plays the same role for PoleA.
        If Button3.Enabled = False Then
            Machine.ThetaSMotor.Stop()
            Machine.ThetaDMotor.Stop()
        End If
        If Button6.Enabled = False Then Machine.PoleAMotor.Stop()
        ' Clearing this flag is the only signal the test loops check. They see it after their
        ' current BusyWait returns.
        cmdStop.Enabled = False
    End Sub

    Private Sub cmdAuto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAuto.Click
        cmdAuto.Enabled = False
        cmdStop.Enabled = True
        ' Each pass moves every checked motor -1,000,000 pulses and then +1,000,000, for at most
        ' 1,000,001 passes. It ends early once cmdStop is disabled.
        For i = 0 To 1000000
            ToolStripStatusLabel1.Text = CStr(i)
            ' Moves are issued to every checked motor before any of them is waited on, so the
            ' motors run together rather than one after another.
            For Each m As cMotor In Machine.Motor
                If m.LineFlag.Checked Then
                    m.MovePulse(-1000000)
                End If
            Next
            For Each m As cMotor In Machine.Motor
                If m.LineFlag.Checked Then
                    m.BusyWait()
                End If
            Next
            ' Stop is checked only between half-cycles. A motor already moving is not interrupted
            ' here; the Stop handler stops it directly.
            If cmdStop.Enabled = False Then
                Exit For
            End If
            Machine.DoSleep(0.1)
            For Each m As cMotor In Machine.Motor
                If m.LineFlag.Checked Then
                    m.MovePulse(1000000)
                End If
            Next
            For Each m As cMotor In Machine.Motor
                If m.LineFlag.Checked Then
                    m.BusyWait()
                End If
            Next
            If cmdStop.Enabled = False Then
                Exit For
            End If
            Machine.DoSleep(0.1)
        Next
        cmdAuto.Enabled = True
    End Sub
    Private Sub cmdAuto5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Button3.Enabled = False
        cmdStop.Enabled = True
        For i = 0 To 1000000
            ToolStripStatusLabel1.Text = CStr(i)
            ' The two angle motors move in opposite directions, S by -10,000,000 pulses and D by
            ' +10,000,000; the second half reverses both, so each motor ends where it started if
            ' both moves complete.
            Machine.ThetaSMotor.MovePulse(-10000000)
            Machine.ThetaDMotor.MovePulse(10000000)
            Machine.ThetaSMotor.BusyWait()
            Machine.ThetaDMotor.BusyWait()
            If cmdStop.Enabled = False Then
                Exit For
            End If
            Machine.DoSleep(0.1)
            Machine.ThetaSMotor.MovePulse(10000000)
            Machine.ThetaDMotor.MovePulse(-10000000)
            Machine.ThetaSMotor.BusyWait()
            Machine.ThetaDMotor.BusyWait()
            If cmdStop.Enabled = False Then
                Exit For
            End If
            Machine.DoSleep(0.1)
        Next
        Button3.Enabled = True
    End Sub

    Private Sub cmdAuto2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAuto2.Click
        ' Each prompt is cancelled when isNothing is true for its result, and the routine then
        ' exits without moving anything.
        Dim Start As String = InputBox2("0", "Start?", "Device3RD_AutoDrive_Start")
        If isNothing(Start) Then
            Exit Sub
        End If

        Dim Stop0 As String = InputBox2("1", "Stop?", "Device3RD_AutoDrive_Stop")
        If isNothing(Stop0) Then
            Exit Sub
        End If

        Dim Count As String = InputBox2("1", "Repeat?", "Device3RD_AutoDrive_Repeat")
        If isNothing(Count) Then
            Exit Sub
        End If

        Dim s = "Start:" & Start & vbCrLf
        s &= "Stop:" & Stop0 & vbCrLf
        s &= "Repeat:" & Count & vbCrLf

        If MsgBox(s, MsgBoxStyle.YesNo, "Auto Drive") = MsgBoxResult.Yes Then
            cmdAuto2.Enabled = False
            cmdStop.Enabled = True
            ' Val turns the text into a number. For a Count of "3", CInt(3-1)=2 and the loop runs
            ' i=0..2, which is three cycles; "0" or non-numeric text gives an upper bound of -1
            ' and no cycles.
            For i As Integer = 0 To CInt(Val(Count) - 1)
                ToolStripStatusLabel1.Text = CStr(i)
                For Each m As cMotor In Machine.Motor
                    If m.LineFlag.Checked Then
                        ' Unlike the other loops, this one sets an absolute Position, with no
                        ' pause between halves; non-numeric Start text gives position 0.
                        m.Position = Val(Start)
                    End If
                Next
                For Each m As cMotor In Machine.Motor
                    If m.LineFlag.Checked Then
                        m.BusyWait()
                    End If
                Next
                If cmdStop.Enabled = False Then
                    Exit For
                End If
                For Each m As cMotor In Machine.Motor
                    If m.LineFlag.Checked Then
                        m.Position = (Val(Stop0))
                    End If
                Next
                For Each m As cMotor In Machine.Motor
                    If m.LineFlag.Checked Then
                        m.BusyWait()
                    End If
                Next
                If cmdStop.Enabled = False Then
                    Exit For
                End If
            Next
            cmdAuto2.Enabled = True
        End If
    End Sub


    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        Button6.Enabled = False
        cmdStop.Enabled = True
        For i = 0 To 1000000
            ToolStripStatusLabel1.Text = CStr(i)
            ' PoleA goes +30,000 pulses and then -30,000 on each pass.
            Machine.PoleAMotor.MovePulse(30000)
            ' Here Stop is checked after PoleA has finished each move, before the next one is
            ' issued.
            Machine.PoleAMotor.BusyWait()
            If cmdStop.Enabled = False Then
                Exit For
            End If
            Machine.DoSleep(0.1)
            Machine.PoleAMotor.MovePulse(-30000)
            Machine.PoleAMotor.BusyWait()
            If cmdStop.Enabled = False Then
                Exit For
            End If
            Machine.DoSleep(0.1)
        Next
        Button6.Enabled = True
    End Sub

    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        Dim i As Integer
        ' PoleB is set to 0, 30, … 3600, which is 121 positions, waiting for each move to finish.
        ' This loop has no stop check.
        For i = 0 To 3600 Step 30

            Machine.PoleBMotor.Position = i

            Machine.PoleBMotor.BusyWait()
        Next
    End Sub

    Private Sub AlarmButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AlarmButton.CheckedChanged
        ' IIf returns Object, so CInt is required under Option Strict; checked gives 1 and
        ' unchecked gives 0. The three handlers below follow the same pattern.
        Machine.Alarm.SetPort(CInt(IIf(AlarmButton.Checked, 1, 0)))
    End Sub

    Private Sub HVResetButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HVResetButton.CheckedChanged
        Machine.XGReset.SetPort(CInt(IIf(HVResetButton.Checked, 1, 0)))
    End Sub

    Private Sub BuzzerButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BuzzerButton.CheckedChanged
        Machine.BuzzerPort.SetPort(CInt(IIf(BuzzerButton.Checked, 1, 0)))
    End Sub

    Private Sub PoleSwitch_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PoleSwitch.CheckedChanged
        Machine.PoleDoor.SetPort(CInt(IIf(PoleSwitch.Checked, 1, 0)))
    End Sub

    Private Sub InitMotor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InitMotor.Click
        ' Every motor is reinitialised, whether or not its LineFlag is checked.
        For Each m As cMotor In Machine.Motor
            m.IniSub()
        Next
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' PoleB is taken through 90, 180, 270 and back to 0, one move at a time. Each move waits
        ' until BusyPole is false, and a message box then holds the sequence until it is
        ' acknowledged.
        Machine.PoleBMotor.MoveSideCircle(90)
        While Machine.BusyPole()
            Sleep(0.1)
        End While
        MsgBox("A")
        Machine.PoleBMotor.MoveSideCircle(180)
        While Machine.BusyPole()
            Sleep(0.1)
        End While
        MsgBox("A")
        Machine.PoleBMotor.MoveSideCircle(270)
        While Machine.BusyPole()
            Sleep(0.1)
        End While
        MsgBox("A")
        Machine.PoleBMotor.MoveSideCircle(0)
        While Machine.BusyPole()
            Sleep(0.1)
        End While
        MsgBox("A")
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' Sends "MEM" through PortPHA and shows whatever Command returns.
        MsgBox(Machine.PortPHA.Command("MEM"))
    End Sub

    Private Sub Button4_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        ' Button4 sets SCSync to 1 and Button5 sets it back to 0.
        Machine.SCSync.SetPort(1)
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Machine.SCSync.SetPort(0)
    End Sub

    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click

    End Sub

    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10.Click
        Dim c2 As Integer
        For c2 = 0 To 0
            Dim c As Integer
            ' Passes the first pole argument 0, 5, … 75 (16 positions) as strings, with 0 for the
            ' second, and waits on BusyPole after each. It then returns to 0. The outer loop runs
            ' once.
            For c = 0 To 75 Step 5
                Machine.MovePole(CStr(c), CStr(0), Nothing, Nothing)
                While Machine.BusyPole()
                    DoSleep(0.1)
                End While
            Next
            Machine.MovePole(CStr(0), CStr(0), Nothing, Nothing)
            While Machine.BusyPole()
                DoSleep(0.1)
            End While
        Next
        Dim Pos As Double
        Pos = Machine.PoleAMotor.Position

    End Sub

    Private Sub Button11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button11.Click
        ' Button11 and Button12 move the pole to the two ends of that range, 75 and 0, and block
        ' until BusyPole clears.
        Machine.MovePole(CStr(75), CStr(0), Nothing, Nothing)
        While Machine.BusyPole()
            DoSleep(0.1)
        End While
    End Sub

    Private Sub Button12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button12.Click
        Machine.MovePole(CStr(0), CStr(0), Nothing, Nothing)
        While Machine.BusyPole()
            DoSleep(0.1)
        End While
    End Sub

End Class
