<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MeasureEndEXM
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MeasureEndEXM))
        Me.OKButton = New System.Windows.Forms.Button
        Me.MeasureEndMessage = New System.Windows.Forms.Label
        Me.SampleMessage = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'OKButton
        '
        Me.OKButton.Location = New System.Drawing.Point(123, 103)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(50, 31)
        Me.OKButton.TabIndex = 0
        Me.OKButton.Text = "OK"
        Me.OKButton.UseVisualStyleBackColor = True
        '
        'MeasureEndMessage
        '
        Me.MeasureEndMessage.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.MeasureEndMessage.Location = New System.Drawing.Point(12, 18)
        Me.MeasureEndMessage.Name = "MeasureEndMessage"
        Me.MeasureEndMessage.Size = New System.Drawing.Size(275, 23)
        Me.MeasureEndMessage.TabIndex = 1
        Me.MeasureEndMessage.Text = "測定が完了しました"
        Me.MeasureEndMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'SampleMessage
        '
        Me.SampleMessage.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.SampleMessage.Location = New System.Drawing.Point(12, 52)
        Me.SampleMessage.Name = "SampleMessage"
        Me.SampleMessage.Size = New System.Drawing.Size(275, 23)
        Me.SampleMessage.TabIndex = 2
        Me.SampleMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'EXMMeasureEnd
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(299, 146)
        Me.ControlBox = False
        Me.Controls.Add(Me.SampleMessage)
        Me.Controls.Add(Me.MeasureEndMessage)
        Me.Controls.Add(Me.OKButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "EXMMeasureEnd"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "測定処理"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents MeasureEndMessage As System.Windows.Forms.Label
    Friend WithEvents SampleMessage As System.Windows.Forms.Label
End Class
