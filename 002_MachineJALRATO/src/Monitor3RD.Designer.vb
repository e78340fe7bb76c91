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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Monitor3RD))
        Me.InterlockGroup = New System.Windows.Forms.GroupBox
        Me.Interlock12 = New System.Windows.Forms.RadioButton
        Me.Interlock11 = New System.Windows.Forms.RadioButton
        Me.Interlock10 = New System.Windows.Forms.RadioButton
        Me.Interlock09 = New System.Windows.Forms.RadioButton
        Me.Interlock08 = New System.Windows.Forms.RadioButton
        Me.Interlock07 = New System.Windows.Forms.RadioButton
        Me.Interlock06 = New System.Windows.Forms.RadioButton
        Me.Interlock05 = New System.Windows.Forms.RadioButton
        Me.Interlock04 = New System.Windows.Forms.RadioButton
        Me.Interlock03 = New System.Windows.Forms.RadioButton
        Me.Interlock02 = New System.Windows.Forms.RadioButton
        Me.RadioButton2 = New System.Windows.Forms.RadioButton
        Me.Interlock01 = New System.Windows.Forms.RadioButton
        Me.InitializeButton = New System.Windows.Forms.Button
        Me.MachineStatus = New System.Windows.Forms.Label
        Me.XRayGroup = New System.Windows.Forms.GroupBox
        Me.XRayPanel = New System.Windows.Forms.PictureBox
        Me.GonioGroup = New System.Windows.Forms.GroupBox
        Me.GonioPanel = New System.Windows.Forms.PictureBox
        Me.GonioPicture = New System.Windows.Forms.PictureBox
        Me.InterlockGroup.SuspendLayout()
        Me.XRayGroup.SuspendLayout()
        CType(Me.XRayPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GonioGroup.SuspendLayout()
        CType(Me.GonioPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GonioPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'InterlockGroup
        '
        Me.InterlockGroup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.InterlockGroup.Controls.Add(Me.Interlock12)
        Me.InterlockGroup.Controls.Add(Me.Interlock11)
        Me.InterlockGroup.Controls.Add(Me.Interlock10)
        Me.InterlockGroup.Controls.Add(Me.Interlock09)
        Me.InterlockGroup.Controls.Add(Me.Interlock08)
        Me.InterlockGroup.Controls.Add(Me.Interlock07)
        Me.InterlockGroup.Controls.Add(Me.Interlock06)
        Me.InterlockGroup.Controls.Add(Me.Interlock05)
        Me.InterlockGroup.Controls.Add(Me.Interlock04)
        Me.InterlockGroup.Controls.Add(Me.Interlock03)
        Me.InterlockGroup.Controls.Add(Me.Interlock02)
        Me.InterlockGroup.Controls.Add(Me.RadioButton2)
        Me.InterlockGroup.Controls.Add(Me.Interlock01)
        Me.InterlockGroup.Location = New System.Drawing.Point(12, 40)
        Me.InterlockGroup.Name = "InterlockGroup"
        Me.InterlockGroup.Size = New System.Drawing.Size(478, 65)
        Me.InterlockGroup.TabIndex = 30
        Me.InterlockGroup.TabStop = False
        '
        'Interlock12
        '
        Me.Interlock12.AutoCheck = False
        Me.Interlock12.AutoSize = True
        Me.Interlock12.Location = New System.Drawing.Point(396, 40)
        Me.Interlock12.Name = "Interlock12"
        Me.Interlock12.Size = New System.Drawing.Size(72, 16)
        Me.Interlock12.TabIndex = 44
        Me.Interlock12.TabStop = True
        Me.Interlock12.Text = "XXXXXXX"
        Me.Interlock12.UseVisualStyleBackColor = True
        '
        'Interlock11
        '
        Me.Interlock11.AutoCheck = False
        Me.Interlock11.AutoSize = True
        Me.Interlock11.Location = New System.Drawing.Point(318, 40)
        Me.Interlock11.Name = "Interlock11"
        Me.Interlock11.Size = New System.Drawing.Size(72, 16)
        Me.Interlock11.TabIndex = 43
        Me.Interlock11.TabStop = True
        Me.Interlock11.Text = "XXXXXXX"
        Me.Interlock11.UseVisualStyleBackColor = True
        '
        'Interlock10
        '
        Me.Interlock10.AutoCheck = False
        Me.Interlock10.AutoSize = True
        Me.Interlock10.Location = New System.Drawing.Point(240, 40)
        Me.Interlock10.Name = "Interlock10"
        Me.Interlock10.Size = New System.Drawing.Size(72, 16)
        Me.Interlock10.TabIndex = 42
        Me.Interlock10.TabStop = True
        Me.Interlock10.Text = "XXXXXXX"
        Me.Interlock10.UseVisualStyleBackColor = True
        '
        'Interlock09
        '
        Me.Interlock09.AutoCheck = False
        Me.Interlock09.AutoSize = True
        Me.Interlock09.Location = New System.Drawing.Point(162, 40)
        Me.Interlock09.Name = "Interlock09"
        Me.Interlock09.Size = New System.Drawing.Size(72, 16)
        Me.Interlock09.TabIndex = 41
        Me.Interlock09.TabStop = True
        Me.Interlock09.Text = "XXXXXXX"
        Me.Interlock09.UseVisualStyleBackColor = True
        '
        'Interlock08
        '
        Me.Interlock08.AutoCheck = False
        Me.Interlock08.AutoSize = True
        Me.Interlock08.Location = New System.Drawing.Point(84, 40)
        Me.Interlock08.Name = "Interlock08"
        Me.Interlock08.Size = New System.Drawing.Size(72, 16)
        Me.Interlock08.TabIndex = 40
        Me.Interlock08.TabStop = True
        Me.Interlock08.Text = "XXXXXXX"
        Me.Interlock08.UseVisualStyleBackColor = True
        '
        'Interlock07
        '
        Me.Interlock07.AutoCheck = False
        Me.Interlock07.AutoSize = True
        Me.Interlock07.Location = New System.Drawing.Point(6, 39)
        Me.Interlock07.Name = "Interlock07"
        Me.Interlock07.Size = New System.Drawing.Size(72, 16)
        Me.Interlock07.TabIndex = 39
        Me.Interlock07.TabStop = True
        Me.Interlock07.Text = "XXXXXXX"
        Me.Interlock07.UseVisualStyleBackColor = True
        '
        'Interlock06
        '
        Me.Interlock06.AutoCheck = False
        Me.Interlock06.AutoSize = True
        Me.Interlock06.Location = New System.Drawing.Point(396, 18)
        Me.Interlock06.Name = "Interlock06"
        Me.Interlock06.Size = New System.Drawing.Size(72, 16)
        Me.Interlock06.TabIndex = 38
        Me.Interlock06.TabStop = True
        Me.Interlock06.Text = "XXXXXXX"
        Me.Interlock06.UseVisualStyleBackColor = True
        '
        'Interlock05
        '
        Me.Interlock05.AutoCheck = False
        Me.Interlock05.AutoSize = True
        Me.Interlock05.Location = New System.Drawing.Point(318, 18)
        Me.Interlock05.Name = "Interlock05"
        Me.Interlock05.Size = New System.Drawing.Size(72, 16)
        Me.Interlock05.TabIndex = 37
        Me.Interlock05.TabStop = True
        Me.Interlock05.Text = "XXXXXXX"
        Me.Interlock05.UseVisualStyleBackColor = True
        '
        'Interlock04
        '
        Me.Interlock04.AutoCheck = False
        Me.Interlock04.AutoSize = True
        Me.Interlock04.Location = New System.Drawing.Point(240, 18)
        Me.Interlock04.Name = "Interlock04"
        Me.Interlock04.Size = New System.Drawing.Size(72, 16)
        Me.Interlock04.TabIndex = 36
        Me.Interlock04.TabStop = True
        Me.Interlock04.Text = "XXXXXXX"
        Me.Interlock04.UseVisualStyleBackColor = True
        '
        'Interlock03
        '
        Me.Interlock03.AutoCheck = False
        Me.Interlock03.AutoSize = True
        Me.Interlock03.Location = New System.Drawing.Point(162, 18)
        Me.Interlock03.Name = "Interlock03"
        Me.Interlock03.Size = New System.Drawing.Size(72, 16)
        Me.Interlock03.TabIndex = 35
        Me.Interlock03.TabStop = True
        Me.Interlock03.Text = "XXXXXXX"
        Me.Interlock03.UseVisualStyleBackColor = True
        '
        'Interlock02
        '
        Me.Interlock02.AutoCheck = False
        Me.Interlock02.AutoSize = True
        Me.Interlock02.Location = New System.Drawing.Point(84, 18)
        Me.Interlock02.Name = "Interlock02"
        Me.Interlock02.Size = New System.Drawing.Size(72, 16)
        Me.Interlock02.TabIndex = 34
        Me.Interlock02.TabStop = True
        Me.Interlock02.Text = "XXXXXXX"
        Me.Interlock02.UseVisualStyleBackColor = True
        '
        'RadioButton2
        '
        Me.RadioButton2.AutoCheck = False
        Me.RadioButton2.AutoSize = True
        Me.RadioButton2.Checked = True
        Me.RadioButton2.Location = New System.Drawing.Point(529, 39)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(43, 16)
        Me.RadioButton2.TabIndex = 33
        Me.RadioButton2.TabStop = True
        Me.RadioButton2.Text = "扉４"
        Me.RadioButton2.UseVisualStyleBackColor = True
        Me.RadioButton2.Visible = False
        '
        'Interlock01
        '
        Me.Interlock01.AutoCheck = False
        Me.Interlock01.AutoSize = True
        Me.Interlock01.Location = New System.Drawing.Point(6, 17)
        Me.Interlock01.Name = "Interlock01"
        Me.Interlock01.Size = New System.Drawing.Size(72, 16)
        Me.Interlock01.TabIndex = 25
        Me.Interlock01.TabStop = True
        Me.Interlock01.Text = "XXXXXXX"
        Me.Interlock01.UseVisualStyleBackColor = True
        '
        'InitializeButton
        '
        Me.InitializeButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.InitializeButton.Location = New System.Drawing.Point(393, 4)
        Me.InitializeButton.Name = "InitializeButton"
        Me.InitializeButton.Size = New System.Drawing.Size(97, 30)
        Me.InitializeButton.TabIndex = 28
        Me.InitializeButton.Text = "装置初期化"
        Me.InitializeButton.UseVisualStyleBackColor = True
        '
        'MachineStatus
        '
        Me.MachineStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MachineStatus.BackColor = System.Drawing.SystemColors.Control
        Me.MachineStatus.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.MachineStatus.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.MachineStatus.ForeColor = System.Drawing.Color.Red
        Me.MachineStatus.Location = New System.Drawing.Point(12, 4)
        Me.MachineStatus.Name = "MachineStatus"
        Me.MachineStatus.Size = New System.Drawing.Size(375, 30)
        Me.MachineStatus.TabIndex = 27
        Me.MachineStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'XRayGroup
        '
        Me.XRayGroup.Controls.Add(Me.XRayPanel)
        Me.XRayGroup.Location = New System.Drawing.Point(12, 111)
        Me.XRayGroup.Name = "XRayGroup"
        Me.XRayGroup.Size = New System.Drawing.Size(144, 119)
        Me.XRayGroup.TabIndex = 26
        Me.XRayGroup.TabStop = False
        Me.XRayGroup.Text = "X線"
        '
        'XRayPanel
        '
        Me.XRayPanel.Location = New System.Drawing.Point(8, 15)
        Me.XRayPanel.Name = "XRayPanel"
        Me.XRayPanel.Size = New System.Drawing.Size(128, 98)
        Me.XRayPanel.TabIndex = 0
        Me.XRayPanel.TabStop = False
        '
        'GonioGroup
        '
        Me.GonioGroup.Controls.Add(Me.GonioPanel)
        Me.GonioGroup.Location = New System.Drawing.Point(162, 111)
        Me.GonioGroup.Name = "GonioGroup"
        Me.GonioGroup.Size = New System.Drawing.Size(143, 119)
        Me.GonioGroup.TabIndex = 25
        Me.GonioGroup.TabStop = False
        Me.GonioGroup.Text = "ゴニオ"
        '
        'GonioPanel
        '
        Me.GonioPanel.Location = New System.Drawing.Point(7, 16)
        Me.GonioPanel.Name = "GonioPanel"
        Me.GonioPanel.Size = New System.Drawing.Size(126, 97)
        Me.GonioPanel.TabIndex = 1
        Me.GonioPanel.TabStop = False
        '
        'GonioPicture
        '
        Me.GonioPicture.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.GonioPicture.Location = New System.Drawing.Point(311, 111)
        Me.GonioPicture.Name = "GonioPicture"
        Me.GonioPicture.Size = New System.Drawing.Size(177, 119)
        Me.GonioPicture.TabIndex = 31
        Me.GonioPicture.TabStop = False
        '
        'Monitor3RD
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(495, 238)
        Me.Controls.Add(Me.GonioPicture)
        Me.Controls.Add(Me.InterlockGroup)
        Me.Controls.Add(Me.InitializeButton)
        Me.Controls.Add(Me.MachineStatus)
        Me.Controls.Add(Me.XRayGroup)
        Me.Controls.Add(Me.GonioGroup)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "Monitor3RD"
        Me.Text = "Machine3RD"
        Me.InterlockGroup.ResumeLayout(False)
        Me.InterlockGroup.PerformLayout()
        Me.XRayGroup.ResumeLayout(False)
        CType(Me.XRayPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GonioGroup.ResumeLayout(False)
        CType(Me.GonioPanel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GonioPicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents InterlockGroup As System.Windows.Forms.GroupBox
    Friend WithEvents Interlock01 As System.Windows.Forms.RadioButton
    Friend WithEvents InitializeButton As System.Windows.Forms.Button
    Friend WithEvents MachineStatus As System.Windows.Forms.Label
    Friend WithEvents XRayGroup As System.Windows.Forms.GroupBox
    Friend WithEvents GonioGroup As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents Interlock12 As System.Windows.Forms.RadioButton
    Friend WithEvents Interlock11 As System.Windows.Forms.RadioButton
    Friend WithEvents Interlock10 As System.Windows.Forms.RadioButton
    Friend WithEvents Interlock09 As System.Windows.Forms.RadioButton
    Friend WithEvents Interlock08 As System.Windows.Forms.RadioButton
    Friend WithEvents Interlock07 As System.Windows.Forms.RadioButton
    Friend WithEvents Interlock06 As System.Windows.Forms.RadioButton
    Friend WithEvents Interlock05 As System.Windows.Forms.RadioButton
    Friend WithEvents Interlock04 As System.Windows.Forms.RadioButton
    Friend WithEvents Interlock03 As System.Windows.Forms.RadioButton
    Friend WithEvents Interlock02 As System.Windows.Forms.RadioButton
    Friend WithEvents XRayPanel As System.Windows.Forms.PictureBox
    Friend WithEvents GonioPanel As System.Windows.Forms.PictureBox
    Friend WithEvents GonioPicture As System.Windows.Forms.PictureBox
End Class
