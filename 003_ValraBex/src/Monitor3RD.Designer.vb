<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Monitor3RD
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

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.XRayGroup = New System.Windows.Forms.GroupBox()
        Me.XRayPanel = New System.Windows.Forms.Panel()
        Me.MachineStatus = New System.Windows.Forms.Label()
        Me.StatusStrip = New System.Windows.Forms.StatusStrip()
        Me.GonioGroup = New System.Windows.Forms.GroupBox()
        Me.GonioPanel = New System.Windows.Forms.Panel()
        Me.PoleGroup = New System.Windows.Forms.GroupBox()
        Me.PolePanel = New System.Windows.Forms.Panel()
        Me.InitializeButton = New System.Windows.Forms.Button()
        Me.InterlockGroup = New System.Windows.Forms.GroupBox()
        Me.SampleLock = New System.Windows.Forms.RadioButton()
        Me.EMButton = New System.Windows.Forms.RadioButton()
        Me.Door4 = New System.Windows.Forms.RadioButton()
        Me.XGError = New System.Windows.Forms.RadioButton()
        Me.WaterFlow = New System.Windows.Forms.RadioButton()
        Me.WaterTemp = New System.Windows.Forms.RadioButton()
        Me.Door2 = New System.Windows.Forms.RadioButton()
        Me.Door1 = New System.Windows.Forms.RadioButton()
        Me.Door3 = New System.Windows.Forms.RadioButton()
        Me.XRayGroup.SuspendLayout()
        Me.GonioGroup.SuspendLayout()
        Me.PoleGroup.SuspendLayout()
        Me.InterlockGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'XRayGroup
        '
        Me.XRayGroup.Controls.Add(Me.XRayPanel)
        Me.XRayGroup.Location = New System.Drawing.Point(12, 96)
        Me.XRayGroup.Name = "XRayGroup"
        Me.XRayGroup.Size = New System.Drawing.Size(180, 124)
        Me.XRayGroup.TabIndex = 8
        Me.XRayGroup.TabStop = False
        Me.XRayGroup.Text = "X線"
        '
        'XRayPanel
        '
        Me.XRayPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XRayPanel.Location = New System.Drawing.Point(6, 20)
        Me.XRayPanel.Name = "XRayPanel"
        Me.XRayPanel.Size = New System.Drawing.Size(168, 94)
        Me.XRayPanel.TabIndex = 9
        '
        'MachineStatus
        '
        Me.MachineStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MachineStatus.BackColor = System.Drawing.SystemColors.Control
        Me.MachineStatus.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.MachineStatus.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.MachineStatus.ForeColor = System.Drawing.Color.Red
        Me.MachineStatus.Location = New System.Drawing.Point(12, 9)
        Me.MachineStatus.Name = "MachineStatus"
        Me.MachineStatus.Size = New System.Drawing.Size(481, 30)
        Me.MachineStatus.TabIndex = 9
        Me.MachineStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'StatusStrip
        '
        Me.StatusStrip.Location = New System.Drawing.Point(0, 229)
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.Size = New System.Drawing.Size(608, 22)
        Me.StatusStrip.TabIndex = 11
        Me.StatusStrip.Text = "StatusStrip1"
        '
        'GonioGroup
        '
        Me.GonioGroup.Controls.Add(Me.GonioPanel)
        Me.GonioGroup.Location = New System.Drawing.Point(209, 96)
        Me.GonioGroup.Name = "GonioGroup"
        Me.GonioGroup.Size = New System.Drawing.Size(184, 124)
        Me.GonioGroup.TabIndex = 3
        Me.GonioGroup.TabStop = False
        Me.GonioGroup.Text = "ゴニオ"
        '
        'GonioPanel
        '
        Me.GonioPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GonioPanel.Location = New System.Drawing.Point(12, 18)
        Me.GonioPanel.Name = "GonioPanel"
        Me.GonioPanel.Size = New System.Drawing.Size(165, 96)
        Me.GonioPanel.TabIndex = 15
        '
        'PoleGroup
        '
        Me.PoleGroup.Controls.Add(Me.PolePanel)
        Me.PoleGroup.Location = New System.Drawing.Point(409, 96)
        Me.PoleGroup.Name = "PoleGroup"
        Me.PoleGroup.Size = New System.Drawing.Size(184, 124)
        Me.PoleGroup.TabIndex = 3
        Me.PoleGroup.TabStop = False
        Me.PoleGroup.Text = "ポールフィギュア"
        '
        'PolePanel
        '
        Me.PolePanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PolePanel.Location = New System.Drawing.Point(12, 18)
        Me.PolePanel.Name = "PolePanel"
        Me.PolePanel.Size = New System.Drawing.Size(165, 96)
        Me.PolePanel.TabIndex = 15
        '
        'InitializeButton
        '
        Me.InitializeButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.InitializeButton.Location = New System.Drawing.Point(499, 9)
        Me.InitializeButton.Name = "InitializeButton"
        Me.InitializeButton.Size = New System.Drawing.Size(97, 30)
        Me.InitializeButton.TabIndex = 10
        Me.InitializeButton.Text = "装置初期化"
        Me.InitializeButton.UseVisualStyleBackColor = True
        '
        'InterlockGroup
        '
        Me.InterlockGroup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.InterlockGroup.Controls.Add(Me.SampleLock)
        Me.InterlockGroup.Controls.Add(Me.EMButton)
        Me.InterlockGroup.Controls.Add(Me.Door4)
        Me.InterlockGroup.Controls.Add(Me.XGError)
        Me.InterlockGroup.Controls.Add(Me.WaterFlow)
        Me.InterlockGroup.Controls.Add(Me.WaterTemp)
        Me.InterlockGroup.Controls.Add(Me.Door2)
        Me.InterlockGroup.Controls.Add(Me.Door1)
        Me.InterlockGroup.Controls.Add(Me.Door3)
        Me.InterlockGroup.Location = New System.Drawing.Point(12, 45)
        Me.InterlockGroup.Name = "InterlockGroup"
        Me.InterlockGroup.Size = New System.Drawing.Size(584, 45)
        Me.InterlockGroup.TabIndex = 23
        Me.InterlockGroup.TabStop = False
        '
        'SampleLock
        '
        Me.SampleLock.AutoCheck = False
        Me.SampleLock.AutoSize = True
        Me.SampleLock.Location = New System.Drawing.Point(431, 17)
        Me.SampleLock.Name = "SampleLock"
        Me.SampleLock.Size = New System.Drawing.Size(59, 16)
        Me.SampleLock.TabIndex = 31
        Me.SampleLock.TabStop = True
        Me.SampleLock.Text = "試料台"
        Me.SampleLock.UseVisualStyleBackColor = True
        '
        'EMButton
        '
        Me.EMButton.AutoCheck = False
        Me.EMButton.AutoSize = True
        Me.EMButton.Location = New System.Drawing.Point(340, 17)
        Me.EMButton.Name = "EMButton"
        Me.EMButton.Size = New System.Drawing.Size(71, 16)
        Me.EMButton.TabIndex = 28
        Me.EMButton.TabStop = True
        Me.EMButton.Text = "非常停止"
        Me.EMButton.UseVisualStyleBackColor = True
        '
        'Door4
        '
        Me.Door4.AutoCheck = False
        Me.Door4.AutoSize = True
        Me.Door4.Checked = True
        Me.Door4.Location = New System.Drawing.Point(597, 17)
        Me.Door4.Name = "Door4"
        Me.Door4.Size = New System.Drawing.Size(43, 16)
        Me.Door4.TabIndex = 30
        Me.Door4.TabStop = True
        Me.Door4.Text = "扉４"
        Me.Door4.UseVisualStyleBackColor = True
        Me.Door4.Visible = False
        '
        'XGError
        '
        Me.XGError.AutoCheck = False
        Me.XGError.AutoSize = True
        Me.XGError.Location = New System.Drawing.Point(269, 17)
        Me.XGError.Name = "XGError"
        Me.XGError.Size = New System.Drawing.Size(38, 16)
        Me.XGError.TabIndex = 27
        Me.XGError.TabStop = True
        Me.XGError.Text = "XG"
        Me.XGError.UseVisualStyleBackColor = True
        '
        'WaterFlow
        '
        Me.WaterFlow.AutoCheck = False
        Me.WaterFlow.AutoSize = True
        Me.WaterFlow.Location = New System.Drawing.Point(206, 17)
        Me.WaterFlow.Name = "WaterFlow"
        Me.WaterFlow.Size = New System.Drawing.Size(47, 16)
        Me.WaterFlow.TabIndex = 29
        Me.WaterFlow.TabStop = True
        Me.WaterFlow.Text = "流量"
        Me.WaterFlow.UseVisualStyleBackColor = True
        '
        'WaterTemp
        '
        Me.WaterTemp.AutoCheck = False
        Me.WaterTemp.AutoSize = True
        Me.WaterTemp.Location = New System.Drawing.Point(143, 17)
        Me.WaterTemp.Name = "WaterTemp"
        Me.WaterTemp.Size = New System.Drawing.Size(47, 16)
        Me.WaterTemp.TabIndex = 24
        Me.WaterTemp.TabStop = True
        Me.WaterTemp.Text = "水温"
        Me.WaterTemp.UseVisualStyleBackColor = True
        '
        'Door2
        '
        Me.Door2.AutoCheck = False
        Me.Door2.AutoSize = True
        Me.Door2.Location = New System.Drawing.Point(75, 17)
        Me.Door2.Name = "Door2"
        Me.Door2.Size = New System.Drawing.Size(47, 16)
        Me.Door2.TabIndex = 26
        Me.Door2.TabStop = True
        Me.Door2.Text = "右扉"
        Me.Door2.UseVisualStyleBackColor = True
        '
        'Door1
        '
        Me.Door1.AutoCheck = False
        Me.Door1.AutoSize = True
        Me.Door1.Location = New System.Drawing.Point(548, 17)
        Me.Door1.Name = "Door1"
        Me.Door1.Size = New System.Drawing.Size(43, 16)
        Me.Door1.TabIndex = 23
        Me.Door1.TabStop = True
        Me.Door1.Text = "扉１"
        Me.Door1.UseVisualStyleBackColor = True
        Me.Door1.Visible = False
        '
        'Door3
        '
        Me.Door3.AutoCheck = False
        Me.Door3.AutoSize = True
        Me.Door3.Location = New System.Drawing.Point(6, 17)
        Me.Door3.Name = "Door3"
        Me.Door3.Size = New System.Drawing.Size(47, 16)
        Me.Door3.TabIndex = 25
        Me.Door3.TabStop = True
        Me.Door3.Text = "左扉"
        Me.Door3.UseVisualStyleBackColor = True
        '
        'Monitor3RD
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(608, 251)
        Me.Controls.Add(Me.InterlockGroup)
        Me.Controls.Add(Me.StatusStrip)
        Me.Controls.Add(Me.InitializeButton)
        Me.Controls.Add(Me.MachineStatus)
        Me.Controls.Add(Me.XRayGroup)
        Me.Controls.Add(Me.PoleGroup)
        Me.Controls.Add(Me.GonioGroup)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Name = "Monitor3RD"
        Me.Text = "装置モニター"
        Me.XRayGroup.ResumeLayout(False)
        Me.GonioGroup.ResumeLayout(False)
        Me.PoleGroup.ResumeLayout(False)
        Me.InterlockGroup.ResumeLayout(False)
        Me.InterlockGroup.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents XRayGroup As System.Windows.Forms.GroupBox
    Friend WithEvents MachineStatus As System.Windows.Forms.Label
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents GonioGroup As System.Windows.Forms.GroupBox
    Friend WithEvents GonioPanel As System.Windows.Forms.Panel
    Friend WithEvents PoleGroup As System.Windows.Forms.GroupBox
    Friend WithEvents PolePanel As System.Windows.Forms.Panel
    Friend WithEvents InitializeButton As System.Windows.Forms.Button
    Friend WithEvents XRayPanel As System.Windows.Forms.Panel
    Friend WithEvents InterlockGroup As System.Windows.Forms.GroupBox
    Friend WithEvents SampleLock As System.Windows.Forms.RadioButton
    Friend WithEvents EMButton As System.Windows.Forms.RadioButton
    Friend WithEvents Door4 As System.Windows.Forms.RadioButton
    Friend WithEvents XGError As System.Windows.Forms.RadioButton
    Friend WithEvents WaterFlow As System.Windows.Forms.RadioButton
    Friend WithEvents WaterTemp As System.Windows.Forms.RadioButton
    Friend WithEvents Door2 As System.Windows.Forms.RadioButton
    Friend WithEvents Door1 As System.Windows.Forms.RadioButton
    Friend WithEvents Door3 As System.Windows.Forms.RadioButton

End Class
