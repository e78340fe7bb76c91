<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainEXM
    Inherits System.Windows.Forms.UserControl

    'UserControl はコンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainEXM))
        Me.ManualFrame = New System.Windows.Forms.Panel()
        Me.MainPanel = New System.Windows.Forms.Panel()
        Me.dgvReport2 = New System.Windows.Forms.DataGridView()
        Me.dgvReport1 = New System.Windows.Forms.DataGridView()
        Me.CameraPanel = New System.Windows.Forms.PictureBox()
        Me.SaveButton = New System.Windows.Forms.Button()
        Me.StopButton = New System.Windows.Forms.Button()
        Me.PrintButton = New System.Windows.Forms.Button()
        Me.ResultMessage = New System.Windows.Forms.Label()
        Me.StartButton = New System.Windows.Forms.Button()
        CType(Me.dgvReport2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvReport1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CameraPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ManualFrame
        '
        Me.ManualFrame.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ManualFrame.Location = New System.Drawing.Point(9, 174)
        Me.ManualFrame.Name = "ManualFrame"
        Me.ManualFrame.Size = New System.Drawing.Size(156, 67)
        Me.ManualFrame.TabIndex = 53
        '
        'MainPanel
        '
        Me.MainPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MainPanel.Location = New System.Drawing.Point(7, 249)
        Me.MainPanel.Name = "MainPanel"
        Me.MainPanel.Size = New System.Drawing.Size(595, 235)
        Me.MainPanel.TabIndex = 52
        '
        'dgvReport2
        '
        Me.dgvReport2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvReport2.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvReport2.Location = New System.Drawing.Point(609, 14)
        Me.dgvReport2.Name = "dgvReport2"
        Me.dgvReport2.RowTemplate.Height = 21
        Me.dgvReport2.Size = New System.Drawing.Size(236, 228)
        Me.dgvReport2.TabIndex = 51
        '
        'dgvReport1
        '
        Me.dgvReport1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
        Me.dgvReport1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvReport1.Location = New System.Drawing.Point(172, 14)
        Me.dgvReport1.Name = "dgvReport1"
        Me.dgvReport1.RowTemplate.Height = 21
        Me.dgvReport1.Size = New System.Drawing.Size(431, 228)
        Me.dgvReport1.TabIndex = 50
        '
        'CameraPanel
        '
        Me.CameraPanel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CameraPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.CameraPanel.Location = New System.Drawing.Point(605, 249)
        Me.CameraPanel.Name = "CameraPanel"
        Me.CameraPanel.Size = New System.Drawing.Size(236, 236)
        Me.CameraPanel.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.CameraPanel.TabIndex = 49
        Me.CameraPanel.TabStop = False
        '
        'SaveButton
        '
        Me.SaveButton.Enabled = False
        Me.SaveButton.Location = New System.Drawing.Point(101, 100)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(65, 27)
        Me.SaveButton.TabIndex = 47
        Me.SaveButton.Text = "保存"
        Me.SaveButton.UseVisualStyleBackColor = True
        '
        'StopButton
        '
        Me.StopButton.Enabled = False
        Me.StopButton.Location = New System.Drawing.Point(101, 133)
        Me.StopButton.Name = "StopButton"
        Me.StopButton.Size = New System.Drawing.Size(65, 27)
        Me.StopButton.TabIndex = 45
        Me.StopButton.Text = "停止"
        Me.StopButton.UseVisualStyleBackColor = True
        '
        'PrintButton
        '
        Me.PrintButton.Location = New System.Drawing.Point(101, 67)
        Me.PrintButton.Name = "PrintButton"
        Me.PrintButton.Size = New System.Drawing.Size(65, 27)
        Me.PrintButton.TabIndex = 46
        Me.PrintButton.Text = "印刷"
        Me.PrintButton.UseVisualStyleBackColor = True
        '
        'ResultMessage
        '
        Me.ResultMessage.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ResultMessage.Font = New System.Drawing.Font("Microsoft Sans Serif", 48.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ResultMessage.ForeColor = System.Drawing.Color.Black
        Me.ResultMessage.Location = New System.Drawing.Point(9, 14)
        Me.ResultMessage.Name = "ResultMessage"
        Me.ResultMessage.Size = New System.Drawing.Size(157, 40)
        Me.ResultMessage.TabIndex = 48
        Me.ResultMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'StartButton
        '
        Me.StartButton.Image = CType(resources.GetObject("StartButton.Image"), System.Drawing.Image)
        Me.StartButton.Location = New System.Drawing.Point(7, 67)
        Me.StartButton.Name = "StartButton"
        Me.StartButton.Size = New System.Drawing.Size(88, 93)
        Me.StartButton.TabIndex = 44
        Me.StartButton.Text = "分析測定"
        Me.StartButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.StartButton.UseVisualStyleBackColor = True
        '
        'MainEXM
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ManualFrame)
        Me.Controls.Add(Me.MainPanel)
        Me.Controls.Add(Me.dgvReport2)
        Me.Controls.Add(Me.dgvReport1)
        Me.Controls.Add(Me.CameraPanel)
        Me.Controls.Add(Me.SaveButton)
        Me.Controls.Add(Me.StopButton)
        Me.Controls.Add(Me.PrintButton)
        Me.Controls.Add(Me.ResultMessage)
        Me.Controls.Add(Me.StartButton)
        Me.Name = "MainEXM"
        Me.Size = New System.Drawing.Size(853, 499)
        CType(Me.dgvReport2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvReport1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CameraPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ManualFrame As System.Windows.Forms.Panel
    Friend WithEvents MainPanel As System.Windows.Forms.Panel
    Friend WithEvents dgvReport2 As System.Windows.Forms.DataGridView
    Friend WithEvents dgvReport1 As System.Windows.Forms.DataGridView
    Friend WithEvents CameraPanel As System.Windows.Forms.PictureBox
    Friend WithEvents SaveButton As System.Windows.Forms.Button
    Friend WithEvents StopButton As System.Windows.Forms.Button
    Friend WithEvents PrintButton As System.Windows.Forms.Button
    Friend WithEvents ResultMessage As System.Windows.Forms.Label
    Friend WithEvents StartButton As System.Windows.Forms.Button

End Class
