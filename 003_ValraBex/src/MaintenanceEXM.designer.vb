<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MaintenanceEXM
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MaintenanceEXM))
    Me.BuzzerButton = New System.Windows.Forms.Button
    Me.CoverLockButton = New System.Windows.Forms.Button
    Me.CoverUnlockButton = New System.Windows.Forms.Button
    Me.Filter10Button = New System.Windows.Forms.Button
    Me.LightONButton = New System.Windows.Forms.Button
    Me.LightOFFButton = New System.Windows.Forms.Button
    Me.Fitter21Button = New System.Windows.Forms.Button
    Me.Filter11Button = New System.Windows.Forms.Button
    Me.Fitter22Button = New System.Windows.Forms.Button
    Me.Filtter12Button = New System.Windows.Forms.Button
    Me.Filtter23Button = New System.Windows.Forms.Button
    Me.Filter13Button = New System.Windows.Forms.Button
    Me.Filtter24Button = New System.Windows.Forms.Button
    Me.VoltageValue = New System.Windows.Forms.TextBox
    Me.CurrentValue = New System.Windows.Forms.TextBox
    Me.XRayONButton = New System.Windows.Forms.Button
    Me.XRayOFFButton = New System.Windows.Forms.Button
    Me.MCAStartButton = New System.Windows.Forms.Button
    Me.MCAStopButton = New System.Windows.Forms.Button
    Me.MeasureTime = New System.Windows.Forms.TextBox
    Me.MCAPanel = New System.Windows.Forms.PictureBox
    Me.UpdateCheck = New System.Windows.Forms.CheckBox
    Me.InitFilter1Button = New System.Windows.Forms.Button
    Me.InitializeButton = New System.Windows.Forms.Button
    Me.MoveFilter1Button = New System.Windows.Forms.Button
    Me.Filter1Value = New System.Windows.Forms.TextBox
    Me.InitFilter2Button = New System.Windows.Forms.Button
    Me.MoveFilter2Button = New System.Windows.Forms.Button
    Me.Filter2Value = New System.Windows.Forms.TextBox
    Me.StatusCheck = New System.Windows.Forms.CheckBox
    Me.StatusLabel = New System.Windows.Forms.Label
    Me.LampONButton = New System.Windows.Forms.Button
    Me.LampOFFButton = New System.Windows.Forms.Button
    Me.Filter14Button = New System.Windows.Forms.Button
    Me.FilterPanel = New System.Windows.Forms.Panel
    Me.RandomButton = New System.Windows.Forms.Button
    Me.FilterStartButton = New System.Windows.Forms.Button
    Me.Filter22Value = New System.Windows.Forms.TextBox
    Me.Filter21Value = New System.Windows.Forms.TextBox
    Me.Filter2Check = New System.Windows.Forms.CheckBox
    Me.RepeatValue = New System.Windows.Forms.TextBox
    Me.Filter12Value = New System.Windows.Forms.TextBox
    Me.Filter11Value = New System.Windows.Forms.TextBox
    Me.Filter1Check = New System.Windows.Forms.CheckBox
    Me.XGCheck = New System.Windows.Forms.CheckBox
    Me.CameraPanel = New System.Windows.Forms.PictureBox
    Me.ProgramStopButton = New System.Windows.Forms.Button
    DirectCast(Me.MCAPanel, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.FilterPanel.SuspendLayout()
    DirectCast(Me.CameraPanel, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'BuzzerButton
    '
    Me.BuzzerButton.Location = New System.Drawing.Point(365, 408)
    Me.BuzzerButton.Name = "BuzzerButton"
    Me.BuzzerButton.Size = New System.Drawing.Size(89, 23)
    Me.BuzzerButton.TabIndex = 3
    Me.BuzzerButton.Text = "Buzzer"
    Me.BuzzerButton.UseVisualStyleBackColor = True
    '
    'CoverLockButton
    '
    Me.CoverLockButton.Location = New System.Drawing.Point(12, 12)
    Me.CoverLockButton.Name = "CoverLockButton"
    Me.CoverLockButton.Size = New System.Drawing.Size(89, 23)
    Me.CoverLockButton.TabIndex = 2
    Me.CoverLockButton.Text = "CoverLock"
    Me.CoverLockButton.UseVisualStyleBackColor = True
    '
    'CoverUnlockButton
    '
    Me.CoverUnlockButton.Location = New System.Drawing.Point(12, 38)
    Me.CoverUnlockButton.Name = "CoverUnlockButton"
    Me.CoverUnlockButton.Size = New System.Drawing.Size(89, 26)
    Me.CoverUnlockButton.TabIndex = 2
    Me.CoverUnlockButton.Text = "CoverUnlock"
    Me.CoverUnlockButton.UseVisualStyleBackColor = True
    '
    'Filter10Button
    '
    Me.Filter10Button.Location = New System.Drawing.Point(132, 12)
    Me.Filter10Button.Name = "Filter10Button"
    Me.Filter10Button.Size = New System.Drawing.Size(69, 23)
    Me.Filter10Button.TabIndex = 5
    Me.Filter10Button.Text = "Filtter1 0"
    Me.Filter10Button.UseVisualStyleBackColor = True
    '
    'LightONButton
    '
    Me.LightONButton.Location = New System.Drawing.Point(12, 70)
    Me.LightONButton.Name = "LightONButton"
    Me.LightONButton.Size = New System.Drawing.Size(89, 23)
    Me.LightONButton.TabIndex = 6
    Me.LightONButton.Text = "LightON"
    Me.LightONButton.UseVisualStyleBackColor = True
    '
    'LightOFFButton
    '
    Me.LightOFFButton.Location = New System.Drawing.Point(12, 99)
    Me.LightOFFButton.Name = "LightOFFButton"
    Me.LightOFFButton.Size = New System.Drawing.Size(89, 23)
    Me.LightOFFButton.TabIndex = 6
    Me.LightOFFButton.Text = "LightOFF"
    Me.LightOFFButton.UseVisualStyleBackColor = True
    '
    'Fitter21Button
    '
    Me.Fitter21Button.Location = New System.Drawing.Point(207, 41)
    Me.Fitter21Button.Name = "Fitter21Button"
    Me.Fitter21Button.Size = New System.Drawing.Size(69, 23)
    Me.Fitter21Button.TabIndex = 5
    Me.Fitter21Button.Text = "Filtter2 1"
    Me.Fitter21Button.UseVisualStyleBackColor = True
    '
    'Filter11Button
    '
    Me.Filter11Button.Location = New System.Drawing.Point(132, 41)
    Me.Filter11Button.Name = "Filter11Button"
    Me.Filter11Button.Size = New System.Drawing.Size(69, 23)
    Me.Filter11Button.TabIndex = 5
    Me.Filter11Button.Text = "Filtter1 1"
    Me.Filter11Button.UseVisualStyleBackColor = True
    '
    'Fitter22Button
    '
    Me.Fitter22Button.Location = New System.Drawing.Point(207, 70)
    Me.Fitter22Button.Name = "Fitter22Button"
    Me.Fitter22Button.Size = New System.Drawing.Size(69, 23)
    Me.Fitter22Button.TabIndex = 5
    Me.Fitter22Button.Text = "Filtter2 2"
    Me.Fitter22Button.UseVisualStyleBackColor = True
    '
    'Filtter12Button
    '
    Me.Filtter12Button.Location = New System.Drawing.Point(132, 70)
    Me.Filtter12Button.Name = "Filtter12Button"
    Me.Filtter12Button.Size = New System.Drawing.Size(69, 23)
    Me.Filtter12Button.TabIndex = 5
    Me.Filtter12Button.Text = "Filtter1 2"
    Me.Filtter12Button.UseVisualStyleBackColor = True
    '
    'Filtter23Button
    '
    Me.Filtter23Button.Location = New System.Drawing.Point(207, 99)
    Me.Filtter23Button.Name = "Filtter23Button"
    Me.Filtter23Button.Size = New System.Drawing.Size(69, 23)
    Me.Filtter23Button.TabIndex = 5
    Me.Filtter23Button.Text = "Filtter2 3"
    Me.Filtter23Button.UseVisualStyleBackColor = True
    '
    'Filter13Button
    '
    Me.Filter13Button.Location = New System.Drawing.Point(132, 99)
    Me.Filter13Button.Name = "Filter13Button"
    Me.Filter13Button.Size = New System.Drawing.Size(69, 23)
    Me.Filter13Button.TabIndex = 5
    Me.Filter13Button.Text = "Filtter1 3"
    Me.Filter13Button.UseVisualStyleBackColor = True
    '
    'Filtter24Button
    '
    Me.Filtter24Button.Location = New System.Drawing.Point(207, 128)
    Me.Filtter24Button.Name = "Filtter24Button"
    Me.Filtter24Button.Size = New System.Drawing.Size(69, 23)
    Me.Filtter24Button.TabIndex = 5
    Me.Filtter24Button.Text = "Filtter2 4"
    Me.Filtter24Button.UseVisualStyleBackColor = True
    '
    'VoltageValue
    '
    Me.VoltageValue.Location = New System.Drawing.Point(330, 351)
    Me.VoltageValue.Name = "VoltageValue"
    Me.VoltageValue.Size = New System.Drawing.Size(62, 19)
    Me.VoltageValue.TabIndex = 8
    Me.VoltageValue.Text = "10.5"
    '
    'CurrentValue
    '
    Me.CurrentValue.Location = New System.Drawing.Point(402, 351)
    Me.CurrentValue.Name = "CurrentValue"
    Me.CurrentValue.Size = New System.Drawing.Size(76, 19)
    Me.CurrentValue.TabIndex = 9
    Me.CurrentValue.Text = "0.01"
    '
    'XRayONButton
    '
    Me.XRayONButton.Enabled = False
    Me.XRayONButton.Location = New System.Drawing.Point(331, 320)
    Me.XRayONButton.Name = "XRayONButton"
    Me.XRayONButton.Size = New System.Drawing.Size(61, 27)
    Me.XRayONButton.TabIndex = 10
    Me.XRayONButton.Text = "XRayON"
    Me.XRayONButton.UseVisualStyleBackColor = True
    '
    'XRayOFFButton
    '
    Me.XRayOFFButton.Location = New System.Drawing.Point(402, 322)
    Me.XRayOFFButton.Name = "XRayOFFButton"
    Me.XRayOFFButton.Size = New System.Drawing.Size(76, 25)
    Me.XRayOFFButton.TabIndex = 11
    Me.XRayOFFButton.Text = "XRayOFF"
    Me.XRayOFFButton.UseVisualStyleBackColor = True
    '
    'MCAStartButton
    '
    Me.MCAStartButton.Location = New System.Drawing.Point(288, 2)
    Me.MCAStartButton.Name = "MCAStartButton"
    Me.MCAStartButton.Size = New System.Drawing.Size(47, 24)
    Me.MCAStartButton.TabIndex = 16
    Me.MCAStartButton.Text = "Start"
    Me.MCAStartButton.UseVisualStyleBackColor = True
    '
    'MCAStopButton
    '
    Me.MCAStopButton.Location = New System.Drawing.Point(341, 2)
    Me.MCAStopButton.Name = "MCAStopButton"
    Me.MCAStopButton.Size = New System.Drawing.Size(47, 24)
    Me.MCAStopButton.TabIndex = 16
    Me.MCAStopButton.Text = "Stop"
    Me.MCAStopButton.UseVisualStyleBackColor = True
    '
    'MeasureTime
    '
    Me.MeasureTime.Location = New System.Drawing.Point(503, 5)
    Me.MeasureTime.Name = "MeasureTime"
    Me.MeasureTime.Size = New System.Drawing.Size(56, 19)
    Me.MeasureTime.TabIndex = 17
    Me.MeasureTime.Text = "100"
    '
    'MCAPanel
    '
    Me.MCAPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.MCAPanel.BackColor = System.Drawing.Color.White
    Me.MCAPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.MCAPanel.Location = New System.Drawing.Point(288, 32)
    Me.MCAPanel.Name = "MCAPanel"
    Me.MCAPanel.Size = New System.Drawing.Size(383, 225)
    Me.MCAPanel.TabIndex = 18
    Me.MCAPanel.TabStop = False
    '
    'UpdateCheck
    '
    Me.UpdateCheck.AutoSize = True
    Me.UpdateCheck.Location = New System.Drawing.Point(418, 7)
    Me.UpdateCheck.Name = "UpdateCheck"
    Me.UpdateCheck.Size = New System.Drawing.Size(60, 16)
    Me.UpdateCheck.TabIndex = 19
    Me.UpdateCheck.Text = "Update"
    Me.UpdateCheck.UseVisualStyleBackColor = True
    '
    'InitFilter1Button
    '
    Me.InitFilter1Button.Location = New System.Drawing.Point(207, 227)
    Me.InitFilter1Button.Name = "InitFilter1Button"
    Me.InitFilter1Button.Size = New System.Drawing.Size(62, 19)
    Me.InitFilter1Button.TabIndex = 20
    Me.InitFilter1Button.Text = "InitFilter1"
    Me.InitFilter1Button.UseVisualStyleBackColor = True
    '
    'InitializeButton
    '
    Me.InitializeButton.Location = New System.Drawing.Point(291, 400)
    Me.InitializeButton.Name = "InitializeButton"
    Me.InitializeButton.Size = New System.Drawing.Size(62, 23)
    Me.InitializeButton.TabIndex = 20
    Me.InitializeButton.Text = "Initialize"
    Me.InitializeButton.UseVisualStyleBackColor = True
    '
    'MoveFilter1Button
    '
    Me.MoveFilter1Button.Location = New System.Drawing.Point(12, 227)
    Me.MoveFilter1Button.Name = "MoveFilter1Button"
    Me.MoveFilter1Button.Size = New System.Drawing.Size(89, 19)
    Me.MoveFilter1Button.TabIndex = 21
    Me.MoveFilter1Button.Text = "MoveFilter1"
    Me.MoveFilter1Button.UseVisualStyleBackColor = True
    '
    'Filter1Value
    '
    Me.Filter1Value.Location = New System.Drawing.Point(107, 227)
    Me.Filter1Value.Name = "Filter1Value"
    Me.Filter1Value.Size = New System.Drawing.Size(68, 19)
    Me.Filter1Value.TabIndex = 22
    Me.Filter1Value.Text = "0"
    Me.Filter1Value.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
    '
    'InitFilter2Button
    '
    Me.InitFilter2Button.Location = New System.Drawing.Point(207, 252)
    Me.InitFilter2Button.Name = "InitFilter2Button"
    Me.InitFilter2Button.Size = New System.Drawing.Size(62, 19)
    Me.InitFilter2Button.TabIndex = 20
    Me.InitFilter2Button.Text = "InitFilter2"
    Me.InitFilter2Button.UseVisualStyleBackColor = True
    '
    'MoveFilter2Button
    '
    Me.MoveFilter2Button.Location = New System.Drawing.Point(12, 252)
    Me.MoveFilter2Button.Name = "MoveFilter2Button"
    Me.MoveFilter2Button.Size = New System.Drawing.Size(89, 19)
    Me.MoveFilter2Button.TabIndex = 21
    Me.MoveFilter2Button.Text = "MoveFilter2"
    Me.MoveFilter2Button.UseVisualStyleBackColor = True
    '
    'Filter2Value
    '
    Me.Filter2Value.Location = New System.Drawing.Point(107, 252)
    Me.Filter2Value.Name = "Filter2Value"
    Me.Filter2Value.Size = New System.Drawing.Size(68, 19)
    Me.Filter2Value.TabIndex = 22
    Me.Filter2Value.Text = "0"
    Me.Filter2Value.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
    '
    'StatusCheck
    '
    Me.StatusCheck.AutoSize = True
    Me.StatusCheck.Location = New System.Drawing.Point(12, 415)
    Me.StatusCheck.Name = "StatusCheck"
    Me.StatusCheck.Size = New System.Drawing.Size(57, 16)
    Me.StatusCheck.TabIndex = 23
    Me.StatusCheck.Text = "Status"
    Me.StatusCheck.UseVisualStyleBackColor = True
    '
    'StatusLabel
    '
    Me.StatusLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.StatusLabel.Location = New System.Drawing.Point(75, 415)
    Me.StatusLabel.Name = "StatusLabel"
    Me.StatusLabel.Size = New System.Drawing.Size(119, 16)
    Me.StatusLabel.TabIndex = 24
    Me.StatusLabel.Text = "Status"
    '
    'LampONButton
    '
    Me.LampONButton.Location = New System.Drawing.Point(12, 128)
    Me.LampONButton.Name = "LampONButton"
    Me.LampONButton.Size = New System.Drawing.Size(89, 23)
    Me.LampONButton.TabIndex = 25
    Me.LampONButton.Text = "LampON"
    Me.LampONButton.UseVisualStyleBackColor = True
    '
    'LampOFFButton
    '
    Me.LampOFFButton.Location = New System.Drawing.Point(12, 156)
    Me.LampOFFButton.Name = "LampOFFButton"
    Me.LampOFFButton.Size = New System.Drawing.Size(89, 23)
    Me.LampOFFButton.TabIndex = 25
    Me.LampOFFButton.Text = "LampOFF"
    Me.LampOFFButton.UseVisualStyleBackColor = True
    '
    'Filter14Button
    '
    Me.Filter14Button.Location = New System.Drawing.Point(132, 128)
    Me.Filter14Button.Name = "Filter14Button"
    Me.Filter14Button.Size = New System.Drawing.Size(69, 23)
    Me.Filter14Button.TabIndex = 5
    Me.Filter14Button.Text = "Filtter1 4"
    Me.Filter14Button.UseVisualStyleBackColor = True
    '
    'FilterPanel
    '
    Me.FilterPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.FilterPanel.Controls.Add(Me.RandomButton)
    Me.FilterPanel.Controls.Add(Me.FilterStartButton)
    Me.FilterPanel.Controls.Add(Me.Filter22Value)
    Me.FilterPanel.Controls.Add(Me.Filter21Value)
    Me.FilterPanel.Controls.Add(Me.Filter2Check)
    Me.FilterPanel.Controls.Add(Me.RepeatValue)
    Me.FilterPanel.Controls.Add(Me.Filter12Value)
    Me.FilterPanel.Controls.Add(Me.Filter11Value)
    Me.FilterPanel.Controls.Add(Me.Filter1Check)
    Me.FilterPanel.Location = New System.Drawing.Point(12, 287)
    Me.FilterPanel.Name = "FilterPanel"
    Me.FilterPanel.Size = New System.Drawing.Size(257, 97)
    Me.FilterPanel.TabIndex = 28
    '
    'RandomButton
    '
    Me.RandomButton.Location = New System.Drawing.Point(9, 68)
    Me.RandomButton.Name = "RandomButton"
    Me.RandomButton.Size = New System.Drawing.Size(55, 22)
    Me.RandomButton.TabIndex = 6
    Me.RandomButton.Text = "Random"
    Me.RandomButton.UseVisualStyleBackColor = True
    '
    'FilterStartButton
    '
    Me.FilterStartButton.Location = New System.Drawing.Point(191, 68)
    Me.FilterStartButton.Name = "FilterStartButton"
    Me.FilterStartButton.Size = New System.Drawing.Size(60, 22)
    Me.FilterStartButton.TabIndex = 5
    Me.FilterStartButton.Text = "Start"
    Me.FilterStartButton.UseVisualStyleBackColor = True
    '
    'Filter22Value
    '
    Me.Filter22Value.Location = New System.Drawing.Point(159, 37)
    Me.Filter22Value.Name = "Filter22Value"
    Me.Filter22Value.Size = New System.Drawing.Size(83, 19)
    Me.Filter22Value.TabIndex = 3
    Me.Filter22Value.Text = "100"
    Me.Filter22Value.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
    '
    'Filter21Value
    '
    Me.Filter21Value.Location = New System.Drawing.Point(70, 37)
    Me.Filter21Value.Name = "Filter21Value"
    Me.Filter21Value.Size = New System.Drawing.Size(83, 19)
    Me.Filter21Value.TabIndex = 4
    Me.Filter21Value.Text = "0"
    Me.Filter21Value.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
    '
    'Filter2Check
    '
    Me.Filter2Check.AutoSize = True
    Me.Filter2Check.Location = New System.Drawing.Point(7, 37)
    Me.Filter2Check.Name = "Filter2Check"
    Me.Filter2Check.Size = New System.Drawing.Size(57, 16)
    Me.Filter2Check.TabIndex = 2
    Me.Filter2Check.Text = "Filter2"
    Me.Filter2Check.UseVisualStyleBackColor = True
    '
    'RepeatValue
    '
    Me.RepeatValue.AcceptsReturn = True
    Me.RepeatValue.Location = New System.Drawing.Point(111, 71)
    Me.RepeatValue.Name = "RepeatValue"
    Me.RepeatValue.Size = New System.Drawing.Size(74, 19)
    Me.RepeatValue.TabIndex = 1
    Me.RepeatValue.Text = "100"
    Me.RepeatValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
    '
    'Filter12Value
    '
    Me.Filter12Value.Location = New System.Drawing.Point(159, 12)
    Me.Filter12Value.Name = "Filter12Value"
    Me.Filter12Value.Size = New System.Drawing.Size(83, 19)
    Me.Filter12Value.TabIndex = 1
    Me.Filter12Value.Text = "100"
    Me.Filter12Value.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
    '
    'Filter11Value
    '
    Me.Filter11Value.Location = New System.Drawing.Point(70, 12)
    Me.Filter11Value.Name = "Filter11Value"
    Me.Filter11Value.Size = New System.Drawing.Size(83, 19)
    Me.Filter11Value.TabIndex = 1
    Me.Filter11Value.Text = "0"
    Me.Filter11Value.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
    '
    'Filter1Check
    '
    Me.Filter1Check.AutoSize = True
    Me.Filter1Check.Location = New System.Drawing.Point(7, 12)
    Me.Filter1Check.Name = "Filter1Check"
    Me.Filter1Check.Size = New System.Drawing.Size(57, 16)
    Me.Filter1Check.TabIndex = 0
    Me.Filter1Check.Text = "Filter1"
    Me.Filter1Check.UseVisualStyleBackColor = True
    '
    'XGCheck
    '
    Me.XGCheck.AutoSize = True
    Me.XGCheck.Location = New System.Drawing.Point(330, 298)
    Me.XGCheck.Name = "XGCheck"
    Me.XGCheck.Size = New System.Drawing.Size(39, 16)
    Me.XGCheck.TabIndex = 29
    Me.XGCheck.Text = "XG"
    Me.XGCheck.UseVisualStyleBackColor = True
    '
    'CameraPanel
    '
    Me.CameraPanel.Location = New System.Drawing.Point(510, 277)
    Me.CameraPanel.Name = "CameraPanel"
    Me.CameraPanel.Size = New System.Drawing.Size(161, 161)
    Me.CameraPanel.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
    Me.CameraPanel.TabIndex = 30
    Me.CameraPanel.TabStop = False
    '
    'ProgramStopButton
    '
    Me.ProgramStopButton.Location = New System.Drawing.Point(585, 5)
    Me.ProgramStopButton.Name = "ProgramStopButton"
    Me.ProgramStopButton.Size = New System.Drawing.Size(86, 21)
    Me.ProgramStopButton.TabIndex = 31
    Me.ProgramStopButton.Text = "ProgramStop" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
    Me.ProgramStopButton.UseVisualStyleBackColor = True
    '
    'EXMMachine
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(675, 469)
    Me.Controls.Add(Me.ProgramStopButton)
    Me.Controls.Add(Me.CameraPanel)
    Me.Controls.Add(Me.XGCheck)
    Me.Controls.Add(Me.FilterPanel)
    Me.Controls.Add(Me.LampOFFButton)
    Me.Controls.Add(Me.LampONButton)
    Me.Controls.Add(Me.StatusLabel)
    Me.Controls.Add(Me.StatusCheck)
    Me.Controls.Add(Me.Filter2Value)
    Me.Controls.Add(Me.Filter1Value)
    Me.Controls.Add(Me.MoveFilter2Button)
    Me.Controls.Add(Me.MoveFilter1Button)
    Me.Controls.Add(Me.InitializeButton)
    Me.Controls.Add(Me.InitFilter2Button)
    Me.Controls.Add(Me.InitFilter1Button)
    Me.Controls.Add(Me.UpdateCheck)
    Me.Controls.Add(Me.MCAPanel)
    Me.Controls.Add(Me.MeasureTime)
    Me.Controls.Add(Me.MCAStopButton)
    Me.Controls.Add(Me.MCAStartButton)
    Me.Controls.Add(Me.XRayOFFButton)
    Me.Controls.Add(Me.XRayONButton)
    Me.Controls.Add(Me.CurrentValue)
    Me.Controls.Add(Me.VoltageValue)
    Me.Controls.Add(Me.LightOFFButton)
    Me.Controls.Add(Me.LightONButton)
    Me.Controls.Add(Me.Filtter24Button)
    Me.Controls.Add(Me.Filtter23Button)
    Me.Controls.Add(Me.Fitter22Button)
    Me.Controls.Add(Me.Fitter21Button)
    Me.Controls.Add(Me.Filter14Button)
    Me.Controls.Add(Me.Filter13Button)
    Me.Controls.Add(Me.Filtter12Button)
    Me.Controls.Add(Me.Filter11Button)
    Me.Controls.Add(Me.Filter10Button)
    Me.Controls.Add(Me.BuzzerButton)
    Me.Controls.Add(Me.CoverUnlockButton)
    Me.Controls.Add(Me.CoverLockButton)
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.KeyPreview = True
    Me.Name = "EXMMachine"
    Me.Text = "Maintenance"
    DirectCast(Me.MCAPanel, System.ComponentModel.ISupportInitialize).EndInit()
    Me.FilterPanel.ResumeLayout(False)
    Me.FilterPanel.PerformLayout()
    DirectCast(Me.CameraPanel, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents BuzzerButton As System.Windows.Forms.Button
  Friend WithEvents CoverLockButton As System.Windows.Forms.Button
  Friend WithEvents CoverUnlockButton As System.Windows.Forms.Button
  Friend WithEvents Filter10Button As System.Windows.Forms.Button
  Friend WithEvents LightONButton As System.Windows.Forms.Button
  Friend WithEvents LightOFFButton As System.Windows.Forms.Button
  Friend WithEvents Fitter21Button As System.Windows.Forms.Button
  Friend WithEvents Filter11Button As System.Windows.Forms.Button
  Friend WithEvents Fitter22Button As System.Windows.Forms.Button
  Friend WithEvents Filtter12Button As System.Windows.Forms.Button
  Friend WithEvents Filtter23Button As System.Windows.Forms.Button
  Friend WithEvents Filter13Button As System.Windows.Forms.Button
  Friend WithEvents Filtter24Button As System.Windows.Forms.Button
  Friend WithEvents VoltageValue As System.Windows.Forms.TextBox
  Friend WithEvents CurrentValue As System.Windows.Forms.TextBox
  Friend WithEvents XRayONButton As System.Windows.Forms.Button
  Friend WithEvents XRayOFFButton As System.Windows.Forms.Button
  Friend WithEvents MCAStartButton As System.Windows.Forms.Button
  Friend WithEvents MCAStopButton As System.Windows.Forms.Button
  Friend WithEvents MeasureTime As System.Windows.Forms.TextBox
  Friend WithEvents MCAPanel As System.Windows.Forms.PictureBox
  Friend WithEvents UpdateCheck As System.Windows.Forms.CheckBox
  Friend WithEvents InitFilter1Button As System.Windows.Forms.Button
  Friend WithEvents InitializeButton As System.Windows.Forms.Button
  Friend WithEvents MoveFilter1Button As System.Windows.Forms.Button
  Friend WithEvents Filter1Value As System.Windows.Forms.TextBox
  Friend WithEvents InitFilter2Button As System.Windows.Forms.Button
  Friend WithEvents MoveFilter2Button As System.Windows.Forms.Button
  Friend WithEvents Filter2Value As System.Windows.Forms.TextBox
  Friend WithEvents StatusCheck As System.Windows.Forms.CheckBox
  Friend WithEvents StatusLabel As System.Windows.Forms.Label
  Friend WithEvents LampONButton As System.Windows.Forms.Button
  Friend WithEvents LampOFFButton As System.Windows.Forms.Button
  Friend WithEvents Filter14Button As System.Windows.Forms.Button
  Friend WithEvents FilterPanel As System.Windows.Forms.Panel
  Friend WithEvents Filter12Value As System.Windows.Forms.TextBox
  Friend WithEvents Filter11Value As System.Windows.Forms.TextBox
  Friend WithEvents Filter1Check As System.Windows.Forms.CheckBox
  Friend WithEvents FilterStartButton As System.Windows.Forms.Button
  Friend WithEvents Filter22Value As System.Windows.Forms.TextBox
  Friend WithEvents Filter21Value As System.Windows.Forms.TextBox
  Friend WithEvents Filter2Check As System.Windows.Forms.CheckBox
  Friend WithEvents RepeatValue As System.Windows.Forms.TextBox
  Friend WithEvents XGCheck As System.Windows.Forms.CheckBox
  Friend WithEvents CameraPanel As System.Windows.Forms.PictureBox
  Friend WithEvents RandomButton As System.Windows.Forms.Button
  Friend WithEvents ProgramStopButton As System.Windows.Forms.Button

End Class
