<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MonitorEDF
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MonitorEDF))
        Me.ErrorLabel = New System.Windows.Forms.Label
        Me.CameraPanel = New System.Windows.Forms.PictureBox
        Me.StatusPanel = New System.Windows.Forms.PictureBox
        Me.chkTop = New System.Windows.Forms.CheckBox
        Me.chkTarget = New System.Windows.Forms.CheckBox
        CType(Me.CameraPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ErrorLabel
        '
        Me.ErrorLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ErrorLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ErrorLabel.Font = New System.Drawing.Font("MS UI Gothic", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ErrorLabel.ForeColor = System.Drawing.Color.Red
        Me.ErrorLabel.Location = New System.Drawing.Point(12, 9)
        Me.ErrorLabel.Name = "ErrorLabel"
        Me.ErrorLabel.Size = New System.Drawing.Size(385, 30)
        Me.ErrorLabel.TabIndex = 3
        Me.ErrorLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CameraPanel
        '
        Me.CameraPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CameraPanel.Location = New System.Drawing.Point(147, 46)
        Me.CameraPanel.Name = "CameraPanel"
        Me.CameraPanel.Size = New System.Drawing.Size(250, 244)
        Me.CameraPanel.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.CameraPanel.TabIndex = 5
        Me.CameraPanel.TabStop = False
        '
        'StatusPanel
        '
        Me.StatusPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.StatusPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.StatusPanel.Location = New System.Drawing.Point(12, 46)
        Me.StatusPanel.Name = "StatusPanel"
        Me.StatusPanel.Size = New System.Drawing.Size(124, 207)
        Me.StatusPanel.TabIndex = 6
        Me.StatusPanel.TabStop = False
        '
        'chkTop
        '
        Me.chkTop.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkTop.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkTop.Location = New System.Drawing.Point(12, 259)
        Me.chkTop.Name = "chkTop"
        Me.chkTop.Size = New System.Drawing.Size(48, 31)
        Me.chkTop.TabIndex = 7
        Me.chkTop.Text = "Top"
        Me.chkTop.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chkTop.UseVisualStyleBackColor = True
        '
        'chkTarget
        '
        Me.chkTarget.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkTarget.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkTarget.Location = New System.Drawing.Point(66, 259)
        Me.chkTarget.Name = "chkTarget"
        Me.chkTarget.Size = New System.Drawing.Size(70, 31)
        Me.chkTarget.TabIndex = 7
        Me.chkTarget.Text = "Target"
        Me.chkTarget.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chkTarget.UseVisualStyleBackColor = True
        '
        'MonitorEDF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(409, 302)
        Me.Controls.Add(Me.chkTarget)
        Me.Controls.Add(Me.chkTop)
        Me.Controls.Add(Me.StatusPanel)
        Me.Controls.Add(Me.CameraPanel)
        Me.Controls.Add(Me.ErrorLabel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "MonitorEDF"
        Me.Text = "装置モニター"
        CType(Me.CameraPanel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ErrorLabel As System.Windows.Forms.Label
    Friend WithEvents CameraPanel As System.Windows.Forms.PictureBox
    Friend WithEvents StatusPanel As System.Windows.Forms.PictureBox
    Friend WithEvents chkTop As System.Windows.Forms.CheckBox
    Friend WithEvents chkTarget As System.Windows.Forms.CheckBox
End Class
