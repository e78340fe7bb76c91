<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SimurationXRF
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SimurationXRF))
        Me.DebugTerminal = New System.Windows.Forms.ListBox()
        Me.SampleGroup = New System.Windows.Forms.GroupBox()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdAbort = New System.Windows.Forms.Button()
        Me.Picture = New System.Windows.Forms.PictureBox()
        Me.cmdXGAging = New System.Windows.Forms.Button()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.cmdShowMonitor = New System.Windows.Forms.Button()
        Me.cmdMeasure1 = New System.Windows.Forms.Button()
        Me.cmdMeasure2 = New System.Windows.Forms.Button()
        Me.StatusStrip = New System.Windows.Forms.StatusStrip()
        Me.StatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.PortTerminal = New System.Windows.Forms.ListBox()
        Me.chkCommand = New System.Windows.Forms.CheckBox()
        Me.SampleGroup.SuspendLayout()
        CType(Me.Picture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'DebugTerminal
        '
        Me.DebugTerminal.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.DebugTerminal.FormattingEnabled = True
        Me.DebugTerminal.ItemHeight = 12
        Me.DebugTerminal.Location = New System.Drawing.Point(12, 12)
        Me.DebugTerminal.Name = "DebugTerminal"
        Me.DebugTerminal.Size = New System.Drawing.Size(203, 220)
        Me.DebugTerminal.TabIndex = 5
        '
        'SampleGroup
        '
        Me.SampleGroup.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SampleGroup.Controls.Add(Me.cmdClose)
        Me.SampleGroup.Controls.Add(Me.cmdCancel)
        Me.SampleGroup.Controls.Add(Me.cmdAbort)
        Me.SampleGroup.Controls.Add(Me.Picture)
        Me.SampleGroup.Controls.Add(Me.cmdXGAging)
        Me.SampleGroup.Controls.Add(Me.cmdSave)
        Me.SampleGroup.Controls.Add(Me.cmdShowMonitor)
        Me.SampleGroup.Controls.Add(Me.cmdMeasure1)
        Me.SampleGroup.Controls.Add(Me.cmdMeasure2)
        Me.SampleGroup.Location = New System.Drawing.Point(221, 12)
        Me.SampleGroup.Name = "SampleGroup"
        Me.SampleGroup.Size = New System.Drawing.Size(402, 352)
        Me.SampleGroup.TabIndex = 4
        Me.SampleGroup.TabStop = False
        Me.SampleGroup.Text = "これはサンプル。上位プログラムからのコマンドをシミュレートする。"
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(285, 229)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(90, 31)
        Me.cmdClose.TabIndex = 6
        Me.cmdClose.Text = "モニター終了"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Enabled = False
        Me.cmdCancel.Location = New System.Drawing.Point(286, 143)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(90, 31)
        Me.cmdCancel.TabIndex = 5
        Me.cmdCancel.Text = "測定停止"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdAbort
        '
        Me.cmdAbort.Enabled = False
        Me.cmdAbort.Location = New System.Drawing.Point(285, 106)
        Me.cmdAbort.Name = "cmdAbort"
        Me.cmdAbort.Size = New System.Drawing.Size(90, 31)
        Me.cmdAbort.TabIndex = 5
        Me.cmdAbort.Text = "停止"
        Me.cmdAbort.UseVisualStyleBackColor = True
        '
        'Picture
        '
        Me.Picture.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Picture.Location = New System.Drawing.Point(16, 192)
        Me.Picture.Name = "Picture"
        Me.Picture.Size = New System.Drawing.Size(255, 147)
        Me.Picture.TabIndex = 4
        Me.Picture.TabStop = False
        '
        'cmdXGAging
        '
        Me.cmdXGAging.Location = New System.Drawing.Point(285, 29)
        Me.cmdXGAging.Name = "cmdXGAging"
        Me.cmdXGAging.Size = New System.Drawing.Size(90, 28)
        Me.cmdXGAging.TabIndex = 2
        Me.cmdXGAging.Text = "XG Aging"
        Me.cmdXGAging.UseVisualStyleBackColor = True
        '
        'cmdSave
        '
        Me.cmdSave.Location = New System.Drawing.Point(286, 308)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(90, 31)
        Me.cmdSave.TabIndex = 1
        Me.cmdSave.Text = "CSV保存"
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'cmdShowMonitor
        '
        Me.cmdShowMonitor.Location = New System.Drawing.Point(286, 192)
        Me.cmdShowMonitor.Name = "cmdShowMonitor"
        Me.cmdShowMonitor.Size = New System.Drawing.Size(90, 31)
        Me.cmdShowMonitor.TabIndex = 1
        Me.cmdShowMonitor.Text = "モニター表示"
        Me.cmdShowMonitor.UseVisualStyleBackColor = True
        '
        'cmdMeasure1
        '
        Me.cmdMeasure1.Location = New System.Drawing.Point(16, 24)
        Me.cmdMeasure1.Name = "cmdMeasure1"
        Me.cmdMeasure1.Size = New System.Drawing.Size(121, 31)
        Me.cmdMeasure1.TabIndex = 1
        Me.cmdMeasure1.Text = "測定１"
        Me.cmdMeasure1.UseVisualStyleBackColor = True
        '
        'cmdMeasure2
        '
        Me.cmdMeasure2.Location = New System.Drawing.Point(158, 26)
        Me.cmdMeasure2.Name = "cmdMeasure2"
        Me.cmdMeasure2.Size = New System.Drawing.Size(113, 31)
        Me.cmdMeasure2.TabIndex = 1
        Me.cmdMeasure2.Text = "測定２"
        Me.cmdMeasure2.UseVisualStyleBackColor = True
        '
        'StatusStrip
        '
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabel})
        Me.StatusStrip.Location = New System.Drawing.Point(0, 406)
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.Size = New System.Drawing.Size(635, 22)
        Me.StatusStrip.TabIndex = 6
        Me.StatusStrip.Text = "StatusStrip1"
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Size = New System.Drawing.Size(620, 17)
        Me.StatusLabel.Spring = True
        Me.StatusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PortTerminal
        '
        Me.PortTerminal.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PortTerminal.FormattingEnabled = True
        Me.PortTerminal.ItemHeight = 12
        Me.PortTerminal.Location = New System.Drawing.Point(12, 214)
        Me.PortTerminal.Name = "PortTerminal"
        Me.PortTerminal.Size = New System.Drawing.Size(203, 172)
        Me.PortTerminal.TabIndex = 5
        '
        'chkCommand
        '
        Me.chkCommand.AutoSize = True
        Me.chkCommand.Checked = True
        Me.chkCommand.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCommand.Location = New System.Drawing.Point(221, 370)
        Me.chkCommand.Name = "chkCommand"
        Me.chkCommand.Size = New System.Drawing.Size(74, 16)
        Me.chkCommand.TabIndex = 9
        Me.chkCommand.Text = "Command"
        Me.chkCommand.UseVisualStyleBackColor = True
        '
        'SimurationXRF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(635, 428)
        Me.Controls.Add(Me.chkCommand)
        Me.Controls.Add(Me.StatusStrip)
        Me.Controls.Add(Me.PortTerminal)
        Me.Controls.Add(Me.DebugTerminal)
        Me.Controls.Add(Me.SampleGroup)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "SimurationXRF"
        Me.Text = "シミュレータ"
        Me.SampleGroup.ResumeLayout(False)
        CType(Me.Picture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DebugTerminal As System.Windows.Forms.ListBox
    Friend WithEvents SampleGroup As System.Windows.Forms.GroupBox
    Friend WithEvents Picture As System.Windows.Forms.PictureBox
    Friend WithEvents cmdXGAging As System.Windows.Forms.Button
    Friend WithEvents cmdShowMonitor As System.Windows.Forms.Button
    Friend WithEvents cmdMeasure1 As System.Windows.Forms.Button
    Friend WithEvents cmdMeasure2 As System.Windows.Forms.Button
    Friend WithEvents cmdAbort As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents StatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents PortTerminal As System.Windows.Forms.ListBox
    Friend WithEvents chkCommand As System.Windows.Forms.CheckBox

End Class
