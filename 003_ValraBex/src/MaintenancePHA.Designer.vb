<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MaintenancePHA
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtHV = New System.Windows.Forms.TextBox()
        Me.chkTestPulse = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtLLD = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtULD = New System.Windows.Forms.TextBox()
        Me.chkGate = New System.Windows.Forms.CheckBox()
        Me.cmdSetup = New System.Windows.Forms.Button()
        Me.lstList = New System.Windows.Forms.ListBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtTime = New System.Windows.Forms.TextBox()
        Me.cmdStart = New System.Windows.Forms.Button()
        Me.cmdStop = New System.Windows.Forms.Button()
        Me.Button10 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(73, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "HV(0-1250V)"
        '
        'txtHV
        '
        Me.txtHV.Location = New System.Drawing.Point(99, 6)
        Me.txtHV.Name = "txtHV"
        Me.txtHV.Size = New System.Drawing.Size(77, 19)
        Me.txtHV.TabIndex = 0
        Me.txtHV.Text = "0"
        Me.txtHV.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'chkTestPulse
        '
        Me.chkTestPulse.AutoSize = True
        Me.chkTestPulse.Location = New System.Drawing.Point(14, 114)
        Me.chkTestPulse.Name = "chkTestPulse"
        Me.chkTestPulse.Size = New System.Drawing.Size(124, 16)
        Me.chkTestPulse.TabIndex = 5
        Me.chkTestPulse.Text = "Test Pulse(100kHz)"
        Me.chkTestPulse.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 34)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(59, 12)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "LLD(0-5V)"
        '
        'txtLLD
        '
        Me.txtLLD.Location = New System.Drawing.Point(99, 31)
        Me.txtLLD.Name = "txtLLD"
        Me.txtLLD.Size = New System.Drawing.Size(77, 19)
        Me.txtLLD.TabIndex = 1
        Me.txtLLD.Text = "5.000"
        Me.txtLLD.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 57)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(61, 12)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "ULD(0-5V)"
        '
        'txtULD
        '
        Me.txtULD.Location = New System.Drawing.Point(99, 54)
        Me.txtULD.Name = "txtULD"
        Me.txtULD.Size = New System.Drawing.Size(77, 19)
        Me.txtULD.TabIndex = 2
        Me.txtULD.Text = "5.000"
        Me.txtULD.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'chkGate
        '
        Me.chkGate.AutoSize = True
        Me.chkGate.Location = New System.Drawing.Point(14, 86)
        Me.chkGate.Name = "chkGate"
        Me.chkGate.Size = New System.Drawing.Size(48, 16)
        Me.chkGate.TabIndex = 3
        Me.chkGate.Text = "Gate"
        Me.chkGate.UseVisualStyleBackColor = True
        '
        'cmdSetup
        '
        Me.cmdSetup.Location = New System.Drawing.Point(144, 79)
        Me.cmdSetup.Name = "cmdSetup"
        Me.cmdSetup.Size = New System.Drawing.Size(65, 38)
        Me.cmdSetup.TabIndex = 6
        Me.cmdSetup.Text = "Set"
        Me.cmdSetup.UseVisualStyleBackColor = True
        '
        'lstList
        '
        Me.lstList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstList.FormattingEnabled = True
        Me.lstList.ItemHeight = 12
        Me.lstList.Location = New System.Drawing.Point(216, 14)
        Me.lstList.Name = "lstList"
        Me.lstList.Size = New System.Drawing.Size(255, 400)
        Me.lstList.TabIndex = 6
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 267)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(56, 12)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "Time(sec)"
        '
        'txtTime
        '
        Me.txtTime.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtTime.Location = New System.Drawing.Point(99, 264)
        Me.txtTime.Name = "txtTime"
        Me.txtTime.Size = New System.Drawing.Size(77, 19)
        Me.txtTime.TabIndex = 1
        Me.txtTime.Text = "1"
        Me.txtTime.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'cmdStart
        '
        Me.cmdStart.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdStart.Location = New System.Drawing.Point(14, 309)
        Me.cmdStart.Name = "cmdStart"
        Me.cmdStart.Size = New System.Drawing.Size(95, 31)
        Me.cmdStart.TabIndex = 79
        Me.cmdStart.Text = "Start"
        Me.cmdStart.UseVisualStyleBackColor = True
        '
        'cmdStop
        '
        Me.cmdStop.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdStop.Enabled = False
        Me.cmdStop.Location = New System.Drawing.Point(130, 309)
        Me.cmdStop.Name = "cmdStop"
        Me.cmdStop.Size = New System.Drawing.Size(60, 31)
        Me.cmdStop.TabIndex = 79
        Me.cmdStop.Text = "Stop"
        Me.cmdStop.UseVisualStyleBackColor = True
        '
        'Button10
        '
        Me.Button10.Location = New System.Drawing.Point(130, 386)
        Me.Button10.Name = "Button10"
        Me.Button10.Size = New System.Drawing.Size(75, 20)
        Me.Button10.TabIndex = 84
        Me.Button10.Text = "Time"
        Me.Button10.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(79, 167)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(97, 43)
        Me.Button2.TabIndex = 86
        Me.Button2.Text = "MemTest(10min)"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'MaintenancePHA
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(483, 418)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button10)
        Me.Controls.Add(Me.cmdStop)
        Me.Controls.Add(Me.cmdStart)
        Me.Controls.Add(Me.lstList)
        Me.Controls.Add(Me.cmdSetup)
        Me.Controls.Add(Me.chkGate)
        Me.Controls.Add(Me.chkTestPulse)
        Me.Controls.Add(Me.txtULD)
        Me.Controls.Add(Me.txtLLD)
        Me.Controls.Add(Me.txtTime)
        Me.Controls.Add(Me.txtHV)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label1)
        Me.Name = "MaintenancePHA"
        Me.Text = "PHA Maintenance"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtHV As System.Windows.Forms.TextBox
    Friend WithEvents chkTestPulse As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtLLD As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtULD As System.Windows.Forms.TextBox
    Friend WithEvents chkGate As System.Windows.Forms.CheckBox
    Friend WithEvents cmdSetup As System.Windows.Forms.Button
    Friend WithEvents lstList As System.Windows.Forms.ListBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtTime As System.Windows.Forms.TextBox
    Friend WithEvents cmdStart As System.Windows.Forms.Button
    Friend WithEvents cmdStop As System.Windows.Forms.Button
    Friend WithEvents Button10 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
End Class
