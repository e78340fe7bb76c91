<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class XGAgingXRD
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(XGAgingXRD))
        Me.NameStrip = New System.Windows.Forms.ToolStrip
        Me.StatusStrip = New System.Windows.Forms.StatusStrip
        Me.MainPanel = New System.Windows.Forms.Panel
        Me.StartButton = New System.Windows.Forms.Button
        Me.StopButton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'NameStrip
        '
        Me.NameStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.NameStrip.Location = New System.Drawing.Point(0, 0)
        Me.NameStrip.Name = "NameStrip"
        Me.NameStrip.Size = New System.Drawing.Size(481, 25)
        Me.NameStrip.TabIndex = 0
        Me.NameStrip.Text = "ToolStrip1"
        '
        'StatusStrip
        '
        Me.StatusStrip.Location = New System.Drawing.Point(0, 316)
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.Size = New System.Drawing.Size(481, 22)
        Me.StatusStrip.TabIndex = 1
        Me.StatusStrip.Text = "StatusStrip1"
        '
        'MainPanel
        '
        Me.MainPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.MainPanel.Location = New System.Drawing.Point(12, 28)
        Me.MainPanel.Name = "MainPanel"
        Me.MainPanel.Size = New System.Drawing.Size(389, 285)
        Me.MainPanel.TabIndex = 3
        '
        'StartButton
        '
        Me.StartButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StartButton.Image = CType(resources.GetObject("StartButton.Image"), System.Drawing.Image)
        Me.StartButton.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.StartButton.Location = New System.Drawing.Point(407, 28)
        Me.StartButton.Name = "StartButton"
        Me.StartButton.Size = New System.Drawing.Size(62, 62)
        Me.StartButton.TabIndex = 4
        Me.StartButton.Text = "開始"
        Me.StartButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.StartButton.UseVisualStyleBackColor = True
        '
        'StopButton
        '
        Me.StopButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StopButton.Enabled = False
        Me.StopButton.Image = CType(resources.GetObject("StopButton.Image"), System.Drawing.Image)
        Me.StopButton.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.StopButton.Location = New System.Drawing.Point(407, 96)
        Me.StopButton.Name = "StopButton"
        Me.StopButton.Size = New System.Drawing.Size(62, 62)
        Me.StopButton.TabIndex = 4
        Me.StopButton.Text = "停止"
        Me.StopButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.StopButton.UseVisualStyleBackColor = True
        '
        'XGAgingXRD
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(481, 338)
        Me.Controls.Add(Me.StopButton)
        Me.Controls.Add(Me.StartButton)
        Me.Controls.Add(Me.MainPanel)
        Me.Controls.Add(Me.StatusStrip)
        Me.Controls.Add(Me.NameStrip)
        Me.Name = "XGAgingXRD"
        Me.Text = "XGエージング"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents NameStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents MainPanel As System.Windows.Forms.Panel
    Friend WithEvents StartButton As System.Windows.Forms.Button
    Friend WithEvents StopButton As System.Windows.Forms.Button
End Class
