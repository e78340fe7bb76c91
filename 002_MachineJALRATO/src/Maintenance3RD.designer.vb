<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Maintenance3RD
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Maintenance3RD))
        Me.MonitorGroup = New System.Windows.Forms.GroupBox
        Me.lblErrorWFlow = New System.Windows.Forms.Label
        Me.lblCode = New System.Windows.Forms.Label
        Me.lblErrorWTemp = New System.Windows.Forms.Label
        Me.chkWaterP = New System.Windows.Forms.CheckBox
        Me.lblFlowChange = New System.Windows.Forms.Label
        Me.lblTempChange = New System.Windows.Forms.Label
        Me.FMON = New System.Windows.Forms.Label
        Me.WMON = New System.Windows.Forms.Label
        Me.CMON0 = New System.Windows.Forms.Label
        Me.CMON = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.VMON0 = New System.Windows.Forms.Label
        Me.VMON = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.StatusStrip = New System.Windows.Forms.StatusStrip
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ButtonGroup = New System.Windows.Forms.GroupBox
        Me.PoleSwitch = New System.Windows.Forms.CheckBox
        Me.BuzzerButton = New System.Windows.Forms.CheckBox
        Me.HVResetButton = New System.Windows.Forms.CheckBox
        Me.AlarmButton = New System.Windows.Forms.CheckBox
        Me.MotorPanel = New System.Windows.Forms.Panel
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.chkXrayON = New System.Windows.Forms.CheckBox
        Me.chkXRayMon = New System.Windows.Forms.CheckBox
        Me.chkPoleGSample = New System.Windows.Forms.CheckBox
        Me.chkILock = New System.Windows.Forms.CheckBox
        Me.cmdAuto = New System.Windows.Forms.Button
        Me.cmdStop = New System.Windows.Forms.Button
        Me.cmdAuto2 = New System.Windows.Forms.Button
        Me.Button3 = New System.Windows.Forms.Button
        Me.Button6 = New System.Windows.Forms.Button
        Me.InitMotor = New System.Windows.Forms.Button
        Me.Button8 = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.Button4 = New System.Windows.Forms.Button
        Me.Button5 = New System.Windows.Forms.Button
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.TextBox2 = New System.Windows.Forms.TextBox
        Me.Button7 = New System.Windows.Forms.Button
        Me.Button9 = New System.Windows.Forms.Button
        Me.Button10 = New System.Windows.Forms.Button
        Me.Button11 = New System.Windows.Forms.Button
        Me.Button12 = New System.Windows.Forms.Button
        Me.MonitorGroup.SuspendLayout()
        Me.StatusStrip.SuspendLayout()
        Me.ButtonGroup.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'MonitorGroup
        '
        Me.MonitorGroup.Controls.Add(Me.lblErrorWFlow)
        Me.MonitorGroup.Controls.Add(Me.lblCode)
        Me.MonitorGroup.Controls.Add(Me.lblErrorWTemp)
        Me.MonitorGroup.Controls.Add(Me.chkWaterP)
        Me.MonitorGroup.Controls.Add(Me.lblFlowChange)
        Me.MonitorGroup.Controls.Add(Me.lblTempChange)
        Me.MonitorGroup.Controls.Add(Me.FMON)
        Me.MonitorGroup.Controls.Add(Me.WMON)
        Me.MonitorGroup.Controls.Add(Me.CMON0)
        Me.MonitorGroup.Controls.Add(Me.CMON)
        Me.MonitorGroup.Controls.Add(Me.Label10)
        Me.MonitorGroup.Controls.Add(Me.Label5)
        Me.MonitorGroup.Controls.Add(Me.Label4)
        Me.MonitorGroup.Controls.Add(Me.VMON0)
        Me.MonitorGroup.Controls.Add(Me.VMON)
        Me.MonitorGroup.Controls.Add(Me.Label1)
        Me.MonitorGroup.Location = New System.Drawing.Point(245, 222)
        Me.MonitorGroup.Name = "MonitorGroup"
        Me.MonitorGroup.Size = New System.Drawing.Size(309, 135)
        Me.MonitorGroup.TabIndex = 0
        Me.MonitorGroup.TabStop = False
        Me.MonitorGroup.Text = "Monitor"
        '
        'lblErrorWFlow
        '
        Me.lblErrorWFlow.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblErrorWFlow.Location = New System.Drawing.Point(198, 85)
        Me.lblErrorWFlow.Name = "lblErrorWFlow"
        Me.lblErrorWFlow.Size = New System.Drawing.Size(62, 16)
        Me.lblErrorWFlow.TabIndex = 7
        Me.lblErrorWFlow.Text = "0"
        Me.lblErrorWFlow.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblCode
        '
        Me.lblCode.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblCode.Location = New System.Drawing.Point(241, 17)
        Me.lblCode.Name = "lblCode"
        Me.lblCode.Size = New System.Drawing.Size(62, 16)
        Me.lblCode.TabIndex = 6
        Me.lblCode.Text = "0"
        Me.lblCode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblErrorWTemp
        '
        Me.lblErrorWTemp.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblErrorWTemp.Location = New System.Drawing.Point(198, 63)
        Me.lblErrorWTemp.Name = "lblErrorWTemp"
        Me.lblErrorWTemp.Size = New System.Drawing.Size(62, 16)
        Me.lblErrorWTemp.TabIndex = 6
        Me.lblErrorWTemp.Text = "0"
        Me.lblErrorWTemp.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkWaterP
        '
        Me.chkWaterP.AutoSize = True
        Me.chkWaterP.Enabled = False
        Me.chkWaterP.Location = New System.Drawing.Point(130, 111)
        Me.chkWaterP.Name = "chkWaterP"
        Me.chkWaterP.Size = New System.Drawing.Size(66, 16)
        Me.chkWaterP.TabIndex = 3
        Me.chkWaterP.Text = "Water P."
        Me.chkWaterP.UseVisualStyleBackColor = True
        '
        'lblFlowChange
        '
        Me.lblFlowChange.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblFlowChange.Location = New System.Drawing.Point(130, 85)
        Me.lblFlowChange.Name = "lblFlowChange"
        Me.lblFlowChange.Size = New System.Drawing.Size(62, 16)
        Me.lblFlowChange.TabIndex = 2
        Me.lblFlowChange.Text = "0"
        Me.lblFlowChange.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblTempChange
        '
        Me.lblTempChange.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTempChange.Location = New System.Drawing.Point(130, 61)
        Me.lblTempChange.Name = "lblTempChange"
        Me.lblTempChange.Size = New System.Drawing.Size(62, 18)
        Me.lblTempChange.TabIndex = 2
        Me.lblTempChange.Text = "0"
        Me.lblTempChange.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'FMON
        '
        Me.FMON.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.FMON.Location = New System.Drawing.Point(62, 85)
        Me.FMON.Name = "FMON"
        Me.FMON.Size = New System.Drawing.Size(62, 16)
        Me.FMON.TabIndex = 2
        Me.FMON.Text = "0"
        Me.FMON.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'WMON
        '
        Me.WMON.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.WMON.Location = New System.Drawing.Point(62, 61)
        Me.WMON.Name = "WMON"
        Me.WMON.Size = New System.Drawing.Size(62, 18)
        Me.WMON.TabIndex = 2
        Me.WMON.Text = "0"
        Me.WMON.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CMON0
        '
        Me.CMON0.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.CMON0.Location = New System.Drawing.Point(130, 40)
        Me.CMON0.Name = "CMON0"
        Me.CMON0.Size = New System.Drawing.Size(62, 21)
        Me.CMON0.TabIndex = 2
        Me.CMON0.Text = "0"
        Me.CMON0.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CMON
        '
        Me.CMON.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.CMON.Location = New System.Drawing.Point(62, 40)
        Me.CMON.Name = "CMON"
        Me.CMON.Size = New System.Drawing.Size(62, 21)
        Me.CMON.TabIndex = 2
        Me.CMON.Text = "0"
        Me.CMON.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(10, 85)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(40, 12)
        Me.Label10.TabIndex = 1
        Me.Label10.Text = "W.Flow"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(10, 61)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(44, 12)
        Me.Label5.TabIndex = 1
        Me.Label5.Text = "W.Temp"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(10, 40)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(43, 12)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "Current"
        '
        'VMON0
        '
        Me.VMON0.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.VMON0.Location = New System.Drawing.Point(130, 19)
        Me.VMON0.Name = "VMON0"
        Me.VMON0.Size = New System.Drawing.Size(62, 21)
        Me.VMON0.TabIndex = 0
        Me.VMON0.Text = "0"
        Me.VMON0.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'VMON
        '
        Me.VMON.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.VMON.Location = New System.Drawing.Point(62, 19)
        Me.VMON.Name = "VMON"
        Me.VMON.Size = New System.Drawing.Size(62, 21)
        Me.VMON.TabIndex = 0
        Me.VMON.Text = "0"
        Me.VMON.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 19)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(44, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Voltage"
        '
        'StatusStrip
        '
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        Me.StatusStrip.Location = New System.Drawing.Point(0, 506)
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.Size = New System.Drawing.Size(895, 22)
        Me.StatusStrip.TabIndex = 2
        Me.StatusStrip.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(880, 17)
        Me.ToolStripStatusLabel1.Spring = True
        Me.ToolStripStatusLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ButtonGroup
        '
        Me.ButtonGroup.Controls.Add(Me.PoleSwitch)
        Me.ButtonGroup.Controls.Add(Me.BuzzerButton)
        Me.ButtonGroup.Controls.Add(Me.HVResetButton)
        Me.ButtonGroup.Controls.Add(Me.AlarmButton)
        Me.ButtonGroup.Location = New System.Drawing.Point(46, 209)
        Me.ButtonGroup.Name = "ButtonGroup"
        Me.ButtonGroup.Size = New System.Drawing.Size(115, 125)
        Me.ButtonGroup.TabIndex = 3
        Me.ButtonGroup.TabStop = False
        Me.ButtonGroup.Text = "Button"
        '
        'PoleSwitch
        '
        Me.PoleSwitch.AutoSize = True
        Me.PoleSwitch.Location = New System.Drawing.Point(19, 88)
        Me.PoleSwitch.Name = "PoleSwitch"
        Me.PoleSwitch.Size = New System.Drawing.Size(74, 16)
        Me.PoleSwitch.TabIndex = 14
        Me.PoleSwitch.Text = "Pole Door"
        Me.PoleSwitch.UseVisualStyleBackColor = True
        '
        'BuzzerButton
        '
        Me.BuzzerButton.AutoSize = True
        Me.BuzzerButton.Location = New System.Drawing.Point(19, 66)
        Me.BuzzerButton.Name = "BuzzerButton"
        Me.BuzzerButton.Size = New System.Drawing.Size(58, 16)
        Me.BuzzerButton.TabIndex = 0
        Me.BuzzerButton.Text = "Buzzer"
        Me.BuzzerButton.UseVisualStyleBackColor = True
        '
        'HVResetButton
        '
        Me.HVResetButton.AutoSize = True
        Me.HVResetButton.Location = New System.Drawing.Point(19, 44)
        Me.HVResetButton.Name = "HVResetButton"
        Me.HVResetButton.Size = New System.Drawing.Size(68, 16)
        Me.HVResetButton.TabIndex = 0
        Me.HVResetButton.Text = "HV Rest"
        Me.HVResetButton.UseVisualStyleBackColor = True
        '
        'AlarmButton
        '
        Me.AlarmButton.AutoSize = True
        Me.AlarmButton.Location = New System.Drawing.Point(19, 22)
        Me.AlarmButton.Name = "AlarmButton"
        Me.AlarmButton.Size = New System.Drawing.Size(54, 16)
        Me.AlarmButton.TabIndex = 0
        Me.AlarmButton.Text = "Alarm"
        Me.AlarmButton.UseVisualStyleBackColor = True
        '
        'MotorPanel
        '
        Me.MotorPanel.Location = New System.Drawing.Point(46, 46)
        Me.MotorPanel.Name = "MotorPanel"
        Me.MotorPanel.Size = New System.Drawing.Size(816, 157)
        Me.MotorPanel.TabIndex = 4
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.chkXrayON)
        Me.GroupBox2.Controls.Add(Me.chkXRayMon)
        Me.GroupBox2.Controls.Add(Me.chkPoleGSample)
        Me.GroupBox2.Controls.Add(Me.chkILock)
        Me.GroupBox2.Location = New System.Drawing.Point(676, 224)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(186, 139)
        Me.GroupBox2.TabIndex = 7
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Interlock(OFF=OK)"
        '
        'chkXrayON
        '
        Me.chkXrayON.AutoSize = True
        Me.chkXrayON.Enabled = False
        Me.chkXrayON.Location = New System.Drawing.Point(6, 85)
        Me.chkXrayON.Name = "chkXrayON"
        Me.chkXrayON.Size = New System.Drawing.Size(87, 16)
        Me.chkXrayON.TabIndex = 16
        Me.chkXrayON.Text = "XRay SW(O)"
        Me.chkXrayON.UseVisualStyleBackColor = True
        '
        'chkXRayMon
        '
        Me.chkXRayMon.AutoSize = True
        Me.chkXRayMon.Enabled = False
        Me.chkXRayMon.Location = New System.Drawing.Point(6, 62)
        Me.chkXRayMon.Name = "chkXRayMon"
        Me.chkXRayMon.Size = New System.Drawing.Size(72, 16)
        Me.chkXRayMon.TabIndex = 15
        Me.chkXRayMon.Text = "Xray Mon"
        Me.chkXRayMon.UseVisualStyleBackColor = True
        '
        'chkPoleGSample
        '
        Me.chkPoleGSample.AutoSize = True
        Me.chkPoleGSample.Enabled = False
        Me.chkPoleGSample.Location = New System.Drawing.Point(6, 40)
        Me.chkPoleGSample.Name = "chkPoleGSample"
        Me.chkPoleGSample.Size = New System.Drawing.Size(87, 16)
        Me.chkPoleGSample.TabIndex = 14
        Me.chkPoleGSample.Text = "Pole Sample"
        Me.chkPoleGSample.UseVisualStyleBackColor = True
        '
        'chkILock
        '
        Me.chkILock.AutoSize = True
        Me.chkILock.Enabled = False
        Me.chkILock.Location = New System.Drawing.Point(6, 18)
        Me.chkILock.Name = "chkILock"
        Me.chkILock.Size = New System.Drawing.Size(70, 16)
        Me.chkILock.TabIndex = 4
        Me.chkILock.Text = "I.nterlock"
        Me.chkILock.UseVisualStyleBackColor = True
        '
        'cmdAuto
        '
        Me.cmdAuto.Location = New System.Drawing.Point(46, 11)
        Me.cmdAuto.Name = "cmdAuto"
        Me.cmdAuto.Size = New System.Drawing.Size(87, 29)
        Me.cmdAuto.TabIndex = 11
        Me.cmdAuto.Text = "Limit"
        Me.cmdAuto.UseVisualStyleBackColor = True
        '
        'cmdStop
        '
        Me.cmdStop.Location = New System.Drawing.Point(793, 11)
        Me.cmdStop.Name = "cmdStop"
        Me.cmdStop.Size = New System.Drawing.Size(69, 29)
        Me.cmdStop.TabIndex = 12
        Me.cmdStop.Text = "Stop"
        Me.cmdStop.UseVisualStyleBackColor = True
        '
        'cmdAuto2
        '
        Me.cmdAuto2.Location = New System.Drawing.Point(245, 12)
        Me.cmdAuto2.Name = "cmdAuto2"
        Me.cmdAuto2.Size = New System.Drawing.Size(87, 29)
        Me.cmdAuto2.TabIndex = 11
        Me.cmdAuto2.Text = "Auto"
        Me.cmdAuto2.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(138, 11)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(87, 29)
        Me.Button3.TabIndex = 11
        Me.Button3.Text = "Limit2"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button6
        '
        Me.Button6.Location = New System.Drawing.Point(46, 369)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(105, 28)
        Me.Button6.TabIndex = 16
        Me.Button6.Text = "PoleAuto"
        Me.Button6.UseVisualStyleBackColor = True
        '
        'InitMotor
        '
        Me.InitMotor.Location = New System.Drawing.Point(522, 12)
        Me.InitMotor.Name = "InitMotor"
        Me.InitMotor.Size = New System.Drawing.Size(98, 27)
        Me.InitMotor.TabIndex = 17
        Me.InitMotor.Text = "InitMotor"
        Me.InitMotor.UseVisualStyleBackColor = True
        '
        'Button8
        '
        Me.Button8.Location = New System.Drawing.Point(46, 340)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New System.Drawing.Size(65, 23)
        Me.Button8.TabIndex = 20
        Me.Button8.Text = "AutoPoleB"
        Me.Button8.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(451, 391)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(127, 66)
        Me.Button1.TabIndex = 21
        Me.Button1.Text = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(245, 369)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(111, 43)
        Me.Button2.TabIndex = 87
        Me.Button2.Text = "MemTest(10min)"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(612, 381)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(70, 30)
        Me.Button4.TabIndex = 88
        Me.Button4.Text = "Button4"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(588, 333)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(63, 29)
        Me.Button5.TabIndex = 89
        Me.Button5.Text = "Button5"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(222, 432)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(85, 19)
        Me.TextBox1.TabIndex = 90
        Me.TextBox1.Text = "0"
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(222, 457)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(83, 19)
        Me.TextBox2.TabIndex = 91
        Me.TextBox2.Text = "0"
        '
        'Button7
        '
        Me.Button7.Location = New System.Drawing.Point(325, 436)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(66, 39)
        Me.Button7.TabIndex = 92
        Me.Button7.Text = "Button7"
        Me.Button7.UseVisualStyleBackColor = True
        '
        'Button9
        '
        Me.Button9.Location = New System.Drawing.Point(99, 442)
        Me.Button9.Name = "Button9"
        Me.Button9.Size = New System.Drawing.Size(72, 26)
        Me.Button9.TabIndex = 93
        Me.Button9.Text = "Button9"
        Me.Button9.UseVisualStyleBackColor = True
        '
        'Button10
        '
        Me.Button10.Location = New System.Drawing.Point(610, 441)
        Me.Button10.Name = "Button10"
        Me.Button10.Size = New System.Drawing.Size(71, 44)
        Me.Button10.TabIndex = 94
        Me.Button10.Text = "Button10"
        Me.Button10.UseVisualStyleBackColor = True
        '
        'Button11
        '
        Me.Button11.Location = New System.Drawing.Point(709, 439)
        Me.Button11.Name = "Button11"
        Me.Button11.Size = New System.Drawing.Size(103, 45)
        Me.Button11.TabIndex = 95
        Me.Button11.Text = "Button11"
        Me.Button11.UseVisualStyleBackColor = True
        '
        'Button12
        '
        Me.Button12.Location = New System.Drawing.Point(709, 376)
        Me.Button12.Name = "Button12"
        Me.Button12.Size = New System.Drawing.Size(103, 45)
        Me.Button12.TabIndex = 96
        Me.Button12.Text = "Button12"
        Me.Button12.UseVisualStyleBackColor = True
        '
        'Maintenance3RD
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(895, 528)
        Me.Controls.Add(Me.Button12)
        Me.Controls.Add(Me.Button11)
        Me.Controls.Add(Me.Button10)
        Me.Controls.Add(Me.Button9)
        Me.Controls.Add(Me.Button7)
        Me.Controls.Add(Me.TextBox2)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.Button5)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Button8)
        Me.Controls.Add(Me.InitMotor)
        Me.Controls.Add(Me.Button6)
        Me.Controls.Add(Me.cmdStop)
        Me.Controls.Add(Me.cmdAuto2)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.cmdAuto)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.MotorPanel)
        Me.Controls.Add(Me.ButtonGroup)
        Me.Controls.Add(Me.StatusStrip)
        Me.Controls.Add(Me.MonitorGroup)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Maintenance3RD"
        Me.Text = "Maintenance3RD"
        Me.MonitorGroup.ResumeLayout(False)
        Me.MonitorGroup.PerformLayout()
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.ButtonGroup.ResumeLayout(False)
        Me.ButtonGroup.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MonitorGroup As System.Windows.Forms.GroupBox
    Friend WithEvents lblTempChange As System.Windows.Forms.Label
    Friend WithEvents WMON As System.Windows.Forms.Label
    Friend WithEvents CMON0 As System.Windows.Forms.Label
    Friend WithEvents CMON As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents VMON0 As System.Windows.Forms.Label
    Friend WithEvents VMON As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents chkWaterP As System.Windows.Forms.CheckBox
    Friend WithEvents lblFlowChange As System.Windows.Forms.Label
    Friend WithEvents FMON As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ButtonGroup As System.Windows.Forms.GroupBox
    Friend WithEvents HVResetButton As System.Windows.Forms.CheckBox
    Friend WithEvents AlarmButton As System.Windows.Forms.CheckBox
    Friend WithEvents BuzzerButton As System.Windows.Forms.CheckBox
    Friend WithEvents MotorPanel As System.Windows.Forms.Panel
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents chkILock As System.Windows.Forms.CheckBox
    Friend WithEvents cmdAuto As System.Windows.Forms.Button
    Friend WithEvents cmdStop As System.Windows.Forms.Button
    Friend WithEvents cmdAuto2 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents InitMotor As System.Windows.Forms.Button
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents PoleSwitch As System.Windows.Forms.CheckBox
    Friend WithEvents lblErrorWFlow As System.Windows.Forms.Label
    Friend WithEvents lblErrorWTemp As System.Windows.Forms.Label
    Friend WithEvents chkXrayON As System.Windows.Forms.CheckBox
    Friend WithEvents chkXRayMon As System.Windows.Forms.CheckBox
    Friend WithEvents chkPoleGSample As System.Windows.Forms.CheckBox
    Friend WithEvents lblCode As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents Button9 As System.Windows.Forms.Button
    Friend WithEvents Button10 As System.Windows.Forms.Button
    Friend WithEvents Button11 As System.Windows.Forms.Button
    Friend WithEvents Button12 As System.Windows.Forms.Button
End Class
