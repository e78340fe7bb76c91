<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SimurationXRD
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SimurationXRD))
        Me.DebugTerminal = New System.Windows.Forms.ListBox
        Me.SampleGroup = New System.Windows.Forms.GroupBox
        Me.Button3 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.ListBox = New System.Windows.Forms.ListBox
        Me.cmdSave = New System.Windows.Forms.Button
        Me.Picture = New System.Windows.Forms.PictureBox
        Me.cmdXGAging = New System.Windows.Forms.Button
        Me.cmdClose = New System.Windows.Forms.Button
        Me.cmdShowMonitor = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdAbort = New System.Windows.Forms.Button
        Me.cmdCounter = New System.Windows.Forms.Button
        Me.cmdTDStep = New System.Windows.Forms.Button
        Me.cmdPHA = New System.Windows.Forms.Button
        Me.cmdHV = New System.Windows.Forms.Button
        Me.cmdPoleFigure = New System.Windows.Forms.Button
        Me.cmdNormalScan = New System.Windows.Forms.Button
        Me.cmdTSScan = New System.Windows.Forms.Button
        Me.cmdNormalStep = New System.Windows.Forms.Button
        Me.StatusStrip = New System.Windows.Forms.StatusStrip
        Me.StatusLabel = New System.Windows.Forms.ToolStripStatusLabel
        Me.PortTerminal = New System.Windows.Forms.ListBox
        Me.chkCommand = New System.Windows.Forms.CheckBox
        Me.SampleGroup.SuspendLayout()
        CType(Me.Picture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'DebugTerminal
        '
        Me.DebugTerminal.FormattingEnabled = True
        Me.DebugTerminal.ItemHeight = 12
        Me.DebugTerminal.Location = New System.Drawing.Point(12, 12)
        Me.DebugTerminal.Name = "DebugTerminal"
        Me.DebugTerminal.Size = New System.Drawing.Size(203, 196)
        Me.DebugTerminal.TabIndex = 5
        '
        'SampleGroup
        '
        Me.SampleGroup.Controls.Add(Me.Button3)
        Me.SampleGroup.Controls.Add(Me.Button2)
        Me.SampleGroup.Controls.Add(Me.Button1)
        Me.SampleGroup.Controls.Add(Me.ListBox)
        Me.SampleGroup.Controls.Add(Me.cmdSave)
        Me.SampleGroup.Controls.Add(Me.Picture)
        Me.SampleGroup.Controls.Add(Me.cmdXGAging)
        Me.SampleGroup.Controls.Add(Me.cmdClose)
        Me.SampleGroup.Controls.Add(Me.cmdShowMonitor)
        Me.SampleGroup.Controls.Add(Me.cmdCancel)
        Me.SampleGroup.Controls.Add(Me.cmdAbort)
        Me.SampleGroup.Controls.Add(Me.cmdCounter)
        Me.SampleGroup.Controls.Add(Me.cmdTDStep)
        Me.SampleGroup.Controls.Add(Me.cmdPHA)
        Me.SampleGroup.Controls.Add(Me.cmdHV)
        Me.SampleGroup.Controls.Add(Me.cmdPoleFigure)
        Me.SampleGroup.Controls.Add(Me.cmdNormalScan)
        Me.SampleGroup.Controls.Add(Me.cmdTSScan)
        Me.SampleGroup.Controls.Add(Me.cmdNormalStep)
        Me.SampleGroup.Location = New System.Drawing.Point(221, 12)
        Me.SampleGroup.Name = "SampleGroup"
        Me.SampleGroup.Size = New System.Drawing.Size(392, 359)
        Me.SampleGroup.TabIndex = 4
        Me.SampleGroup.TabStop = False
        Me.SampleGroup.Text = "これはサンプル。上位プログラムからのコマンドをシミュレートする。"
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(158, 277)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(43, 62)
        Me.Button3.TabIndex = 8
        Me.Button3.Text = "Button2"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(158, 209)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(43, 62)
        Me.Button2.TabIndex = 8
        Me.Button2.Text = "Button2"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(26, 189)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(110, 26)
        Me.Button1.TabIndex = 7
        Me.Button1.Text = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'ListBox
        '
        Me.ListBox.FormattingEnabled = True
        Me.ListBox.ItemHeight = 12
        Me.ListBox.Location = New System.Drawing.Point(6, 229)
        Me.ListBox.Name = "ListBox"
        Me.ListBox.Size = New System.Drawing.Size(131, 124)
        Me.ListBox.TabIndex = 6
        '
        'cmdSave
        '
        Me.cmdSave.Location = New System.Drawing.Point(285, 308)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(90, 31)
        Me.cmdSave.TabIndex = 5
        Me.cmdSave.Text = "CSV保存"
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'Picture
        '
        Me.Picture.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Picture.Location = New System.Drawing.Point(213, 192)
        Me.Picture.Name = "Picture"
        Me.Picture.Size = New System.Drawing.Size(58, 147)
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
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(285, 145)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(90, 31)
        Me.cmdClose.TabIndex = 1
        Me.cmdClose.Text = "モニター終了"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'cmdShowMonitor
        '
        Me.cmdShowMonitor.Location = New System.Drawing.Point(284, 108)
        Me.cmdShowMonitor.Name = "cmdShowMonitor"
        Me.cmdShowMonitor.Size = New System.Drawing.Size(90, 31)
        Me.cmdShowMonitor.TabIndex = 1
        Me.cmdShowMonitor.Text = "モニター表示"
        Me.cmdShowMonitor.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(286, 262)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(90, 31)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "測定停止"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdAbort
        '
        Me.cmdAbort.Enabled = False
        Me.cmdAbort.Location = New System.Drawing.Point(286, 225)
        Me.cmdAbort.Name = "cmdAbort"
        Me.cmdAbort.Size = New System.Drawing.Size(90, 31)
        Me.cmdAbort.TabIndex = 1
        Me.cmdAbort.Text = "停止"
        Me.cmdAbort.UseVisualStyleBackColor = True
        '
        'cmdCounter
        '
        Me.cmdCounter.Location = New System.Drawing.Point(158, 108)
        Me.cmdCounter.Name = "cmdCounter"
        Me.cmdCounter.Size = New System.Drawing.Size(113, 31)
        Me.cmdCounter.TabIndex = 1
        Me.cmdCounter.Text = "カウンター測定"
        Me.cmdCounter.UseVisualStyleBackColor = True
        '
        'cmdTDStep
        '
        Me.cmdTDStep.Location = New System.Drawing.Point(158, 62)
        Me.cmdTDStep.Name = "cmdTDStep"
        Me.cmdTDStep.Size = New System.Drawing.Size(113, 31)
        Me.cmdTDStep.TabIndex = 1
        Me.cmdTDStep.Text = "θD(Scan+Step)"
        Me.cmdTDStep.UseVisualStyleBackColor = True
        '
        'cmdPHA
        '
        Me.cmdPHA.Location = New System.Drawing.Point(158, 145)
        Me.cmdPHA.Name = "cmdPHA"
        Me.cmdPHA.Size = New System.Drawing.Size(113, 31)
        Me.cmdPHA.TabIndex = 1
        Me.cmdPHA.Text = "PHA測定"
        Me.cmdPHA.UseVisualStyleBackColor = True
        '
        'cmdHV
        '
        Me.cmdHV.Location = New System.Drawing.Point(16, 145)
        Me.cmdHV.Name = "cmdHV"
        Me.cmdHV.Size = New System.Drawing.Size(121, 31)
        Me.cmdHV.TabIndex = 1
        Me.cmdHV.Text = "HV測定"
        Me.cmdHV.UseVisualStyleBackColor = True
        '
        'cmdPoleFigure
        '
        Me.cmdPoleFigure.Location = New System.Drawing.Point(16, 108)
        Me.cmdPoleFigure.Name = "cmdPoleFigure"
        Me.cmdPoleFigure.Size = New System.Drawing.Size(121, 31)
        Me.cmdPoleFigure.TabIndex = 1
        Me.cmdPoleFigure.Text = "ポールフィギュア"
        Me.cmdPoleFigure.UseVisualStyleBackColor = True
        '
        'cmdNormalScan
        '
        Me.cmdNormalScan.Location = New System.Drawing.Point(16, 24)
        Me.cmdNormalScan.Name = "cmdNormalScan"
        Me.cmdNormalScan.Size = New System.Drawing.Size(121, 31)
        Me.cmdNormalScan.TabIndex = 1
        Me.cmdNormalScan.Text = "２θ測定(Scan)"
        Me.cmdNormalScan.UseVisualStyleBackColor = True
        '
        'cmdTSScan
        '
        Me.cmdTSScan.Location = New System.Drawing.Point(16, 61)
        Me.cmdTSScan.Name = "cmdTSScan"
        Me.cmdTSScan.Size = New System.Drawing.Size(121, 31)
        Me.cmdTSScan.TabIndex = 1
        Me.cmdTSScan.Text = "θS測定(Scan）"
        Me.cmdTSScan.UseVisualStyleBackColor = True
        '
        'cmdNormalStep
        '
        Me.cmdNormalStep.Location = New System.Drawing.Point(158, 26)
        Me.cmdNormalStep.Name = "cmdNormalStep"
        Me.cmdNormalStep.Size = New System.Drawing.Size(113, 31)
        Me.cmdNormalStep.TabIndex = 1
        Me.cmdNormalStep.Text = "２θ測定(Step)"
        Me.cmdNormalStep.UseVisualStyleBackColor = True
        '
        'StatusStrip
        '
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabel})
        Me.StatusStrip.Location = New System.Drawing.Point(0, 409)
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.Size = New System.Drawing.Size(624, 22)
        Me.StatusStrip.TabIndex = 7
        Me.StatusStrip.Text = "StatusStrip1"
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Size = New System.Drawing.Size(609, 17)
        Me.StatusLabel.Spring = True
        Me.StatusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PortTerminal
        '
        Me.PortTerminal.FormattingEnabled = True
        Me.PortTerminal.ItemHeight = 12
        Me.PortTerminal.Location = New System.Drawing.Point(12, 214)
        Me.PortTerminal.Name = "PortTerminal"
        Me.PortTerminal.Size = New System.Drawing.Size(203, 184)
        Me.PortTerminal.TabIndex = 5
        '
        'chkCommand
        '
        Me.chkCommand.AutoSize = True
        Me.chkCommand.Checked = True
        Me.chkCommand.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCommand.Location = New System.Drawing.Point(228, 381)
        Me.chkCommand.Name = "chkCommand"
        Me.chkCommand.Size = New System.Drawing.Size(74, 16)
        Me.chkCommand.TabIndex = 8
        Me.chkCommand.Text = "Command"
        Me.chkCommand.UseVisualStyleBackColor = True
        '
        'SimurationXRD
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(624, 431)
        Me.Controls.Add(Me.chkCommand)
        Me.Controls.Add(Me.StatusStrip)
        Me.Controls.Add(Me.PortTerminal)
        Me.Controls.Add(Me.DebugTerminal)
        Me.Controls.Add(Me.SampleGroup)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "SimurationXRD"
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
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdAbort As System.Windows.Forms.Button
    Friend WithEvents cmdCounter As System.Windows.Forms.Button
    Friend WithEvents cmdTDStep As System.Windows.Forms.Button
    Friend WithEvents cmdPHA As System.Windows.Forms.Button
    Friend WithEvents cmdHV As System.Windows.Forms.Button
    Friend WithEvents cmdPoleFigure As System.Windows.Forms.Button
    Friend WithEvents cmdNormalScan As System.Windows.Forms.Button
    Friend WithEvents cmdTSScan As System.Windows.Forms.Button
    Friend WithEvents cmdNormalStep As System.Windows.Forms.Button
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents StatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents PortTerminal As System.Windows.Forms.ListBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents ListBox As System.Windows.Forms.ListBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents chkCommand As System.Windows.Forms.CheckBox
    Friend WithEvents Button3 As System.Windows.Forms.Button
End Class
