''' <summary>
''' Wraps a cGraph as an interactive plot profile: it turns view mouse events from pixels into graph
''' coordinates and passes them to overridable hooks, and it draws the frame, axis labels and tick
''' marks. It also manages the visible range: Limit fields bound every zoom, Cursor fields hold a
''' selected rectangle, and Buffer is a zoom history of graph clones. Buffer feeds the Wide, Quick,
''' Zoom and Lock buttons. Most range changes go through SetGraph, which clamps to the limits,
''' records history, clears the cursor and rebuilds the view. When the limits are empty, SetGraph
''' raises Build so listeners can supply data first.
''' </summary>
Public Class cProfile
    Public WithEvents Graph As cGraph
    Public WithEvents View As cViewBox
    Public Canvas As cCanvas
    Public LimitX1 As Double
    Public LimitY1 As Double
    Public LimitX2 As Double
    Public LimitY2 As Double
    Public LockX1 As Double
    Public LockY1 As Double
    Public LockX2 As Double
    Public LockY2 As Double
    Public CursorX1 As Double
    Public CursorY1 As Double
    Public CursorX2 As Double
    Public CursorY2 As Double
    Public ScaleX As cAccess
    Public ScaleY As cAccess
    Public Buffer As New List(Of cGraph)
    ''' <summary>
    ''' Each toolbar action is created by the class and wired with WithEvents, so its Click, Action
    ''' or Update handlers below run on this instance.
    ''' </summary>
    Public WithEvents QuickButton As New cAction(Resource.acs.QuickButton)
    Public WithEvents QuickXButton As New cAction(Resource.acs.QuickXButton)
    Public WithEvents QuickYButton As New cAction(Resource.acs.QuickYButton)
    Public WithEvents WideButton As New cAction(Resource.acs.WideButton)
    Public WithEvents LockButton As New cAction(Resource.acs.LockButton, False)
    Public WithEvents ZoomButton As New cAction(Resource.acs.ZoomButton, , False)
    Public WithEvents PeakButton As New cAction(Resource.acs.PeakButton, , False, False)
    Public WithEvents ManualButton As New cAction(Resource.acs.ManualButton)
    Public WithEvents PileButton As New cAction(Resource.acs.PileButton, , True, False)
    Public WithEvents CSVButton As New cAction(Resource.acs.GraphCSVSave, , True, False)
    Public WithEvents EXCELButton As New cAction(Resource.acs.GraphExcelCopy, , True, False)
    Public WithEvents BitmapButton As New cAction(Resource.acs.GraphBitmap)
    Public Const ScaleSize As Double = 1
    Public AreaX As Integer
    Public AreaY As Integer
    Public Button As MouseButtons
    Public DragX As Double
    Public DragY As Double
    Public DragX1 As Double
    Public DragY1 As Double
    Public DragX2 As Double
    Public DragY2 As Double
    Public MouseXX As Double
    Public MouseYY As Double
    Public Event ActiveCursorEvent(ByVal Cursor As Boolean)
    Public Event Build()
    ''' <summary>
    ''' Per-corner multipliers that SetArea applies to the requested area before it sets limits; all
    ''' start at ScaleSize, which is 1.
    ''' </summary>
    Public ScaleX1 As Double = ScaleSize
    Public ScaleY1 As Double = ScaleSize
    Public ScaleX2 As Double = ScaleSize
    Public ScaleY2 As Double = ScaleSize
    ''' <summary>
    ''' When FixX1 differs from FixX2, SetLimit uses this pair as the X limits instead of the
    ''' computed ones.
    ''' </summary>
    Public FixX1 As Double
    Public FixX2 As Double
    Public Event PreDraw(ByVal Canvas As cCanvas, ByVal Graph As cGraph)

    ''' <summary>
    ''' Converts the click from view pixels to graph units by first subtracting the canvas plot
    ''' origin; the click is ignored until a canvas has been assigned.
    ''' </summary>
    Private Sub View_ClickR(ByVal px As Integer, ByVal py As Integer, ByVal Special As Boolean) Handles View.ClickR
        If isObject(Canvas) Then ClickR(Graph.MouseX(Canvas, px - Canvas.AreaX1), Graph.MouseY(Canvas, py - Canvas.AreaY1))
    End Sub

    Public Sub New(ByVal Graph As cGraph, Optional ByVal View As cGraphView = Nothing)
        QuickButton.UseActive = True
        QuickXButton.UseActive = True
        QuickYButton.UseActive = True
        WideButton.UseActive = True
        LockButton.UseActive = True
        ZoomButton.UseActive = True
        PeakButton.UseActive = True
        ManualButton.UseActive = True
        PileButton.UseActive = True
        CSVButton.UseActive = True
        EXCELButton.UseActive = True
        BitmapButton.UseActive = True

        ' Assigning the WithEvents fields connects the Graph and View event handlers in this
        ' class; a cGraphView passed in supplies its inner view.
        Me.Graph = Graph
        If isObject(View) Then Me.View = View.View
    End Sub

    ''' <summary>
    ''' A graph reset makes any stored zoom history meaningless, so the history is discarded.
    ''' </summary>
    Private Sub Graph_Reset() Handles Graph.Reset
        Buffer.Clear()
    End Sub

    Private Sub Graph_BuildEvent() Handles Graph.BuildEvent
        If isObject(View) Then View.Setup()
    End Sub

    Private Sub Graph_UpdateEvent() Handles Graph.UpdateEvent
        If isObject(View) Then View.Panel()
    End Sub

    ''' <summary>
    ''' This is a second handler for Graph.BuildEvent. After every build it copies the graph's
    ''' current extents into the Limit fields, so later SetGraph calls clamp to the freshly built
    ''' range. Build is raised first when X1 is missing so listeners can fill the graph.
    ''' </summary>
    Private Sub Graph_RefreshMarkerEvent() Handles Graph.BuildEvent
        If isNothing(Graph.GraphX1) Then RaiseBuild()
        LimitX1 = Graph.GraphX1
        LimitY1 = Graph.GraphY1
        LimitX2 = Graph.GraphX2
        LimitY2 = Graph.GraphY2
        If isObject(View) Then View.Build()
    End Sub

    ''' <summary>
    ''' DragX and DragY are set only here. Later Drag events measure their offsets from this press
    ''' point, not from the previous move.
    ''' </summary>
    Private Sub View_DragStart(ByVal x1 As Integer, ByVal y1 As Integer, ByVal Button As MouseButtons) Handles View.DragStart
        If isObject(Canvas) Then
            Me.Button = Button
            DragX1 = Graph.MouseX(Canvas, x1 - Canvas.AreaX1)
            DragX2 = DragX1
            DragX = DragX1
            DragY1 = Graph.MouseY(Canvas, y1 - Canvas.AreaY1)
            DragY2 = DragY1
            DragY = DragY1
            ' AreaX and AreaY are computed once, from the press position against the canvas plot
            ' bounds, and the same values are passed to every DragMove and DragEnd of this drag.
            AreaX = RangeCheck(Canvas.AreaX1, x1, Canvas.AreaX2)
            AreaY = RangeCheck(Canvas.AreaY2, y1, Canvas.AreaY1)
            DragStart(DragX1, DragY1, Button, AreaX, AreaY)
        End If
    End Sub

    Private Sub View_Drag(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer) Handles View.Drag
        If isObject(Canvas) Then
            DragX1 = Graph.MouseX(Canvas, x1 - Canvas.AreaX1)
            DragX2 = Graph.MouseX(Canvas, x2 - Canvas.AreaX1)
            DragY1 = Graph.MouseY(Canvas, y1 - Canvas.AreaY1)
            DragY2 = Graph.MouseY(Canvas, y2 - Canvas.AreaY1)
            ' dx and dy are totals from the press point. For example, pressing at graph x 10 and
            ' dragging to 14, then to 15, gives 4 and then 5.
            Dim dx As Double = DragX2 - DragX
            Dim dy As Double = DragY2 - DragY
            DragMove(DragX1, DragY1, DragX2, DragY2, dx, dy, Button, AreaX, AreaY)
        End If
    End Sub

    Private Sub View_DragEnd(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer) Handles View.DragEnd
        If isObject(Canvas) Then
            DragX1 = Graph.MouseX(Canvas, x1 - Canvas.AreaX1)
            DragX2 = Graph.MouseX(Canvas, x2 - Canvas.AreaX1)
            DragY1 = Graph.MouseY(Canvas, y1 - Canvas.AreaY1)
            DragY2 = Graph.MouseY(Canvas, y2 - Canvas.AreaY1)
            ' The override sees the whole drag first. The release point then also fires ClickL or
            ' ClickR for a left or right button, so a plain click arrives through this path.
            DragEnd(DragX1, DragY1, DragX2, DragY2, Button, AreaX, AreaY)
            If Button = MouseButtons.Left Then ClickL(DragX2, DragY2)
            If Button = MouseButtons.Right Then ClickR(DragX2, DragY2)
        End If
    End Sub

    ''' <summary>
    ''' Passes the converted position plus the pixel position checked against the plot bounds, so
    ''' overrides can tell whether the pointer is over the plot or the margins.
    ''' </summary>
    Private Sub View_Mouse(ByVal px As Integer, ByVal py As Integer, ByVal InOut As Boolean) Handles View.Mouse
        If isObject(Canvas) Then
            MouseXX = Graph.MouseX(Canvas, px - Canvas.AreaX1)
            MouseYY = Graph.MouseY(Canvas, py - Canvas.AreaY1)
            MouseMove(MouseXX, MouseYY, InOut, RangeCheck(Canvas.AreaX1, px, Canvas.AreaX2), RangeCheck(Canvas.AreaY2, py, Canvas.AreaY1))
        End If
    End Sub

    Private Sub View_Wheel(ByVal Delta As Integer) Handles View.Wheel
        MouseWheel(Delta)
    End Sub

    Private Sub View_ClickD(ByVal px As Integer, ByVal py As Integer, ByVal Button As MouseButtons) Handles View.ClickD
        ' Unlike the other mouse handlers, this one has no canvas check, so a double click must
        ' not reach it before Canvas is set.
        ClickD(Graph.MouseX(Canvas, px - Canvas.AreaX1), Graph.MouseY(Canvas, py - Canvas.AreaY1), Button)
    End Sub

    ''' <summary>
    ''' Empty hook for derived profiles; px and py are already in graph units.
    ''' </summary>
    Public Overridable Sub DragStart(ByVal px As Double, ByVal py As Double, ByVal Button As MouseButtons, ByVal AreaX As Integer, ByVal AreaY As Integer)

    End Sub

    Public Overridable Sub DragMove(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal sx As Double, ByVal sy As Double, ByVal Button As MouseButtons, ByVal AreaX As Integer, ByVal AreaY As Integer)

    End Sub

    Public Overridable Sub DragEnd(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal Button As MouseButtons, ByVal AreaX As Integer, ByVal AreaY As Integer)

    End Sub

    Public Overridable Sub MouseMove(ByVal px As Double, ByVal py As Double, ByVal InOut As Boolean, ByVal AreaX As Integer, ByVal AreaY As Integer)

    End Sub

    Public Overridable Sub MouseWheel(ByVal Delta As Integer)

    End Sub

    Public Overridable Sub ClickL(ByVal px As Double, ByVal py As Double)

    End Sub

    Public Overridable Sub ClickR(ByVal px As Double, ByVal py As Double)

    End Sub

    Public Overridable Sub ClickD(ByVal px As Double, ByVal py As Double, ByVal button As MouseButtons)

    End Sub

    ''' <summary>
    ''' These four properties pass through to the wrapped graph's visible range, so reading them
    ''' always reflects the last SetGraph or build.
    ''' </summary>
    Public Property GraphX1() As Double
        Get
            Return Graph.GraphX1
        End Get
        Set(ByVal Value As Double)
            Graph.GraphX1 = Value
        End Set
    End Property
    Public Property GraphX2() As Double
        Get
            Return Graph.GraphX2
        End Get
        Set(ByVal Value As Double)
            Graph.GraphX2 = Value
        End Set
    End Property
    Public Property GraphY1() As Double
        Get
            Return Graph.GraphY1
        End Get
        Set(ByVal Value As Double)
            Graph.GraphY1 = Value
        End Set
    End Property
    Public Property GraphY2() As Double
        Get
            Return Graph.GraphY2
        End Get
        Set(ByVal Value As Double)
            Graph.GraphY2 = Value
        End Set
    End Property

    ''' <summary>
    ''' Both directions go through cFalse, so the value stored on the graph and the value returned
    ''' here are normalized the same way.
    ''' </summary>
    Public Property LogX() As Boolean
        Get
            Return cFalse(Graph.LogX)
        End Get
        Set(ByVal Value As Boolean)
            Graph.LogX = cFalse(Value)
        End Set
    End Property

    Public Property LogY() As Boolean
        Get
            Return cFalse(Graph.LogY)
        End Get
        Set(ByVal Value As Boolean)
            Graph.LogY = cFalse(Value)
        End Set
    End Property

    ''' <summary>
    ''' A cursor counts as set only while its two X values differ, so a zero-width selection is
    ''' treated as no cursor.
    ''' </summary>
    Public Function isCursor() As Boolean
        Return CursorX1 <> CursorX2
    End Function

    ''' <summary>
    ''' When no cursor is set, the function returns the Boolean default, False. Only the first
    ''' corner is tested against the visible range.
    ''' </summary>
    Public Function isCursorRange() As Boolean
        If isCursor() Then
            Return RangeCheck(GraphX1, CursorX1, GraphX2) And RangeCheck(GraphY1, CursorY1, GraphY2)
        End If
    End Function

    Public Sub ClearCursor()
        ' Collapsing X2 onto X1 is what clears the cursor, because isCursor compares only the X
        ' values; the Y values are left as they were.
        CursorX2 = CursorX1
        ActiveCursor(isCursor)
    End Sub

    Public Sub SetCursor(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
        CursorX1 = x1
        CursorY1 = y1
        CursorX2 = x2
        CursorY2 = y2
        ActiveCursor(isCursor)
    End Sub

    Public Overridable Sub ActiveCursor(ByVal Cursor As Boolean)
        ' Zoom and Peak need a selected rectangle, so their enabled state follows isCursor,
        ' whatever value is passed in.
        ZoomButton.Active = isCursor()
        PeakButton.Active = isCursor()
        RaiseEvent ActiveCursorEvent(Cursor)
    End Sub

    Private Sub LockButton_Update() Handles LockButton.Update
        ' Turning the lock on snapshots the current view as the range Wide returns to. It also
        ' drops the zoom history, so right-click stepping starts fresh from here.
        If LockButton.Value_ Then
            LockX1 = GraphX1
            LockX2 = GraphX2
            LockY1 = GraphY1
            LockY2 = GraphY2
            Buffer.Clear()
        End If
    End Sub

    Private Sub BitmapButton_Action() Handles BitmapButton.Action
        View.CopyBitmap()
    End Sub

    Public Overridable Function Setup(ByVal Canvas As cCanvas) As cCanvas
        Setup = Nothing
        If isObject(Setup) Then Return Setup
        ' Default frame margins are 13 characters of "0" on the left, one text line on top, 2
        ' characters on the right and 2 text lines on the bottom.
        Return SetupFrame(Canvas, 13, 1, 2, 2)
    End Function

    Public Function SetupFrame(ByVal Canvas As cCanvas, ByVal SpaceX1 As Integer, ByVal SpaceY1 As Integer, ByVal SpaceX2 As Integer, ByVal SpaceY2 As Integer, Optional ByVal Square As Boolean = False)
        SetupFrame = Nothing
        With Canvas
            ' Margins are measured with the canvas text metrics of repeated "0" characters, so the
            ' plot area grows or shrinks with the font. The bottom margin leaves 2 extra pixels.
            Dim AX1 = .TextSizeX(New String("0", SpaceX1), basColor.ColorBlack.NewColor(1, ContentAlignment.TopLeft, 0, False, True))
            Dim AY1 = .TextSizeY("0") * SpaceY1
            Dim AX2 = .SizeX - 1 - .TextSizeX(New String("0", SpaceX2), basColor.ColorBlack.NewColor(1, ContentAlignment.TopLeft, 0, False, True))
            Dim AY2 = .SizeY - 1 - .TextSizeY("0", basColor.ColorBlack.NewColor(1, ContentAlignment.TopLeft, 0, False, True)) * SpaceY2 - 2
            Dim ASX As Integer = AX2 - AX1 + 1
            Dim ASY As Integer = AY2 - AY1 + 1
            ' For a square frame, the longer side is cut to the shorter one, keeping the top-left
            ' corner. For example, a 300 by 200 area becomes 200 by 200 through AX2 = AX1 + 199.
            If Square And (ASX <> ASY) Then
                If ASX > ASY Then
                    AX2 = AX1 + ASY - 1
                Else
                    AY2 = AY1 + ASX - 1
                End If
            End If
            SetupFrame = Canvas.NewCanvas(AX1, AY1, AX2, AY2)
        End With
    End Function

    Public Function DrawFrame(ByVal Canvas As cCanvas, Optional ByVal ScaleXFlag As ScaleStyle = ScaleStyle.Scale, _
    Optional ByVal ScaleYFlag As ScaleStyle = ScaleStyle.Scale) As Boolean
        ' An axis title is drawn when either its title or its unit is non-empty, as "Title(Unit)".
        If ScaleX.Title <> "" Or ScaleX.Unit <> "" Then Graph.FrameText(Canvas, ScaleX.Title & "(" & ScaleX.Unit & ")", 9, basColor.ColorBlack.NewColor(1, ContentAlignment.TopLeft, 0, False, True))
        If ScaleY.Title <> "" Or ScaleY.Unit <> "" Then Graph.FrameText(Canvas, ScaleY.Title & "(" & ScaleY.Unit & ")", 100, basColor.ColorBlack.NewColor(1, ContentAlignment.TopLeft, 0, False, True))
        ' Ticks are skipped when either range has zero width. The frame box and PreDraw still run
        ' in that case, and the return value tells the caller whether scales were drawn.
        If GraphX1 <> GraphX2 And GraphY1 <> GraphY2 Then
            If ScaleXFlag <> ScaleStyle.None Then
                If Not LogX Then
                    Dim x1 As Double = Val(GraphX1)
                    Dim x2 As Double = Val(GraphX2)
                    ' CalcAxis returns the major step for about 5 divisions; a zero step means no
                    ' ticks. Ticks start exactly at GraphX1, not at a rounded value.
                    Dim SX As Double = CalcAxis(x1, x2, 5)
                    If SX <> 0 Then
                        Dim SFormat As String = CalcMinStyle(SX)
                        ' The step sign follows the range direction, so a reversed axis still
                        ' steps toward x2. Each major step draws one labelled tick and four minor
                        ' ticks at fifths of the step. Minor ticks past x2 are dropped by the
                        ' range check in DrawAxisX.
                        For CalcX As Double = x1 To x2 Step iif(x1 < x2, 1, -1) * SX
                            For MX As Integer = 0 To 4
                                Dim CX As Double = CalcX + MX * (SX / 5)
                                DrawAxisX(Canvas, CX, MX = 0, SFormat, ScaleXFlag)
                            Next
                        Next
                    End If
                Else
                    ' Log scale draws ticks at 1, 2 and 5 times each power of ten. For example,
                    ' MinLogX 0.01 and GraphX2 500 give exponents -2 through 3. Values outside the
                    ' visible range are filtered in DrawAxisX. The lower decade comes from
                    ' MinLogX, not GraphX1.
                    Dim XMFormat As String = CalcMinStyle(Graph.MinLogX)
                    Dim XS As Double = Math.Ceiling(Math.Log10(Graph.MinLogX))
                    Dim XE As Double = Math.Ceiling(Math.Log10(GraphX2))
                    For X As Integer = XS To XE
                        Dim m As Double = 10 ^ X
                        DrawAxisX(Canvas, m, True, XMFormat, ScaleXFlag)
                        DrawAxisX(Canvas, m * 2, False, XMFormat, ScaleXFlag)
                        DrawAxisX(Canvas, m * 5, False, XMFormat, ScaleXFlag)
                    Next
                End If
            End If
            If ScaleYFlag <> ScaleStyle.None Then
                If Not LogY Then
                    Dim x1 As Double = Val(GraphY1)
                    Dim x2 As Double = Val(GraphY2)
                    Dim SX As Double = CalcAxis(x1, x2, 5)
                    If SX <> 0 Then
                        Dim SFormat As String = CalcMinStyle(SX)
                        ' This uses the same stepping as the X axis, applied to the Y range; the
                        ' variable names are reused from the X block.
                        For CalcX As Double = x1 To x2 Step iif(x1 < x2, 1, -1) * SX
                            For MX As Integer = 0 To 4
                                Dim CX As Double = CalcX + MX * (SX / 5)
                                DrawAxisY(Canvas, CX, MX = 0, SFormat, ScaleYFlag)
                            Next
                        Next
                    End If
                Else
                    Dim YMFormat As String = CalcMinStyle(Graph.MinLogY)
                    Dim YS As Double = Math.Ceiling(Math.Log10(Graph.MinLogY))
                    Dim YE As Double = Math.Ceiling(Math.Log10(GraphY2))
                    For Y As Integer = YS To YE
                        Dim m As Double = 10 ^ Y
                        DrawAxisY(Canvas, m, True, YMFormat, ScaleYFlag)
                        DrawAxisY(Canvas, m * 2, False, YMFormat, ScaleYFlag)
                        DrawAxisY(Canvas, m * 5, False, YMFormat, ScaleYFlag)
                    Next
                End If
            End If
            ' The border is drawn after the ticks so it sits on top, and PreDraw lets listeners
            ' add content before the caller plots the data.
            Canvas.Box(0, 0, Canvas.SizeX - 1, Canvas.SizeY - 1)
            RaiseEvent PreDraw(Canvas, Graph)
            Return True
        End If
        Canvas.Box(0, 0, Canvas.SizeX - 1, Canvas.SizeY - 1)
        RaiseEvent PreDraw(Canvas, Graph)
        Return False
    End Function

    Public Sub DrawAxisX(ByVal Canvas As cCanvas, ByVal Data As Double, ByVal Main As Boolean, ByVal Style As String, ByVal Scale As ScaleStyle)
        ' Values outside the visible X range are skipped, which is what trims the overshooting
        ' minor and log ticks from DrawFrame.
        If isRange(GraphX1, Data, GraphX2) Then
            Dim x As Integer = Graph.CalcX(Canvas, Data)
            Dim y1 As Integer = Graph.CalcY(Canvas, GraphY1)
            Dim y2 As Integer = Graph.CalcY(Canvas, GraphY2)
            If Main Then
                ' Major ticks get a label centered under the bottom edge y1. Scale1 draws a
                ' 4-pixel tick from y1 toward y2, and Scale12 adds a mirrored tick on the top
                ' edge. Line draws a full-height dark grid line instead.
                Canvas.Text(Format(Data, Style), x, y1, basColor.ColorBlack.NewColor(1, ContentAlignment.TopCenter, 0, False, False), , 0.1)
                Select Case Scale
                    Case ScaleStyle.Scale1, ScaleStyle.Scale12
                        Canvas.Line(x, y1, x, y1 - 4)
                        If Scale = ScaleStyle.Scale12 Then Canvas.Line(x, y2, x, y2 + 4)
                    Case ScaleStyle.Line : Canvas.Line(x, y1, x, y2, basColor.ColorControlDark)
                End Select
            Else
                ' Minor ticks use the same layout with 2-pixel ticks or a light grid line, and
                ' they have no label.
                Select Case Scale
                    Case ScaleStyle.Scale1, ScaleStyle.Scale12
                        Canvas.Line(x, y1, x, y1 - 2)
                        If Scale = ScaleStyle.Scale12 Then Canvas.Line(x, y2, x, y2 + 2)
                    Case ScaleStyle.Line : Canvas.Line(x, y1, x, y2, basColor.ColorControlLight)
                End Select
            End If
        End If
    End Sub

    Public Sub DrawAxisY(ByVal Canvas As cCanvas, ByVal Data As Double, ByVal Main As Boolean, ByVal Style As String, ByVal Scale As ScaleStyle)
        If isRange(GraphY1, Data, GraphY2) Then
            Dim x1 As Integer = Graph.CalcX(Canvas, GraphX1)
            Dim x2 As Integer = Graph.CalcX(Canvas, GraphX2)
            Dim y As Integer = Graph.CalcY(Canvas, Data)
            If Main Then
                ' Labels are right-aligned against the left edge x1. Ticks point inward from x1,
                ' and with Scale12 also from x2.
                Canvas.Text(Format(Data, Style), x1, y, basColor.ColorBlack.NewColor(1, ContentAlignment.BottomRight, 0, False, False), , 0)
                Select Case Scale
                    Case ScaleStyle.Scale1, ScaleStyle.Scale12
                        Canvas.Line(x1, y, x1 + 4, y)
                        If Scale = ScaleStyle.Scale12 Then Canvas.Line(x2, y, x2 - 4, y)
                    Case ScaleStyle.Line : Canvas.Line(x1, y, x2, y, basColor.ColorControlDark)
                End Select
            Else
                Select Case Scale
                    Case ScaleStyle.Scale1, ScaleStyle.Scale12
                        Canvas.Line(x1, y, x1 + 2, y)
                        If Scale = ScaleStyle.Scale12 Then Canvas.Line(x2, y, x2 - 2, y)
                    Case ScaleStyle.Line : Canvas.Line(x1, y, x2, y, basColor.ColorControlLight)
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' A non-empty history means the view has been zoomed or moved since the last reset, Wide or
    ''' lock.
    ''' </summary>
    Public Function isZoom() As Boolean
        Return Buffer.Count <> 0
    End Function

    Private Sub ZoomButton_Action() Handles ZoomButton.Action
        SetGraph(CursorX1, CursorY1, CursorX2, CursorY2, True)
    End Sub

    ''' <summary>
    ''' Build is raised first so listeners can refresh the limits. The view then returns to the lock
    ''' snapshot if locking is on, otherwise to the full limits. The history is cleared last, so
    ''' even the entry SetGraph just stocked is removed.
    ''' </summary>
    Public Sub Wide()
        RaiseBuild()
        If LockButton.Value_ Then
            SetGraph(LockX1, LockY1, LockX2, LockY2, True)
        Else
            SetGraph(LimitX1, LimitY1, LimitX2, LimitY2, True)
        End If
        Buffer.Clear()
    End Sub

    Private Sub WideButton_Click(ByVal button As System.Windows.Forms.MouseButtons, ByVal Control As System.Windows.Forms.Control, ByVal Form As System.Windows.Forms.Form, ByVal Tag As Object) Handles WideButton.Click
        ' A left click, or a history with at most one entry, resets fully. Otherwise the current
        ' view is popped and the one before it is shown without being stocked again. For example,
        ' history A,B,C becomes A,B showing B.
        If button = Windows.Forms.MouseButtons.Left Or Buffer.Count <= 1 Then
            Wide()
            Exit Sub
        End If

        Buffer.RemoveAt(Buffer.Count - 1)
        With Buffer(Buffer.Count - 1)
            SetGraph(.GraphX1, .GraphY1, .GraphX2, .GraphY2, False)
        End With
    End Sub

    Private Sub QuickXButton_Click(ByVal button As System.Windows.Forms.MouseButtons, ByVal Control As System.Windows.Forms.Control, ByVal Form As System.Windows.Forms.Form, ByVal Tag As Object) Handles QuickXButton.Click
        ' With a cursor set, the X range jumps to the cursor span and Y stays unchanged.
        If isCursor() Then
            SetGraph(CursorX1, GraphY1, CursorX2, GraphY2, True)
            Exit Sub
        End If
        ' Without a cursor, a left click halves the X span about its center and a right click
        ' doubles it. For example, 0..100 becomes 25..75 or -50..150, and the wider result is then
        ' clamped to the limits by SetGraph. Other buttons re-apply the same range.
        Dim x As Double = (GraphX1 + GraphX2) / 2
        Dim dx As Double = (GraphX2 - GraphX1) / 2
        Select Case button
            Case MouseButtons.Left : dx /= 2
            Case MouseButtons.Right : dx *= 2
        End Select
        SetGraph(x - dx, GraphY1, x + dx, GraphY2, True)
    End Sub

    Private Sub QuickYButton_Click(ByVal button As System.Windows.Forms.MouseButtons, ByVal Control As System.Windows.Forms.Control, ByVal Form As System.Windows.Forms.Form, ByVal Tag As Object) Handles QuickYButton.Click
        If isCursor() Then
            SetGraph(GraphX1, CursorY1, GraphX2, CursorY2, True)
            Exit Sub
        End If
        ' Same logic as QuickX on the Y axis; x and dx here hold Y values.
        Dim x As Double = (GraphY1 + GraphY2) / 2
        Dim dx As Double = (GraphY2 - GraphY1) / 2
        Select Case button
            Case MouseButtons.Left : dx /= 2
            Case MouseButtons.Right : dx *= 2
        End Select
        SetGraph(GraphX1, x - dx, GraphX2, x + dx, True)
    End Sub

    Private Sub QuickButton_Click(ByVal button As System.Windows.Forms.MouseButtons, ByVal Control As System.Windows.Forms.Control, ByVal Form As System.Windows.Forms.Form, ByVal Tag As Object) Handles QuickButton.Click
        Select Case button
            ' Only the top of the Y range moves, and the bottom stays fixed. For example, Y 0..10
            ' becomes 0..5 on a left click and 0..20 on a right click.
            Case MouseButtons.Left : SetGraph(GraphX1, GraphY1, GraphX2, (GraphY2 - GraphY1) / 2 + GraphY1, True)
            Case MouseButtons.Right : SetGraph(GraphX1, GraphY1, GraphX2, (GraphY2 - GraphY1) * 2 + GraphY1, True)
        End Select
    End Sub

    ''' <summary>
    ''' These use SetGraph defaults, so each call is stocked in the history and clears the cursor.
    ''' </summary>
    Public Sub SetGraphX(ByVal x1 As Double, ByVal x2 As Double)
        SetGraph(x1, GraphY1, x2, GraphY2)
    End Sub

    Public Sub SetGraphY(ByVal y1 As Double, ByVal y2 As Double)
        SetGraph(GraphX1, y1, GraphX2, y2)
    End Sub

    Public Sub SetGraph(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, Optional ByVal Stock As Boolean = True, Optional ByVal ClearFlag As Boolean = True)
        ' Equal X limits mean no limits have been computed yet, so Build is raised to let
        ' listeners supply them before clamping.
        If LimitX1 = LimitX2 Then RaiseBuild()
        ' The requested box is clamped inside the limits; the order of x1 and x2 is not checked.
        ' Stocking pushes a clone of the resulting graph state onto the history.
        x1 = Math.Max(x1, LimitX1)
        y1 = Math.Max(y1, LimitY1)
        x2 = Math.Min(x2, LimitX2)
        y2 = Math.Min(y2, LimitY2)
        Graph.GraphX1 = x1
        Graph.GraphY1 = y1
        Graph.GraphX2 = x2
        Graph.GraphY2 = y2
        If Stock Then Buffer.Add(Graph.Clone)
        If ClearFlag Then ClearCursor()
        CalcMarker()
        ' CalcMarker runs before the rebuild so derived markers match the new range; View must be
        ' set at this point.
        View.Build()
    End Sub

    Public Sub RaiseBuild()
        RaiseEvent Build()
    End Sub

    Public Overridable Sub CalcMarker()

    End Sub

    ''' <summary>
    ''' This restores extents from another graph and does nothing while the history is empty. It
    ''' calls Graph.Build, not View.Build, so the BuildEvent handlers also reset the limits to these
    ''' extents.
    ''' </summary>
    Public Sub SetGraph(ByVal Graph As cGraph)
        If Buffer.Count = 0 Then Exit Sub
        Me.Graph.GraphX1 = Graph.GraphX1
        Me.Graph.GraphY1 = Graph.GraphY1
        Me.Graph.GraphX2 = Graph.GraphX2
        Me.Graph.GraphY2 = Graph.GraphY2
        Me.Graph.Build()
    End Sub

    ''' <summary>
    ''' Limits are the data min and max. The Y lower limit is pulled down to include 0, and empty
    ''' lists give 0..1. For example, Y data 3,7 with ScaleY 1.1 gives limits 0 to 7.7. Only the
    ''' upper limits are scaled.
    ''' </summary>
    Public Sub CalcLimit(ByVal DataX As List(Of Double), ByVal DataY As List(Of Double), Optional ByVal ScaleX As Double = 1, Optional ByVal ScaleY As Double = 1)
        If isNothing(DataX) Then Exit Sub
        If DataX.Count <> 0 Then
            LimitX1 = DataX(0)
            LimitX2 = DataX(0)
            For a As Integer = 0 To DataX.Count - 1
                LimitX1 = Math.Min(LimitX1, DataX(a))
                LimitX2 = Math.Max(LimitX2, DataX(a))
            Next
        Else
            LimitX1 = 0
            LimitX2 = 1
        End If

        If DataY.Count <> 0 Then
            LimitY1 = DataY(0)
            LimitY2 = DataY(0)
            For a As Integer = 0 To DataY.Count - 1
                LimitY1 = Math.Min(LimitY1, DataY(a))
                LimitY2 = Math.Max(LimitY2, DataY(a))
            Next
            LimitY1 = Math.Min(0, LimitY1)
        Else
            LimitY1 = 0
            LimitY2 = 1
        End If
        ' A flat Y series would give a zero-height range, so the top is raised by 1.
        If LimitY1 = LimitY2 Then LimitY2 += 1
        LimitX2 *= ScaleX
        LimitY2 *= ScaleY
    End Sub

    Public Sub CalcGraph(ByVal DataX As List(Of Double), ByVal DataY As List(Of Double), Optional ByVal Build As Boolean = True, Optional ByVal ScaleX As Double = 1, Optional ByVal ScaleY As Double = 1)
        If isObject(DataX) And isObject(DataY) Then
            ' The range is fitted to the data only when there is no zoom history, so new data does
            ' not discard a zoom the user made. The view is rebuilt either way.
            If Buffer.Count = 0 Then
                Dim x1 As Double
                Dim x2 As Double
                Dim y1 As Double
                Dim y2 As Double
                If DataX.Count <> 0 Then
                    x1 = DataX(0)
                    x2 = DataX(0)
                    For a As Integer = 0 To DataX.Count - 1
                        x1 = Math.Min(x1, DataX(a))
                        x2 = Math.Max(x2, DataX(a))
                    Next
                Else
                    ' With empty data the range defaults to 0..1. X keeps the data minimum while Y
                    ' is pulled down to include 0, like CalcLimit.
                    x2 = 1
                End If

                If DataY.Count <> 0 Then
                    y1 = DataY(0)
                    y2 = DataY(0)
                    For a As Integer = 0 To DataY.Count - 1
                        y1 = Math.Min(y1, DataY(a))
                        y2 = Math.Max(y2, DataY(a))
                    Next
                    y1 = Math.Min(0, y1)
                Else
                    y2 = 1
                End If
                ' A floor of 0.01 on the upper bounds keeps all-zero or negative data from giving
                ' an empty or inverted range, before the headroom scale is applied.
                x2 = Math.Max(0.01, x2)
                y2 = Math.Max(0.01, y2)
                x2 *= ScaleX
                y2 *= ScaleY

                ' The limits are only widened, becoming the union of old limits and the new data
                ' range, so earlier zooms stay inside them.
                LimitX1 = Math.Min(LimitX1, x1)
                LimitY1 = Math.Min(LimitY1, y1)
                LimitX2 = Math.Max(LimitX2, x2)
                LimitY2 = Math.Max(LimitY2, y2)
                Graph.GraphX1 = x1
                Graph.GraphY1 = y1
                Graph.GraphX2 = x2
                Graph.GraphY2 = y2
            End If
        End If
        View.Build()
    End Sub

    Public Sub SetArea(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, Optional ByVal Build As Boolean = True)
        x1 *= ScaleX1
        y1 *= ScaleY1
        x2 *= ScaleX2
        y2 *= ScaleY2
        ' The limits are rounded by formatting them with each axis style string and converting
        ' them back to Double. SetGraph then clamps the unrounded request to these rounded limits.
        LimitX1 = Format(x1, ScaleX.Style)
        LimitX2 = Format(x2, ScaleX.Style)
        LimitY1 = Format(y1, ScaleY.Style)
        LimitY2 = Format(y2, ScaleY.Style)
        ' The area is applied when forced or when nothing has been zoomed yet. Graph.Build
        ' afterwards fires BuildEvent, which copies the resulting extents back into the Limit
        ' fields.
        If Build Or Buffer.Count = 0 Then SetGraph(x1, y1, x2, y2)
        ClearCursor()
        Graph.Build()
    End Sub

    Public Sub SetLimit()
        ' This only acts with no zoom history. It refreshes data through Build and optionally
        ' applies fixed X limits. It then shows the full limits without stocking history or
        ' clearing the cursor.
        If Buffer.Count = 0 Then
            RaiseBuild()
            If FixX1 <> FixX2 Then
                LimitX1 = FixX1
                LimitX2 = FixX2
            End If
            SetGraph(LimitX1, LimitY1, LimitX2, LimitY2, False, False)
        End If
    End Sub

    Private Sub ManualButton_Action() Handles ManualButton.Action
        ' The dialog is modal and receives this profile so it can apply the edited range back
        ' through SetGraph.
        Dim Manual As New cManualDialog(Me)
        Manual.ShowDialog()
    End Sub

    Public Class cManualDialog : Inherits cDialog
        Public WithEvents Profile As cProfile2
        Public Graph As cGraph
        Public Sub New(ByVal Profile As cProfile)
            MyBase.New("ManualDialog", MsgX("手入力", "Manual Zoom"), 400)

            Me.Profile = Profile
            ' The fields edit a clone, so the live graph changes only when Check calls SetGraph.
            ' The ScaleX and ScaleY accessors give each field the axis formatting.
            Graph = Profile.Graph.Clone

            SetApplyButton()
            SetOKButton()
            SetCancelButton()

            With Frame()
                With .Block
                    With .Panel(0.5)
                        .Item(Graph, New cAccess(Profile.ScaleX, Name:="GraphX1"))
                        .Item(Graph, New cAccess(Profile.ScaleY, Name:="GraphY1"))
                    End With
                    With .Panel(0.5)
                        .Item(Graph, New cAccess(Profile.ScaleX, Name:="GraphX2"))
                        .Item(Graph, New cAccess(Profile.ScaleY, Name:="GraphY2"))
                    End With
                End With
            End With
        End Sub

        Public Overrides Sub Check()
            With Graph
                ' Zero-width ranges are widened by 1 and each pair is put in ascending order
                ' before being applied. The result goes through the stocking SetGraph, so a manual
                ' zoom can be undone with a right click on Wide.
                If Val(.GraphX1) = Val(.GraphX2) Then .GraphX2 = Val(.GraphX1) + 1
                If Val(.GraphY1) = Val(.GraphY2) Then .GraphY2 = Val(.GraphY1) + 1
                Sort(.GraphX1, .GraphX2)
                Sort(.GraphY1, .GraphY2)
                Profile.SetGraph(.GraphX1, .GraphY1, .GraphX2, .GraphY2)
            End With
        End Sub

    End Class

End Class
