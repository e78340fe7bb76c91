<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MonitorXRD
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MonitorXRD))
        Me.StopButton = New System.Windows.Forms.Button()
        Me.StartButton = New System.Windows.Forms.Button()
        Me.ProfilePanel = New System.Windows.Forms.Panel()
        Me.StatusStrip = New System.Windows.Forms.StatusStrip()
        Me.NameStrip = New System.Windows.Forms.ToolStrip()
        Me.RefDataComboBox = New System.Windows.Forms.ComboBox()
        Me.RefDataTitle = New System.Windows.Forms.Label()
        Me.CameraPanel = New System.Windows.Forms.Panel()
        Me.MachinePanel = New System.Windows.Forms.Panel()
        Me.MainPanel = New System.Windows.Forms.Panel()
        Me.SuspendLayout()
        '
        'StopButton
        '
        Me.StopButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StopButton.Enabled = False
        Me.StopButton.Image = CType(resources.GetObject("StopButton.Image"), System.Drawing.Image)
        Me.StopButton.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.StopButton.Location = New System.Drawing.Point(542, 96)
        Me.StopButton.Name = "StopButton"
        Me.StopButton.Size = New System.Drawing.Size(62, 62)
        Me.StopButton.TabIndex = 8
        Me.StopButton.Text = "停止"
        Me.StopButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.StopButton.UseVisualStyleBackColor = True
        '
        'StartButton
        '
        Me.StartButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StartButton.Image = CType(resources.GetObject("StartButton.Image"), System.Drawing.Image)
        Me.StartButton.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.StartButton.Location = New System.Drawing.Point(542, 28)
        Me.StartButton.Name = "StartButton"
        Me.StartButton.Size = New System.Drawing.Size(62, 62)
        Me.StartButton.TabIndex = 9
        Me.StartButton.Text = "開始"
        Me.StartButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.StartButton.UseVisualStyleBackColor = True
        '
        'ProfilePanel
        '
        Me.ProfilePanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProfilePanel.Location = New System.Drawing.Point(12, 121)
        Me.ProfilePanel.Name = "ProfilePanel"
        Me.ProfilePanel.Size = New System.Drawing.Size(364, 373)
        Me.ProfilePanel.TabIndex = 7
        '
        'StatusStrip
        '
        Me.StatusStrip.Location = New System.Drawing.Point(0, 506)
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.Size = New System.Drawing.Size(612, 22)
        Me.StatusStrip.TabIndex = 6
        Me.StatusStrip.Text = "StatusStrip1"
        '
        'NameStrip
        '
        Me.NameStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.NameStrip.Location = New System.Drawing.Point(0, 0)
        Me.NameStrip.Name = "NameStrip"
        Me.NameStrip.Size = New System.Drawing.Size(612, 25)
        Me.NameStrip.TabIndex = 5
        Me.NameStrip.Text = "ToolStrip1"
        '
        'RefDataComboBox
        '
        Me.RefDataComboBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RefDataComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.RefDataComboBox.FormattingEnabled = True
        Me.RefDataComboBox.Location = New System.Drawing.Point(381, 139)
        Me.RefDataComboBox.Name = "RefDataComboBox"
        Me.RefDataComboBox.Size = New System.Drawing.Size(144, 20)
        Me.RefDataComboBox.TabIndex = 26
        Me.RefDataComboBox.Visible = False
        '
        'RefDataTitle
        '
        Me.RefDataTitle.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RefDataTitle.AutoSize = True
        Me.RefDataTitle.Location = New System.Drawing.Point(382, 121)
        Me.RefDataTitle.Name = "RefDataTitle"
        Me.RefDataTitle.Size = New System.Drawing.Size(57, 12)
        Me.RefDataTitle.TabIndex = 25
        Me.RefDataTitle.Text = "参照データ"
        Me.RefDataTitle.Visible = False
        '
        'CameraPanel
        '
        Me.CameraPanel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CameraPanel.Location = New System.Drawing.Point(382, 245)
        Me.CameraPanel.Name = "CameraPanel"
        Me.CameraPanel.Size = New System.Drawing.Size(152, 152)
        Me.CameraPanel.TabIndex = 28
        '
        'MachinePanel
        '
        Me.MachinePanel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MachinePanel.Location = New System.Drawing.Point(382, 403)
        Me.MachinePanel.Name = "MachinePanel"
        Me.MachinePanel.Size = New System.Drawing.Size(152, 91)
        Me.MachinePanel.TabIndex = 27
        '
        'MainPanel
        '
        Me.MainPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MainPanel.Location = New System.Drawing.Point(15, 28)
        Me.MainPanel.Name = "MainPanel"
        Me.MainPanel.Size = New System.Drawing.Size(510, 87)
        Me.MainPanel.TabIndex = 29
        '
        'MonitorXRD
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(612, 528)
        Me.Controls.Add(Me.MainPanel)
        Me.Controls.Add(Me.CameraPanel)
        Me.Controls.Add(Me.MachinePanel)
        Me.Controls.Add(Me.RefDataComboBox)
        Me.Controls.Add(Me.RefDataTitle)
        Me.Controls.Add(Me.StopButton)
        Me.Controls.Add(Me.StartButton)
        Me.Controls.Add(Me.ProfilePanel)
        Me.Controls.Add(Me.StatusStrip)
        Me.Controls.Add(Me.NameStrip)
        Me.Name = "MonitorXRD"
        Me.Text = "通常測定"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StopButton As System.Windows.Forms.Button
    Friend WithEvents StartButton As System.Windows.Forms.Button
    Friend WithEvents ProfilePanel As System.Windows.Forms.Panel
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents NameStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents RefDataComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents RefDataTitle As System.Windows.Forms.Label
    Friend WithEvents CameraPanel As System.Windows.Forms.Panel
    Friend WithEvents MachinePanel As System.Windows.Forms.Panel
    Friend WithEvents MainPanel As System.Windows.Forms.Panel
End Class
