<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Pole3D
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.picImage = New System.Windows.Forms.PictureBox
        Me.cmdLoad = New System.Windows.Forms.Button
        Me.ViewPoint = New System.Windows.Forms.Label
        Me.ViewBar = New System.Windows.Forms.VScrollBar
        Me.Label1 = New System.Windows.Forms.Label
        Me.ScaleBar = New System.Windows.Forms.VScrollBar
        Me.RotateBar = New System.Windows.Forms.HScrollBar
        Me.Label2 = New System.Windows.Forms.Label
        CType(Me.picImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'picImage
        '
        Me.picImage.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picImage.Location = New System.Drawing.Point(12, 12)
        Me.picImage.Name = "picImage"
        Me.picImage.Size = New System.Drawing.Size(443, 443)
        Me.picImage.TabIndex = 0
        Me.picImage.TabStop = False
        '
        'cmdLoad
        '
        Me.cmdLoad.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdLoad.Location = New System.Drawing.Point(482, 37)
        Me.cmdLoad.Name = "cmdLoad"
        Me.cmdLoad.Size = New System.Drawing.Size(74, 23)
        Me.cmdLoad.TabIndex = 1
        Me.cmdLoad.Text = "Load"
        Me.cmdLoad.UseVisualStyleBackColor = True
        '
        'ViewPoint
        '
        Me.ViewPoint.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ViewPoint.AutoSize = True
        Me.ViewPoint.Location = New System.Drawing.Point(464, 94)
        Me.ViewPoint.Name = "ViewPoint"
        Me.ViewPoint.Size = New System.Drawing.Size(30, 12)
        Me.ViewPoint.TabIndex = 2
        Me.ViewPoint.Text = "View"
        '
        'ViewBar
        '
        Me.ViewBar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ViewBar.Location = New System.Drawing.Point(466, 121)
        Me.ViewBar.Maximum = 98
        Me.ViewBar.Name = "ViewBar"
        Me.ViewBar.Size = New System.Drawing.Size(16, 105)
        Me.ViewBar.TabIndex = 3
        Me.ViewBar.Value = 30
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(515, 94)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(33, 12)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Scale"
        '
        'ScaleBar
        '
        Me.ScaleBar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ScaleBar.Location = New System.Drawing.Point(517, 121)
        Me.ScaleBar.Maximum = 50
        Me.ScaleBar.Minimum = 5
        Me.ScaleBar.Name = "ScaleBar"
        Me.ScaleBar.Size = New System.Drawing.Size(16, 105)
        Me.ScaleBar.TabIndex = 3
        Me.ScaleBar.Value = 10
        '
        'RotateBar
        '
        Me.RotateBar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RotateBar.Location = New System.Drawing.Point(464, 302)
        Me.RotateBar.Maximum = 389
        Me.RotateBar.Name = "RotateBar"
        Me.RotateBar.Size = New System.Drawing.Size(91, 16)
        Me.RotateBar.TabIndex = 4
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(462, 280)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(39, 12)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Rotate"
        '
        'Pole3D
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(576, 468)
        Me.Controls.Add(Me.RotateBar)
        Me.Controls.Add(Me.ScaleBar)
        Me.Controls.Add(Me.ViewBar)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ViewPoint)
        Me.Controls.Add(Me.cmdLoad)
        Me.Controls.Add(Me.picImage)
        Me.Name = "Pole3D"
        Me.Text = "Pole3D"
        CType(Me.picImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents picImage As System.Windows.Forms.PictureBox
    Friend WithEvents cmdLoad As System.Windows.Forms.Button
    Friend WithEvents ViewPoint As System.Windows.Forms.Label
    Friend WithEvents ViewBar As System.Windows.Forms.VScrollBar
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ScaleBar As System.Windows.Forms.VScrollBar
    Friend WithEvents RotateBar As System.Windows.Forms.HScrollBar
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
