''' <summary>
''' Factory functions create common controls with preset sizes, and the SetControl routines place
''' them into a container. SetControlH and SetControlV keep a running edge in the container's Tag,
''' the right edge for rows and the bottom edge for columns. Each call therefore places the next
''' control after the previous one. Tag starts empty, which Val reads as 0.
''' </summary>
Public Module aaaa

#Region "New. -------------------------------------------------------------------"

#Region "New. Base. ---------------------------------------------"

    Public Function NewDataGridView(ByVal SizeX As Integer, ByVal SizeY As Integer) As DataGridView
        NewDataGridView = New DataGridView
        With NewDataGridView
            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
            .RowTemplate.Height = 21
            .Width = SizeX
            .Height = SizeY
        End With

    End Function

    Public Function NewPanel(ByVal SizeX As Integer, ByVal SizeY As Integer) As Panel
        NewPanel = New Panel
        With NewPanel
            .Width = SizeX
            .Height = SizeY
        End With

    End Function


    Public Function NewCheckBox(ByVal Text As String, Optional ByVal Value As Boolean = False, Optional ByVal Size As Integer = Nothing) As CheckBox
        NewCheckBox = New CheckBox
        With NewCheckBox
            .Text = Text
            .Checked = Value

            ' Size defaults to Nothing, which is 0 for an Integer, so only a nonzero Size turns
            ' off AutoSize and fixes the width. NewButton follows the same rule.
            If Size <> Nothing Then
                .AutoSize = False
                .Width = Size
            End If
        End With
    End Function

    Public Function NewButton(ByVal Text As String, Optional ByVal Size As Integer = Nothing) As Button
        NewButton = New Button
        With NewButton
            .Text = Text
            If Size <> Nothing Then
                .AutoSize = False
                .Width = Size
            End If
        End With
    End Function

    Public Function NewUserControl(ByVal SizeX As Integer, ByVal SizeY As Integer) As cUserControl
        NewUserControl = New cUserControl
        With NewUserControl
            .Width = SizeX
            .Height = SizeY
            .BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        End With
    End Function

#End Region

#Region "New. Add. ----------------------------------------------"

    Public Sub SetControlF(ByVal Panel As Control, ByVal Control As Control)
        Control.Dock = DockStyle.Fill
        Panel.Controls.Add(Control)
    End Sub

    Public Sub SetControlH(ByVal Panel As Control, ByVal Control As Control, Optional ByVal Align As Integer = -1, Optional ByVal SpaceX As Integer = 2)

        Const SpaceY = 2

        ' Align -1 keeps the control at the left, 0 stretches it with the panel, and 1 keeps it at
        ' the right; any other value leaves its Anchor unchanged.
        Select Case Align
            Case -1
                Control.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left
            Case 0
                Control.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            Case 1
                Control.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Right
        End Select


        '	絶対位置をセット
        Control.Left = Val(Panel.Tag) + SpaceX
        Control.Top = SpaceY

        '	Panel のサイズを拡大
        Panel.Tag = Control.Right
        ' W is how far the panel must grow to end SpaceX past the new control, and it may be
        ' negative. Example: an empty Tag gives 0, so a control 75 wide lands at Left 2 with Right
        ' 77, and a panel 10 wide gets W = 77 + 2 - 10 = 69 and becomes 79 wide.
        Dim W = Control.Right + SpaceX - Panel.Width
        Panel.Width += W
        ' Widening the panel also widens its controls anchored on all four sides by W, so
        ' subtracting W keeps their size. The new control is added after this loop and is not
        ' affected.
        For Each Temp As Control In Panel.Controls
            If Temp.Anchor = (AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right) Then
                Temp.Width -= W
            End If
        Next
        ' The panel height only grows, to fit the tallest control plus SpaceY.
        Panel.Height = Math.Max(Panel.Height, Control.Bottom + SpaceY)

        '	追加
        Panel.Controls.Add(Control)

    End Sub

    Public Sub SetControlV(ByVal Panel As Control, ByVal Control As Control, Optional ByVal Align As Integer = -1, Optional ByVal SpaceY As Integer = 2)
        Const SpaceX = 2

        Select Case Align
            Case -1
                Control.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
            Case 0
                Control.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            Case 1
                Control.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        End Select

        '	絶対位置をセット
        Control.Top = Val(Panel.Tag) + SpaceY
        ' Each control in the column takes the panel's full width and sits SpaceY below the
        ' previous bottom kept in Tag. Unlike SetControlH, this routine does not resize the panel.
        Control.Width = Panel.Width

        '	追加
        Panel.Tag = Control.Bottom
        Panel.Controls.Add(Control)
    End Sub

#End Region

    Public Function NewLabel(Optional ByVal Size As Integer = 18, Optional ByVal TextAlign As ContentAlignment = ContentAlignment.MiddleRight) As Label
        NewLabel = New Label
        With NewLabel
            .AutoSize = False
            .Width = 10
            .Height = Size
            .TextAlign = TextAlign
            .BorderStyle = BorderStyle.Fixed3D
        End With
    End Function


#End Region

End Module
