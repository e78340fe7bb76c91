Option Strict On

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Machine3RD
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Machine3RD))
        Me.SCGroup = New System.Windows.Forms.GroupBox()
        Me.MeasurePHAButton = New System.Windows.Forms.Button()
        Me.MeasureHVButton = New System.Windows.Forms.Button()
        Me.CounterButton = New System.Windows.Forms.Button()
        Me.MachineGroup = New System.Windows.Forms.GroupBox()
        Me.CalibrationButton = New System.Windows.Forms.Button()
        Me.MachineButton = New System.Windows.Forms.Button()
        Me.XGAgingButton = New System.Windows.Forms.Button()
        Me.XGGroup = New System.Windows.Forms.GroupBox()
        Me.SCGroup.SuspendLayout()
        Me.MachineGroup.SuspendLayout()
        Me.XGGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'SCGroup
        '
        Me.SCGroup.Controls.Add(Me.MeasurePHAButton)
        Me.SCGroup.Controls.Add(Me.MeasureHVButton)
        Me.SCGroup.Controls.Add(Me.CounterButton)
        Me.SCGroup.Location = New System.Drawing.Point(258, 12)
        Me.SCGroup.Name = "SCGroup"
        Me.SCGroup.Size = New System.Drawing.Size(230, 113)
        Me.SCGroup.TabIndex = 2
        Me.SCGroup.TabStop = False
        Me.SCGroup.Text = "SC"
        '
        'MeasurePHAButton
        '
        Me.MeasurePHAButton.Image = CType(resources.GetObject("MeasurePHAButton.Image"), System.Drawing.Image)
        Me.MeasurePHAButton.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.MeasurePHAButton.Location = New System.Drawing.Point(152, 18)
        Me.MeasurePHAButton.Name = "MeasurePHAButton"
        Me.MeasurePHAButton.Size = New System.Drawing.Size(67, 85)
        Me.MeasurePHAButton.TabIndex = 2
        Me.MeasurePHAButton.Text = "PHA測定"
        Me.MeasurePHAButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.MeasurePHAButton.UseVisualStyleBackColor = True
        '
        'MeasureHVButton
        '
        Me.MeasureHVButton.Image = CType(resources.GetObject("MeasureHVButton.Image"), System.Drawing.Image)
        Me.MeasureHVButton.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.MeasureHVButton.Location = New System.Drawing.Point(79, 18)
        Me.MeasureHVButton.Name = "MeasureHVButton"
        Me.MeasureHVButton.Size = New System.Drawing.Size(67, 85)
        Me.MeasureHVButton.TabIndex = 1
        Me.MeasureHVButton.Text = "HV測定"
        Me.MeasureHVButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.MeasureHVButton.UseVisualStyleBackColor = True
        '
        'CounterButton
        '
        Me.CounterButton.Image = CType(resources.GetObject("CounterButton.Image"), System.Drawing.Image)
        Me.CounterButton.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.CounterButton.Location = New System.Drawing.Point(6, 18)
        Me.CounterButton.Name = "CounterButton"
        Me.CounterButton.Size = New System.Drawing.Size(67, 85)
        Me.CounterButton.TabIndex = 0
        Me.CounterButton.Text = "カウンター"
        Me.CounterButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.CounterButton.UseVisualStyleBackColor = True
        '
        'MachineGroup
        '
        Me.MachineGroup.Controls.Add(Me.CalibrationButton)
        Me.MachineGroup.Controls.Add(Me.MachineButton)
        Me.MachineGroup.Location = New System.Drawing.Point(101, 12)
        Me.MachineGroup.Name = "MachineGroup"
        Me.MachineGroup.Size = New System.Drawing.Size(151, 113)
        Me.MachineGroup.TabIndex = 1
        Me.MachineGroup.TabStop = False
        Me.MachineGroup.Text = "装置（補正）"
        '
        'CalibrationButton
        '
        Me.CalibrationButton.Image = CType(resources.GetObject("CalibrationButton.Image"), System.Drawing.Image)
        Me.CalibrationButton.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.CalibrationButton.Location = New System.Drawing.Point(78, 18)
        Me.CalibrationButton.Name = "CalibrationButton"
        Me.CalibrationButton.Size = New System.Drawing.Size(67, 85)
        Me.CalibrationButton.TabIndex = 1
        Me.CalibrationButton.Text = "装置校正"
        Me.CalibrationButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.CalibrationButton.UseVisualStyleBackColor = True
        '
        'MachineButton
        '
        Me.MachineButton.Image = CType(resources.GetObject("MachineButton.Image"), System.Drawing.Image)
        Me.MachineButton.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.MachineButton.Location = New System.Drawing.Point(6, 18)
        Me.MachineButton.Name = "MachineButton"
        Me.MachineButton.Size = New System.Drawing.Size(67, 85)
        Me.MachineButton.TabIndex = 0
        Me.MachineButton.Text = "装置駆動"
        Me.MachineButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.MachineButton.UseVisualStyleBackColor = True
        '
        'XGAgingButton
        '
        Me.XGAgingButton.Image = CType(resources.GetObject("XGAgingButton.Image"), System.Drawing.Image)
        Me.XGAgingButton.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.XGAgingButton.Location = New System.Drawing.Point(6, 18)
        Me.XGAgingButton.Name = "XGAgingButton"
        Me.XGAgingButton.Size = New System.Drawing.Size(67, 85)
        Me.XGAgingButton.TabIndex = 0
        Me.XGAgingButton.Text = "XGエージング"
        Me.XGAgingButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.XGAgingButton.UseVisualStyleBackColor = True
        '
        'XGGroup
        '
        Me.XGGroup.Controls.Add(Me.XGAgingButton)
        Me.XGGroup.Location = New System.Drawing.Point(12, 12)
        Me.XGGroup.Name = "XGGroup"
        Me.XGGroup.Size = New System.Drawing.Size(83, 113)
        Me.XGGroup.TabIndex = 0
        Me.XGGroup.TabStop = False
        Me.XGGroup.Text = "X線"
        '
        'Machine3RD
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(497, 129)
        Me.Controls.Add(Me.XGGroup)
        Me.Controls.Add(Me.SCGroup)
        Me.Controls.Add(Me.MachineGroup)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Name = "Machine3RD"
        Me.Text = "装置設定"
        Me.SCGroup.ResumeLayout(False)
        Me.MachineGroup.ResumeLayout(False)
        Me.XGGroup.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SCGroup As System.Windows.Forms.GroupBox
    Friend WithEvents MeasurePHAButton As System.Windows.Forms.Button
    Friend WithEvents MeasureHVButton As System.Windows.Forms.Button
    Friend WithEvents CounterButton As System.Windows.Forms.Button
    Friend WithEvents MachineGroup As System.Windows.Forms.GroupBox
    Friend WithEvents CalibrationButton As System.Windows.Forms.Button
    Friend WithEvents XGAgingButton As System.Windows.Forms.Button
    Friend WithEvents MachineButton As System.Windows.Forms.Button
    Friend WithEvents XGGroup As System.Windows.Forms.GroupBox
End Class
