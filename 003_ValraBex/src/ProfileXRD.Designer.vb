<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProfileXRD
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ProfileXRD))
        Me.MainPanel = New System.Windows.Forms.Panel
        Me.StartButton = New System.Windows.Forms.Button
        Me.StatusStrip = New System.Windows.Forms.StatusStrip
        Me.NameStrip = New System.Windows.Forms.ToolStrip
        Me.Button1 = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'MainPanel
        '
        Me.MainPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.MainPanel.Location = New System.Drawing.Point(12, 28)
        Me.MainPanel.Name = "MainPanel"
        Me.MainPanel.Size = New System.Drawing.Size(541, 351)
        Me.MainPanel.TabIndex = 32
        '
        'StartButton
        '
        Me.StartButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StartButton.Image = CType(resources.GetObject("StartButton.Image"), System.Drawing.Image)
        Me.StartButton.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.StartButton.Location = New System.Drawing.Point(559, 28)
        Me.StartButton.Name = "StartButton"
        Me.StartButton.Size = New System.Drawing.Size(62, 62)
        Me.StartButton.TabIndex = 26
        Me.StartButton.Text = "開始"
        Me.StartButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.StartButton.UseVisualStyleBackColor = True
        '
        'StatusStrip
        '
        Me.StatusStrip.Location = New System.Drawing.Point(0, 389)
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.Size = New System.Drawing.Size(633, 22)
        Me.StatusStrip.TabIndex = 23
        Me.StatusStrip.Text = "StatusStrip1"
        '
        'NameStrip
        '
        Me.NameStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.NameStrip.Location = New System.Drawing.Point(0, 0)
        Me.NameStrip.Name = "NameStrip"
        Me.NameStrip.Size = New System.Drawing.Size(633, 25)
        Me.NameStrip.TabIndex = 22
        Me.NameStrip.Text = "ToolStrip1"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(574, 212)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(46, 77)
        Me.Button1.TabIndex = 33
        Me.Button1.Text = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'ProfileXRD
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(633, 411)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.MainPanel)
        Me.Controls.Add(Me.StartButton)
        Me.Controls.Add(Me.StatusStrip)
        Me.Controls.Add(Me.NameStrip)
        Me.Name = "ProfileXRD"
        Me.Text = "プロファイル解析"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MainPanel As System.Windows.Forms.Panel
    Friend WithEvents StartButton As System.Windows.Forms.Button
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents NameStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents Button1 As System.Windows.Forms.Button
End Class
