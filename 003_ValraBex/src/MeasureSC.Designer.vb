<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MeasureSC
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MeasureSC))
        Me.StopButton = New System.Windows.Forms.Button
        Me.StartButton = New System.Windows.Forms.Button
        Me.StatusStrip = New System.Windows.Forms.StatusStrip
        Me.NameStrip = New System.Windows.Forms.ToolStrip
        Me.ExcelButton = New System.Windows.Forms.Button
        Me.LogButton = New System.Windows.Forms.CheckBox
        Me.ListPanel = New System.Windows.Forms.Panel
        Me.GraphPanel = New System.Windows.Forms.Panel
        Me.MaxValue = New System.Windows.Forms.Label
        Me.ClearButton = New System.Windows.Forms.Button
        Me.ResetButton = New System.Windows.Forms.Button
        Me.NowValue = New System.Windows.Forms.Label
        Me.MainPanel = New System.Windows.Forms.Panel
        Me.SuspendLayout()
        '
        'StopButton
        '
        Me.StopButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StopButton.Enabled = False
        Me.StopButton.Image = CType(resources.GetObject("StopButton.Image"), System.Drawing.Image)
        Me.StopButton.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.StopButton.Location = New System.Drawing.Point(402, 96)
        Me.StopButton.Name = "StopButton"
        Me.StopButton.Size = New System.Drawing.Size(62, 62)
        Me.StopButton.TabIndex = 39
        Me.StopButton.Text = "停止"
        Me.StopButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.StopButton.UseVisualStyleBackColor = True
        '
        'StartButton
        '
        Me.StartButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StartButton.Image = CType(resources.GetObject("StartButton.Image"), System.Drawing.Image)
        Me.StartButton.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.StartButton.Location = New System.Drawing.Point(402, 28)
        Me.StartButton.Name = "StartButton"
        Me.StartButton.Size = New System.Drawing.Size(62, 62)
        Me.StartButton.TabIndex = 40
        Me.StartButton.Text = "開始"
        Me.StartButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.StartButton.UseVisualStyleBackColor = True
        '
        'StatusStrip
        '
        Me.StatusStrip.Location = New System.Drawing.Point(0, 464)
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.Size = New System.Drawing.Size(473, 22)
        Me.StatusStrip.TabIndex = 37
        Me.StatusStrip.Text = "StatusStrip1"
        '
        'NameStrip
        '
        Me.NameStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.NameStrip.Location = New System.Drawing.Point(0, 0)
        Me.NameStrip.Name = "NameStrip"
        Me.NameStrip.Size = New System.Drawing.Size(473, 25)
        Me.NameStrip.TabIndex = 36
        Me.NameStrip.Text = "ToolStrip1"
        '
        'ExcelButton
        '
        Me.ExcelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ExcelButton.Location = New System.Drawing.Point(11, 424)
        Me.ExcelButton.Name = "ExcelButton"
        Me.ExcelButton.Size = New System.Drawing.Size(69, 22)
        Me.ExcelButton.TabIndex = 56
        Me.ExcelButton.Text = "Excel"
        Me.ExcelButton.UseVisualStyleBackColor = True
        '
        'LogButton
        '
        Me.LogButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LogButton.AutoSize = True
        Me.LogButton.Location = New System.Drawing.Point(170, 428)
        Me.LogButton.Name = "LogButton"
        Me.LogButton.Size = New System.Drawing.Size(48, 16)
        Me.LogButton.TabIndex = 55
        Me.LogButton.Text = "記録"
        Me.LogButton.UseVisualStyleBackColor = True
        '
        'ListPanel
        '
        Me.ListPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ListPanel.Location = New System.Drawing.Point(13, 155)
        Me.ListPanel.Name = "ListPanel"
        Me.ListPanel.Size = New System.Drawing.Size(147, 262)
        Me.ListPanel.TabIndex = 53
        '
        'GraphPanel
        '
        Me.GraphPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GraphPanel.Location = New System.Drawing.Point(170, 155)
        Me.GraphPanel.Name = "GraphPanel"
        Me.GraphPanel.Size = New System.Drawing.Size(217, 262)
        Me.GraphPanel.TabIndex = 54
        '
        'MaxValue
        '
        Me.MaxValue.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MaxValue.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.MaxValue.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.MaxValue.Location = New System.Drawing.Point(83, 126)
        Me.MaxValue.Name = "MaxValue"
        Me.MaxValue.Size = New System.Drawing.Size(305, 18)
        Me.MaxValue.TabIndex = 51
        Me.MaxValue.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ClearButton
        '
        Me.ClearButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ClearButton.Location = New System.Drawing.Point(323, 424)
        Me.ClearButton.Name = "ClearButton"
        Me.ClearButton.Size = New System.Drawing.Size(65, 22)
        Me.ClearButton.TabIndex = 50
        Me.ClearButton.Text = "クリア"
        Me.ClearButton.UseVisualStyleBackColor = True
        '
        'ResetButton
        '
        Me.ResetButton.Location = New System.Drawing.Point(13, 124)
        Me.ResetButton.Name = "ResetButton"
        Me.ResetButton.Size = New System.Drawing.Size(65, 22)
        Me.ResetButton.TabIndex = 52
        Me.ResetButton.Text = "リセット"
        Me.ResetButton.UseVisualStyleBackColor = True
        '
        'NowValue
        '
        Me.NowValue.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NowValue.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.NowValue.Font = New System.Drawing.Font("MS UI Gothic", 27.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.NowValue.Location = New System.Drawing.Point(12, 74)
        Me.NowValue.Name = "NowValue"
        Me.NowValue.Size = New System.Drawing.Size(376, 43)
        Me.NowValue.TabIndex = 49
        Me.NowValue.Text = "0.00"
        Me.NowValue.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'MainPanel
        '
        Me.MainPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MainPanel.Location = New System.Drawing.Point(11, 32)
        Me.MainPanel.Name = "MainPanel"
        Me.MainPanel.Size = New System.Drawing.Size(375, 39)
        Me.MainPanel.TabIndex = 57
        '
        'MeasureSC
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(473, 486)
        Me.Controls.Add(Me.MainPanel)
        Me.Controls.Add(Me.ExcelButton)
        Me.Controls.Add(Me.LogButton)
        Me.Controls.Add(Me.ListPanel)
        Me.Controls.Add(Me.GraphPanel)
        Me.Controls.Add(Me.MaxValue)
        Me.Controls.Add(Me.ClearButton)
        Me.Controls.Add(Me.ResetButton)
        Me.Controls.Add(Me.NowValue)
        Me.Controls.Add(Me.StopButton)
        Me.Controls.Add(Me.StartButton)
        Me.Controls.Add(Me.StatusStrip)
        Me.Controls.Add(Me.NameStrip)
        Me.Name = "MeasureSC"
        Me.Text = "カウンター"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StopButton As System.Windows.Forms.Button
    Friend WithEvents StartButton As System.Windows.Forms.Button
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents NameStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents ExcelButton As System.Windows.Forms.Button
    Friend WithEvents LogButton As System.Windows.Forms.CheckBox
    Friend WithEvents ListPanel As System.Windows.Forms.Panel
    Friend WithEvents GraphPanel As System.Windows.Forms.Panel
    Friend WithEvents MaxValue As System.Windows.Forms.Label
    Friend WithEvents ClearButton As System.Windows.Forms.Button
    Friend WithEvents ResetButton As System.Windows.Forms.Button
    Friend WithEvents NowValue As System.Windows.Forms.Label
    Friend WithEvents MainPanel As System.Windows.Forms.Panel
End Class
