Partial Class frm3D
    Inherits frmParent

    'Form は、コンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    Friend WithEvents comEnd As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents cmdRun As System.Windows.Forms.Button
    Friend WithEvents btnFile As System.Windows.Forms.Button
    Friend WithEvents lblRoute As System.Windows.Forms.Label
    Friend WithEvents lblEye As System.Windows.Forms.Label
    Friend WithEvents lblValue As System.Windows.Forms.Label
    Friend WithEvents scrEye As System.Windows.Forms.VScrollBar
    Friend WithEvents scrValue As System.Windows.Forms.VScrollBar
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents pctPrint As System.Windows.Forms.PictureBox
    Friend WithEvents scrRoute As System.Windows.Forms.HScrollBar
    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm3D))
        Me.comEnd = New System.Windows.Forms.Button
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.cmdRun = New System.Windows.Forms.Button
        Me.btnFile = New System.Windows.Forms.Button
        Me.lblRoute = New System.Windows.Forms.Label
        Me.lblEye = New System.Windows.Forms.Label
        Me.lblValue = New System.Windows.Forms.Label
        Me.scrEye = New System.Windows.Forms.VScrollBar
        Me.scrValue = New System.Windows.Forms.VScrollBar
        Me.scrRoute = New System.Windows.Forms.HScrollBar
        Me.btnSave = New System.Windows.Forms.Button
        Me.pctPrint = New System.Windows.Forms.PictureBox
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pctPrint, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'comEnd
        '
        Me.comEnd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comEnd.Location = New System.Drawing.Point(521, 394)
        Me.comEnd.Name = "comEnd"
        Me.comEnd.Size = New System.Drawing.Size(56, 24)
        Me.comEnd.TabIndex = 5
        Me.comEnd.Text = "Quit"
        '
        'PictureBox1
        '
        Me.PictureBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox1.Location = New System.Drawing.Point(16, 8)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(464, 416)
        Me.PictureBox1.TabIndex = 1
        Me.PictureBox1.TabStop = False
        '
        'cmdRun
        '
        Me.cmdRun.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.cmdRun.Location = New System.Drawing.Point(521, 354)
        Me.cmdRun.Name = "cmdRun"
        Me.cmdRun.Size = New System.Drawing.Size(56, 24)
        Me.cmdRun.TabIndex = 2
        Me.cmdRun.Text = "RUN"
        Me.cmdRun.Visible = False
        '
        'btnFile
        '
        Me.btnFile.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.btnFile.Location = New System.Drawing.Point(505, 12)
        Me.btnFile.Name = "btnFile"
        Me.btnFile.Size = New System.Drawing.Size(72, 27)
        Me.btnFile.TabIndex = 1
        Me.btnFile.Text = "File"
        '
        'lblRoute
        '
        Me.lblRoute.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.lblRoute.AutoSize = True
        Me.lblRoute.Location = New System.Drawing.Point(519, 303)
        Me.lblRoute.Name = "lblRoute"
        Me.lblRoute.Size = New System.Drawing.Size(44, 12)
        Me.lblRoute.TabIndex = 5
        Me.lblRoute.Text = "rotation"
        '
        'lblEye
        '
        Me.lblEye.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.lblEye.AutoSize = True
        Me.lblEye.Location = New System.Drawing.Point(499, 126)
        Me.lblEye.Name = "lblEye"
        Me.lblEye.Size = New System.Drawing.Size(30, 24)
        Me.lblEye.TabIndex = 6
        Me.lblEye.Text = "View" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "point"
        '
        'lblValue
        '
        Me.lblValue.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.lblValue.AutoSize = True
        Me.lblValue.Location = New System.Drawing.Point(555, 133)
        Me.lblValue.Name = "lblValue"
        Me.lblValue.Size = New System.Drawing.Size(32, 12)
        Me.lblValue.TabIndex = 6
        Me.lblValue.Text = "scale"
        '
        'scrEye
        '
        Me.scrEye.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.scrEye.LargeChange = 18
        Me.scrEye.Location = New System.Drawing.Point(505, 158)
        Me.scrEye.Maximum = 98
        Me.scrEye.Name = "scrEye"
        Me.scrEye.Size = New System.Drawing.Size(16, 112)
        Me.scrEye.TabIndex = 2
        Me.scrEye.TabStop = True
        Me.scrEye.Value = 30
        '
        'scrValue
        '
        Me.scrValue.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.scrValue.LargeChange = 7
        Me.scrValue.Location = New System.Drawing.Point(561, 158)
        Me.scrValue.Maximum = 50
        Me.scrValue.Minimum = 5
        Me.scrValue.Name = "scrValue"
        Me.scrValue.Size = New System.Drawing.Size(16, 112)
        Me.scrValue.TabIndex = 3
        Me.scrValue.TabStop = True
        Me.scrValue.Value = 10
        '
        'scrRoute
        '
        Me.scrRoute.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.scrRoute.LargeChange = 90
        Me.scrRoute.Location = New System.Drawing.Point(493, 321)
        Me.scrRoute.Maximum = 389
        Me.scrRoute.Name = "scrRoute"
        Me.scrRoute.Size = New System.Drawing.Size(88, 16)
        Me.scrRoute.TabIndex = 4
        Me.scrRoute.TabStop = True
        '
        'btnSave
        '
        Me.btnSave.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.btnSave.Location = New System.Drawing.Point(505, 60)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(72, 27)
        Me.btnSave.TabIndex = 7
        Me.btnSave.Text = "Save Image"
        '
        'pctPrint
        '
        Me.pctPrint.Location = New System.Drawing.Point(486, 346)
        Me.pctPrint.Name = "pctPrint"
        Me.pctPrint.Size = New System.Drawing.Size(34, 32)
        Me.pctPrint.TabIndex = 8
        Me.pctPrint.TabStop = False
        Me.pctPrint.Visible = False
        '
        'frm3D
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.ClientSize = New System.Drawing.Size(600, 430)
        Me.Controls.Add(Me.pctPrint)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.scrRoute)
        Me.Controls.Add(Me.scrEye)
        Me.Controls.Add(Me.lblEye)
        Me.Controls.Add(Me.lblRoute)
        Me.Controls.Add(Me.cmdRun)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.comEnd)
        Me.Controls.Add(Me.btnFile)
        Me.Controls.Add(Me.lblValue)
        Me.Controls.Add(Me.scrValue)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frm3D"
        Me.Text = "PoleFigure 3D"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pctPrint, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
