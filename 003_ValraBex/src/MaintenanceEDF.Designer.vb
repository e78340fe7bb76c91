<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MaintenanceEDF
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MaintenanceEDF))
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
        Me.StatusStrip = New System.Windows.Forms.StatusStrip
        CType(Me.MCAPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BuzzerButton
        '
        Me.BuzzerButton.Location = New System.Drawing.Point(12, 185)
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
        Me.CoverLockButton.Size = New System.Drawing.Size(89, 28)
        Me.CoverLockButton.TabIndex = 2
        Me.CoverLockButton.Text = "CoverLock"
        Me.CoverLockButton.UseVisualStyleBackColor = True
        '
        'CoverUnlockButton
        '
        Me.CoverUnlockButton.Location = New System.Drawing.Point(12, 46)
        Me.CoverUnlockButton.Name = "CoverUnlockButton"
        Me.CoverUnlockButton.Size = New System.Drawing.Size(89, 28)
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
        Me.LightONButton.Location = New System.Drawing.Point(12, 101)
        Me.LightONButton.Name = "LightONButton"
        Me.LightONButton.Size = New System.Drawing.Size(89, 26)
        Me.LightONButton.TabIndex = 6
        Me.LightONButton.Text = "LightON"
        Me.LightONButton.UseVisualStyleBackColor = True
        '
        'LightOFFButton
        '
        Me.LightOFFButton.Location = New System.Drawing.Point(12, 135)
        Me.LightOFFButton.Name = "LightOFFButton"
        Me.LightOFFButton.Size = New System.Drawing.Size(89, 26)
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
        Me.VoltageValue.Location = New System.Drawing.Point(131, 212)
        Me.VoltageValue.Name = "VoltageValue"
        Me.VoltageValue.Size = New System.Drawing.Size(62, 19)
        Me.VoltageValue.TabIndex = 8
        Me.VoltageValue.Text = "35"
        '
        'CurrentValue
        '
        Me.CurrentValue.Location = New System.Drawing.Point(203, 212)
        Me.CurrentValue.Name = "CurrentValue"
        Me.CurrentValue.Size = New System.Drawing.Size(76, 19)
        Me.CurrentValue.TabIndex = 9
        Me.CurrentValue.Text = "0.05"
        '
        'XRayONButton
        '
        Me.XRayONButton.Location = New System.Drawing.Point(132, 181)
        Me.XRayONButton.Name = "XRayONButton"
        Me.XRayONButton.Size = New System.Drawing.Size(61, 27)
        Me.XRayONButton.TabIndex = 10
        Me.XRayONButton.Text = "XRayON"
        Me.XRayONButton.UseVisualStyleBackColor = True
        '
        'XRayOFFButton
        '
        Me.XRayOFFButton.Location = New System.Drawing.Point(203, 183)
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
        Me.MeasureTime.Location = New System.Drawing.Point(539, 6)
        Me.MeasureTime.Name = "MeasureTime"
        Me.MeasureTime.Size = New System.Drawing.Size(56, 19)
        Me.MeasureTime.TabIndex = 17
        Me.MeasureTime.Text = "100"
        '
        'MCAPanel
        '
        Me.MCAPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
        Me.MCAPanel.BackColor = System.Drawing.Color.White
        Me.MCAPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MCAPanel.Location = New System.Drawing.Point(288, 32)
        Me.MCAPanel.Name = "MCAPanel"
        Me.MCAPanel.Size = New System.Drawing.Size(316, 204)
        Me.MCAPanel.TabIndex = 18
        Me.MCAPanel.TabStop = False
        '
        'UpdateCheck
        '
        Me.UpdateCheck.AutoSize = True
        Me.UpdateCheck.Location = New System.Drawing.Point(454, 8)
        Me.UpdateCheck.Name = "UpdateCheck"
        Me.UpdateCheck.Size = New System.Drawing.Size(60, 16)
        Me.UpdateCheck.TabIndex = 19
        Me.UpdateCheck.Text = "Update"
        Me.UpdateCheck.UseVisualStyleBackColor = True
        '
        'StatusStrip
        '
        Me.StatusStrip.Location = New System.Drawing.Point(0, 252)
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.Size = New System.Drawing.Size(618, 22)
        Me.StatusStrip.TabIndex = 20
        Me.StatusStrip.Text = "StatusStrip1"
        '
        'EDFMachine
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(618, 274)
        Me.Controls.Add(Me.StatusStrip)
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
        Me.Controls.Add(Me.Filter13Button)
        Me.Controls.Add(Me.Filtter12Button)
        Me.Controls.Add(Me.Filter11Button)
        Me.Controls.Add(Me.Filter10Button)
        Me.Controls.Add(Me.BuzzerButton)
        Me.Controls.Add(Me.CoverUnlockButton)
        Me.Controls.Add(Me.CoverLockButton)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "EDFMachine"
        Me.Text = "Maintenance"
        CType(Me.MCAPanel, System.ComponentModel.ISupportInitialize).EndInit()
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
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
End Class
