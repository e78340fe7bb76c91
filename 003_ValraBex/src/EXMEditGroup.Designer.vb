<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EXMEditGroup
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EXMEditGroup))
        Me.RegisterButton = New System.Windows.Forms.Button
        Me.ElementList = New System.Windows.Forms.ListBox
        Me.dgvList = New System.Windows.Forms.DataGridView
        Me.Order1Check = New System.Windows.Forms.RadioButton
        Me.Order2Check = New System.Windows.Forms.RadioButton
        Me.OriginCheck = New System.Windows.Forms.CheckBox
        Me.StartButton = New System.Windows.Forms.Button
        Me.DataLoadButton = New System.Windows.Forms.Button
        Me.CalcButton = New System.Windows.Forms.Button
        Me.ProfilePanel = New System.Windows.Forms.Panel
        CType(Me.dgvList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RegisterButton
        '
        Me.RegisterButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RegisterButton.Enabled = False
        Me.RegisterButton.Location = New System.Drawing.Point(577, 331)
        Me.RegisterButton.Name = "RegisterButton"
        Me.RegisterButton.Size = New System.Drawing.Size(64, 23)
        Me.RegisterButton.TabIndex = 3
        Me.RegisterButton.Text = "保存"
        Me.RegisterButton.UseVisualStyleBackColor = True
        '
        'ElementList
        '
        Me.ElementList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ElementList.FormattingEnabled = True
        Me.ElementList.ItemHeight = 12
        Me.ElementList.Location = New System.Drawing.Point(647, 90)
        Me.ElementList.Name = "ElementList"
        Me.ElementList.Size = New System.Drawing.Size(54, 256)
        Me.ElementList.TabIndex = 4
        '
        'dgvList
        '
        Me.dgvList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvList.Location = New System.Drawing.Point(300, 36)
        Me.dgvList.Name = "dgvList"
        Me.dgvList.RowTemplate.Height = 21
        Me.dgvList.Size = New System.Drawing.Size(341, 289)
        Me.dgvList.TabIndex = 6
        '
        'Order1Check
        '
        Me.Order1Check.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Order1Check.AutoSize = True
        Me.Order1Check.Checked = True
        Me.Order1Check.Location = New System.Drawing.Point(12, 334)
        Me.Order1Check.Name = "Order1Check"
        Me.Order1Check.Size = New System.Drawing.Size(47, 16)
        Me.Order1Check.TabIndex = 9
        Me.Order1Check.TabStop = True
        Me.Order1Check.Text = "一次"
        Me.Order1Check.UseVisualStyleBackColor = True
        '
        'Order2Check
        '
        Me.Order2Check.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Order2Check.AutoSize = True
        Me.Order2Check.Location = New System.Drawing.Point(65, 334)
        Me.Order2Check.Name = "Order2Check"
        Me.Order2Check.Size = New System.Drawing.Size(47, 16)
        Me.Order2Check.TabIndex = 9
        Me.Order2Check.Text = "二次"
        Me.Order2Check.UseVisualStyleBackColor = True
        '
        'OriginCheck
        '
        Me.OriginCheck.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.OriginCheck.AutoSize = True
        Me.OriginCheck.Location = New System.Drawing.Point(140, 334)
        Me.OriginCheck.Name = "OriginCheck"
        Me.OriginCheck.Size = New System.Drawing.Size(75, 16)
        Me.OriginCheck.TabIndex = 11
        Me.OriginCheck.Text = "０点を通す"
        Me.OriginCheck.UseVisualStyleBackColor = True
        '
        'StartButton
        '
        Me.StartButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StartButton.Enabled = False
        Me.StartButton.Location = New System.Drawing.Point(646, 36)
        Me.StartButton.Name = "StartButton"
        Me.StartButton.Size = New System.Drawing.Size(55, 48)
        Me.StartButton.TabIndex = 12
        Me.StartButton.Text = "測定"
        Me.StartButton.UseVisualStyleBackColor = True
        '
        'DataLoadButton
        '
        Me.DataLoadButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataLoadButton.Enabled = False
        Me.DataLoadButton.Location = New System.Drawing.Point(300, 331)
        Me.DataLoadButton.Name = "DataLoadButton"
        Me.DataLoadButton.Size = New System.Drawing.Size(64, 23)
        Me.DataLoadButton.TabIndex = 3
        Me.DataLoadButton.Text = "表示"
        Me.DataLoadButton.UseVisualStyleBackColor = True
        '
        'CalcButton
        '
        Me.CalcButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CalcButton.Enabled = False
        Me.CalcButton.Location = New System.Drawing.Point(370, 331)
        Me.CalcButton.Name = "CalcButton"
        Me.CalcButton.Size = New System.Drawing.Size(64, 23)
        Me.CalcButton.TabIndex = 3
        Me.CalcButton.Text = "再計算"
        Me.CalcButton.UseVisualStyleBackColor = True
        '
        'ProfilePanel
        '
        Me.ProfilePanel.Location = New System.Drawing.Point(22, 42)
        Me.ProfilePanel.Name = "ProfilePanel"
        Me.ProfilePanel.Size = New System.Drawing.Size(258, 272)
        Me.ProfilePanel.TabIndex = 13
        '
        'EXMEditGroup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(710, 379)
        Me.Controls.Add(Me.ProfilePanel)
        Me.Controls.Add(Me.StartButton)
        Me.Controls.Add(Me.OriginCheck)
        Me.Controls.Add(Me.Order2Check)
        Me.Controls.Add(Me.Order1Check)
        Me.Controls.Add(Me.dgvList)
        Me.Controls.Add(Me.ElementList)
        Me.Controls.Add(Me.CalcButton)
        Me.Controls.Add(Me.DataLoadButton)
        Me.Controls.Add(Me.RegisterButton)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "EXMEditGroup"
        Me.Text = "グループ編集"
        CType(Me.dgvList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents RegisterButton As System.Windows.Forms.Button
    Friend WithEvents ElementList As System.Windows.Forms.ListBox
    Friend WithEvents dgvList As System.Windows.Forms.DataGridView
    Friend WithEvents Order1Check As System.Windows.Forms.RadioButton
    Friend WithEvents Order2Check As System.Windows.Forms.RadioButton
    Friend WithEvents OriginCheck As System.Windows.Forms.CheckBox
    Friend WithEvents StartButton As System.Windows.Forms.Button
    Friend WithEvents DataLoadButton As System.Windows.Forms.Button
    Friend WithEvents CalcButton As System.Windows.Forms.Button
    Friend WithEvents ProfilePanel As System.Windows.Forms.Panel
End Class
