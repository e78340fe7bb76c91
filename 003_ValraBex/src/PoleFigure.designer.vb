<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PoleFigure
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PoleFigure))
        Me.StopButton = New System.Windows.Forms.Button
        Me.StartSampleButton = New System.Windows.Forms.Button
        Me.MainPanel = New System.Windows.Forms.Panel
        Me.StatusStrip = New System.Windows.Forms.StatusStrip
        Me.NameStrip = New System.Windows.Forms.ToolStrip
        Me.ProfilePanel = New System.Windows.Forms.Panel
        Me.StartRandomButton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'StopButton
        '
        Me.StopButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StopButton.Enabled = False
        Me.StopButton.Image = CType(resources.GetObject("StopButton.Image"), System.Drawing.Image)
        Me.StopButton.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.StopButton.Location = New System.Drawing.Point(617, 162)
        Me.StopButton.Name = "StopButton"
        Me.StopButton.Size = New System.Drawing.Size(62, 62)
        Me.StopButton.TabIndex = 8
        Me.StopButton.Text = "停止"
        Me.StopButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.StopButton.UseVisualStyleBackColor = True
        '
        'StartSampleButton
        '
        Me.StartSampleButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StartSampleButton.Image = CType(resources.GetObject("StartSampleButton.Image"), System.Drawing.Image)
        Me.StartSampleButton.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.StartSampleButton.Location = New System.Drawing.Point(617, 28)
        Me.StartSampleButton.Name = "StartSampleButton"
        Me.StartSampleButton.Size = New System.Drawing.Size(62, 62)
        Me.StartSampleButton.TabIndex = 9
        Me.StartSampleButton.Text = "サンプル測定"
        Me.StartSampleButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.StartSampleButton.UseVisualStyleBackColor = True
        '
        'MainPanel
        '
        Me.MainPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MainPanel.Location = New System.Drawing.Point(371, 28)
        Me.MainPanel.Name = "MainPanel"
        Me.MainPanel.Size = New System.Drawing.Size(240, 291)
        Me.MainPanel.TabIndex = 7
        '
        'StatusStrip
        '
        Me.StatusStrip.Location = New System.Drawing.Point(0, 322)
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.Size = New System.Drawing.Size(682, 22)
        Me.StatusStrip.TabIndex = 6
        Me.StatusStrip.Text = "StatusStrip1"
        '
        'NameStrip
        '
        Me.NameStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.NameStrip.Location = New System.Drawing.Point(0, 0)
        Me.NameStrip.Name = "NameStrip"
        Me.NameStrip.Size = New System.Drawing.Size(682, 25)
        Me.NameStrip.TabIndex = 5
        Me.NameStrip.Text = "ToolStrip1"
        '
        'ProfilePanel
        '
        Me.ProfilePanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProfilePanel.Location = New System.Drawing.Point(5, 28)
        Me.ProfilePanel.Name = "ProfilePanel"
        Me.ProfilePanel.Size = New System.Drawing.Size(360, 291)
        Me.ProfilePanel.TabIndex = 36
        '
        'StartRandomButton
        '
        Me.StartRandomButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StartRandomButton.Image = CType(resources.GetObject("StartRandomButton.Image"), System.Drawing.Image)
        Me.StartRandomButton.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.StartRandomButton.Location = New System.Drawing.Point(617, 94)
        Me.StartRandomButton.Name = "StartRandomButton"
        Me.StartRandomButton.Size = New System.Drawing.Size(62, 62)
        Me.StartRandomButton.TabIndex = 9
        Me.StartRandomButton.Text = "ランダム測定"
        Me.StartRandomButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.StartRandomButton.UseVisualStyleBackColor = True
        '
        'PoleFigure
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(682, 344)
        Me.Controls.Add(Me.ProfilePanel)
        Me.Controls.Add(Me.StopButton)
        Me.Controls.Add(Me.StartRandomButton)
        Me.Controls.Add(Me.StartSampleButton)
        Me.Controls.Add(Me.MainPanel)
        Me.Controls.Add(Me.StatusStrip)
        Me.Controls.Add(Me.NameStrip)
        Me.Name = "PoleFigure"
        Me.Text = "ポールフィギュア"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StopButton As System.Windows.Forms.Button
    Friend WithEvents StartSampleButton As System.Windows.Forms.Button
    Friend WithEvents MainPanel As System.Windows.Forms.Panel
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents NameStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents ProfilePanel As System.Windows.Forms.Panel
    Friend WithEvents StartRandomButton As System.Windows.Forms.Button
End Class
