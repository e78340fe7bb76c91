''' <summary>
''' Extends the base profile graph with two kinds of on-screen markers and the mouse handling that
''' selects, drags and edits them. Plain markers in Marker2 are picked by a click or a rubber-band
''' box and then dragged as a group. Peak markers in Marker7 are hit-tested, drawn, positioned,
''' moved, freed and added only by raising events, so a handler outside this class supplies that
''' behaviour. A drag runs DragStart, then DragMove for each mouse step, then DragEnd: DragStart
''' captures start positions and the hit peak's position, DragMove adds offsets to them or pans the
''' view within its limits, and DragEnd settles the selection. The canvas kept from the setup event
''' is shared by every hit test, and the panel event redraws the cursor box and markers over the
''' graph.
''' </summary>
Public Class cProfile2
    Inherits cProfile

    ''' <summary>
    ''' Peak markers; may be Nothing, in which case drag-end selection and drawing skip them.
    ''' </summary>
    Public Marker7 As System.Collections.Generic.List(Of cPeakXRD)
    ''' <summary>
    ''' Plain markers whose Flag marks them as selected; selected ones are dragged together.
    ''' </summary>
    Public Marker2 As New List(Of cMarker)

    ' Menu 
    Public WithEvents MemoMarker As cAction
    Public WithEvents ResetMarker As cAction
    Public WithEvents DeleteMarker As cAction
    Public WithEvents AddMarker2 As cAction

    ''' <summary>
    ''' Data coordinates under the last right-click, set in ClickR and reused by the copy and add
    ''' actions.
    ''' </summary>
    Public MarkerX As Double
    Public MarkerY As Double

    ''' <summary>
    ''' Creates the menu actions and, by default, turns on the cursor box, peak display and editing,
    ''' with peaks drawn in blue.
    ''' </summary>
    Public Sub New(ByVal Graph As cGraph, Optional ByVal View As cGraphView = Nothing)
        MyBase.New(Graph, View)

        ' Menus 
        MemoMarker = New cAction(Resource.acs.MemoMarker, Nothing, True, True, Nothing)
        ResetMarker = New cAction(Resource.acs.ResetMarker, Nothing, True, True, Nothing)
        DeleteMarker = New cAction(Resource.acs.DeleteMarker, Nothing, True, True, Nothing)
        AddMarker2 = New cAction(Resource.acs.AddMarker, Nothing, True, True, Nothing)
        LogYButton = New cAction(Resource.acs.LogYButton, False, True, True, Nothing)


        Active = True
        ShowCursor = True
        EditMarker = True
        ShowMarker = True

        MarkerColor = Drawing.Color.Blue
    End Sub

    Public Event Draw(ByVal Canvas As cCanvas, ByVal Graph As cGraph)
    ''' <summary>
    ''' Lets other code raise the same Draw event that the setup pass raises after the graph has
    ''' drawn.
    ''' </summary>
    Public Sub RaiseDraw(ByVal Canvas As cCanvas)
        RaiseEvent Draw(Canvas, Graph)
    End Sub

    ''' <summary>
    ''' Mouse state from the last MouseMove; InOut gates both the coordinate readout and the drawing
    ''' of Marker2 markers.
    ''' </summary>
    Public InOut As Boolean
    Public MouseX As Double
    Public MouseY As Double

    Public Active As Boolean
    ''' <summary>
    ''' ShowCursor draws the box, EditMarker allows peak selection and adding, ShowMarker draws the
    ''' peaks.
    ''' </summary>
    Public ShowCursor As Boolean
    Public EditMarker As Boolean
    Public ShowMarker As Boolean

    ''' <summary>
    ''' Chosen in DragStart from the cursor shape that MouseMove set, and reset to None in DragEnd.
    ''' </summary>
    Public DragMode As GraphDragMode

    ''' <summary>
    ''' Position of the selected peak written by PosMarker at drag start; DragMove adds the drag
    ''' offset to it.
    ''' </summary>
    Public MoveX As Double
    Public MoveY As Double


    Public MarkerColor As Color
    ''' <summary>
    ''' Selected peak, or Nothing; set by the hit test in DragEnd and cleared when a later press
    ''' misses it or it is deleted.
    ''' </summary>
    Public Marker3 As cPeakXRD
    ''' <summary>
    ''' Value returned by the hit test for Marker3, handed back to the position and move events.
    ''' </summary>
    Public MarkerIndex As Integer

    ''' <summary>
    ''' Cursor box as it stood after the last rubber-band step; while selected markers are dragged,
    ''' the box is shifted from these values so it follows them.
    ''' </summary>
    Public oMouseX1 As Double
    Public oMouseY1 As Double

    Public oMouseX2 As Double
    Public oMouseY2 As Double


    ''' <summary>
    ''' True while at least one Marker2 marker is flagged, which makes a Drag move those markers
    ''' instead of drawing a new box.
    ''' </summary>
    Public DragMode2 As Boolean

    ' setup classes
    Public Event SetupEvent2(ByRef Frame As cCanvas)

    ' Evemnt on DragMove starting event
    Public Event GraphDrag(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)

    Public Event ActiveMarker(ByVal Flag As Boolean)

    Public Event CheckMarker3(ByRef Flag As Boolean, Marker As cMarker, ByVal Canvas As cCanvas, ByVal Graph As cGraph, ByVal px As Double, ByVal py As Double)

    ''' <summary>
    ''' Raised for each moved marker with its position in Marker2.
    ''' </summary>
    Public Event UpdateMarker(Marker As cMarker, Index As Integer)

    Public Event DrawSubGraph(ByVal Canvas As cCanvas, ByVal Graph As cGraph)

    Public Event DrawMarker(ByVal Canvas As cCanvas, ByVal Graph As cGraph)

    Public Sub RaiseActiveMarker(ByVal Flag As Boolean)
        RaiseEvent ActiveMarker(Flag)
    End Sub

    Public Event DragMove2(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal sx As Double, ByVal sy As Double, ByVal Button As MouseButtons, ByVal AreaX As Integer, ByVal AreaY As Integer)

    ''' <summary>
    ''' Prepares a drag: picks the mode, snapshots marker positions, keeps or drops the group
    ''' selection, and grabs the selected peak when the press hits it.
    ''' </summary>
    Public Overrides Sub DragStart(ByVal px As Double, ByVal py As Double, ByVal Button As MouseButtons, ByVal AreaX As Integer, ByVal AreaY As Integer)
        Dim Marker1 As cMarker
        Dim Marker4 As cMarker
        Dim Index As Integer

        ' Cursor shapes not listed leave DragMode unchanged.
        Select Case View.Cursor
            Case Cursors.Arrow
                Me.DragMode = GraphDragMode.Drag
            Case Cursors.SizeAll
                Me.DragMode = GraphDragMode.Scroll
            Case Cursors.SizeWE
                Me.DragMode = GraphDragMode.ScrollX
            Case Cursors.SizeNS
                Me.DragMode = GraphDragMode.ScrollY
        End Select

        ' The snapshot lets DragMove add the offset to fixed starting points instead of to
        ' positions it has already moved.
        For Each Marker1 In Marker2
            Marker1.StartX = Marker1.DataX
            Marker1.StartY = Marker1.DataY
        Next

        ' Shift only changes the cursor here; DragMove pans whenever Shift is held.
        If (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
            Me.View.Cursor = Cursors.SizeAll
        End If

        If DragMode2 Then
            ' With a box on screen, a press inside it keeps the selection and exits before the
            ' peak hit test, so the drag moves the group; a press outside drops every selection.
            If isCursor() Then
                If (RangeCheck(CursorX1, px, CursorX2) = 0) And (RangeCheck(CursorY1, py, CursorY2) = 0) Then
                    Exit Sub
                Else
                    DragMode2 = False
                    For Each Marker4 In Marker2
                        Marker4.Flag = False
                    Next
                End If
            Else
                ' Without a box, a flagged marker stays flagged only if the press hits it;
                ' DragMode2 is then recomputed as true when any marker remains flagged.
                For Each Marker4 In Marker2
                    If Marker4.Flag Then
                        If Marker4.Check(Canvas, Graph, px, py) = False Then
                            Marker4.Flag = False
                            Me.DragMode2 = False
                        End If
                    End If
                Next
                For Each Marker4 In Marker2
                    Me.DragMode2 = Me.DragMode2 Or Marker4.Flag
                Next
            End If
        End If

        ' Reached only when the cursor matched no case above and DragMode is still None from the
        ' previous DragEnd; a zero-size box starts at the press point.
        If DragMode = GraphDragMode.None Then
            With Me
                ' start cursing
                .CursorX1 = px
                .CursorY1 = py
                .CursorX2 = px
                .CursorY2 = py

                ' redraw window and draw cursor
                View.Panel()

            End With
        End If


        ' A hit on the selected peak makes PosMarker write its position into MoveX and MoveY, and
        ' the early exit leaves DragMove to drag that peak; a miss reports the marker inactive and
        ' clears the selection.
        If isObject(Marker3) Then
            Index = CheckMarker2(Marker3, Canvas, Graph, px, py)
            ' CheckMarker2 returns -1 for a miss.
            If Index <> -1 Then
                PosMarker(Marker3, MoveX, MoveY, Index)
                MarkerIndex = Index
                Exit Sub
            Else
                RaiseEvent ActiveMarker(False)

            End If
            Marker3 = Nothing
        End If


    End Sub


    ''' <summary>
    ''' Handles one drag step in priority order: a grabbed peak, then Shift panning, then Drag mode
    ''' (group move or rubber band), then panning.
    ''' </summary>
    Public Overrides Sub DragMove(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal sx As Double, ByVal sy As Double, ByVal Button As MouseButtons, ByVal AreaX As Integer, ByVal AreaY As Integer)
        Dim p1 As cMarker

        ' These locals hide the fields of the same name and hold pixel positions; the fields are
        ' reached through Me.
        Dim oMouseX1 As Integer
        Dim oMouseX2 As Integer
        Dim oMouseY1 As Integer
        Dim oMouseY2 As Integer
        Dim iMarkerX As Integer
        Dim iMarkerY As Integer

        Dim Marker4 As cMarker
        ' Listeners receive every step before any handling below.
        RaiseEvent DragMove2(x1, y1, x2, y2, sx, sy, Button, AreaX, AreaY)

        With Me
            If isObject(Me.Marker3) Then
                ' The peak's new position is its drag-start position plus the offset.
                MoveMarker2(Me.Marker3, Me.MoveX + sx, Me.MoveY + sy, MarkerIndex)
                View.Panel()
                Exit Sub
            End If

            ' Shift pans regardless of DragMode, using the same clamping as the pan at the end.
            If (System.Windows.Forms.Form.ModifierKeys And System.Windows.Forms.Keys.Shift) = System.Windows.Forms.Keys.Shift Then
                View.Cursor = Cursors.SizeAll
                sx = IIf(sx < 0, System.Math.Max(sx, .GraphX2 - .LimitX2), System.Math.Min(sx, .GraphX1 - .LimitX1))
                sy = IIf(sy < 0, System.Math.Max(sy, .GraphY2 - .LimitY2), System.Math.Min(sy, .GraphY1 - .LimitY1))
                If .DragMode = GraphDragMode.ScrollY Then sx = 0
                If .DragMode = GraphDragMode.ScrollX Then sy = 0
                .SetGraph(.GraphX1 - sx, .GraphY1 - sy, .GraphX2 - sx, .GraphY2 - sy, True, True)
                Exit Sub
            End If

            If .DragMode = GraphDragMode.Drag Then
                'adjust data point x and y
                If DragMode2 Then
                    For Marker1 As Integer = 0 To .Marker2.Count - 1

                        p1 = .Marker2(Marker1)

                        If p1.Flag Then
                            p1.DataX = p1.StartX + sx
                            p1.DataY = p1.StartY + sy
                            RaiseEvent MoveMarker(Marker2(Marker1), sx, sy)
                            RaiseEvent UpdateMarker(Marker2(Marker1), Marker1)

                        End If
                    Next
                    ' The box shifts by the same offset from where the rubber band left it.
                    .CursorX1 = Me.oMouseX1 + sx
                    .CursorY1 = Me.oMouseY1 + sy
                    .CursorX2 = Me.oMouseX2 + sx
                    .CursorY2 = Me.oMouseY2 + sy
                Else
                    ' Rubber band: the box spans the drag corners, passes through Sort and is
                    ' saved in the oMouse fields as the base for a later group move.
                    .CursorX1 = x1
                    .CursorY1 = y1
                    .CursorX2 = x2
                    .CursorY2 = y2

                    Sort(.CursorX1, .CursorX2)
                    Sort(.CursorY1, .CursorY2)

                    Me.oMouseX1 = .CursorX1
                    Me.oMouseY1 = .CursorY1
                    Me.oMouseX2 = .CursorX2
                    Me.oMouseY2 = .CursorY2


                    RaiseEvent GraphDrag(.CursorX1, .CursorY1, .CursorX2, .CursorY2)


                    ' The box corners and each marker are converted to pixels; a marker is flagged
                    ' only when both RangeCheck calls return 0 and it is Main, so non-Main markers
                    ' are never box-selected.
                    For Each Marker4 In Marker2

                        oMouseX1 = Graph.CalcX(Canvas, Me.CursorX1)
                        oMouseY1 = Graph.CalcY(Canvas, Me.CursorY1)
                        oMouseX2 = Graph.CalcX(Canvas, Me.CursorX2)
                        oMouseY2 = Graph.CalcY(Canvas, Me.CursorY2)

                        iMarkerX = Graph.CalcX(Canvas, Marker4.DataX)
                        iMarkerY = Graph.CalcY(Canvas, Marker4.DataY)

                        Marker4.Flag = (RangeCheck(oMouseX1, iMarkerX, oMouseX2) = 0) And (RangeCheck(oMouseY1, iMarkerY, oMouseY2) = 0) And Marker4.Main

                    Next

                End If

                ' redraw view
                View.Panel()
                Exit Sub
            End If

            ' graph moving 
            ' restrict moving to graph limits 
            sx = IIf(sx < 0,
                System.Math.Max(sx, .GraphX2 - .LimitX2),
                System.Math.Min(sx, .GraphX1 - .LimitX1))
            sy = IIf(sy < 0,
                System.Math.Max(sy, .GraphY2 - .LimitY2),
                System.Math.Min(sy, .GraphY1 - .LimitY1))

            ' Axis-only scrolling drops the offset on the other axis.
            If .DragMode = GraphDragMode.ScrollY Then sx = 0
            If .DragMode = GraphDragMode.ScrollX Then sy = 0

            ' move the graph and update view
            .SetGraph(.GraphX1 - sx, .GraphY1 - sy, .GraphX2 - sx, .GraphY2 - sy, True, True)
        End With
    End Sub

    ''' <summary>
    ''' Finishes a drag: releases a grabbed peak, or else reports the final box, resets the mode and
    ''' settles the marker selections.
    ''' </summary>
    Public Overrides Sub DragEnd(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal Button As MouseButtons, ByVal AreaX As Integer, ByVal AreaY As Integer)
        Dim Marker1 As cMarker
        Dim Marker4 As cMarker
        ' Releasing a peak skips everything else, so the box, DragMode and cursor shape stay as
        ' they were.
        If isObject(Marker3) Then
            FreeMarker(Marker3)
            GoTo Skip
        End If

        'pan and zooming end
        If Not WideButton.Active Then
            ClearCursor()
        End If
        With Me
            ' cursoring
            ' call event
            RaiseEvent GraphDrag(.CursorX1, .CursorY1, .CursorX2, .CursorY2)
            ' redraw window and draw cursor
            View.Panel()
            ' Resetting the mode lets the next MouseMove choose the cursor shape afresh.
            Me.DragMode = GraphDragMode.None
            Me.ActiveCursor(Me.isCursor())
        End With
        View.Cursor = Cursors.Default

        ' Equal x1 and x2 count as a click: each plain marker's flag becomes whether the click hit
        ' it, replacing any box selection.
        If x1 = x2 Then

            For Each Marker1 In Marker2
                Marker1.Flag = Marker1.Check(Canvas, Graph, x1, y1)
            Next
            View.Panel()
        End If
        DragMode2 = False

        For Each Marker4 In Marker2
            DragMode2 = DragMode2 Or Marker4.Flag
        Next

        ' All peaks are unflagged and the selection cleared; then, with no box and editing
        ' allowed, every peak is hit-tested at the box corner and the last hit wins, gets flagged
        ' and is reported active.
        If isObject(Me.Marker7) Then
            For Each Marker5 In Me.Marker7
                Marker5.Flag = False
            Next
            Marker3 = Nothing
            If Not isCursor() And EditMarker Then
                Dim LinePeakMinDistance As Integer = 1000000

                For Each Marker5 In Me.Marker7
                    Dim Distance As Integer = CheckMarker2(Marker5, Canvas, Graph, Me.CursorX1, Me.CursorY1)
                    If Distance <> -1 Then

                        Marker3 = Marker5
                        Me.MarkerIndex = Distance


                    End If
                Next
                If isObject(Marker3) Then
                    Marker3.Flag = True
                    RaiseEvent ActiveMarker(True)
                End If

            End If
            Graph.Update()
        End If

Skip:

    End Sub


    ''' <summary>
    ''' Sets the cursor shape that the next DragStart turns into a drag mode, and stores the mouse
    ''' position.
    ''' </summary>
    Public Overrides Sub MouseMove(ByVal px As Double, ByVal py As Double, ByVal InOut As Boolean, ByVal AreaX As Integer, ByVal AreaY As Integer)


        View.Cursor = Cursors.Arrow

        With Me
            If InOut Then
                Select Case DragMode
                    Case GraphDragMode.Drag
                        View.Cursor = Cursors.Arrow
                    Case GraphDragMode.Scroll
                        View.Cursor = Cursors.SizeAll
                    Case GraphDragMode.ScrollX
                        View.Cursor = Cursors.SizeWE
                    Case GraphDragMode.ScrollY
                        View.Cursor = Cursors.SizeNS
                    Case GraphDragMode.None
                        ' An axis can pan only when the view differs from its limits, so a fully
                        ' zoomed-out graph keeps the Arrow cursor and a press draws a box.
                        Dim canMoveX As Boolean = (.GraphX1 <> .LimitX1) Or
                                                  (.GraphX2 <> .LimitX2)
                        Dim canMoveY As Boolean = (.GraphY1 <> .LimitY1) Or
                                                  (.GraphY2 <> .LimitY2)
                        If (AreaX = 0) And (AreaY <> 0) And canMoveX Then
                            ' left/right legend
                            View.Cursor = Cursors.SizeWE
                        ElseIf (AreaX <> 0) And (AreaY = 0) And canMoveY Then
                            ' top/bottom legend
                            View.Cursor = Cursors.SizeNS
                        ElseIf (AreaX <> 0) And (AreaY <> 0) And (canMoveX Or canMoveY) Then
                            ' graph area
                            View.Cursor = Cursors.SizeAll
                        End If
                End Select
            End If
            ' Stored for the readout and for drawing Marker2 markers.
            MouseX = px
            MouseY = py
            Me.InOut = InOut
            Graph.Update()
        End With
    End Sub


    ''' <summary>
    ''' Draws the overlay in order: coordinate readout, cursor box, peaks, the DrawMarker event,
    ''' then plain markers.
    ''' </summary>
    Public Sub Graph_DrawMarker(ByVal Canvas As cCanvas)
        Dim PeakXRD As cPeakXRD
        ' call event
        RaiseEvent Marker(Canvas, Graph, MouseX, MouseY)


        If isCursor() And ShowCursor Then Graph.Box(Canvas, CursorX1, CursorY1, CursorX2, CursorY2, basColor.ColorRed, False)


        If isObject(Marker7) And ShowMarker Then



            If (Marker7.Count <> 0) Then

                For Each PeakXRD In Marker7
                    ' Records a peak's position the first time it is drawn so ResetMarker can
                    ' restore it.
                    If IsNothing(PeakXRD.BackupX) Then
                        PeakXRD.BackupX = PeakXRD.DataX
                        PeakXRD.BackupY = PeakXRD.DataY
                    End If
                    DrawMarker2(PeakXRD, Canvas, Graph, MarkerColor)

                Next
            End If

        End If

        RaiseEvent DrawMarker(Canvas, Graph)
        ' Plain markers are drawn only while the mouse is inside; X-mode markers sit at the
        ' vertical middle, e.g. GraphY1 0 and GraphY2 100 give DataY 50, and Y-mode at the
        ' horizontal middle.
        If InOut Then

            For Each Marker4 In Me.Marker2
                Select Case Marker4.Mode
                    Case MarkerMode.X
                        Marker4.DataY = (Me.GraphY1 + Me.GraphY2) / 2
                    Case MarkerMode.Y
                        Marker4.DataX = (Me.GraphX1 + Me.GraphX2) / 2
                End Select
                Graph.Mark(Canvas, Marker4.DataX, Marker4.DataY, GraphMark.Box, basColor.ColorRed, Marker4.Flag, 1)

            Next


        End If

    End Sub

    ''' <summary>
    ''' Centres X-mode and Y-mode markers from the Graph's own range, read through Val.
    ''' </summary>
    Public Overrides Sub CalcMarker()
        Dim Marker As cMarker


        For Each Marker In Me.Marker2
            Select Case Marker.Mode
                Case MarkerMode.X
                    Marker.DataY = (Val(Me.Graph.GraphY2) + Val(Me.Graph.GraphY1)) / 2
                Case MarkerMode.Y
                    Marker.DataX = (Val(Me.Graph.GraphX2) + Val(Me.Graph.GraphX1)) / 2
            End Select
        Next

    End Sub

    ''' <summary>
    ''' Appends the marker and centres it at once so it has a position before it is drawn.
    ''' </summary>
    Public Sub AddMarker(Marker As cMarker)
        Marker2.Add(Marker)

        CalcMarker()
    End Sub

    Public Event DrawMarkerEvent2(ByVal Marker As cPeakXRD, ByVal Canvas As cCanvas, ByVal Graph As cGraph, ByVal Color As System.Drawing.Color)
    Public Sub DrawMarker2(ByVal Marker As cPeakXRD, ByVal Canvas As cCanvas, ByVal Graph As cGraph, ByVal Color As System.Drawing.Color)

        RaiseEvent DrawMarkerEvent2(Marker, Canvas, Graph, Color)

    End Sub
    Public Event CheckMarkerEvent2(ByRef Index As Integer, ByVal Marker As cPeakXRD, ByVal Canvas As cCanvas, ByVal Graph As cGraph, ByVal px As Double, ByVal py As Double)

    ''' <summary>
    ''' Index starts at 0 and is set by the event handler; callers treat -1 as no hit and store any
    ''' other value as MarkerIndex.
    ''' </summary>
    Public Function CheckMarker2(ByVal Marker As cPeakXRD, ByVal Canvas As cCanvas, ByVal Graph As cGraph, ByVal px As Double, ByVal py As Double) As Integer

        Dim Index As Integer

        RaiseEvent CheckMarkerEvent2(Index, Marker, Canvas, Graph, px, py)

        Return Index

    End Function


    Public Event PosMarkerEvent(ByVal Marker As cPeakXRD, ByRef PosX As Double, ByRef PosY As Double, ByVal Index As Integer)
    ''' <summary>
    ''' PosX and PosY are ByRef, so the handler writes the position back into the caller's
    ''' variables, here MoveX and MoveY.
    ''' </summary>
    Public Sub PosMarker(ByVal Marker As cPeakXRD, ByRef PosX As Double, ByRef PosY As Double, ByVal Index As Integer)
        RaiseEvent PosMarkerEvent(Marker, PosX, PosY, Index)
    End Sub


    Public Event MoveMarker(ByVal Marker As cMarker, ByVal sx As Double, ByVal sy As Double)


    Public Event MoveMarkerEvent2(ByVal Marker As cPeakXRD, ByVal px As Double, ByVal py As Double, ByVal Index As Integer)
    Public Sub MoveMarker2(ByVal Marker As cPeakXRD, ByVal px As Double, ByVal py As Double, ByVal Index As Integer)
        RaiseEvent MoveMarkerEvent2(Marker, px, py, Index)
    End Sub

    Public Event FreeMarkerEvent(ByVal Marker As cPeakXRD)
    Public Sub FreeMarker(ByVal Marker As cPeakXRD)
        RaiseEvent FreeMarkerEvent(Marker)
    End Sub

    Public Event BuildMarkerEvent()
    Public Event AskAddMarkerEvent(ByRef Flag As Boolean)
    ''' <summary>
    ''' Flag stays False unless a handler sets it, so with no handler ClickR never offers the add
    ''' item.
    ''' </summary>
    Public Function AskAddMarker() As Boolean
        Dim Flag As Boolean
        RaiseEvent AskAddMarkerEvent(Flag)

        Return Flag
    End Function

    Public Event AddMarkerEvent(ByVal px As Double, ByVal py As Double)
    Public Sub AddMarker6(ByVal px As Double, ByVal py As Double)
        RaiseEvent AddMarkerEvent(px, py)
    End Sub


    ''' <summary>
    ''' The set-up canvas is kept in Me.Canvas for the hit tests in the drag and click handlers; the
    ''' graph draws before the Draw event.
    ''' </summary>
    Private Sub cGraphControl_FrameDraw(ByVal Canvas As cCanvas) Handles View.SetupEvent
        Me.Canvas = Setup(Canvas)


        Graph.RaiseDraw(Me.Canvas)
        RaiseEvent Draw(Me.Canvas, Graph)

    End Sub

    ''' <summary>
    ''' Reassigning the parameter leaves Me.Canvas as it was.
    ''' </summary>
    Private Sub View_PanelEvent(ByVal Canvas As cCanvas) Handles View.PanelEvent
        Canvas = Setup(Canvas)
        Graph_DrawMarker(Canvas)
    End Sub


    Public Event Marker(ByVal Canvas As cCanvas, ByVal Graph As cGraph, ByVal px As Double, ByVal py As Double)
    Public WithEvents LogYButton As cAction
    ''' <summary>
    ''' Shows the mouse's data coordinates with units while it is inside, and empty text otherwise.
    ''' </summary>
    Private Sub cXRFGraph_Marker(ByVal Canvas As cCanvas, ByVal Graph As cGraph, ByVal px As Double, ByVal py As Double) Handles Me.Marker
        Me.Graph.FrameText(Canvas, IIf(InOut, Format(px, ScaleX.Style) & ScaleX.Unit & "  " & Format(py, ScaleY.Style) & ScaleY.Unit, ""), 19, basColor.ColorRed, 0, 0)
    End Sub

#Region " Menu "
    ''' <summary>
    ''' Converts the click, made relative to the canvas area origin, to data values and then to
    ''' text, stored into the Double fields.
    ''' </summary>
    Public Overrides Sub ClickR(ByVal px As Double, ByVal py As Double)
        MarkerX = ScaleX.ValueToText(Graph.MouseX(Canvas, px - Canvas.AreaX1))
        MarkerY = ScaleY.ValueToText(Graph.MouseY(Canvas, py - Canvas.AreaY1))
        Dim Menu As New cMenu
        With Menu
            ' A Nothing action adds a separator.
            If isObject(Marker3) Then
                .Item(MemoMarker, Nothing)
                .Item(CType(Nothing, cAction), Nothing)
                .Item(ResetMarker, Nothing)
                .Item(DeleteMarker, Nothing)
            ElseIf AskAddMarker() And EditMarker Then
                .Item(AddMarker2, Nothing)
            End If
            ' Subclass items are inserted after the marker items and before the copy items.
            SetPopupMenu(Menu)
            .Item(CType(Nothing, cAction), Nothing)
            ' Width and range items are offered only when a box exists.
            If isCursor() Then
                .Item(Resource.msg.CopyMouseX, AddressOf CopyMouseX)
                .Item(Resource.msg.CopyMouseWidthX, AddressOf CopyMouseWidthX)
                .Item(Resource.msg.CopyMouseRangeX, AddressOf CopyMouseRangeX)
                .Item(CType(Nothing, cAction), Nothing)
                .Item(Resource.msg.CopyMouseY, AddressOf CopyMouseY)
                .Item(Resource.msg.CopyMouseWidthY, AddressOf CopyMouseWidthY)
                .Item(Resource.msg.CopyMouseRangeY, AddressOf CopyMouseRangeY)
            Else
                .Item(Resource.msg.CopyMouseX, AddressOf CopyMouseX)
                .Item(Resource.msg.CopyMouseY, AddressOf CopyMouseY)
            End If
            .Item(CType(Nothing, cAction), Nothing)
            .Item(BitmapButton, Nothing)
            .Show(View)
        End With
    End Sub

    Public Sub CopyMouseX()
        SetClipboardText(MarkerX)
    End Sub

    Public Sub CopyMouseY()
        SetClipboardText(MarkerY)
    End Sub

    ''' <summary>
    ''' Copies the box width, e.g. CursorX1 10 and CursorX2 25 give 15.
    ''' </summary>
    Public Sub CopyMouseWidthX()
        SetClipboardText(ScaleX.ValueToText(Me.CursorX2 - Me.CursorX1))
    End Sub

    Public Sub CopyMouseWidthY()
        SetClipboardText(ScaleY.ValueToText(Me.CursorY2 - Me.CursorY1))
    End Sub

    ''' <summary>
    ''' Copies both ends of the box as one CSV line.
    ''' </summary>
    Public Sub CopyMouseRangeX()
        SetClipboardText(CSV(
          ScaleX.ValueToText(Me.CursorX1),
          ScaleX.ValueToText(Me.CursorX2)))
    End Sub

    Public Sub CopyMouseRangeY()
        SetClipboardText(CSV(
          ScaleY.ValueToText(Me.CursorY1),
          ScaleY.ValueToText(Me.CursorY2)))
    End Sub

#End Region


    Public Sub SetPopupMenu(Menu As cMenu)
        ' this is the place, to fill in other menu items.

    End Sub


    ''' <summary>
    ''' Removes the selected peak, clears the selection, reports it inactive, redraws and raises
    ''' BuildMarkerEvent.
    ''' </summary>
    Private Sub DeleteMarker_Action() Handles DeleteMarker.Action
        If isObject(Me.Marker3) Then


            Marker7.Remove(Me.Marker3)


            Me.Marker3 = Nothing
            RaiseActiveMarker(False)
            View.Panel()
            RaiseEvent BuildMarkerEvent()

        End If


    End Sub


    ''' <summary>
    ''' Adds a peak at the right-click point, then reports markers active when Marker7 holds any.
    ''' </summary>
    Private Sub AddMarker_Action() Handles AddMarker2.Action
        AddMarker6(MarkerX, MarkerY)
        Graph.Update()
        RaiseActiveMarker(Marker7.Count <> 0)
    End Sub


    ''' <summary>
    ''' The memo is applied and BuildMarkerEvent raised only when isObject accepts the returned
    ''' string.
    ''' </summary>
    Private Sub MemoMarker_Action() Handles MemoMarker.Action
        Dim Memo As String = Common.InputBox(Marker3.Memo, Resource.msg.InputMarkerMemo, Nothing)
        If isObject(Memo) Then
            Marker3.Memo = Memo
            Graph.Update()
            RaiseEvent BuildMarkerEvent()
        End If
    End Sub


    ''' <summary>
    ''' Restores the position recorded the first time the peak was drawn.
    ''' </summary>
    Private Sub ResetMarker_Action() Handles ResetMarker.Action

        Marker3.DataX = Marker3.BackupX
        Marker3.DataY = Marker3.BackupY


        Graph.Update()
        RaiseEvent BuildMarkerEvent()
    End Sub

End Class
