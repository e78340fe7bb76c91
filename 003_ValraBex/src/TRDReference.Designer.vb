<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TRDReference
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
        Me.ProfilePanel = New System.Windows.Forms.Panel()
        Me.AutoMarkerButton = New System.Windows.Forms.Button()
        Me.txtLevel = New System.Windows.Forms.TextBox()
        Me.lblLevel = New System.Windows.Forms.Label()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'ProfilePanel
        '
        Me.ProfilePanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProfilePanel.Location = New System.Drawing.Point(12, 56)
        Me.ProfilePanel.Name = "ProfilePanel"
        Me.ProfilePanel.Size = New System.Drawing.Size(652, 353)
        Me.ProfilePanel.TabIndex = 3
        '
        'AutoMarkerButton
        '
        Me.AutoMarkerButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AutoMarkerButton.Enabled = False
        Me.AutoMarkerButton.Location = New System.Drawing.Point(670, 128)
        Me.AutoMarkerButton.Name = "AutoMarkerButton"
        Me.AutoMarkerButton.Size = New System.Drawing.Size(78, 38)
        Me.AutoMarkerButton.TabIndex = 21
        Me.AutoMarkerButton.Text = "自動マーカー"
        Me.AutoMarkerButton.UseVisualStyleBackColor = True
        '
        'txtLevel
        '
        Me.txtLevel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLevel.Location = New System.Drawing.Point(671, 174)
        Me.txtLevel.Name = "txtLevel"
        Me.txtLevel.Size = New System.Drawing.Size(73, 19)
        Me.txtLevel.TabIndex = 23
        Me.txtLevel.Text = "10"
        Me.txtLevel.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblLevel
        '
        Me.lblLevel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblLevel.AutoSize = True
        Me.lblLevel.Location = New System.Drawing.Point(750, 177)
        Me.lblLevel.Name = "lblLevel"
        Me.lblLevel.Size = New System.Drawing.Size(11, 12)
        Me.lblLevel.TabIndex = 24
        Me.lblLevel.Text = "%"
        '
        'lblTitle
        '
        Me.lblTitle.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTitle.BackColor = System.Drawing.Color.White
        Me.lblTitle.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTitle.Location = New System.Drawing.Point(670, 36)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(77, 17)
        Me.lblTitle.TabIndex = 26
        '
        'TRDReference
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(772, 435)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.lblLevel)
        Me.Controls.Add(Me.txtLevel)
        Me.Controls.Add(Me.AutoMarkerButton)
        Me.Controls.Add(Me.ProfilePanel)
        Me.KeyPreview = True
        Me.Name = "TRDReference"
        Me.Text = "参照試料処理"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ProfilePanel As System.Windows.Forms.Panel
    Friend WithEvents AutoMarkerButton As System.Windows.Forms.Button
    Friend WithEvents txtLevel As System.Windows.Forms.TextBox
    Friend WithEvents lblLevel As System.Windows.Forms.Label
    Friend WithEvents lblTitle As System.Windows.Forms.Label
End Class
