''' <summary>
''' Builds a tree of layout nodes, each owning a WinForms Panel, in which a child is listed in its
''' parent's Member and its panel is nested in the parent's panel. Requests such as build, touch,
''' reset, status, warning, form and dialog climb Parent to the root, which raises the matching
''' event; Form and Dialog answers come back through ByRef event arguments. The *Loop methods go the
''' other way, recursing depth-first through Member in insertion order. Layout has two steps:
''' ControlSetup recursively measures children and decides which are visible, then Control_Resize
''' places the visible children along X or Y, giving fixed Size first and sharing the rest by Ratio.
''' Factory methods such as FrameX, FrameY, CommandBar, ToolBar, Panel and Item create children that
''' are already configured and attached.
''' </summary>
Public Class cControl

    'control attribute
    Public Test As Boolean
    ''' <summary>
    ''' WithEvents so that the Resize, Paint and Disposed handlers below run for this node's panel.
    ''' </summary>
    Public WithEvents Control As Panel = New Panel
    ''' <summary>
    ''' Set by AddMember and cleared by RemoveMember and on dispose; a node whose Parent fails
    ''' isParent is the root, the only place the Control*Event events are raised.
    ''' </summary>
    Public Parent As cControl
    ''' <summary>
    ''' Order matters: it is both the layout order in Control_Resize and the visiting order of every
    ''' loop.
    ''' </summary>
    Public Member As List(Of cControl) = New List(Of cControl)
    ''' <summary>
    ''' Fixed length in pixels along the parent's layout axis; 0 means the child takes a Ratio share
    ''' of the leftover length.
    ''' </summary>
    Public Size As Integer
    ''' <summary>
    ''' Share of leftover length; stays 0 when the constructor received a nonzero Size, so fixed
    ''' children add nothing to the ratio sum.
    ''' </summary>
    Public Ratio As Double
    ''' <summary>
    ''' Pixel gap placed before the first child, between children and after the last, both in layout
    ''' and in ControlSetup's measured size.
    ''' </summary>
    Public Space As Integer
    ''' <summary>
    ''' When both flags are set, the X pass runs first and the Y pass then overwrites every child's
    ''' location and size.
    ''' </summary>
    Public isPanelX As Boolean
    Public isPanelY As Boolean
    ''' <summary>
    ''' SpaceX1 and SpaceX2 are left and right insets used by the Y pass; SpaceY1 and SpaceY2 are
    ''' top and bottom insets used by the X pass.
    ''' </summary>
    Public SpaceX1 As Integer
    Public SpaceY1 As Integer
    Public SpaceX2 As Integer
    Public SpaceY2 As Integer
    ''' <summary>
    ''' Chooses how Item builds children, whether an empty node reports 0 from ControlSetup, and
    ''' whether Paint draws an edge line.
    ''' </summary>
    Public Mode As ControlMode
    Enum ControlMode
        Normal
        Block
        Panel
        CommandBar
        ToolBar
    End Enum

    'Initialize
    Public Sub New(Optional ByVal Control As cControl = Nothing, Optional ByVal Size As Integer = 0, _
                   Optional ByVal Ratio As Double = 1.0#, Optional ByVal Space As Integer = 0)
        ' Size takes priority: New(p, 50, 2.0) gives Size 50 and leaves Ratio 0, so the 2.0 is
        ' ignored.
        If Size <> 0 Then
            Me.Size = Size
        Else
            Me.Ratio = Ratio
        End If
        Me.Space = Space
        ' Passing a parent links the node into the tree and nests its panel at construction, so
        ' the parent's next resize already lays it out.
        If isObject(Control) = True Then Control.AddControl(Me)
    End Sub
    Private Sub Control_BackColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Control.BackColorChanged
    End Sub
    Private Sub Control_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Control.Disposed
        ' Detaches this node from its panel, its parent and its child list once the panel is gone.
        Control = Nothing
        Parent = Nothing
        Member = Nothing
    End Sub
    ''' <summary>
    ''' Links the tree only; panels are not nested here, which is what AddControl adds.
    ''' </summary>
    Public Sub AddMember(ByVal Action As cControl)
        Action.Parent = Me
        Member.Add(Action)
    End Sub
    Public Sub RemoveMember(ByVal Action As cControl)
        Action.Parent = Nothing
        Member.Remove(Action)
    End Sub
    ''' <summary>
    ''' Keeps Member and the panel's Controls collection in step; use this rather than AddMember for
    ''' visible children.
    ''' </summary>
    Public Sub AddControl(ByVal Control As cControl)
        AddMember(Control)
        Me.Control.Controls.Add(Control.Control)
    End Sub
    Public Sub RemoveControl(ByVal Control As cControl)
        RemoveMember(Control)
        Me.Control.Controls.Remove(Control.Control)
    End Sub

    'Control Event
    Public Event ControlBuildEvent()
    ''' <summary>
    ''' Climbs to the root before raising, so a handler attached to a node that has a parent never
    ''' receives this event.
    ''' </summary>
    Public Sub ControlBuild()
        If isParent() Then
            Parent.ControlBuild()
        Else
            RaiseEvent ControlBuildEvent()
        End If
    End Sub
    ''' <summary>
    ''' The base only forwards to children, so items reach List only from subclasses that override
    ''' this.
    ''' </summary>
    Public Overridable Sub ControlMakeList(ByVal List As cList)
        For Each Control As cControl In Member
            Control.ControlMakeList(List)
        Next
    End Sub
    Public Event ControlTouchEvent()
    Public Overridable Sub ControlTouch()
        If isParent() Then
            Parent.ControlTouch()
        Else
            RaiseEvent ControlTouchEvent()
        End If
    End Sub
    Public Event ControlFormEvent(ByRef Form As Form)
    ''' <summary>
    ''' The root starts the result at Nothing and passes it ByRef to handlers; if no handler assigns
    ''' a Form, every caller at any depth gets Nothing.
    ''' </summary>
    Public Function ControlForm() As Form
        If isParent() Then
            ControlForm = Parent.ControlForm()
        Else
            ControlForm = Nothing
            RaiseEvent ControlFormEvent(ControlForm)
        End If
    End Function
    Public Event ControlResetEvent()
    Public Sub ControlReset()
        If isParent() Then
            Parent.ControlReset()
        Else
            RaiseEvent ControlResetEvent()
        End If
    End Sub
    Public Event ControlWarningEvent(ByVal Text As String, ByVal CellBox As cCellBox)
    Public Sub ControlWarning(ByVal Text As String, ByVal CellBox As cCellBox)
        If isParent() Then
            Parent.ControlWarning(Text, CellBox)
        Else
            RaiseEvent ControlWarningEvent(Text, CellBox)
        End If
    End Sub
    Public Event ControlStatusEvent(ByVal Text As String)
    Public Sub ControlStatus(ByVal Text As String)
        If isParent() Then
            Parent.ControlStatus(Text)
        Else
            RaiseEvent ControlStatusEvent(Text)
        End If
    End Sub
    Public Event ControlDialogEvent(ByRef Dialog As cDialog)
    ''' <summary>
    ''' Same ByRef pattern as ControlForm: the root's handler supplies the dialog, otherwise Nothing
    ''' comes back.
    ''' </summary>
    Public Function ControlDialog() As cDialog
        If isParent() Then
            ControlDialog = Parent.ControlDialog()
        Else
            ControlDialog = Nothing
            RaiseEvent ControlDialogEvent(ControlDialog)
        End If
    End Function
    ''' <summary>
    ''' Unlike its siblings, the root raises no event here; it starts ProfileLoop down the whole
    ''' tree from the top.
    ''' </summary>
    Public Sub ControlProfile()
        If isParent() Then
            Parent.ControlProfile()
        Else
            ProfileLoop()
        End If
    End Sub

    'Child Loop
    Public Overridable Sub CheckLoop()
        ' Base loops only forward depth-first through Member; the real work comes from overrides
        ' in subclasses, visited in insertion order.
        For Each Control As cControl In Member
            Control.CheckLoop()
        Next
    End Sub
    Public Overridable Sub UpdateLoop()
        For Each Control As cControl In Member
            Control.UpdateLoop()
        Next
    End Sub
    Public Overridable Sub StartLoop()
        For Each Control As cControl In Member
            Control.StartLoop()
        Next
    End Sub
    Public Overridable Sub ProfileLoop()
        For Each Control As cControl In Member
            Control.ProfileLoop()
        Next
    End Sub
    Public Overridable Sub ActiveLoop(ByVal Active As Boolean)
        For Each Control As cControl In Member
            Control.ActiveLoop(Active)
        Next
    End Sub
    Public Overridable Sub CloseLoop()
        For Each Control As cControl In Member
            Control.CloseLoop()
        Next
    End Sub
    Public Overridable Sub TouchLoop()
        For Each Control As cControl In Member
            Control.TouchLoop()
        Next
    End Sub
    Public Overridable Function FirstLoop() As Control
        For Each Control As cControl In Member
            ' Returns the first non-Nothing result found depth-first in Member order, and Nothing
            ' when no descendant yields one.
            Dim Return0 As Control = Control.FirstLoop()
            If isObject(Return0) Then Return Return0
        Next
        Return Nothing
    End Function

    'Parent - child Event
    Public Function isParent() As Boolean
        Return isObject(Parent)
    End Function
    Public Overridable Sub Notice(ByVal Control As cControl)
        ' The argument is not passed on; each ancestor receives its own direct child (Me) as the
        ' noticed control, and the base root does nothing.
        If isObject(Parent) Then Parent.Notice(Me)
    End Sub
    Public Event StatusEvent(ByVal Text As String)
    ''' <summary>
    ''' Same climb-to-root pattern as ControlStatus, but raises the separate StatusEvent.
    ''' </summary>
    Public Sub Status(ByVal Text As String)
        If isParent() Then
            Parent.Status(Text)
        Else
            RaiseEvent StatusEvent(Text)
        End If
    End Sub

    'Control
    Public Function FrameX(Optional ByVal Size As Integer = 0, Optional ByVal Ratio As Double = 1.0#, _
                           Optional ByVal Space As Integer = 0) As cControl
        ' Horizontal container: its children are placed left to right by Control_Resize.
        Dim Return0 As cControl = New cControl(Me, Size, Ratio, Space)
        Return0.isPanelX = True
        Return Return0
    End Function
    Public Function FrameY(Optional ByVal Size As Integer = 0, Optional ByVal Ratio As Double = 1.0#, _
                           Optional ByVal Space As Integer = 0) As cControl
        Dim Return0 As cControl = New cControl(Me, Size, Ratio, Space)
        Return0.isPanelY = True
        Return Return0
    End Function
    Public Function Frame(Optional ByVal Size As Integer = 0, Optional ByVal Ratio As Double = 1.0#) As cControl
        Return New cControl(Me, Size, Ratio)
    End Function
    Public Function Frame(ByVal Control As cControl) As cControl
        ' Attaches an already-built node instead of creating one, and returns it for chaining.
        AddControl(Control)
        Return Control
    End Function
    Public Function TabPanel(Optional ByVal Size As Integer = 0, Optional ByVal Ratio As Double = 1.0#) As cTabControl
        Return New cTabControl(Me, Size, Ratio)
    End Function

    'Setup
    Public Overridable Sub ControlGetTitleUnit(ByRef Title As Integer, ByRef Unit As Integer)
    End Sub
    Public Overridable Sub ControlSetTitleUnit(ByVal Title As Integer, ByVal Unit As Integer)
    End Sub
    Private Sub Control_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Control.Resize
        ' Example X pass: width 300, Space 4, children Size 50, Ratio 1, Ratio 2. total = 4+54+4+4
        ' = 66, ratio sum 3, leftover 234; positions 4, 58 and 140 with widths 50, 78 and 156,
        ' ending at 300.
        Dim total As Integer
        Dim pos_x As Integer
        Dim pos_y As Integer
        Dim total_ratio As Double
        Dim total_ratio_y As Double
        If isPanelX Then
            total = Space
            Dim Sep As Boolean
            For Each Control As cControl In Member
                If Control.Control.Visible Then
                    ' A separator adds 8 pixels before the next visible child, never after the
                    ' last; hidden children neither count nor clear a pending gap.
                    If Sep Then
                        total += 8
                        Sep = False
                    End If
                    total += Control.Size + Space
                    total_ratio += Control.Ratio
                    If Control.Separator Then Sep = True
                End If
            Next
            Sep = False
            ' The leftover has a floor of 10 pixels, so ratio children keep a positive width even
            ' when fixed sizes exceed the panel.
            total = Math.Max(10, Me.Control.Width - total)
            pos_x = Space
            For Each Control As cControl In Member
                If Control.Control.Visible Then
                    Dim x As Integer = Control.Size
                    ' A Double result assigned to Integer is rounded to the nearest integer rather
                    ' than truncated.
                    If x = 0 Then x = total * Control.Ratio / total_ratio
                    If Sep Then
                        pos_x += 8
                        Sep = False
                    End If
                    ' On the cross axis each child fills the panel height minus the SpaceY1 and
                    ' SpaceY2 insets.
                    Control.Control.Location = New Point(pos_x, SpaceY1)
                    Control.Control.Size = New Size(x, Me.Control.Height - SpaceY1 - SpaceY2)
                    pos_x += x + Space
                    If Control.Separator Then Sep = True
                End If
            Next
        End If
        If isPanelY Then
            total = Space
            Dim Sep As Boolean
            For Each Control As cControl In Member
                If Control.Control.Visible Then
                    If Sep Then
                        total += 8
                        Sep = False
                    End If
                    total += Control.Size + Space
                    total_ratio_y += Control.Ratio
                    If Control.Separator Then Sep = True
                End If
            Next
            Sep = False
            total = Math.Max(10, Me.Control.Height - total)
            pos_y = Space
            For Each Control As cControl In Member
                If Control.Control.Visible Then
                    Dim y As Integer = Control.Size
                    ' The Y pass divides by 1 when the ratio sum is 0, which happens when every
                    ' visible child has a fixed Size.
                    If y = 0 Then y = total * Control.Ratio / IIf(total_ratio_y <> 0, total_ratio_y, 1)
                    If Sep Then
                        pos_y += 8
                        Sep = False
                    End If
                    ' Setting the flag before positioning has the same effect as in the X pass,
                    ' because the gap is applied only at the next visible child.
                    If Control.Separator Then Sep = True
                    Control.Control.Location = New Point(SpaceX1, pos_y)
                    ' The width is the panel width minus the SpaceX1 and SpaceX2 insets, starting
                    ' at x = SpaceX1.
                    Control.Control.Size = New Size(Me.Control.Width - SpaceX2 - SpaceX1, y)
                    pos_y += y + Space
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Result codes: -1 tells the parent to hide this node, 0 is returned when a child returned 0
    ''' or there are no children (outside Panel mode), and otherwise the measured extent in pixels.
    ''' </summary>
    Public Overridable Function ControlSetup(ByRef SizeX As Integer, ByRef SizeY As Integer) _
    As Integer
        Dim Return0 As Integer
        Dim ReturnNull As Boolean, ReturnSep As Boolean
        Dim newUnit As Integer, newTitle As Integer
        For Each Control As cControl In Member
            ' Children may change newUnit and newTitle ByRef in turn; each child then receives the
            ' values left after all have had their say. The base does nothing with them.
            Control.ControlGetTitleUnit(newUnit, newTitle)
        Next
        For Each Control As cControl In Member
            Control.ControlSetTitleUnit(newUnit, newTitle)
        Next
        Dim Visible As Boolean = GetVisible()
        For Each Control As cControl In Member
            Dim Return1 As Integer = Control.ControlSetup(SizeX, SizeY)
            If Return1 = 0 Then ReturnNull = True
            If Return1 <> -1 Then
                ' Visibility is decided by the child's own code: -1 hides it, and any other value
                ' shows it.
                Control.Control.Visible = True
                If isPanelX Then
                    ' In a horizontal node the needed height is the tallest child's.
                    Return0 = Math.Max(Return0, Return1)
                End If
                If isPanelY Then
                    Return0 += Return1
                    ' Vertical example: children return 20 and 30 with Space 4: 20+4 = 24, +30+4 =
                    ' 58, and the later +Space gives 62 (Space before, between and after).
                    If Return0 <> 0 Then Return0 += Space
                    If ReturnSep Then
                        Return0 += 8
                        ReturnSep = False
                    End If
                    If Control.Separator Then ReturnSep = True
                End If
            Else
                Control.Control.Visible = False
            End If
        Next
        If isPanelX Then
            If Return0 <> 0 Then Return0 += Space
        End If
        ' Lays out immediately, using the Sizes that child ControlSetup calls have just fixed.
        Control_Resize(Nothing, Nothing)
        ' Panel mode skips this check, so an empty Panel falls through to 0 and reports -1, which
        ' hides it.
        If (ReturnNull Or Member.Count = 0) And (Mode <> ControlMode.Panel) Then
            Return0 = 0
        Else
            If Return0 <> 0 Then
                Return0 += Space
                If isParent() Then
                    If Parent.isPanelY Then
                        ' Inside a vertical parent the node pins its own height to the measurement
                        ' and stops taking a ratio share.
                        Me.Size = Return0
                        Me.Ratio = 0
                    End If
                End If
            End If
            If Return0 = 0 Then
                Return0 = -1
            End If
        End If
        Return Return0
    End Function
    Public Sub ControlSetSize(ByVal Size As Integer)
        ' Climbs until it reaches a node whose parent stacks vertically and fixes that node's
        ' height; at the root nothing changes.
        If isParent() Then
            If Parent.isPanelY Then
                Me.Size = Size
                Me.Ratio = 0
            Else
                Parent.ControlSetSize(Size)
            End If
        End If
    End Sub
    Public Overridable Function GetVisible() As Boolean
        Return True
    End Function

    'Action
    Public Overridable Sub Item(ByVal Action As cAction, Optional ByVal Length As Integer = 0, _
                                Optional ByVal Ratio As Double = 1.0#)
        ' Toolbars and command bars build their own item style. Other modes pick a control from
        ' the runtime type of Action.Value, with Length as the fixed box size (0 means a ratio
        ' share).
        Select Case Mode
            Case ControlMode.CommandBar
                ItemCommandBar(Action)
            Case ControlMode.ToolBar
                ItemToolBar(Action)
            Case Else
                Select Case VarType(Action.Value)
                    Case VariantType.Boolean
                        With New cActionBox(Me, Length, 1.0#, 0, Action)
                            .CheckBox = New CheckBox
                            .CheckBox.Location = New Point(10, 3)
                            .Control.Controls.Add(.CheckBox)
                        End With
                    Case VariantType.String
                        Dim Label As New Label()
                        Label.BorderStyle = BorderStyle.Fixed3D
                        Label.Dock = DockStyle.Fill
                        With New cActionBox(Me, Length, 1.0#, 0, Action)
                            ' The label shows Access.Title, not the string value itself.
                            Label.Text = Action.Access.Title
                            .Control.Controls.Add(Label)
                        End With
                    Case Else
                        With New cActionBox(Me, Length, 1.0#, 0, Action)
                            .Button = New Button
                            .Button.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom _
                                                          Or AnchorStyles.Left Or AnchorStyles.Right
                            .Button.Location = New Point(5, 2)
                            ' The size is taken from the box's current panel with 5/2-pixel
                            ' margins, and the anchoring keeps those margins when the box is
                            ' resized.
                            .Button.Size = New Size(.Control.Width - 10, .Control.Height - 4)
                            .Control.Controls.Add(.Button)
                        End With
                End Select
        End Select
    End Sub
    Public Sub Item()
        ' Marks the most recently added child as a separator; at least one member must exist, or
        ' index -1 raises ArgumentOutOfRangeException.
        Member(Member.Count - 1).Separator = True
    End Sub
    Public Function Item(ByVal Data As cCore, ByVal Access As cAccess, _
                         Optional ByVal Style As ActionBoxStyle = ActionBoxStyle.Normal, _
                         Optional ByVal Active As Boolean = True, Optional ByVal Build As Boolean = False, _
                         Optional ByVal Visible0 As Boolean = True) As cAction
        ' When Visible0 is False, no box is created and the caller gets Nothing.
        If Visible0 = False Then Return Nothing
        Dim Return0 As cActionBox = New cActionBox(Me, Data, Access.Clone, Active, Style)
        Return Return0.Action
    End Function
    Public Function Group(ByVal Action As cAction) As cGroupBox
        Return New cGroupBox(Me, Action)
    End Function
    Public Sub Logo(ByVal Bitmap As Bitmap)
        Dim X As New cLogoBox(Me, Bitmap)
    End Sub
    Public Function Block(Optional ByVal Size As Integer = 0) As cControl
        ' A horizontal frame with no Space, marked as Block mode.
        Dim Return0 = FrameX(Size, 1.0#, 0)
        Return0.Mode = ControlMode.Block
        Return Return0
    End Function
    Public Function List3(ByVal List_ As Object, Optional ByVal Type As Type = Nothing, Optional ByVal Data As cCore = Nothing, _
                          Optional ByVal Ratio As Double = 1.0#, _
                          Optional ByVal Active As Boolean = True, Optional ByVal Size As Integer = 0) As cListView
        ' The cListView is created with Nothing and then filled through its fields; Size is stored
        ' in Size3 rather than passed to the constructor.
        Dim Return0 = New cListView(Me, Ratio, Nothing)
        Return0.Size3 = Size
        Return0.List = List_
        Return0.Type = Type
        Return0.Data = Data
        Return0.listActive0 = Active
        Return Return0
    End Function
    Public Function GraphView(ByVal Graph_ As cGraph) As cGraphView
        Return New cGraphView(Me, Graph_)
    End Function
    Public Function CommandBar() As cControl
        ' A 72-pixel-high vertical strip with 4-pixel gaps and left/right insets of 6 and 4.
        Dim Return0 = FrameY(72, 1.0#, 4)
        With Return0
            .SpaceX1 = 6
            .SpaceX2 = 4
            .Mode = ControlMode.CommandBar
        End With
        Return Return0
    End Function
    Public Sub ItemCommandBar(ByVal Action As cAction)
        ' On a CommandBar the item height is Size - 2*Space, that is 72-8 = 64 pixels.
        With New cActionBox(Me, Size - Space * 2, 1.0#, 0, Action)
            .Button = New Button
            .Control.Controls.Add(.Button)
            With .Button
                .Dock = DockStyle.Fill
                .ImageAlign = ContentAlignment.TopCenter
                .TextAlign = ContentAlignment.BottomCenter
            End With
        End With
    End Sub
    Public Function ToolBar() As cControl
        ' A 24-pixel-high horizontal strip; the top and bottom insets of 2 leave items 20 pixels
        ' high.
        Dim Return0 = FrameX(24, 1.0#, 4)
        With Return0
            .SpaceY1 = 2
            .SpaceY2 = 2
            .Mode = ControlMode.ToolBar
        End With
        Return Return0
    End Function
    Public Sub ItemToolBar(ByVal Action As cAction)
        ' Each tool item is a fixed 20-pixel box holding a 16x16 picture inset by 2, centered in
        ' the 20x20 cell.
        With New cActionBox(Me, 20, 1.0#, 0, Action)
            .Picture = New PictureBox
            .Picture.Location = New Point(2, 2)
            .Picture.Size = New Size(16, 16)
            .Control.Controls.Add(.Picture)
        End With
    End Sub
    Public Function Panel(Optional ByVal Ratio As Double = 1.0#) As cControl
        ' A vertical frame in Panel mode, so ControlSetup does not collapse it to 0 when children
        ' are missing or report 0.
        Dim Return0 As cControl = FrameY(0, Ratio, 0)
        Return0.Mode = ControlMode.Panel
        Return Return0
    End Function

    'Addin
    Public Overridable Sub ShowPage()
        For Each Control As cControl In Member
            Control.ShowPage()
        Next
    End Sub

    'Control
    Private Sub Control_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Control.Paint
        ' Only CommandBar mode draws, a one-pixel line down the left edge at x = 0 for the full
        ' height.
        Dim Graphic As New cGraphic(e.Graphics, Control.Width, Control.Height)
        Select Case Mode
            Case ControlMode.CommandBar
                Graphic.Line(0, 0, 0, Graphic.SizeY - 1, ColorControlDark, False)
        End Select
        Graphic = Nothing
    End Sub

    'BoxModule
    Public Function LabelBox(Optional ByVal Align As Integer = -1, Optional ByVal Type As Integer = 0) As Label
        ' Type 0 makes a 50-pixel box with a 20-point label inset by 10 on every side. Type 1
        ' makes a 25-pixel box with a label inset 10 at the sides, 2 at the top and 7 at the
        ' bottom. Any other Type creates nothing and returns Nothing.
        Dim Return0 As Label = Nothing
        Select Case Type
            Case Is = 0
                Dim Box As New cControl(Me, 50, 1.0#, 0)
                Return0 = New Label
                Box.Control.Controls.Add(Return0)
                With Return0
                    Select Case Align
                        ' An Align value outside -1, 0 and 1 leaves the label's default TextAlign.
                        Case -1
                            .TextAlign = ContentAlignment.MiddleLeft
                        Case 0
                            .TextAlign = ContentAlignment.MiddleCenter
                        Case 1
                            .TextAlign = ContentAlignment.MiddleRight
                    End Select
                    .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom _
                              Or AnchorStyles.Left Or AnchorStyles.Right
                    .Location = New Point(10, 10)
                    .Size = New Size(Box.Control.Width - 20, Box.Control.Height - 20)
                    .Font = New Font(System.Windows.Forms.Control.DefaultFont.Name, 20)
                    .AutoSize = False
                    .BorderStyle = BorderStyle.Fixed3D
                End With
            Case Is = 1
                Dim Box As New cControl(Me, 25, 1.0#, 0)
                Return0 = New Label
                Box.Control.Controls.Add(Return0)
                With Return0
                    Select Case Align
                        Case -1
                            .TextAlign = ContentAlignment.MiddleLeft
                        Case 0
                            .TextAlign = ContentAlignment.MiddleCenter
                        Case 1
                            .TextAlign = ContentAlignment.MiddleRight
                    End Select
                    .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom _
                              Or AnchorStyles.Left Or AnchorStyles.Right
                    .Location = New Point(10, 2)
                    .Size = New Size(Box.Control.Width - 20, Box.Control.Height - 4 - 5)
                    .AutoSize = False
                    .BorderStyle = BorderStyle.Fixed3D
                End With
        End Select
        Return Return0
    End Function
    Public Sub SpaceBox(ByVal Size As Integer)
        ' An empty fixed-size child that only reserves Size pixels (plus Space) in the parent's
        ' layout.
        With New cControl(Me, Size, 1.0#, 0)
        End With
    End Sub

    'Separator
    Public Const SepSpace = 8
    ''' <summary>
    ''' Set through Item(); adds an 8-pixel gap after this child in both Control_Resize and
    ''' ControlSetup.
    ''' </summary>
    Public Separator As Boolean

End Class
