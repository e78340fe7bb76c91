' Builds and tidies WinForms tool strips from cAction objects. The constructor binds a cBar to an
' existing ToolStrip and can empty it first, and the Item, Menu and ComboBox methods append
' buttons, separators, drop-down menus and combo boxes in call order. After the items are in
' place, the shared Setup pass walks the strip and its menus recursively, hiding menus with
' nothing shown in them and keeping only separators that sit between shown items. Dispose runs
' that pass, so a cBar used in a Using block tidies its strip when the block ends.
Imports System.Windows.Forms

Public Class cBar
    Implements IDisposable
    '-------------------------------------------------------------------------------
    Public WithEvents ToolBar As ToolStrip
    '-------------------------------------------------------------------------------
    Public Sub New(ByVal ToolBar As ToolStrip, Optional ByVal Clear As Boolean = True)
        MyBase.New
        Me.ToolBar = ToolBar

        '-------------GripStyle-------------
        Me.ToolBar.GripStyle = ToolStripGripStyle.Hidden

        If Clear Then
            ' Disposing an item takes it out of its owner's Items, so index 0 is always the next
            ' item left; without that removal the count would never reach zero.
            While Not ToolBar.Items.Count = 0
                ToolBar.Items.Item(0).Dispose()
            End While
        End If
    End Sub
    '-------------------------------------------------------------------------------
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Running Setup here makes the visibility and separator pass happen once, after all items
        ' were added, rather than once per item.
        Setup(ToolBar)
    End Sub
    '-------------------------------------------------------------------------------
    Public Shared Sub Setup(ByVal Item As ToolStripItem)
        ' Climbs from a nested menu entry to the top-level item whose Owner is the strip itself,
        ' so code holding any menu entry can re-run the pass for the whole bar.
        While IsObject(Item.OwnerItem)
            Item = Item.OwnerItem
        End While
        Setup(Item.Owner)
    End Sub
    '-------------------------------------------------------------------------------
    Public Shared Sub Setup(ByVal ToolBar As ToolStrip)
        If IsObject(ToolBar) Then
            Dim Valid As Boolean
            Dim Separator As ToolStripItem = Nothing
            '-------------Setup-------------
            For Each Item As ToolStripItem In ToolBar.Items
                '-------------Separator-------------
                If TypeOf Item Is ToolStripSeparator Then
                    ' A separator is shown only with content both before and after it: once
                    ' content was seen it becomes pending, and the next content item makes it
                    ' visible. For Sep, A, Sep, Sep, B, Sep only the separator just before B ends
                    ' visible; a leading one never becomes pending, a later one replaces an
                    ' earlier pending one, and a trailing one stays hidden.
                    If Valid Then Separator = Item
                    Item.Visible = False
                ElseIf If(TypeOf Item Is ToolStripMenuItem, SetupMenu(TryCast(Item, ToolStripMenuItem)), Item.Available) Then
                    ' A menu item counts as content only if SetupMenu finds a shown item in it, any
                    ' other item if it is available.
                    Valid = True
                    If IsObject(Separator) Then
                        Separator.Visible = True
                        Separator = Nothing
                    End If
                End If
            Next
            ' The strip itself is hidden when nothing on it counts as content, and Tag records 1
            ' or Nothing for that result.
            ToolBar.Visible = Valid
            ToolBar.Tag = IIf(Valid, 1, Nothing)
        End If
    End Sub
    '-------------------------------------------------------------------------------
    Public Shared Function SetupMenu(ByVal Menu As ToolStripMenuItem) As Boolean
        ' A leaf counts by Available, its own setting, rather than Visible, whose getter also
        ' reports False while the parent menu is closed.
        If Menu.DropDownItems.Count = 0 Then Return Menu.Available
        Dim Valid As Boolean
        Dim Separator As ToolStripItem = Nothing
        '-------------Setup-------------
        For Each Item As ToolStripItem In Menu.DropDownItems
            '-------------Separator-------------
            If TypeOf Item Is ToolStripSeparator Then
                If Valid Then Separator = Item
                Item.Visible = False
            Else
                ' Recursing lets a submenu count only when something inside it, at any depth,
                ' counts.
                If SetupMenu(TryCast(Item, ToolStripMenuItem)) Then
                    Valid = True
                    If IsObject(Separator) Then
                        Separator.Visible = True
                        Separator = Nothing
                    End If
                End If
            End If
        Next
        ' Only menus with children get Visible set here; leaf entries keep theirs and just report
        ' Available.
        Menu.Visible = Valid
        Return Valid
    End Function
    '-------------------------------------------------------------------------------
    Public Shared Sub SetToolBarActive(ByVal ToolBar As ToolStrip, ByVal Active As Boolean)
        ' Only top-level items are touched; entries inside drop-downs keep their own Enabled
        ' state.
        For Each Item As ToolStripItem In ToolBar.Items
            Item.Enabled = Active
        Next
    End Sub
    '-------------------------------------------------------------------------------
    Public Sub Item(ByVal Action As cAction, Optional ByVal Active As Boolean = True, Optional ByVal Visible As Boolean = True, Optional ByVal Alignment As ToolStripItemAlignment = ToolStripItemAlignment.Left)
        ' The Active and Visible arguments can only narrow the action's own flags (True And False
        ' gives False), never switch them on.
        Action.Active = Action.Active And Active
        Action.Visible = Action.Visible And Visible
        Dim Button As New cBarButton(Action)
        Button.Alignment = Alignment
        ' Right-docked strips get a tile look: image above unscaled text, a stretched background
        ' image, and the caption passed through SpaceFormat with 10 and 0.
        If ToolBar.Dock = DockStyle.Right Then
            With Button
                .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                .ImageScaling = ToolStripItemImageScaling.None
                .TextImageRelation = TextImageRelation.ImageAboveText
                .TextAlign = ContentAlignment.BottomCenter
                .Margin = New Padding(2, 2, 0, 2)
                .BackColor = System.Drawing.SystemColors.Control
                .BackgroundImage = Resource.img.BG.Bitmap
                .BackgroundImageLayout = ImageLayout.Stretch
                .Text = CStr(SpaceFormat(.Text, 10, 0))
            End With
        End If
        ToolBar.Items.Add(Button)
    End Sub
    '-------------------------------------------------------------------------------
    Public Sub Item()
        ' Separators are always added here; Setup later decides which of them stay shown.
        ToolBar.Items.Add(New System.Windows.Forms.ToolStripSeparator)
    End Sub
    '-------------------------------------------------------------------------------
    Public Function Menu(ByVal Action As cAction) As cBarMenu
        Menu = New cBarMenu(Action, Nothing)
        ToolBar.Items.Add(Menu)
    End Function
    '-------------------------------------------------------------------------------
    Public Function Menu(ByVal Title As String) As cBarMenu
        ' Wraps the title in a new cAction, for a menu that only groups other entries.
        Menu = New cBarMenu(New cAction(Title), Nothing)
        ToolBar.Items.Add(Menu)
    End Function
    '-------------------------------------------------------------------------------
    Public Function ComboBox(ByVal Action As cAction) As cBarComboBox
        ComboBox = New cBarComboBox(Action)
        ToolBar.Items.Add(ComboBox)
    End Function
End Class
