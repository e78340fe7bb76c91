<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TRDProfile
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
        Me.Panel0 = New System.Windows.Forms.Panel()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.grpBG = New System.Windows.Forms.GroupBox()
        Me.cmbBGLine = New System.Windows.Forms.ComboBox()
        Me.txtBGParam = New System.Windows.Forms.TextBox()
        Me.rdbBGTypeB = New System.Windows.Forms.RadioButton()
        Me.rdbBGTypeA = New System.Windows.Forms.RadioButton()
        Me.txtBGNumber = New System.Windows.Forms.TextBox()
        Me.txtBGPoint = New System.Windows.Forms.TextBox()
        Me.lblBGNumber2 = New System.Windows.Forms.Label()
        Me.lblBGNumber = New System.Windows.Forms.Label()
        Me.lblBGPoint = New System.Windows.Forms.Label()
        Me.grpSM = New System.Windows.Forms.GroupBox()
        Me.txtSMNumber = New System.Windows.Forms.TextBox()
        Me.txtSMPoint = New System.Windows.Forms.TextBox()
        Me.lblSMNumber2 = New System.Windows.Forms.Label()
        Me.lblSMNumber = New System.Windows.Forms.Label()
        Me.lblSMPoint = New System.Windows.Forms.Label()
        Me.AnalysisButton = New System.Windows.Forms.Button()
        Me.AllAnalisysButton = New System.Windows.Forms.Button()
        Me.NextButton = New System.Windows.Forms.Button()
        Me.PrevButton = New System.Windows.Forms.Button()
        Me.AllZoomCheck = New System.Windows.Forms.CheckBox()
        Me.lblFileNameTitle = New System.Windows.Forms.Label()
        Me.lblFileName = New System.Windows.Forms.Label()
        Me.ProfileCheck = New System.Windows.Forms.CheckBox()
        Me.Panel0.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.grpBG.SuspendLayout()
        Me.grpSM.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel0
        '
        Me.Panel0.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel0.Controls.Add(Me.Panel4)
        Me.Panel0.Controls.Add(Me.Panel3)
        Me.Panel0.Controls.Add(Me.Panel2)
        Me.Panel0.Controls.Add(Me.Panel1)
        Me.Panel0.Location = New System.Drawing.Point(12, 68)
        Me.Panel0.Name = "Panel0"
        Me.Panel0.Size = New System.Drawing.Size(399, 371)
        Me.Panel0.TabIndex = 3
        '
        'Panel4
        '
        Me.Panel4.Location = New System.Drawing.Point(20, 279)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(280, 68)
        Me.Panel4.TabIndex = 7
        Me.Panel4.Visible = False
        '
        'Panel3
        '
        Me.Panel3.Location = New System.Drawing.Point(20, 192)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(280, 68)
        Me.Panel3.TabIndex = 6
        Me.Panel3.Visible = False
        '
        'Panel2
        '
        Me.Panel2.Location = New System.Drawing.Point(20, 117)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(280, 68)
        Me.Panel2.TabIndex = 5
        Me.Panel2.Visible = False
        '
        'Panel1
        '
        Me.Panel1.Location = New System.Drawing.Point(20, 18)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(280, 83)
        Me.Panel1.TabIndex = 4
        Me.Panel1.Visible = False
        '
        'Panel5
        '
        Me.Panel5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel5.Controls.Add(Me.grpBG)
        Me.Panel5.Controls.Add(Me.grpSM)
        Me.Panel5.Location = New System.Drawing.Point(422, 68)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(253, 298)
        Me.Panel5.TabIndex = 4
        '
        'grpBG
        '
        Me.grpBG.Controls.Add(Me.cmbBGLine)
        Me.grpBG.Controls.Add(Me.txtBGParam)
        Me.grpBG.Controls.Add(Me.rdbBGTypeB)
        Me.grpBG.Controls.Add(Me.rdbBGTypeA)
        Me.grpBG.Controls.Add(Me.txtBGNumber)
        Me.grpBG.Controls.Add(Me.txtBGPoint)
        Me.grpBG.Controls.Add(Me.lblBGNumber2)
        Me.grpBG.Controls.Add(Me.lblBGNumber)
        Me.grpBG.Controls.Add(Me.lblBGPoint)
        Me.grpBG.Location = New System.Drawing.Point(12, 74)
        Me.grpBG.Name = "grpBG"
        Me.grpBG.Size = New System.Drawing.Size(223, 193)
        Me.grpBG.TabIndex = 7
        Me.grpBG.TabStop = False
        Me.grpBG.Text = "バックグランド"
        '
        'cmbBGLine
        '
        Me.cmbBGLine.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBGLine.Enabled = False
        Me.cmbBGLine.FormattingEnabled = True
        Me.cmbBGLine.Items.AddRange(New Object() {"Spline", "1", "2"})
        Me.cmbBGLine.Location = New System.Drawing.Point(16, 133)
        Me.cmbBGLine.Name = "cmbBGLine"
        Me.cmbBGLine.Size = New System.Drawing.Size(121, 20)
        Me.cmbBGLine.TabIndex = 5
        '
        'txtBGParam
        '
        Me.txtBGParam.Enabled = False
        Me.txtBGParam.Location = New System.Drawing.Point(16, 159)
        Me.txtBGParam.Name = "txtBGParam"
        Me.txtBGParam.Size = New System.Drawing.Size(198, 19)
        Me.txtBGParam.TabIndex = 4
        Me.txtBGParam.Text = "5,10,15,20,25,30"
        '
        'rdbBGTypeB
        '
        Me.rdbBGTypeB.AutoSize = True
        Me.rdbBGTypeB.Location = New System.Drawing.Point(15, 106)
        Me.rdbBGTypeB.Name = "rdbBGTypeB"
        Me.rdbBGTypeB.Size = New System.Drawing.Size(67, 16)
        Me.rdbBGTypeB.TabIndex = 3
        Me.rdbBGTypeB.Text = "TYPE　B"
        Me.rdbBGTypeB.UseVisualStyleBackColor = True
        '
        'rdbBGTypeA
        '
        Me.rdbBGTypeA.AutoSize = True
        Me.rdbBGTypeA.Checked = True
        Me.rdbBGTypeA.Location = New System.Drawing.Point(15, 20)
        Me.rdbBGTypeA.Name = "rdbBGTypeA"
        Me.rdbBGTypeA.Size = New System.Drawing.Size(67, 16)
        Me.rdbBGTypeA.TabIndex = 2
        Me.rdbBGTypeA.TabStop = True
        Me.rdbBGTypeA.Text = "TYPE　A"
        Me.rdbBGTypeA.UseVisualStyleBackColor = True
        '
        'txtBGNumber
        '
        Me.txtBGNumber.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.txtBGNumber.Location = New System.Drawing.Point(70, 70)
        Me.txtBGNumber.Name = "txtBGNumber"
        Me.txtBGNumber.Size = New System.Drawing.Size(68, 19)
        Me.txtBGNumber.TabIndex = 1
        Me.txtBGNumber.Text = "100"
        Me.txtBGNumber.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtBGPoint
        '
        Me.txtBGPoint.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.txtBGPoint.Location = New System.Drawing.Point(70, 47)
        Me.txtBGPoint.Name = "txtBGPoint"
        Me.txtBGPoint.Size = New System.Drawing.Size(68, 19)
        Me.txtBGPoint.TabIndex = 1
        Me.txtBGPoint.Text = "51"
        Me.txtBGPoint.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblBGNumber2
        '
        Me.lblBGNumber2.AutoSize = True
        Me.lblBGNumber2.Location = New System.Drawing.Point(144, 73)
        Me.lblBGNumber2.Name = "lblBGNumber2"
        Me.lblBGNumber2.Size = New System.Drawing.Size(51, 12)
        Me.lblBGNumber2.TabIndex = 0
        Me.lblBGNumber2.Text = "(0=None)"
        '
        'lblBGNumber
        '
        Me.lblBGNumber.AutoSize = True
        Me.lblBGNumber.Location = New System.Drawing.Point(11, 73)
        Me.lblBGNumber.Name = "lblBGNumber"
        Me.lblBGNumber.Size = New System.Drawing.Size(29, 12)
        Me.lblBGNumber.TabIndex = 0
        Me.lblBGNumber.Text = "回数"
        '
        'lblBGPoint
        '
        Me.lblBGPoint.AutoSize = True
        Me.lblBGPoint.Location = New System.Drawing.Point(11, 50)
        Me.lblBGPoint.Name = "lblBGPoint"
        Me.lblBGPoint.Size = New System.Drawing.Size(41, 12)
        Me.lblBGPoint.TabIndex = 0
        Me.lblBGPoint.Text = "ポイント"
        '
        'grpSM
        '
        Me.grpSM.Controls.Add(Me.txtSMNumber)
        Me.grpSM.Controls.Add(Me.txtSMPoint)
        Me.grpSM.Controls.Add(Me.lblSMNumber2)
        Me.grpSM.Controls.Add(Me.lblSMNumber)
        Me.grpSM.Controls.Add(Me.lblSMPoint)
        Me.grpSM.Location = New System.Drawing.Point(12, 4)
        Me.grpSM.Name = "grpSM"
        Me.grpSM.Size = New System.Drawing.Size(223, 64)
        Me.grpSM.TabIndex = 4
        Me.grpSM.TabStop = False
        Me.grpSM.Text = "スムージング"
        '
        'txtSMNumber
        '
        Me.txtSMNumber.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.txtSMNumber.Location = New System.Drawing.Point(70, 38)
        Me.txtSMNumber.Name = "txtSMNumber"
        Me.txtSMNumber.Size = New System.Drawing.Size(68, 19)
        Me.txtSMNumber.TabIndex = 1
        Me.txtSMNumber.Text = "10"
        Me.txtSMNumber.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtSMPoint
        '
        Me.txtSMPoint.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.txtSMPoint.Location = New System.Drawing.Point(70, 15)
        Me.txtSMPoint.Name = "txtSMPoint"
        Me.txtSMPoint.Size = New System.Drawing.Size(68, 19)
        Me.txtSMPoint.TabIndex = 1
        Me.txtSMPoint.Text = "5"
        Me.txtSMPoint.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblSMNumber2
        '
        Me.lblSMNumber2.AutoSize = True
        Me.lblSMNumber2.Location = New System.Drawing.Point(144, 41)
        Me.lblSMNumber2.Name = "lblSMNumber2"
        Me.lblSMNumber2.Size = New System.Drawing.Size(51, 12)
        Me.lblSMNumber2.TabIndex = 0
        Me.lblSMNumber2.Text = "(0=None)"
        '
        'lblSMNumber
        '
        Me.lblSMNumber.AutoSize = True
        Me.lblSMNumber.Location = New System.Drawing.Point(11, 41)
        Me.lblSMNumber.Name = "lblSMNumber"
        Me.lblSMNumber.Size = New System.Drawing.Size(29, 12)
        Me.lblSMNumber.TabIndex = 0
        Me.lblSMNumber.Text = "回数"
        '
        'lblSMPoint
        '
        Me.lblSMPoint.AutoSize = True
        Me.lblSMPoint.Location = New System.Drawing.Point(11, 18)
        Me.lblSMPoint.Name = "lblSMPoint"
        Me.lblSMPoint.Size = New System.Drawing.Size(41, 12)
        Me.lblSMPoint.TabIndex = 0
        Me.lblSMPoint.Text = "ポイント"
        '
        'AnalysisButton
        '
        Me.AnalysisButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AnalysisButton.Enabled = False
        Me.AnalysisButton.Location = New System.Drawing.Point(600, 27)
        Me.AnalysisButton.Name = "AnalysisButton"
        Me.AnalysisButton.Size = New System.Drawing.Size(70, 29)
        Me.AnalysisButton.TabIndex = 13
        Me.AnalysisButton.Text = "計算"
        Me.AnalysisButton.UseVisualStyleBackColor = True
        '
        'AllAnalisysButton
        '
        Me.AllAnalisysButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AllAnalisysButton.Location = New System.Drawing.Point(417, 27)
        Me.AllAnalisysButton.Name = "AllAnalisysButton"
        Me.AllAnalisysButton.Size = New System.Drawing.Size(70, 29)
        Me.AllAnalisysButton.TabIndex = 14
        Me.AllAnalisysButton.Text = "一括解析"
        Me.AllAnalisysButton.UseVisualStyleBackColor = True
        '
        'NextButton
        '
        Me.NextButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NextButton.Enabled = False
        Me.NextButton.Location = New System.Drawing.Point(608, 408)
        Me.NextButton.Name = "NextButton"
        Me.NextButton.Size = New System.Drawing.Size(62, 32)
        Me.NextButton.TabIndex = 15
        Me.NextButton.Text = "次へ"
        Me.NextButton.UseVisualStyleBackColor = True
        '
        'PrevButton
        '
        Me.PrevButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PrevButton.Enabled = False
        Me.PrevButton.Location = New System.Drawing.Point(532, 410)
        Me.PrevButton.Name = "PrevButton"
        Me.PrevButton.Size = New System.Drawing.Size(62, 30)
        Me.PrevButton.TabIndex = 16
        Me.PrevButton.Text = "前へ"
        Me.PrevButton.UseVisualStyleBackColor = True
        '
        'AllZoomCheck
        '
        Me.AllZoomCheck.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AllZoomCheck.AutoSize = True
        Me.AllZoomCheck.Enabled = False
        Me.AllZoomCheck.Location = New System.Drawing.Point(419, 414)
        Me.AllZoomCheck.Name = "AllZoomCheck"
        Me.AllZoomCheck.Size = New System.Drawing.Size(78, 16)
        Me.AllZoomCheck.TabIndex = 17
        Me.AllZoomCheck.Text = "一括ズーム"
        Me.AllZoomCheck.UseVisualStyleBackColor = True
        '
        'lblFileNameTitle
        '
        Me.lblFileNameTitle.AutoSize = True
        Me.lblFileNameTitle.Location = New System.Drawing.Point(12, 35)
        Me.lblFileNameTitle.Name = "lblFileNameTitle"
        Me.lblFileNameTitle.Size = New System.Drawing.Size(51, 12)
        Me.lblFileNameTitle.TabIndex = 18
        Me.lblFileNameTitle.Text = "ファイル名"
        '
        'lblFileName
        '
        Me.lblFileName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblFileName.BackColor = System.Drawing.SystemColors.Control
        Me.lblFileName.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblFileName.Location = New System.Drawing.Point(69, 33)
        Me.lblFileName.Name = "lblFileName"
        Me.lblFileName.Size = New System.Drawing.Size(342, 17)
        Me.lblFileName.TabIndex = 19
        Me.lblFileName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ProfileCheck
        '
        Me.ProfileCheck.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProfileCheck.AutoSize = True
        Me.ProfileCheck.Checked = True
        Me.ProfileCheck.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ProfileCheck.Enabled = False
        Me.ProfileCheck.Location = New System.Drawing.Point(419, 388)
        Me.ProfileCheck.Name = "ProfileCheck"
        Me.ProfileCheck.Size = New System.Drawing.Size(129, 16)
        Me.ProfileCheck.TabIndex = 17
        Me.ProfileCheck.Text = "Remove Background"
        Me.ProfileCheck.UseVisualStyleBackColor = True
        '
        'TRDProfile
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(687, 465)
        Me.Controls.Add(Me.lblFileName)
        Me.Controls.Add(Me.lblFileNameTitle)
        Me.Controls.Add(Me.ProfileCheck)
        Me.Controls.Add(Me.AllZoomCheck)
        Me.Controls.Add(Me.PrevButton)
        Me.Controls.Add(Me.NextButton)
        Me.Controls.Add(Me.AllAnalisysButton)
        Me.Controls.Add(Me.AnalysisButton)
        Me.Controls.Add(Me.Panel5)
        Me.Controls.Add(Me.Panel0)
        Me.KeyPreview = True
        Me.Name = "TRDProfile"
        Me.Text = "波形処理"
        Me.Panel0.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.grpBG.ResumeLayout(False)
        Me.grpBG.PerformLayout()
        Me.grpSM.ResumeLayout(False)
        Me.grpSM.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Panel0 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents grpSM As System.Windows.Forms.GroupBox
    Friend WithEvents txtSMNumber As System.Windows.Forms.TextBox
    Friend WithEvents txtSMPoint As System.Windows.Forms.TextBox
    Friend WithEvents lblSMNumber2 As System.Windows.Forms.Label
    Friend WithEvents lblSMNumber As System.Windows.Forms.Label
    Friend WithEvents lblSMPoint As System.Windows.Forms.Label
    Friend WithEvents grpBG As System.Windows.Forms.GroupBox
    Friend WithEvents cmbBGLine As System.Windows.Forms.ComboBox
    Friend WithEvents txtBGParam As System.Windows.Forms.TextBox
    Friend WithEvents rdbBGTypeB As System.Windows.Forms.RadioButton
    Friend WithEvents rdbBGTypeA As System.Windows.Forms.RadioButton
    Friend WithEvents txtBGNumber As System.Windows.Forms.TextBox
    Friend WithEvents txtBGPoint As System.Windows.Forms.TextBox
    Friend WithEvents lblBGNumber2 As System.Windows.Forms.Label
    Friend WithEvents lblBGNumber As System.Windows.Forms.Label
    Friend WithEvents lblBGPoint As System.Windows.Forms.Label
    Friend WithEvents AnalysisButton As System.Windows.Forms.Button
    Friend WithEvents AllAnalisysButton As System.Windows.Forms.Button
    Friend WithEvents NextButton As System.Windows.Forms.Button
    Friend WithEvents PrevButton As System.Windows.Forms.Button
    Friend WithEvents AllZoomCheck As System.Windows.Forms.CheckBox
    Friend WithEvents lblFileNameTitle As System.Windows.Forms.Label
    Friend WithEvents lblFileName As System.Windows.Forms.Label
    Friend WithEvents ProfileCheck As System.Windows.Forms.CheckBox
End Class
