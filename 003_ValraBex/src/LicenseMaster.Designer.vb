<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LicenseMaster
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LicenseMaster))
        Me.LicenseBox = New System.Windows.Forms.TextBox()
        Me.MakeButton = New System.Windows.Forms.Button()
        Me.FreeBox = New System.Windows.Forms.TextBox()
        Me.FreeLabel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'LicenseBox
        '
        Me.LicenseBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LicenseBox.Location = New System.Drawing.Point(12, 12)
        Me.LicenseBox.Name = "LicenseBox"
        Me.LicenseBox.Size = New System.Drawing.Size(557, 19)
        Me.LicenseBox.TabIndex = 0
        '
        'MakeButton
        '
        Me.MakeButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MakeButton.Location = New System.Drawing.Point(483, 39)
        Me.MakeButton.Name = "MakeButton"
        Me.MakeButton.Size = New System.Drawing.Size(85, 30)
        Me.MakeButton.TabIndex = 1
        Me.MakeButton.Text = "Make"
        Me.MakeButton.UseVisualStyleBackColor = True
        '
        'FreeBox
        '
        Me.FreeBox.Location = New System.Drawing.Point(46, 47)
        Me.FreeBox.Name = "FreeBox"
        Me.FreeBox.Size = New System.Drawing.Size(94, 19)
        Me.FreeBox.TabIndex = 2
        '
        'FreeLabel
        '
        Me.FreeLabel.AutoSize = True
        Me.FreeLabel.Location = New System.Drawing.Point(12, 50)
        Me.FreeLabel.Name = "FreeLabel"
        Me.FreeLabel.Size = New System.Drawing.Size(28, 12)
        Me.FreeLabel.TabIndex = 3
        Me.FreeLabel.Text = "Free"
        '
        'LicenseMaster
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(581, 77)
        Me.Controls.Add(Me.FreeLabel)
        Me.Controls.Add(Me.FreeBox)
        Me.Controls.Add(Me.MakeButton)
        Me.Controls.Add(Me.LicenseBox)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "LicenseMaster"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "MineVik"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LicenseBox As System.Windows.Forms.TextBox
    Friend WithEvents MakeButton As System.Windows.Forms.Button
    Friend WithEvents FreeBox As TextBox
    Friend WithEvents FreeLabel As Label
End Class
