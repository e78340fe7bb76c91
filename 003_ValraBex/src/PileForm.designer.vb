<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PileForm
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
        Me.chkList = New System.Windows.Forms.CheckedListBox()
        Me.ShowNormal = New System.Windows.Forms.CheckBox()
        Me.DeleteButton = New System.Windows.Forms.Button()
        Me.StatusStrip = New System.Windows.Forms.StatusStrip()
        Me.ProfilePanel = New System.Windows.Forms.Panel()
        Me.SaveButton = New System.Windows.Forms.Button()
        Me.LoadButton = New System.Windows.Forms.Button()
        Me.NormalButton = New System.Windows.Forms.Button()
        Me.ShowSub = New System.Windows.Forms.CheckBox()
        Me.Show3D = New System.Windows.Forms.CheckBox()
        Me.SlidePanel = New System.Windows.Forms.Panel()
        Me.TransparentButton = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'chkList
        '
        Me.chkList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkList.CheckOnClick = True
        Me.chkList.FormattingEnabled = True
        Me.chkList.Location = New System.Drawing.Point(414, 35)
        Me.chkList.Name = "chkList"
        Me.chkList.Size = New System.Drawing.Size(200, 214)
        Me.chkList.TabIndex = 5
        '
        'ShowNormal
        '
        Me.ShowNormal.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ShowNormal.AutoSize = True
        Me.ShowNormal.Location = New System.Drawing.Point(414, 265)
        Me.ShowNormal.Name = "ShowNormal"
        Me.ShowNormal.Size = New System.Drawing.Size(88, 16)
        Me.ShowNormal.TabIndex = 9
        Me.ShowNormal.Text = "規格化表示 "
        Me.ShowNormal.UseVisualStyleBackColor = True
        '
        'DeleteButton
        '
        Me.DeleteButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DeleteButton.Enabled = False
        Me.DeleteButton.Location = New System.Drawing.Point(414, 8)
        Me.DeleteButton.Name = "DeleteButton"
        Me.DeleteButton.Size = New System.Drawing.Size(69, 23)
        Me.DeleteButton.TabIndex = 2
        Me.DeleteButton.Text = "削除"
        Me.DeleteButton.UseVisualStyleBackColor = True
        '
        'StatusStrip
        '
        Me.StatusStrip.Location = New System.Drawing.Point(0, 330)
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.Size = New System.Drawing.Size(625, 22)
        Me.StatusStrip.TabIndex = 10
        Me.StatusStrip.Text = "StatusStrip1"
        '
        'ProfilePanel
        '
        Me.ProfilePanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProfilePanel.Location = New System.Drawing.Point(12, 35)
        Me.ProfilePanel.Name = "ProfilePanel"
        Me.ProfilePanel.Size = New System.Drawing.Size(392, 290)
        Me.ProfilePanel.TabIndex = 4
        '
        'SaveButton
        '
        Me.SaveButton.Enabled = False
        Me.SaveButton.Location = New System.Drawing.Point(93, 9)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(76, 21)
        Me.SaveButton.TabIndex = 1
        Me.SaveButton.Text = "保存"
        Me.SaveButton.UseVisualStyleBackColor = True
        '
        'LoadButton
        '
        Me.LoadButton.Location = New System.Drawing.Point(16, 8)
        Me.LoadButton.Name = "LoadButton"
        Me.LoadButton.Size = New System.Drawing.Size(71, 21)
        Me.LoadButton.TabIndex = 0
        Me.LoadButton.Text = "読み込み"
        Me.LoadButton.UseVisualStyleBackColor = True
        '
        'NormalButton
        '
        Me.NormalButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NormalButton.Enabled = False
        Me.NormalButton.Location = New System.Drawing.Point(536, 8)
        Me.NormalButton.Name = "NormalButton"
        Me.NormalButton.Size = New System.Drawing.Size(77, 21)
        Me.NormalButton.TabIndex = 3
        Me.NormalButton.Text = "規格化"
        Me.NormalButton.UseVisualStyleBackColor = True
        '
        'ShowSub
        '
        Me.ShowSub.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ShowSub.AutoSize = True
        Me.ShowSub.Location = New System.Drawing.Point(414, 287)
        Me.ShowSub.Name = "ShowSub"
        Me.ShowSub.Size = New System.Drawing.Size(72, 16)
        Me.ShowSub.TabIndex = 8
        Me.ShowSub.Text = "差分表示"
        Me.ShowSub.UseVisualStyleBackColor = True
        '
        'Show3D
        '
        Me.Show3D.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Show3D.AutoSize = True
        Me.Show3D.Location = New System.Drawing.Point(414, 309)
        Me.Show3D.Name = "Show3D"
        Me.Show3D.Size = New System.Drawing.Size(64, 16)
        Me.Show3D.TabIndex = 7
        Me.Show3D.Text = "３D表示"
        Me.Show3D.UseVisualStyleBackColor = True
        '
        'SlidePanel
        '
        Me.SlidePanel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SlidePanel.BackColor = System.Drawing.SystemColors.Control
        Me.SlidePanel.Location = New System.Drawing.Point(544, 256)
        Me.SlidePanel.Name = "SlidePanel"
        Me.SlidePanel.Size = New System.Drawing.Size(69, 69)
        Me.SlidePanel.TabIndex = 11
        '
        'TransparentButton
        '
        Me.TransparentButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TransparentButton.AutoSize = True
        Me.TransparentButton.Location = New System.Drawing.Point(490, 309)
        Me.TransparentButton.Name = "TransparentButton"
        Me.TransparentButton.Size = New System.Drawing.Size(48, 16)
        Me.TransparentButton.TabIndex = 7
        Me.TransparentButton.Text = "透過"
        Me.TransparentButton.UseVisualStyleBackColor = True
        '
        'PileForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(625, 352)
        Me.Controls.Add(Me.SlidePanel)
        Me.Controls.Add(Me.NormalButton)
        Me.Controls.Add(Me.LoadButton)
        Me.Controls.Add(Me.SaveButton)
        Me.Controls.Add(Me.ProfilePanel)
        Me.Controls.Add(Me.DeleteButton)
        Me.Controls.Add(Me.TransparentButton)
        Me.Controls.Add(Me.Show3D)
        Me.Controls.Add(Me.ShowSub)
        Me.Controls.Add(Me.ShowNormal)
        Me.Controls.Add(Me.chkList)
        Me.Controls.Add(Me.StatusStrip)
        Me.Name = "PileForm"
        Me.Text = "重ね合わせ"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents chkList As System.Windows.Forms.CheckedListBox
    Friend WithEvents ShowNormal As System.Windows.Forms.CheckBox
    Friend WithEvents DeleteButton As System.Windows.Forms.Button
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents ProfilePanel As System.Windows.Forms.Panel
    Friend WithEvents SaveButton As System.Windows.Forms.Button
    Friend WithEvents LoadButton As System.Windows.Forms.Button
    Friend WithEvents NormalButton As System.Windows.Forms.Button
    Friend WithEvents ShowSub As System.Windows.Forms.CheckBox
    Friend WithEvents Show3D As System.Windows.Forms.CheckBox
    Friend WithEvents SlidePanel As System.Windows.Forms.Panel
    Friend WithEvents TransparentButton As System.Windows.Forms.CheckBox
End Class
