<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PreviewForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PreviewForm))
        Me.Web = New System.Windows.Forms.WebBrowser
        Me.cmdSave = New System.Windows.Forms.Button
        Me.cmdPrint = New System.Windows.Forms.Button
        Me.cmdWord = New System.Windows.Forms.Button
        Me.cmdExcel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Web
        '
        Me.Web.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Web.Location = New System.Drawing.Point(0, 55)
        Me.Web.MinimumSize = New System.Drawing.Size(20, 20)
        Me.Web.Name = "Web"
        Me.Web.Size = New System.Drawing.Size(693, 402)
        Me.Web.TabIndex = 1
        '
        'cmdSave
        '
        Me.cmdSave.Image = CType(resources.GetObject("cmdSave.Image"), System.Drawing.Image)
        Me.cmdSave.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdSave.Location = New System.Drawing.Point(12, 8)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(113, 41)
        Me.cmdSave.TabIndex = 2
        Me.cmdSave.Text = "          保存"
        Me.cmdSave.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'cmdPrint
        '
        Me.cmdPrint.Image = CType(resources.GetObject("cmdPrint.Image"), System.Drawing.Image)
        Me.cmdPrint.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdPrint.Location = New System.Drawing.Point(131, 8)
        Me.cmdPrint.Name = "cmdPrint"
        Me.cmdPrint.Size = New System.Drawing.Size(114, 41)
        Me.cmdPrint.TabIndex = 2
        Me.cmdPrint.Text = "　　　　　印刷"
        Me.cmdPrint.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdPrint.UseVisualStyleBackColor = True
        '
        'cmdWord
        '
        Me.cmdWord.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdWord.Image = CType(resources.GetObject("cmdWord.Image"), System.Drawing.Image)
        Me.cmdWord.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdWord.Location = New System.Drawing.Point(429, 8)
        Me.cmdWord.Name = "cmdWord"
        Me.cmdWord.Size = New System.Drawing.Size(123, 41)
        Me.cmdWord.TabIndex = 2
        Me.cmdWord.Text = "          Word変換"
        Me.cmdWord.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdWord.UseVisualStyleBackColor = True
        '
        'cmdExcel
        '
        Me.cmdExcel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdExcel.Image = CType(resources.GetObject("cmdExcel.Image"), System.Drawing.Image)
        Me.cmdExcel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdExcel.Location = New System.Drawing.Point(558, 8)
        Me.cmdExcel.Name = "cmdExcel"
        Me.cmdExcel.Size = New System.Drawing.Size(123, 41)
        Me.cmdExcel.TabIndex = 2
        Me.cmdExcel.Text = "          Excel変換"
        Me.cmdExcel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdExcel.UseVisualStyleBackColor = True
        '
        'frmPreview
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(693, 457)
        Me.Controls.Add(Me.cmdExcel)
        Me.Controls.Add(Me.cmdWord)
        Me.Controls.Add(Me.cmdPrint)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.Web)
        Me.Name = "frmPreview"
        Me.Text = "印刷プレビュー"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Web As System.Windows.Forms.WebBrowser
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents cmdPrint As System.Windows.Forms.Button
    Friend WithEvents cmdWord As System.Windows.Forms.Button
    Friend WithEvents cmdExcel As System.Windows.Forms.Button
End Class
