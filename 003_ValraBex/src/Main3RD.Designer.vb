<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Main3RD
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Main3RD))
        Me.MeasureGroup = New System.Windows.Forms.GroupBox()
        Me.OmegaButton = New System.Windows.Forms.Button()
        Me.PoleFigureButton = New System.Windows.Forms.Button()
        Me.MonitorButton = New System.Windows.Forms.Button()
        Me.NormalMeasure = New System.Windows.Forms.Button()
        Me.AutoMeasure = New System.Windows.Forms.Button()
        Me.AnalysisGroup = New System.Windows.Forms.GroupBox()
        Me.ProfileAnalysis = New System.Windows.Forms.Button()
        Me.Button10 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.OptionGroup = New System.Windows.Forms.GroupBox()
        Me.ServiceButton = New System.Windows.Forms.Button()
        Me.PictureBox = New System.Windows.Forms.PictureBox()
        Me.MeasureGroup.SuspendLayout()
        Me.AnalysisGroup.SuspendLayout()
        Me.OptionGroup.SuspendLayout()
        CType(Me.PictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MeasureGroup
        '
        Me.MeasureGroup.Controls.Add(Me.OmegaButton)
        Me.MeasureGroup.Controls.Add(Me.PoleFigureButton)
        Me.MeasureGroup.Controls.Add(Me.MonitorButton)
        Me.MeasureGroup.Controls.Add(Me.NormalMeasure)
        Me.MeasureGroup.Location = New System.Drawing.Point(20, 19)
        Me.MeasureGroup.Name = "MeasureGroup"
        Me.MeasureGroup.Size = New System.Drawing.Size(300, 113)
        Me.MeasureGroup.TabIndex = 0
        Me.MeasureGroup.TabStop = False
        Me.MeasureGroup.Text = "測定"
        '
        'OmegaButton
        '
        Me.OmegaButton.Image = CType(resources.GetObject("OmegaButton.Image"), System.Drawing.Image)
        Me.OmegaButton.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.OmegaButton.Location = New System.Drawing.Point(79, 18)
        Me.OmegaButton.Name = "OmegaButton"
        Me.OmegaButton.Size = New System.Drawing.Size(67, 85)
        Me.OmegaButton.TabIndex = 1
        Me.OmegaButton.Text = "ω測定"
        Me.OmegaButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.OmegaButton.UseVisualStyleBackColor = True
        '
        'PoleFigureButton
        '
        Me.PoleFigureButton.Image = CType(resources.GetObject("PoleFigureButton.Image"), System.Drawing.Image)
        Me.PoleFigureButton.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.PoleFigureButton.Location = New System.Drawing.Point(152, 18)
        Me.PoleFigureButton.Name = "PoleFigureButton"
        Me.PoleFigureButton.Size = New System.Drawing.Size(67, 85)
        Me.PoleFigureButton.TabIndex = 1
        Me.PoleFigureButton.Text = "ポールフィギュア"
        Me.PoleFigureButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.PoleFigureButton.UseVisualStyleBackColor = True
        '
        'MonitorButton
        '
        Me.MonitorButton.Image = CType(resources.GetObject("MonitorButton.Image"), System.Drawing.Image)
        Me.MonitorButton.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.MonitorButton.Location = New System.Drawing.Point(225, 18)
        Me.MonitorButton.Name = "MonitorButton"
        Me.MonitorButton.Size = New System.Drawing.Size(67, 85)
        Me.MonitorButton.TabIndex = 2
        Me.MonitorButton.Text = "装置モニタ"
        Me.MonitorButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.MonitorButton.UseVisualStyleBackColor = True
        '
        'NormalMeasure
        '
        Me.NormalMeasure.Image = CType(resources.GetObject("NormalMeasure.Image"), System.Drawing.Image)
        Me.NormalMeasure.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.NormalMeasure.Location = New System.Drawing.Point(6, 18)
        Me.NormalMeasure.Name = "NormalMeasure"
        Me.NormalMeasure.Size = New System.Drawing.Size(67, 85)
        Me.NormalMeasure.TabIndex = 0
        Me.NormalMeasure.Text = "通常測定"
        Me.NormalMeasure.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.NormalMeasure.UseVisualStyleBackColor = True
        '
        'AutoMeasure
        '
        Me.AutoMeasure.Enabled = False
        Me.AutoMeasure.Image = CType(resources.GetObject("AutoMeasure.Image"), System.Drawing.Image)
        Me.AutoMeasure.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.AutoMeasure.Location = New System.Drawing.Point(123, 207)
        Me.AutoMeasure.Name = "AutoMeasure"
        Me.AutoMeasure.Size = New System.Drawing.Size(67, 85)
        Me.AutoMeasure.TabIndex = 6
        Me.AutoMeasure.Text = "連続測定"
        Me.AutoMeasure.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.AutoMeasure.UseVisualStyleBackColor = True
        Me.AutoMeasure.Visible = False
        '
        'AnalysisGroup
        '
        Me.AnalysisGroup.Controls.Add(Me.ProfileAnalysis)
        Me.AnalysisGroup.Location = New System.Drawing.Point(20, 138)
        Me.AnalysisGroup.Name = "AnalysisGroup"
        Me.AnalysisGroup.Size = New System.Drawing.Size(83, 113)
        Me.AnalysisGroup.TabIndex = 1
        Me.AnalysisGroup.TabStop = False
        Me.AnalysisGroup.Text = "解析"
        '
        'ProfileAnalysis
        '
        Me.ProfileAnalysis.Image = CType(resources.GetObject("ProfileAnalysis.Image"), System.Drawing.Image)
        Me.ProfileAnalysis.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.ProfileAnalysis.Location = New System.Drawing.Point(10, 18)
        Me.ProfileAnalysis.Name = "ProfileAnalysis"
        Me.ProfileAnalysis.Size = New System.Drawing.Size(67, 85)
        Me.ProfileAnalysis.TabIndex = 0
        Me.ProfileAnalysis.Text = "プロファイル解析"
        Me.ProfileAnalysis.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ProfileAnalysis.UseVisualStyleBackColor = True
        '
        'Button10
        '
        Me.Button10.Image = CType(resources.GetObject("Button10.Image"), System.Drawing.Image)
        Me.Button10.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.Button10.Location = New System.Drawing.Point(172, 231)
        Me.Button10.Name = "Button10"
        Me.Button10.Size = New System.Drawing.Size(67, 85)
        Me.Button10.TabIndex = 2
        Me.Button10.Text = "定量処理"
        Me.Button10.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.Button10.UseVisualStyleBackColor = True
        Me.Button10.Visible = False
        '
        'Button1
        '
        Me.Button1.Image = CType(resources.GetObject("Button1.Image"), System.Drawing.Image)
        Me.Button1.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.Button1.Location = New System.Drawing.Point(213, 156)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(67, 85)
        Me.Button1.TabIndex = 1
        Me.Button1.Text = "同定処理"
        Me.Button1.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'OptionGroup
        '
        Me.OptionGroup.Controls.Add(Me.ServiceButton)
        Me.OptionGroup.Location = New System.Drawing.Point(20, 257)
        Me.OptionGroup.Name = "OptionGroup"
        Me.OptionGroup.Size = New System.Drawing.Size(79, 113)
        Me.OptionGroup.TabIndex = 4
        Me.OptionGroup.TabStop = False
        Me.OptionGroup.Text = "オプション"
        '
        'ServiceButton
        '
        Me.ServiceButton.Image = CType(resources.GetObject("ServiceButton.Image"), System.Drawing.Image)
        Me.ServiceButton.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.ServiceButton.Location = New System.Drawing.Point(6, 18)
        Me.ServiceButton.Name = "ServiceButton"
        Me.ServiceButton.Size = New System.Drawing.Size(67, 85)
        Me.ServiceButton.TabIndex = 2
        Me.ServiceButton.Text = "装置設定"
        Me.ServiceButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ServiceButton.UseVisualStyleBackColor = True
        '
        'PictureBox
        '
        Me.PictureBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBox.Image = CType(resources.GetObject("PictureBox.Image"), System.Drawing.Image)
        Me.PictureBox.Location = New System.Drawing.Point(185, 340)
        Me.PictureBox.Name = "PictureBox"
        Me.PictureBox.Size = New System.Drawing.Size(130, 25)
        Me.PictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox.TabIndex = 3
        Me.PictureBox.TabStop = False
        Me.PictureBox.Visible = False
        '
        'Main3RD
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(327, 377)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Button10)
        Me.Controls.Add(Me.PictureBox)
        Me.Controls.Add(Me.AutoMeasure)
        Me.Controls.Add(Me.AnalysisGroup)
        Me.Controls.Add(Me.OptionGroup)
        Me.Controls.Add(Me.MeasureGroup)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "Main3RD"
        Me.Text = "XRD-3rd "
        Me.MeasureGroup.ResumeLayout(False)
        Me.AnalysisGroup.ResumeLayout(False)
        Me.OptionGroup.ResumeLayout(False)
        CType(Me.PictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MeasureGroup As System.Windows.Forms.GroupBox
    Friend WithEvents NormalMeasure As System.Windows.Forms.Button
    Friend WithEvents AutoMeasure As System.Windows.Forms.Button
    Friend WithEvents AnalysisGroup As System.Windows.Forms.GroupBox
    Friend WithEvents ProfileAnalysis As System.Windows.Forms.Button
    Friend WithEvents Button10 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents OptionGroup As System.Windows.Forms.GroupBox
    Friend WithEvents PoleFigureButton As System.Windows.Forms.Button
    Friend WithEvents PictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents MonitorButton As System.Windows.Forms.Button
    Friend WithEvents OmegaButton As System.Windows.Forms.Button
    Friend WithEvents ServiceButton As System.Windows.Forms.Button

End Class
