<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1726")> _
Partial Class XRFControlResult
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(XRFControlResult))
        Me.ResultMessage1 = New System.Windows.Forms.Label
        Me.ResultMessage2 = New System.Windows.Forms.Label
        Me.ErrorMessage = New System.Windows.Forms.Label
        Me.ResultMessage3 = New System.Windows.Forms.Label
        Me.RetryButton = New System.Windows.Forms.Button
        Me.SuccessMessage = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'ResultMessage1
        '
        Me.ResultMessage1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ResultMessage1.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ResultMessage1.Location = New System.Drawing.Point(12, 9)
        Me.ResultMessage1.Name = "ResultMessage1"
        Me.ResultMessage1.Size = New System.Drawing.Size(265, 30)
        Me.ResultMessage1.TabIndex = 1
        Me.ResultMessage1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ResultMessage1.Visible = False
        '
        'ResultMessage2
        '
        Me.ResultMessage2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ResultMessage2.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ResultMessage2.Location = New System.Drawing.Point(12, 48)
        Me.ResultMessage2.Name = "ResultMessage2"
        Me.ResultMessage2.Size = New System.Drawing.Size(265, 31)
        Me.ResultMessage2.TabIndex = 3
        Me.ResultMessage2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ResultMessage2.Visible = False
        '
        'ErrorMessage
        '
        Me.ErrorMessage.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ErrorMessage.Location = New System.Drawing.Point(12, 143)
        Me.ErrorMessage.Name = "ErrorMessage"
        Me.ErrorMessage.Size = New System.Drawing.Size(194, 69)
        Me.ErrorMessage.TabIndex = 3
        Me.ErrorMessage.Text = "異常値が出ています。管理試料を置き直して再度測定してください。それでも異常値がでるならメー" & _
            "カに問い合わせてください。"
        Me.ErrorMessage.Visible = False
        '
        'ResultMessage3
        '
        Me.ResultMessage3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ResultMessage3.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ResultMessage3.Location = New System.Drawing.Point(12, 88)
        Me.ResultMessage3.Name = "ResultMessage3"
        Me.ResultMessage3.Size = New System.Drawing.Size(265, 33)
        Me.ResultMessage3.TabIndex = 3
        Me.ResultMessage3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ResultMessage3.Visible = False
        '
        'RetryButton
        '
        Me.RetryButton.Location = New System.Drawing.Point(219, 143)
        Me.RetryButton.Name = "RetryButton"
        Me.RetryButton.Size = New System.Drawing.Size(58, 30)
        Me.RetryButton.TabIndex = 4
        Me.RetryButton.Text = "再測定"
        Me.RetryButton.UseVisualStyleBackColor = True
        Me.RetryButton.Visible = False
        '
        'SuccessMessage
        '
        Me.SuccessMessage.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.SuccessMessage.Location = New System.Drawing.Point(12, 143)
        Me.SuccessMessage.Name = "SuccessMessage"
        Me.SuccessMessage.Size = New System.Drawing.Size(194, 69)
        Me.SuccessMessage.TabIndex = 5
        Me.SuccessMessage.Text = "管理試料の測定が終了しました。通常の測定を行ってください。"
        Me.SuccessMessage.Visible = False
        '
        'XRFControlResult
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(289, 249)
        Me.ControlBox = False
        Me.Controls.Add(Me.SuccessMessage)
        Me.Controls.Add(Me.RetryButton)
        Me.Controls.Add(Me.ErrorMessage)
        Me.Controls.Add(Me.ResultMessage3)
        Me.Controls.Add(Me.ResultMessage2)
        Me.Controls.Add(Me.ResultMessage1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "XRFControlResult"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Tag = ""
        Me.Text = "管理試料"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ResultMessage1 As System.Windows.Forms.Label
    Friend WithEvents ResultMessage2 As System.Windows.Forms.Label
    Friend WithEvents ErrorMessage As System.Windows.Forms.Label
    Friend WithEvents ResultMessage3 As System.Windows.Forms.Label
    Friend WithEvents RetryButton As System.Windows.Forms.Button
    Friend WithEvents SuccessMessage As System.Windows.Forms.Label
End Class
