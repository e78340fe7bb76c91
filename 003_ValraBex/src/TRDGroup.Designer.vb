<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TRDGroup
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
        Me.ProfilePanel = New System.Windows.Forms.Panel()
        Me.LevelButton = New System.Windows.Forms.Button()
        Me.BaseButton = New System.Windows.Forms.Button()
        Me.GroupButton = New System.Windows.Forms.Button()
        Me.PrevButton = New System.Windows.Forms.Button()
        Me.NextButton = New System.Windows.Forms.Button()
        Me.dgvSample = New System.Windows.Forms.DataGridView()
        Me.FolderPanel = New System.Windows.Forms.Panel()
        Me.PathPanel = New System.Windows.Forms.Panel()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        CType(Me.dgvSample, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ProfilePanel
        '
        Me.ProfilePanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.ProfilePanel.Location = New System.Drawing.Point(12, 83)
        Me.ProfilePanel.Name = "ProfilePanel"
        Me.ProfilePanel.Size = New System.Drawing.Size(414, 327)
        Me.ProfilePanel.TabIndex = 0
        '
        'LevelButton
        '
        Me.LevelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LevelButton.Location = New System.Drawing.Point(508, 26)
        Me.LevelButton.Name = "LevelButton"
        Me.LevelButton.Size = New System.Drawing.Size(72, 25)
        Me.LevelButton.TabIndex = 7
        Me.LevelButton.Text = "選択"
        Me.LevelButton.UseVisualStyleBackColor = True
        '
        'BaseButton
        '
        Me.BaseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BaseButton.Location = New System.Drawing.Point(432, 27)
        Me.BaseButton.Name = "BaseButton"
        Me.BaseButton.Size = New System.Drawing.Size(70, 25)
        Me.BaseButton.TabIndex = 7
        Me.BaseButton.Text = "基準"
        Me.BaseButton.UseVisualStyleBackColor = True
        '
        'GroupButton
        '
        Me.GroupButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupButton.Enabled = False
        Me.GroupButton.Location = New System.Drawing.Point(650, 27)
        Me.GroupButton.Name = "GroupButton"
        Me.GroupButton.Size = New System.Drawing.Size(80, 25)
        Me.GroupButton.TabIndex = 7
        Me.GroupButton.Text = "グループ化"
        Me.GroupButton.UseVisualStyleBackColor = True
        '
        'PrevButton
        '
        Me.PrevButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PrevButton.Location = New System.Drawing.Point(561, 437)
        Me.PrevButton.Name = "PrevButton"
        Me.PrevButton.Size = New System.Drawing.Size(80, 25)
        Me.PrevButton.TabIndex = 7
        Me.PrevButton.Text = "前へ"
        Me.PrevButton.UseVisualStyleBackColor = True
        '
        'NextButton
        '
        Me.NextButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NextButton.Location = New System.Drawing.Point(647, 437)
        Me.NextButton.Name = "NextButton"
        Me.NextButton.Size = New System.Drawing.Size(80, 25)
        Me.NextButton.TabIndex = 7
        Me.NextButton.Text = "次へ"
        Me.NextButton.UseVisualStyleBackColor = True
        '
        'dgvSample
        '
        Me.dgvSample.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvSample.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvSample.Location = New System.Drawing.Point(432, 61)
        Me.dgvSample.Name = "dgvSample"
        Me.dgvSample.RowTemplate.Height = 21
        Me.dgvSample.Size = New System.Drawing.Size(294, 365)
        Me.dgvSample.TabIndex = 28
        '
        'FolderPanel
        '
        Me.FolderPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FolderPanel.Location = New System.Drawing.Point(15, 425)
        Me.FolderPanel.Name = "FolderPanel"
        Me.FolderPanel.Size = New System.Drawing.Size(410, 36)
        Me.FolderPanel.TabIndex = 29
        '
        'PathPanel
        '
        Me.PathPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PathPanel.Location = New System.Drawing.Point(11, 28)
        Me.PathPanel.Name = "PathPanel"
        Me.PathPanel.Size = New System.Drawing.Size(414, 49)
        Me.PathPanel.TabIndex = 30
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(742, 24)
        Me.MenuStrip1.TabIndex = 31
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 469)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(742, 22)
        Me.StatusStrip1.TabIndex = 32
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'TRDGroup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(742, 491)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.PathPanel)
        Me.Controls.Add(Me.FolderPanel)
        Me.Controls.Add(Me.dgvSample)
        Me.Controls.Add(Me.GroupButton)
        Me.Controls.Add(Me.NextButton)
        Me.Controls.Add(Me.PrevButton)
        Me.Controls.Add(Me.BaseButton)
        Me.Controls.Add(Me.LevelButton)
        Me.Controls.Add(Me.ProfilePanel)
        Me.Controls.Add(Me.MenuStrip1)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "TRDGroup"
        Me.Text = "グループ化"
        CType(Me.dgvSample, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ProfilePanel As System.Windows.Forms.Panel
    Friend WithEvents LevelButton As System.Windows.Forms.Button
    Friend WithEvents BaseButton As System.Windows.Forms.Button
    Friend WithEvents GroupButton As System.Windows.Forms.Button
    Friend WithEvents PrevButton As System.Windows.Forms.Button
    Friend WithEvents NextButton As System.Windows.Forms.Button
    Friend WithEvents dgvSample As System.Windows.Forms.DataGridView
    Friend WithEvents FolderPanel As System.Windows.Forms.Panel
    Friend WithEvents PathPanel As System.Windows.Forms.Panel
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
End Class
