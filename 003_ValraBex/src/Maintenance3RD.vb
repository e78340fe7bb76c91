''' <summary>
''' Maintenance window for the Device3RD hardware. At load it opens the monitor and service dialogs,
''' gives up if the HID port is not active, puts each motor's toolbar into MotorPanel and starts a
''' polling timer that copies device readings into labels and check boxes. The button handlers run
''' long back-and-forth motor exercise loops on the UI thread. They share cmdStop.Enabled as a stop
''' flag: each loop enables it, the stop handler clears it, and each loop checks it between legs.
''' The remaining controls write single device ports, or set the scan sync port and show its value.
''' </summary>
Public Class Maintenance3RD

    Public Counter As Integer

    Private Sub Maintenance3RD_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        Program.ShowDialog(GetType(Monitor3RD), True, True)
        Program.ShowDialog(GetType(Service3RD), True, True)

        '-- check connection ---------------------------------------------------
        If Device3RD.PortHID.Active = False Then
            MsgBox(Resource.msg.errNotMachineBoard, MsgBoxStyle.OkOnly, "Message")
            Close()
            Exit Sub
        End If

        ' Walks the motor list from the last index down to 0, so the toolbars are handed to
        ' MotorPanel in reverse list order.
        For iMotor = Device3RD.Motor.Count - 1 To 0 Step -1
            Device3RD.Motor(iMotor).SetToolBar(MotorPanel)
        Next

        lblCode.Text = Device3RD.valCode

        'init auto timer
        Timer.Start()

    End Sub

    Public WithEvents Timer As System.Windows.Forms.Timer = NewTimer(0.1, False)
    ''' <summary>
    ''' Runs only after Load has passed the connection check, because Timer.Start is reached only on
    ''' that path.
    ''' </summary>
    Private Sub Timer_Tick(sender As System.Object, e As System.EventArgs) Handles Timer.Tick

        ' Stopping the timer for the whole tick means the next interval is counted from the end of
        ' this refresh, so ticks cannot pile up behind a slow device exchange.
        Timer.Stop()

        ' StatusRequest runs before any val* field is read, so the labels below show this poll's
        ' values rather than the previous one's.
        Device3RD.StatusRequest()

        VMON.Text = Device3RD.valVoltage
        CMON.Text = Device3RD.valCurrent
        WMON.Text = Device3RD.valTempCount
        FMON.Text = Device3RD.valFlowCount

        lblTempChange.Text = Device3RD.Temp
        lblFlowChange.Text = Device3RD.Flow

        lblErrorWTemp.Text = Device3RD.valTempError
        lblErrorWFlow.Text = Device3RD.valFlowError

        chkXrayON.Checked = Device3RD.valXGSwitch
        chkILock.Checked = Device3RD.valInterlock
        chkXRayMon.Checked = Device3RD.valXGMonitor
        Dim curXG As Double, volXG As Double
        Device3RD.GetXGMonitor(volXG, curXG)
        VMON0.Text = volXG
        CMON0.Text = curXG
        ' Sends the DBG command on every tick and writes its reply, formatted by CSV, to the debug
        ' output only; nothing on screen depends on it.
        Debug.WriteLine(CSV(Device3RD.PortHID.Command("DBG")))

        Timer.Start()

    End Sub

    Private Sub Button3_Click(sender As System.Object, e As System.EventArgs)


    End Sub

    Private Sub CheckBox5_CheckedChanged(sender As System.Object, e As System.EventArgs)

    End Sub

    Private Sub MonitorGroup_Enter(sender As System.Object, e As System.EventArgs) Handles MonitorGroup.Enter

    End Sub

    Private Sub chkXrayON_Click(sender As System.Object, e As System.EventArgs)
        Device3RD.XGSwitch.SetPort(IIf(chkXrayON.Checked, 1, 0))

    End Sub

    Private Sub chkILock_Click(sender As System.Object, e As System.EventArgs)

        Device3RD.Interlock.SetPort(IIf(chkILock.Checked, 1, 0))

    End Sub

    Private Sub ErrorCheckButton_Click(sender As System.Object, e As System.EventArgs) Handles ErrorCheckButton.Click
        Device3RD.CheckError()

    End Sub

    Private Sub MaintenancecPHA_Click(sender As System.Object, e As System.EventArgs) Handles MaintenancecPHA.Click
        Dim mp As MaintenancePHA = New MaintenancePHA
        mp.ShowDialog()

    End Sub


    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs)
        Dim mon As Monitor3RD = New Monitor3RD
        mon.ShowDialog()
    End Sub

    Private Sub Button4_Click(sender As System.Object, e As System.EventArgs) Handles cmdStop.Click
        For Each m In Device3RD.Motor
            ' Motors whose LineFlag is checked are stopped, matching the motors the cycle
            ' loops move. The angle and pole loops' motors are stopped below while those loops run.
            If m.LineFlag.Checked Then m.Stop()
        Next
        If Button3.Enabled = False Then
            Device3RD.Angle1Motor.Stop()
            Device3RD.Angle2Motor.Stop()
        End If
        If Button6.Enabled = False Then Device3RD.PoleAMotor.Stop()
        ' Clearing this flag is the stop signal. A running loop sees it only at its next check of
        ' cmdStop.Enabled, which comes after the current leg.
        cmdStop.Enabled = False
    End Sub

    Private Sub cmdAuto_Click(sender As System.Object, e As System.EventArgs) Handles cmdAuto.Click
        ' Disabling the start button keeps the loop from being started a second time while it
        ' runs.
        cmdAuto.Enabled = False
        cmdStop.Enabled = True

        ' At most 1,000,001 cycles; in practice the loop ends through the stop flag. Each leg
        ' issues every move before waiting on any of them, so the checked motors run together,
        ' first -1000000 pulses and then +1000000.
        For iCount = 0 To 1000000
            ToolStripStatusLabel1.Text = iCount
            '-- left  -------------------------------------------------------------------------------------------------------------------
            For Each m In Device3RD.Motor
                If m.LineFlag.Checked Then m.MovePulse(-1000000)
            Next
            For Each m In Device3RD.Motor
                If m.LineFlag.Checked Then m.BusyWait()
            Next
            If cmdStop.Enabled = False Then Exit For
            Call DoSleep(0.1)
            '-- right --------------------------------------------------------------------------------------------------------------------
            For Each m In Device3RD.Motor
                If m.LineFlag.Checked Then m.MovePulse(+1000000)
            Next
            For Each m In Device3RD.Motor
                If m.LineFlag.Checked Then m.BusyWait()
            Next
            If cmdStop.Enabled = False Then Exit For
            Call DoSleep(0.1)
        Next

        cmdAuto.Enabled = True

    End Sub

    Private Sub cmdAuto5_Click(sender As System.Object, e As System.EventArgs) Handles Button3.Click
        Button3.Enabled = False
        cmdStop.Enabled = True

        For iCount = 0 To 1000000
            ToolStripStatusLabel1.Text = iCount
            '-- left  -------------------------------------------------------------------------------------------------------------------
            Device3RD.Angle1Motor.MovePulse(-10000000)
            ' The two angle motors are driven in opposite directions, and the right leg reverses
            ' both, so each cycle is -10000000 then +10000000 pulses on Angle1 and the mirror
            ' image on Angle2.
            Device3RD.Angle2Motor.MovePulse(+10000000)
            Device3RD.Angle1Motor.BusyWait()
            Device3RD.Angle2Motor.BusyWait()
            If cmdStop.Enabled = False Then Exit For
            Call DoSleep(0.1)
            '-- right --------------------------------------------------------------------------------------------------------------------
            Device3RD.Angle1Motor.MovePulse(+10000000)
            Device3RD.Angle2Motor.MovePulse(-10000000)
            Device3RD.Angle1Motor.BusyWait()
            Device3RD.Angle2Motor.BusyWait()

            If cmdStop.Enabled = False Then Exit For
            Call DoSleep(0.1)
        Next

        Button3.Enabled = True
    End Sub

    Private Sub cmdAuto2_Click(sender As System.Object, e As System.EventArgs) Handles cmdAuto2.Click

        '-- get parameter ------------------------------------------------------------------------------------
        Dim sStart As String = InputBox2("0", "Start?", "Device3RD_AutoDrive_Start")
        ' Each prompt returning Nothing ends the handler before any motor moves; the confirmation
        ' box below is a further chance to cancel.
        If IsNothing(sStart) Then Exit Sub
        Dim sStop As String = InputBox2("1", "Stop?", "Device3RD_AutoDrive_Stop")
        If IsNothing(sStop) Then Exit Sub
        Dim sRepeat As String = InputBox2("1", "Repeat?", "Device3RD_AutoDrive_Repeat")
        If IsNothing(sRepeat) Then Exit Sub
        Dim sMessage As String
        sMessage = "Start:" & sStart & vbCrLf
        sMessage = sMessage & "Stop:" & sStop & vbCrLf
        sMessage = sMessage & "Repeat:" & sRepeat & vbCrLf
        If MsgBox(sMessage, MsgBoxStyle.YesNo, "Auto Drive") <> MsgBoxResult.Yes Then Exit Sub

        cmdAuto2.Enabled = False
        cmdStop.Enabled = True
        ' Val(sRepeat) - 1 sets the number of passes: Repeat "1" gives iRepeat 0 to 0, one pass.
        ' "0" or non-numeric text gives 0 to -1, so no pass runs.
        For iRepeat As Integer = 0 To Val(sRepeat) - 1
            ToolStripStatusLabel1.Text = iRepeat
            '-- start orbit --
            For Each m In Device3RD.Motor
                ' Assigns Position from the Start value instead of calling MovePulse, then waits
                ' on every checked motor before moving on to the Stop value.
                If m.LineFlag.Checked Then m.Position = Val(sStart)
            Next
            For Each m In Device3RD.Motor
                If m.LineFlag.Checked Then m.BusyWait()
            Next
            If cmdStop.Enabled = False Then Exit For
            '-- stop orbit --
            For Each m In Device3RD.Motor
                If m.LineFlag.Checked Then m.Position = Val(sStop)
            Next
            For Each m In Device3RD.Motor
                If m.LineFlag.Checked Then m.BusyWait()
            Next
            If cmdStop.Enabled = False Then Exit For
        Next
        ' Re-enabled whether the loop finished its passes or left through the stop flag.
        cmdAuto2.Enabled = True

    End Sub

    Private Sub Button6_Click(sender As System.Object, e As System.EventArgs) Handles Button6.Click
        Button6.Enabled = False
        cmdStop.Enabled = True

        For iCount = 0 To 1000000
            ToolStripStatusLabel1.Text = iCount
            '-- left  -------------------------------------------------------------------------------------------------------------------
            Device3RD.PoleAMotor.MovePulse(+30000)
            If cmdStop.Enabled = False Then Exit For
            Device3RD.PoleAMotor.BusyWait()
            Call DoSleep(0.1)
            '-- right --------------------------------------------------------------------------------------------------------------------
            Device3RD.PoleAMotor.MovePulse(-30000)
            If cmdStop.Enabled = False Then Exit For
            Device3RD.PoleAMotor.BusyWait()
            Call DoSleep(0.1)

        Next

        Button6.Enabled = True
    End Sub

    Private Sub Button8_Click(sender As System.Object, e As System.EventArgs) Handles Button8.Click
        ' iAngle is an Integer and the step 0.5 * 60 is 30, so the positions are 0, 30, ... 3600:
        ' 121 moves, each waiting for the previous one. This loop has no stop check.
        For iAngle As Integer = 0 To 360 * 10 Step 0.5 * 60 'pole B motor
            Device3RD.PoleBMotor.Position = iAngle
            Device3RD.PoleBMotor.BusyWait()
        Next

    End Sub


    Private Sub AlarmButton_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles AlarmButton.CheckedChanged
        ' CheckedChanged also fires when Checked is set in code, so any change to the box, however
        ' made, writes 1 or 0 to the port.
        Device3RD.Alarm.SetPort(IIf(AlarmButton.Checked, 1, 0))
    End Sub

    Private Sub HVResetButton_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles HVResetButton.CheckedChanged
        Device3RD.XGReset.SetPort(IIf(HVResetButton.Checked, 1, 0))

    End Sub

    Private Sub BuzzerButton_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles BuzzerButton.CheckedChanged
        Device3RD.BuzzerPort.SetPort(IIf(BuzzerButton.Checked, 1, 0))

    End Sub

    Private Sub PoleSwitch_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles PoleSwitch.CheckedChanged
        Device3RD.PoleDoor.SetPort(IIf(PoleSwitch.Checked, 1, 0))
    End Sub

    Private Sub InitMotor_Click(sender As System.Object, e As System.EventArgs) Handles InitMotor.Click
        For Each oMotor As cMotor In Device3RD.Motor
            ' Calls IniSub on every motor in list order, with no wait between motors.
            oMotor.IniSub()
        Next
    End Sub

    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        Device3RD.PortHID.Status = -2
    End Sub

    Private Sub Button1_Click_1(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        ' The sync port is set before PortPHA's ScanSyncPort is read, so the message shows the
        ' value after the write. Button4 does the same as this button.
        Device3RD.SCSync.SetPort(1)
        MsgBox(Device3RD.PortPHA.GetPort(Device3RD.PortPHA.ScanSyncPort), MsgBoxStyle.OkOnly, "Message")
    End Sub

    Private Sub Button4_Click_1(sender As System.Object, e As System.EventArgs) Handles Button4.Click
        Device3RD.SCSync.SetPort(1)
        MsgBox(Device3RD.PortPHA.GetPort(Device3RD.PortPHA.ScanSyncPort), MsgBoxStyle.OkOnly, "Message")
    End Sub

End Class
