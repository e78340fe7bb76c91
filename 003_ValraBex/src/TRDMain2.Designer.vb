<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TRDMain2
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
        Me.SearchButton = New System.Windows.Forms.Button()
        Me.SampleLabel = New System.Windows.Forms.Label()
        Me.dgvSample = New System.Windows.Forms.DataGridView()
        Me.LineCheck = New System.Windows.Forms.CheckBox()
        Me.MarkerTitleCheck = New System.Windows.Forms.CheckBox()
        Me.MarkerValueCheck = New System.Windows.Forms.CheckBox()
        Me.MarkerMemoCheck = New System.Windows.Forms.CheckBox()
        CType(Me.dgvSample, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SearchButton
        '
        Me.SearchButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SearchButton.Enabled = False
        Me.SearchButton.Location = New System.Drawing.Point(764, 418)
        Me.SearchButton.Name = "SearchButton"
        Me.SearchButton.Size = New System.Drawing.Size(52, 23)
        Me.SearchButton.TabIndex = 4
        Me.SearchButton.Text = "検索"
        Me.SearchButton.UseVisualStyleBackColor = True
        '
        'SampleLabel
        '
        Me.SampleLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SampleLabel.AutoSize = True
        Me.SampleLabel.Location = New System.Drawing.Point(575, 35)
        Me.SampleLabel.Name = "SampleLabel"
        Me.SampleLabel.Size = New System.Drawing.Size(57, 12)
        Me.SampleLabel.TabIndex = 10
        Me.SampleLabel.Text = "参照データ"
        '
        'dgvSample
        '
        Me.dgvSample.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvSample.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvSample.Location = New System.Drawing.Point(577, 53)
        Me.dgvSample.Name = "dgvSample"
        Me.dgvSample.RowTemplate.Height = 21
        Me.dgvSample.Size = New System.Drawing.Size(239, 332)
        Me.dgvSample.TabIndex = 14
        '
        'LineCheck
        '
        Me.LineCheck.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LineCheck.AutoSize = True
        Me.LineCheck.Location = New System.Drawing.Point(734, 31)
        Me.LineCheck.Name = "LineCheck"
        Me.LineCheck.Size = New System.Drawing.Size(72, 16)
        Me.LineCheck.TabIndex = 15
        Me.LineCheck.Text = "段階表示"
        Me.LineCheck.UseVisualStyleBackColor = True
        '
        'MarkerTitleCheck
        '
        Me.MarkerTitleCheck.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MarkerTitleCheck.AutoSize = True
        Me.MarkerTitleCheck.Checked = True
        Me.MarkerTitleCheck.CheckState = System.Windows.Forms.CheckState.Checked
        Me.MarkerTitleCheck.Location = New System.Drawing.Point(581, 391)
        Me.MarkerTitleCheck.Name = "MarkerTitleCheck"
        Me.MarkerTitleCheck.Size = New System.Drawing.Size(59, 16)
        Me.MarkerTitleCheck.TabIndex = 16
        Me.MarkerTitleCheck.Text = "タイトル"
        Me.MarkerTitleCheck.UseVisualStyleBackColor = True
        '
        'MarkerValueCheck
        '
        Me.MarkerValueCheck.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MarkerValueCheck.AutoSize = True
        Me.MarkerValueCheck.Checked = True
        Me.MarkerValueCheck.CheckState = System.Windows.Forms.CheckState.Checked
        Me.MarkerValueCheck.Location = New System.Drawing.Point(669, 391)
        Me.MarkerValueCheck.Name = "MarkerValueCheck"
        Me.MarkerValueCheck.Size = New System.Drawing.Size(43, 16)
        Me.MarkerValueCheck.TabIndex = 16
        Me.MarkerValueCheck.Text = "ｄ値"
        Me.MarkerValueCheck.UseVisualStyleBackColor = True
        '
        'MarkerMemoCheck
        '
        Me.MarkerMemoCheck.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MarkerMemoCheck.AutoSize = True
        Me.MarkerMemoCheck.Checked = True
        Me.MarkerMemoCheck.CheckState = System.Windows.Forms.CheckState.Checked
        Me.MarkerMemoCheck.Location = New System.Drawing.Point(757, 391)
        Me.MarkerMemoCheck.Name = "MarkerMemoCheck"
        Me.MarkerMemoCheck.Size = New System.Drawing.Size(41, 16)
        Me.MarkerMemoCheck.TabIndex = 16
        Me.MarkerMemoCheck.Text = "メモ"
        Me.MarkerMemoCheck.UseVisualStyleBackColor = True
        '
        'TRDMain2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(828, 471)
        Me.Controls.Add(Me.MarkerMemoCheck)
        Me.Controls.Add(Me.MarkerValueCheck)
        Me.Controls.Add(Me.MarkerTitleCheck)
        Me.Controls.Add(Me.LineCheck)
        Me.Controls.Add(Me.dgvSample)
        Me.Controls.Add(Me.SampleLabel)
        Me.Controls.Add(Me.SearchButton)
        Me.KeyPreview = True
        Me.Name = "TRDMain2"
        Me.Text = "メイン（Ralvinor)"
        CType(Me.dgvSample, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SearchButton As System.Windows.Forms.Button
    Friend WithEvents SampleLabel As System.Windows.Forms.Label
    Friend WithEvents dgvSample As System.Windows.Forms.DataGridView
    Friend WithEvents LineCheck As System.Windows.Forms.CheckBox
    Friend WithEvents MarkerTitleCheck As System.Windows.Forms.CheckBox
    Friend WithEvents MarkerValueCheck As System.Windows.Forms.CheckBox
    Friend WithEvents MarkerMemoCheck As System.Windows.Forms.CheckBox
End Class
