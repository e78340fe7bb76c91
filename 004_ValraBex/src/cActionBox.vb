' Binds one cAction, and through its cAccess one named member of a cCore data object, to a single
' editor inside a cControl host: a CheckBox for Boolean access, a cCellBox text field with a
' painted title and unit, a Button, or a clickable Picture. Values come in through UpdateLoop
' (GetMember, ValueToText) into Action.Value, and Action.Update pushes them into whichever
' controls exist. Edits go back out through CellBox Touch/Change or Action.UpdateData via
' SetMember. Enabled state is the And of Action.Active, DataActive (set by the data's
' CoreSetActiveEvent) and PanelActive (set by ActiveLoop). Containers align columns by calling
' ControlGetTitleUnit on each box, then ControlSetTitleUnit with the collected maxima.
Imports System.Runtime.InteropServices
Imports Ionic.Zip
Imports System.Drawing
Imports System.Windows.Forms

''' <summary>Anordnung selber oder mit Maus editierbarerere Grafikfelder</summary>
Public Class cActionBox : Inherits cControl
    Public WithEvents Data As cCore  'Datenpolling
    Public WithEvents Action As cAction
    Public WithEvents Label As Label
    Public WithEvents CellBox As cCellBox
    Public WithEvents Button As Button
    Public WithEvents Picture As PictureBox
    Public WithEvents CheckBox As CheckBox
    Public Style As ActionBoxStyle
    ''' <summary>
    ''' Set from the data object's CoreSetActiveEvent; one of the three flags And-ed in
    ''' Action_ChangeActive.
    ''' </summary>
    Public DataActive As Boolean = True
    ''' <summary>
    ''' Set by ActiveLoop only when the action does not use its own UseActive handling.
    ''' </summary>
    Public PanelActive As Boolean = True
    Public ToolTip As New ToolTip
    ''' <summary>
    ''' Pixel widths reserved left of the CellBox for the title and right of it for the unit;
    ''' ItemBox_Resize lays the CellBox out between them, and zero means no column.
    ''' </summary>
    Public TitleSize As Integer
    Public UnitSize As Integer
    ''' <summary>Angabe wieviele zeilen und spalten wiederholt werden</summary>
    ''' <param name="Control">Formularfeld für das Element</param>
    ''' <param name="Size">Grösse des Elements, 0 = bis zu bereich</param>
    ''' <param name="Ratio">Angabe um wie viel die Höhe kleiner ist</param>
    Public Sub New(Optional ByVal Control As cControl = Nothing, Optional ByVal Size As Integer = 0, Optional ByVal Ratio As Double = 1, Optional ByVal Space As Integer = 0, Optional ByVal Action As cAction = Nothing)
        MyBase.New(Control, Size, Ratio, Space)
        Me.Action = Action
    End Sub
    ''' <summary>Grösse berechnen</summary>
    ''' <param name="SizeX">Benötigte Breite</param>
    ''' <param name="SizeY">Benötigte Höhe</param>
    ''' <returns>Fehler</returns>
    ''' <remarks>Wird im Konstruktor aufgrufen </remarks>
    Public Overrides Function ControlSetup(ByRef SizeX As Integer, ByRef SizeY As Integer) As Integer
        ' Lays out through the base first, then refreshes enabled state and control texts only for
        ' visible boxes.
        MyBase.ControlSetup(SizeX, SizeY)
        If GetVisible() Then
            Action_ChangeActive()
            With Action.Access
                If IsObject(CheckBox) Then CheckBox.Text = Action.Access.Title
                If IsObject(Button) Then Button.Text = Action.Access.Title
                If IsObject(CellBox) Then
                    Dim Expand As Boolean
                    If IsObject(.Expand) Then Expand = .Expand.isExpand
                    CellBox.Setup(Action.Value, .Edit, .Alignment, Expand, .Comment)
                End If
                If IsObject(Button) Then
                    Button.Text = .Title
                    If IsObject(.Image) Then Button.Image = .Image.Bitmap
                End If
                If IsObject(Picture) Then
                    ' This uses Action.Active alone, while Action_ChangeActive also folds in
                    ' DataActive and PanelActive, so the two can pick different bitmaps until the
                    ' next ChangeActive.
                    Picture.Image = Basic.iif(Action.Active, .Image.Bitmap, .Image.GrayBitmap)
                    ToolTip.SetToolTip(Picture, .Title)
                End If
            End With
            ' Returns Me.Size when the box hosts a CellBox, 0 for other visible boxes, and -1 when
            ' the box is hidden.
            If IsObject(CellBox) Then Return Me.Size
            Return 0
        End If
        Return -1
    End Function
    ''' <summary>
    ''' Action asks for its host through these ByRef events; the box answers with its own Control,
    ''' dialog and form.
    ''' </summary>
    Private Sub Action_GetControlEvent(ByRef Control As System.Windows.Forms.Control) Handles Action.GetControlEvent
        Control = Me.Control
    End Sub
    Private Sub Action_GetDialogEvent(ByRef Dialog As cDialog) Handles Action.GetDialogEvent
        Dialog = ControlDialog()
    End Sub
    'Berechnet den Wert
    Private Sub Action_Update() Handles Action.Update
        If IsObject(CheckBox) Then CheckBox.Checked = CBool(Action.Value)
        ' A Picture is not updated directly; invalidating the host fires Control_Paint, whose
        ' DrawFocus picks blue or the control colour from the new Action.Value.
        If IsObject(Picture) Then Control.Invalidate()
        If IsObject(Label) Then Label.Text = Action.Value
        If IsObject(CellBox) Then CellBox.Value = Action.Value
    End Sub
    'Berechnet den Wert
    Private Sub Action_UpdateData() Handles Action.UpdateData
        ' Writes the current Action.Value into the data member named by Access.Name, with no
        ' text-to-value conversion.
        SetMember(Data, Action.Access.Name, Action.Value)
    End Sub
    Private Sub Action_ChangeActive() Handles Action.ChangeActive
        ' VB's And on Booleans evaluates all three flags, so turning off any one of action, data
        ' or panel disables and hides the editor.
        Dim VpActive As Boolean = Action.Active And DataActive And PanelActive
        Control.Enabled = VpActive
        If IsObject(CellBox) Then CellBox.Visible = VpActive
        If IsObject(CheckBox) Then CheckBox.Enabled = VpActive
        ' A Button box ignores DataActive and PanelActive: both the button and the host follow
        ' Action.Active only, overriding the assignment above.
        If IsObject(Button) Then
            Button.Enabled = Action.Active
            Control.Enabled = Action.Active
        End If
        ' The Picture shows the grayed bitmap whenever the combined state is inactive.
        If IsObject(Picture) Then Picture.Image = Basic.iif(VpActive, Action.Access.Image.Bitmap, Action.Access.Image.GrayBitmap)
        ' Visibility always tracks Action.Visible, independent of the active flags.
        If IsObject(Action) Then Control.Visible = Action.Visible
    End Sub
    Private Sub Action_ChangeVisible() Handles Action.ChangeVisible
        ' Recomputes enabled state before ControlBuild so the rebuilt layout sees the new
        ' visibility.
        Action_ChangeActive()
        ControlBuild()
    End Sub
    ''' <summary>Übergibt ob das Element sichtbar ist</summary>
    ''' <returns>Items, Group und Action einbezogen</returns>
    Public Overrides Function GetVisible() As Boolean
        If IsObject(Action) Then Return Action.Visible
        Return True
    End Function
    Private Sub Action_WarningEvent(ByVal Text As String, ByVal Index As Integer) Handles Action.WarningEvent
        ' Notice(Me) lets an enclosing container bring this box into view first; a cTabControl,
        ' for example, selects the page of the member that matches. The warning is then shown
        ' against the CellBox.
        Notice(Me)
        ControlWarning(Text, CellBox)
    End Sub
    Private Sub Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button.Click
        Click(Me)
    End Sub
    ''' <summary>Auslösen der Action</summary>
    ''' <param name="Control">Steuerelement das die Action auslöst</param>
    ''' <param name="Value">Enstprechender Wechsel der Value</param>
    Public Sub Click(ByVal Control As Object, Optional ByVal Value As Object = Nothing, Optional ByVal Button As MouseButtons = MouseButtons.Left)
        ' The stored value is replaced by CBool(Value) only when the action currently holds a
        ' value; with Value omitted, as from Button_Click, CBool(Nothing) yields False.
        If IsObject(Action.Value) Then
            Action.Value = CBool(Value)
        End If
        ' Control is late bound and must expose a Control member; every caller in this class
        ' passes Me.
        Action.RaiseClick(Button, Control.Control, ControlForm, Nothing)
    End Sub
    ''' <summary>UpdateData Action</summary>
    ''' <remarks>Übergibt die Value eines CellBox the Data</remarks>
    Private Sub CellBox_Action() Handles CellBox.Action
        ' Forwards the CellBox Action event to the action's own Action event with no argument.
        Action.RaiseAction(Nothing)
    End Sub
    ''' <summary>Ändern eines Values, Übertragung in die Data</summary>
    Private Sub CellBox_Touch() Handles CellBox.Touch
        ' Enum accesses show text in the CellBox, so the text is translated back to the enum value
        ' before it is written into the data; other types are stored as the raw CellBox value.
        Select Case Action.Access.Type
            Case AccessType.Enum
                SetMember(Data, Action.Access.Name, Action.Access.TextToValue(CellBox.Value))
            Case Else
                SetMember(Data, Action.Access.Name, CellBox.Value)
        End Select
        ControlTouch()
    End Sub
    ''' <summary>Ändern eines Values, Anzeige von Data</summary>
    ''' <remarks>Button oder Textfeld gedrückt</remarks>
    Private Sub CellBox_Change() Handles CellBox.Change
        ' The converted value goes into the data, while Action.Value keeps the displayed text,
        ' matching what UpdateLoop stores after ValueToText.
        Dim VpValue As Object = Action.Access.TextToValue(CellBox.Value)
        Action.Value = CellBox.Value
        SetMember(Data, Action.Access.Name, VpValue)
        ControlTouch()
    End Sub
    ''' <summary>Aufruf des Values-Dialogs einer Datentafel</summary>
    ''' <remarks>Editierbare Texte</remarks>
    Private Sub CellBox_Expand() Handles CellBox.Expand
        ' The expand handler is optional, but RaiseAction is raised in either case.
        If IsObject(Action.Access.Expand) Then
            Action.Access.Expand.ExpandAction(Action)
        End If
        Action.RaiseAction(Nothing)
    End Sub
    Private Sub CellBox_GetTable(ByRef List As System.Collections.Generic.List(Of String)) Handles CellBox.GetTable
        List = Action.Access.GetTable
    End Sub
    Private Sub CheckBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox.Click
        ' Passes the new checked state as the value, so Click stores it as a Boolean before
        ' raising the click.
        Click(Me, CheckBox.Checked)
    End Sub

    ''' <summary>
    ''' Builds a separate box holding a 65×85 button inset by 2 pixels; the host is sized to the
    ''' button plus the spacing, giving 2+65+2 = 69 wide and 2+85+2 = 89 high.
    ''' </summary>
    Public Function NewPanelButton(ByVal Control As cControl, ByVal Action As cAction) As cActionBox
        Const Spacing As Integer = 2
        Dim Result As New cActionBox(Control, , , , Action) 'Dient zum Button halten
        With Result
            .Button = New Button
            With .Button
                .Location = New Point(Spacing, Spacing)
                .Size = New Size(65, 85)
                .ImageAlign = ContentAlignment.TopCenter
                .TextAlign = ContentAlignment.BottomCenter
                .Visible = True
            End With
            .Control.Controls.Add(.Button)
            .Control.Width = .Button.Right + Spacing
            .Control.Height = .Button.Bottom + Spacing
        End With
        Return Result
    End Function
    Public Overrides Sub UpdateLoop()
        ' Title-style boxes have Name set to Nothing, and VB treats Nothing as equal to "", so
        ' they are never refreshed from the data.
        If Action.Access.Name <> "" Then
            Action.Value = Action.Access.ValueToText(GetMember(Data, Action.Access.Name))
        End If
    End Sub
    Public Overrides Sub CheckLoop()
        ' Inactive boxes are never validated; CheckText yielding an object means a message to
        ' show.
        If Action.Active Then
            Dim VpText As String = Action.Access.CheckText(Action.Value)
            If IsObject(VpText) Then
                Action_WarningEvent(VpText, -1)
                ' Throwing skips MyBase.CheckLoop and leaves to whatever started the check, after
                ' the warning and Notice have already run.
                Throw New Exception("")
            End If
        End If
        MyBase.CheckLoop()
    End Sub
    Public Overrides Sub ActiveLoop(ByVal Active As Boolean)
        ' Actions flagged UseActive ignore panel-wide activation, and PanelActive keeps its last
        ' value.
        If Not Action.UseActive Then
            PanelActive = Active
            Action_ChangeActive()
        End If
    End Sub
    Private Sub Data_Active(ByVal Active As Boolean) Handles Data.CoreSetActiveEvent
        DataActive = Active
        Action_ChangeActive()
    End Sub

    Public Sub New(ByVal Control As cControl, ByVal Data As cCore, ByVal Access As cAccess, ByVal Active As Boolean, ByVal Style As ActionBoxStyle)
        ' Builds a data-bound box 22 pixels in size; Style chooses whether the title, the value
        ' cell, or both are used.
        MyBase.New(Control, 22, , )
        Me.Data = Data
        If Style = ActionBoxStyle.Title Then
            ' Name is cleared on the clone rather than on the passed Access, leaving a
            ' caption-only action that is inactive and has no value.
            Access = Access.Clone
            Access.Name = Nothing
            Me.Action = New cAction(Access, Nothing, False, True, Nothing)
        Else
            If Style = ActionBoxStyle.Cell Then
                ' A Cell-style box drops its title, so TitleSize measures nothing and the CellBox
                ' starts at the left margin.
                Access = Access.Clone
                Access.Title = Nothing
            End If
            Dim VpValue As Object = GetMember(Data, Access.Name)
            ' A missing value on an active, non-nullable access is replaced by the access default
            ' and written back, so the data holds a value from construction on.
            If IsNothing(VpValue) And Active And Not Access.Null Then
                VpValue = Access.Value
                SetMember(Data, Access.Name, VpValue)
            End If
            Me.Action = New cAction(Access, Access.ValueToText(VpValue), Active, True, Nothing)
        End If
        Me.Action = Action

        ' Removes any CellBox or CheckBox already present, so only the editor chosen below is
        ' hosted.
        If IsObject(CellBox) Then
            Me.Control.Controls.Remove(CellBox)
            CellBox.Dispose()
            CellBox = Nothing
        End If
        If IsObject(CheckBox) Then
            Me.Control.Controls.Remove(CheckBox)
            CheckBox.Dispose()
            CheckBox = Nothing
        End If
        ' Boolean accesses get a CheckBox filling the host; otherwise a CellBox is created only
        ' when the action holds a String value, which leaves title-style boxes with no editor.
        If Me.Action.Access.Type = AccessType.Boolean Then
            CheckBox = New CheckBox
            CheckBox.Checked = CBool(Me.Action.Access.TextToValue(Me.Action.Value))
            Me.Control.Controls.Add(CheckBox)
            CheckBox.Text = Me.Action.Access.Title
            CheckBox.Dock = DockStyle.Fill
        ElseIf VarType(Me.Action.Value_) = VariantType.String Then
            CellBox = New cCellBox
            CellBox.Top = 3
            Me.Control.Controls.Add(CellBox)
            With Me.Action.Access
                Dim Expand As Boolean
                If IsObject(.Expand) Then Expand = .Expand.isExpand
                CellBox.Setup(Me.Action.Value, .Edit, .Alignment, Expand, .Comment)
            End With
            ' Initial title and unit widths for layout; ControlSetTitleUnit may later replace them
            ' with container-wide values.
            Using VpGraphics As Graphics = Me.Control.CreateGraphics
                Dim VpGraphic As New cGraphic(VpGraphics, 0, 0)
                TitleSize = VpGraphic.TextSizeX(Me.Action.Access.Title, Nothing)
                UnitSize = VpGraphic.TextSizeX(Me.Action.Access.Unit, Nothing)
            End Using
        End If
        ' Lays out the new editor first; RaiseUpdate then runs Action_Update, which pushes the
        ' value into the controls.
        ItemBox_Resize(Nothing, Nothing)
        Me.Action.RaiseUpdate()
    End Sub
    Public Sub ItemBox_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Control.Resize
        Dim VpControl As Control = Nothing
        If IsObject(CellBox) Then VpControl = CellBox
        If IsObject(Label) Then VpControl = Label
        If IsObject(VpControl) Then
            ' Example: width 200, UnitSize 30, TitleSize 60 gives VpSize 200-35 = 165, so
            ' CellBox.Left = 65 and Width = 105, ending at 170 and leaving 30 for the unit. With
            ' neither column, the cell spans 5 to 195.
            Dim VpSize As Integer = Control.Width
            Dim mDistance As Integer = 5
            If UnitSize <> 0 Then VpSize -= (UnitSize + mDistance) Else VpSize -= mDistance * 2
            If TitleSize <> 0 Then
                CellBox.Left = TitleSize + mDistance
                CellBox.Width = VpSize - TitleSize
            Else
                CellBox.Left = mDistance
                CellBox.Width = VpSize
            End If
        End If
        Control.Invalidate()
    End Sub
    ''' <summary>Zeichnet die Grafik</summary>
    ''' <remarks>Beschriftung bei verdeckter Schrifteingabe, Value des zu beschreibenden Zelle</remarks>
    Private Sub ItemBox_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Control.Paint
        ' Painting runs only for CellBox boxes; the value is drawn inside a 3D frame behind the
        ' CellBox, so it stays readable when Action_ChangeActive hides the CellBox.
        If IsObject(CellBox) Then
            Dim VpGraphic As New cGraphic(e.Graphics, Control.Width, Control.Height)
            If IsObject(Label) Then
                Dim VpStartX As Integer = Label.Left - 3
                Dim VpEndX As Integer = Label.Left + Label.Width - 1 + 3
                Dim VpTitleCanvas As cCanvas = VpGraphic.NewCanvas(0, 1, VpStartX - 1, VpGraphic.AreaY2 - 1)
                Dim VpButtonCanvas As cCanvas = VpGraphic.NewCanvas(VpStartX, 1, VpEndX, VpGraphic.AreaY2 - 1)
                Dim VpUnitCanvas As cCanvas = VpGraphic.NewCanvas(VpEndX + 2, 1, Control.Width - 1, VpGraphic.AreaY2 - 1)
                VpTitleCanvas.FrameText(Action.Access.Title, 1, Nothing)
                VpButtonCanvas.FrameBox3D()
                VpButtonCanvas.FrameText(Action.Value, Action.Access.Alignment, Nothing)
                VpUnitCanvas.FrameText(Action.Access.Unit, -1, Nothing)
            ElseIf IsObject(CellBox) Then
                ' The frame surrounds the CellBox by a few pixels. With Left 65 and Width 105,
                ' StartX = 61 and EndX = 171, so the title occupies 0–60, the frame 62–171 and the
                ' unit 173 to the right edge.
                Dim VpStartX As Integer = CellBox.Left - 3 - 1
                Dim VpEndX As Integer = CellBox.Left + CellBox.Width - 1 + 3 + 1 - 2
                Dim VpTitleCanvas As cCanvas = VpGraphic.NewCanvas(0, 1, VpStartX - 1, VpGraphic.AreaY2 - 1)
                Dim VpButtonCanvas As cCanvas = VpGraphic.NewCanvas(VpStartX + 1, 1, VpEndX, VpGraphic.AreaY2 - 1)
                Dim VpUnitCanvas As cCanvas = VpGraphic.NewCanvas(VpEndX + 2, 1, Control.Width - 1, VpGraphic.AreaY2 - 1)
                VpTitleCanvas.FrameText(" " + Action.Access.Title, 1, Nothing)
                VpButtonCanvas.FrameBox3D()
                VpButtonCanvas.FrameText(Action.Value, Action.Access.Alignment, Nothing)
                VpUnitCanvas.FrameText(Action.Access.Unit + " ", -1, Nothing)
            ElseIf IsNothing(CheckBox) Then
                Dim VpUnitCanvas As cCanvas = VpGraphic.NewCanvas(0, Control.Width - 1)
                VpUnitCanvas.FrameText(Action.Access.Title, -1, Nothing)
            End If
        End If
    End Sub
    ''' <summary>
    ''' The ByRef arguments act as running maxima: each box raises them to its own title and unit
    ''' width, so after all boxes are called they hold the widest values for ControlSetTitleUnit.
    ''' </summary>
    Public Overrides Sub ControlGetTitleUnit(ByRef Title As Integer, ByRef Unit As Integer)
        If IsObject(Action) Then
            Using VpGraphics As Graphics = Control.CreateGraphics
                Dim VpGraphic As New cGraphic(VpGraphics, 0, 0)
                TitleSize = VpGraphic.TextSizeX(Action.Access.Title, Nothing)
                UnitSize = VpGraphic.TextSizeX(Action.Access.Unit, Nothing)
                ' Non-empty titles and units get one "0" character width extra as padding; empty
                ' ones stay 0, so no column is reserved.
                TitleSize += Basic.iif(TitleSize <> 0, VpGraphic.TextSizeX("0", Nothing), 0)
                UnitSize += Basic.iif(UnitSize <> 0, VpGraphic.TextSizeX("0", Nothing), 0)
            End Using
            Title = Math.Max(TitleSize, Title)
            Unit = Math.Max(UnitSize, Unit)
        End If
    End Sub
    Public Overrides Sub ControlSetTitleUnit(ByVal Title As Integer, ByVal Unit As Integer)
        ' Takes the shared column widths and re-lays out the CellBox so that sibling boxes line
        ' up.
        TitleSize = Title
        UnitSize = Unit
        ItemBox_Resize(Nothing, Nothing)
    End Sub

    ''' <summary>Maus gedrückt</summary>
    ''' <remarks>Item Picture Controls</remarks>
    Private Sub Picture_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Picture.MouseDown
        ' Mouse down and leave redraw the resting frame; mouse move draws it red as a hover
        ' highlight.
        DrawFocus(Nothing)
    End Sub
    ''' <summary>Neuzeichnen beim Maus verlassen</summary>
    ''' <remarks>Item Picture Controls</remarks>
    Private Sub Picture_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Picture.MouseLeave
        DrawFocus(Nothing)
    End Sub
    ''' <summary>Hervorheben bei Mausbewegung</summary>
    ''' <remarks>Item Picture Controls</remarks>
    Private Sub Picture_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Picture.MouseMove
        DrawFocus(ColorRed)
    End Sub
    ''' <summary>Setzt den Focus der Grafik</summary>
    ''' <param name="Color">Rahmenfarbe</param>
    ''' <remarks>Konstante Elemnte</remarks>
    Public Sub DrawFocus(Optional ByVal Color As cColor = Nothing)
        If IsObject(Picture) Then
            ' Without an explicit colour, the frame shows the state: blue when Action.Value is
            ' true, the control colour otherwise.
            If IsNothing(Color) Then Color = Basic.iif(CBool(Action.Value), ColorBlue, ColorControl)
            Using VpGraphics As cGraphic = New cGraphic(Control)
                With VpGraphics
                    .FrameBox(Color, 0)
                End With
            End Using
        End If
    End Sub
    ''' <summary>Auslösen der Maus</summary>
    ''' <remarks>Konstante Elemntr </remarks>
    Private Sub Picture_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Picture.MouseUp
        ' Counts the release only when both coordinates lie inside the picture, so dragging off
        ' the picture before releasing cancels the click; the value is toggled and the mouse
        ' button passed on.
        If RangeCheck(0, e.X, Picture.Width - 1) = 0 And RangeCheck(0, e.Y, Picture.Height - 1) = 0 Then
            DrawFocus(ColorRed)
            Click(Me, Not CBool(Action.Value), e.Button)
        End If
    End Sub
    ''' <summary>Zeichnet die Grafik</summary>
    ''' <remarks>Konstante Elemente</remarks>
    Private Sub Control_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Control.Paint
        ' Runs on every paint of the host, so a repaint does not erase the focus frame; this is a
        ' second Paint handler alongside ItemBox_Paint.
        DrawFocus(Nothing)
    End Sub

    Private Sub Action_GetFormEvent(ByRef Form As Form) Handles Action.GetFormEvent
        Form = ControlForm()
    End Sub
    Public Overrides Function FirstLoop() As Control
        ' A visible box offers its own host control; a hidden one defers to the base
        ' implementation.
        If GetVisible() Then Return Control
        Return MyBase.FirstLoop
    End Function
    Private Sub CellBox_Reset() Handles CellBox.Reset
        ' A CellBox reset is forwarded to the base ControlReset.
        ControlReset()
    End Sub
End Class
