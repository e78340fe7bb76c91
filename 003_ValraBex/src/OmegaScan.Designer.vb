<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OmegaScan
  Inherits System.Windows.Forms.Form

  'Form は dispose をオーバーライドして、コンポーネント一覧をクリーンアップします。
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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(OmegaScan))
    Me.ProfilePanel = New System.Windows.Forms.Panel()
    Me.StopButton = New System.Windows.Forms.Button()
    Me.StartButton = New System.Windows.Forms.Button()
    Me.MainPanel = New System.Windows.Forms.Panel()
    Me.StatusStrip = New System.Windows.Forms.StatusStrip()
    Me.NameStrip = New System.Windows.Forms.ToolStrip()
    Me.SuspendLayout()
    '
    'ProfilePanel
    '
    Me.ProfilePanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.ProfilePanel.Location = New System.Drawing.Point(5, 28)
    Me.ProfilePanel.Name = "ProfilePanel"
    Me.ProfilePanel.Size = New System.Drawing.Size(360, 291)
    Me.ProfilePanel.TabIndex = 43
    '
    'StopButton
    '
    Me.StopButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.StopButton.Enabled = False
    Me.StopButton.Image = CType(resources.GetObject("StopButton.Image"), System.Drawing.Image)
    Me.StopButton.ImageAlign = System.Drawing.ContentAlignment.TopCenter
    Me.StopButton.Location = New System.Drawing.Point(617, 96)
    Me.StopButton.Name = "StopButton"
    Me.StopButton.Size = New System.Drawing.Size(62, 62)
    Me.StopButton.TabIndex = 40
    Me.StopButton.Text = "停止"
    Me.StopButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
    Me.StopButton.UseVisualStyleBackColor = True
    '
    'StartButton
    '
    Me.StartButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.StartButton.Image = CType(resources.GetObject("StartButton.Image"), System.Drawing.Image)
    Me.StartButton.ImageAlign = System.Drawing.ContentAlignment.TopCenter
    Me.StartButton.Location = New System.Drawing.Point(617, 28)
    Me.StartButton.Name = "StartButton"
    Me.StartButton.Size = New System.Drawing.Size(62, 62)
    Me.StartButton.TabIndex = 42
    Me.StartButton.Text = "測定開始"
    Me.StartButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
    Me.StartButton.UseVisualStyleBackColor = True
    '
    'MainPanel
    '
    Me.MainPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.MainPanel.Location = New System.Drawing.Point(371, 28)
    Me.MainPanel.Name = "MainPanel"
    Me.MainPanel.Size = New System.Drawing.Size(240, 291)
    Me.MainPanel.TabIndex = 39
    '
    'StatusStrip
    '
    Me.StatusStrip.Location = New System.Drawing.Point(0, 327)
    Me.StatusStrip.Name = "StatusStrip"
    Me.StatusStrip.Size = New System.Drawing.Size(684, 22)
    Me.StatusStrip.TabIndex = 38
    Me.StatusStrip.Text = "StatusStrip1"
    '
    'NameStrip
    '
    Me.NameStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
    Me.NameStrip.Location = New System.Drawing.Point(0, 0)
    Me.NameStrip.Name = "NameStrip"
    Me.NameStrip.Size = New System.Drawing.Size(684, 25)
    Me.NameStrip.TabIndex = 37
    Me.NameStrip.Text = "ToolStrip1"
    '
    'OmegaScan
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(684, 349)
    Me.Controls.Add(Me.ProfilePanel)
    Me.Controls.Add(Me.StopButton)
    Me.Controls.Add(Me.StartButton)
    Me.Controls.Add(Me.MainPanel)
    Me.Controls.Add(Me.StatusStrip)
    Me.Controls.Add(Me.NameStrip)
    Me.Name = "OmegaScan"
    Me.Text = "ω測定"
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents ProfilePanel As System.Windows.Forms.Panel
  Friend WithEvents StopButton As System.Windows.Forms.Button
  Friend WithEvents StartButton As System.Windows.Forms.Button
  Friend WithEvents MainPanel As System.Windows.Forms.Panel
  Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
  Friend WithEvents NameStrip As System.Windows.Forms.ToolStrip
End Class
