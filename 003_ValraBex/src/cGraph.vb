''' <summary>
''' Maps values between a graph's real-unit scale and pixel positions on a cCanvas, with optional
''' base-10 log axes, and draws plots, lines, boxes, markers and labels at real coordinates by
''' passing each point through CalcX and CalcY before calling the matching cCanvas method. The scale
''' bounds GraphX1 to GraphY2 and the log flags LogX and LogY are shared state. The bounds are held
''' as text and parsed on every conversion, so they must hold values that convert to Double before
''' any drawing or mouse conversion runs. CalcLimit, CalcProfile and CalcLimitSub derive the bounds
''' from data lists, and the last two then call Build. Log minimums, limits, resets, drawing and
''' mouse input are handed outward through events, which the Raise methods fire for whatever
''' handlers are attached.
''' </summary>
Public Class cGraph
    Inherits cCore
    ''' <summary>
    ''' The four scale bounds are stored as text; the constructors, SetGraph and CalcLimit fill
    ''' them, and each conversion parses them again with CType or Val.
    ''' </summary>
    Public GraphX1 As String
    Public GraphY1 As String
    Public GraphX2 As String
    Public GraphY2 As String
    ''' <summary>
    ''' When cFalse(LogX) or cFalse(LogY) holds, every conversion on that axis works on base-10
    ''' logarithms; Clear sets both flags to Nothing.
    ''' </summary>
    Public LogX As String
    Public LogY As String
    '------------------------------------------------------------------------------
    'マーカーとカーソルの一致をチェックします。
    '------------------------------------------------------------------------------
    Function CheckMarker(ByVal Canvas As cCanvas, _
        ByVal cx As Double, ByVal cy As Double, _
        ByVal dx As Double, ByVal dy As Double) As Boolean
        ' The cursor (cx, cy) and the marker (dx, dy) go through the same real-to-pixel mapping,
        ' so the hit test below is done in pixels whatever the scale or log mode.
        cx = Me.CalcX(Canvas, cx)
        cy = Me.CalcY(Canvas, cy)
        dx = Me.CalcX(Canvas, dx)
        dy = Me.CalcY(Canvas, dy)
        ' The tolerance is in pixels: the cursor counts as a hit when RangeCheck returns 0 on both
        ' axes for a window from 5 pixels below to 5 pixels above the marker, so a marker at pixel
        ' 100 accepts cursor pixels 95 to 105.
        Dim g As Integer = 5
        Return RangeCheck(dx - g, cx, dx + g) = 0 And _
               RangeCheck(dy - g, cy, dy + g) = 0
    End Function

    '******************************************************************************
    '制限値を設定します。
    '------------------------------------------------------------------------------
    '******************************************************************************
    Event SetLimitEvent()
    ''' <summary>
    ''' No limit is computed here; with no SetLimitEvent handler attached the call does nothing.
    ''' </summary>
    Sub SetLimit()
        RaiseEvent SetLimitEvent()
    End Sub
    Sub New()
    End Sub
    ''' <summary>
    ''' Only the four scale bounds are set; LogX and LogY stay Nothing.
    ''' </summary>
    Sub New(ByVal GraphX1 As String, ByVal GraphY1 As String, ByVal GraphX2 As String, ByVal GraphY2 As String)
        Me.GraphX1 = GraphX1
        Me.GraphY1 = GraphY1
        Me.GraphX2 = GraphX2
        Me.GraphY2 = GraphY2
    End Sub
    ''' <summary>
    ''' Clear raises this after all six fields are set to Nothing, so handlers see the emptied
    ''' state.
    ''' </summary>
    Event Reset()
    Sub Clear()
        Me.GraphX1 = Nothing
        Me.GraphY1 = Nothing
        Me.GraphX2 = Nothing
        Me.GraphY2 = Nothing
        Me.LogX = Nothing
        Me.LogY = Nothing
        RaiseEvent Reset()
    End Sub

    '------------------------------------------------------------------------------
    'Xの最小値を取得します。
    'グラフの計算で使用します。
    '------------------------------------------------------------------------------
    Event MinLogXEvent(ByRef logX As Double)
    Event MinLogYEvent(ByRef logY As Double)
    ''' <summary>
    ''' The result starts at 0 and is whatever a MinLogXEvent handler writes into the ByRef
    ''' argument; with no handler the minimum is 0, so CalcLog falls back to its 1.0E-09 floor, a
    ''' log value of -9.
    ''' </summary>
    Function MinLogX() As Double
        Dim logX As Double
        RaiseEvent MinLogXEvent(logX)
        Return logX
    End Function
    ''' <summary>
    ''' Works like MinLogX for the vertical axis, through MinLogYEvent.
    ''' </summary>
    Function MinLogY() As Double
        Dim logY As Double
        RaiseEvent MinLogYEvent(logY)
        Return logY
    End Function

    '******************************************************************************
    'グラフスケールを設定します。
    '******************************************************************************
    Sub SetGraph(ByVal GraphX1 As String, ByVal GraphY1 As String, ByVal GraphX2 As String, ByVal GraphY2 As String)
        ' Unlike Clear, this leaves LogX and LogY untouched and raises no event.
        Me.GraphX1 = GraphX1
        Me.GraphY1 = GraphY1
        Me.GraphX2 = GraphX2
        Me.GraphY2 = GraphY2
    End Sub

    '******************************************************************************
    '実座標をCanvas座標に変換します。
    '------------------------------------------------------------------------------
    '******************************************************************************
    Function CalcX(ByVal Canvas As cCanvas, ByVal px As Double) As Double
        ' The bounds are parsed on each call, so a change to GraphX1 or GraphX2 takes effect at
        ' the next conversion with no rebuild.
        Dim x1 As Double = CType(GraphX1, Double)
        Dim x2 As Double = CType(GraphX2, Double)
        ' In log mode the bounds and the point all go through CalcLog with the same minimum, so
        ' the interpolation below runs in decade units; MinLogX is raised three times per call.
        If cFalse(LogX) Then
            x1 = CalcLog(x1, MinLogX())
            x2 = CalcLog(x2, MinLogX())
            px = CalcLog(px, MinLogX())
        End If
        ' CalcLine gets the points (x1, 0) and (x2, SizeX - 1), so the lower bound lands on the
        ' first pixel column and the upper bound on the last; bounds 0 and 100 on a 201-pixel
        ' canvas put px = 50 at column 100. RangeLimit keeps the result within -10000 to 10000, so
        ' far off-scale points still give a bounded pixel value.
        Return RangeLimit(-10000, CalcLine(x1, 0, x2, Canvas.SizeX - 1, px), 10000)
    End Function
    Function CalcY(ByVal Canvas As cCanvas, ByVal py As Double) As Double
        Dim y1 As Double = CType(GraphY1, Double)
        Dim y2 As Double = CType(GraphY2, Double)
        If cFalse(LogY) Then
            y1 = CalcLog(y1, MinLogY())
            y2 = CalcLog(y2, MinLogY())
            py = CalcLog(py, MinLogY())
        End If
        ' A NaN input is still NaN after CalcLog, because Math.Max and Math.Log10 pass NaN
        ' through; it is placed at row 0 instead of being interpolated. CalcX has no such check.
        If Double.IsNaN(py) Then Return 0
        ' The Y axis is flipped: y1 maps to the bottom row SizeY - 1 and y2 to row 0, so larger
        ' values are drawn higher up.
        Return RangeLimit(-10000, CalcLine(y1, Canvas.SizeY - 1, y2, 0, py), 10000)
    End Function
    ''' <summary>
    ''' This inverts CalcX for a mouse pixel by swapping the CalcLine argument order, so pixel 0
    ''' gives x1 and pixel SizeX - 1 gives x2. Unlike CalcX, the result is not clamped.
    ''' </summary>
    Function MouseX(ByVal Canvas As cCanvas, ByVal px As Integer) As Double
        Dim x1 As Double = CType(GraphX1, Double)
        Dim x2 As Double = CType(GraphX2, Double)
        If cFalse(LogX) Then
            x1 = CalcLog(x1, MinLogX())
            x2 = CalcLog(x2, MinLogX())
            ' In log mode the interpolated value is a logarithm, and 10 ^ turns it back into a
            ' real value; with bounds 1 and 1000 (logs 0 and 3) the middle pixel gives about 10 ^
            ' 1.5, near 31.6.
            Return 10 ^ CalcLine(0, x1, Canvas.SizeX - 1, x2, px)
        Else
            Return CalcLine(0, x1, Canvas.SizeX - 1, x2, px)
        End If
    End Function
    Function MouseY(ByVal Canvas As cCanvas, ByVal py As Integer) As Double
        Dim y1 As Double = CType(GraphY1, Double)
        Dim y2 As Double = CType(GraphY2, Double)
        If cFalse(LogY) Then
            y1 = CalcLog(y1, MinLogY())
            y2 = CalcLog(y2, MinLogY())
            ' This uses the same inversion as MouseX, with row SizeY - 1 giving y1 and row 0
            ' giving y2, matching the flip in CalcY.
            Return 10 ^ CalcLine(Canvas.SizeY - 1, y1, 0, y2, py)
        Else
            Return CalcLine(Canvas.SizeY - 1, y1, 0, y2, py)
        End If
    End Function
    '------------------------------------------------------------------------------
    '対数を計算します。
    'Dataを対数に変換します。
    '------------------------------------------------------------------------------
    Function CalcLog(ByVal Data As Double, ByVal Min As Double) As Double
        ' Data is first raised to at least Min and then to at least 1.0E-09, so zero and negative
        ' values never reach Math.Log10. Data 0.001 with Min 0.01 gives -2, and Data 0 with Min 0
        ' gives -9.
        Return Math.Log10(Math.Max(1.0E-09, Math.Max(Min, Data)))
    End Function

    '------------------------------------------------------------------------------
    '角度を指定した長さの座標に変換します。
    'px(Out), py(Out)を返します。
    '------------------------------------------------------------------------------
    Sub CalcAngle(ByRef px As Double, ByRef py As Double, ByVal Angle As Double, ByVal Length As Double)
        ' A positive length gives the plain polar point (Length times cos, Length times sin), with
        ' Angle in degrees.
        If Length > 0 Then
            px = Math.Cos(DegToRad(Angle)) * Length
            py = Math.Sin(DegToRad(Angle)) * Length
        Else
            ' For a zero or negative length the angle becomes 180 - Angle and the length is
            ' negated, which mirrors the point across the vertical axis. Angle 30 with Length -2
            ' gives about (-1.732, 1), where plain polar conversion would give (-1.732, -1);
            ' Length 0 gives (0, 0).
            px = Math.Cos(DegToRad(-Angle + 180)) * -Length
            py = Math.Sin(DegToRad(-Angle + 180)) * -Length
        End If
    End Sub

    '******************************************************************************
    '波形を書き込みます。
    '------------------------------------------------------------------------------
    '前処理で実座標/Canvas座標を設定後に実行してください。
    '******************************************************************************
    Event Draw(ByVal Canvas As cCanvas)
    ''' <summary>
    ''' Handlers receive only the canvas; the drawing methods below parse GraphX1 to GraphY2 on
    ''' every call, so the scale must be set before either event is raised.
    ''' </summary>
    Event DrawMarker(ByVal Canvas As cCanvas)
    Sub RaiseDraw(ByVal Canvas As cCanvas)
        RaiseEvent Draw(Canvas)
    End Sub
    Sub RaiseDrawMarker(ByVal Canvas As cCanvas)
        RaiseEvent DrawMarker(Canvas)
    End Sub
    ''' <summary>
    ''' Each drawing method converts its real coordinates with CalcX and CalcY and then calls the
    ''' cCanvas method of the same name, passing Color through unchanged, including Nothing.
    ''' </summary>
    Sub Plot(ByVal Canvas As cCanvas, ByVal px As Double, ByVal py As Double, Optional ByVal Color As cColor = Nothing)
        px = CalcX(Canvas, px)
        py = CalcY(Canvas, py)
        Canvas.Plot(px, py, Color)
    End Sub
    Sub Text(ByVal Canvas As cCanvas, ByVal Text As String, _
       ByVal px As Double, ByVal py As Double, _
       Optional ByVal Color As cColor = Nothing, _
       Optional ByVal OffsetX As Double = 0, Optional ByVal OffsetY As Double = 0)
        px = CalcX(Canvas, px)
        py = CalcY(Canvas, py)
        ' The offsets count character cells: OffsetX 1 shifts by the pixel width of "0" and
        ' OffsetY 1 by its height, applied after conversion so the shift stays in pixels.
        px += Canvas.TextSizeX("0") * OffsetX
        py += Canvas.TextSizeY("0") * OffsetY
        Canvas.Text(Text, px, py, Color)
    End Sub
    Sub Line(ByVal Canvas As cCanvas, _
       ByVal x1 As Double, ByVal y1 As Double, _
       ByVal x2 As Double, ByVal y2 As Double, _
       Optional ByVal Color As cColor = Nothing)
        x1 = CalcX(Canvas, x1)
        y1 = CalcY(Canvas, y1)
        x2 = CalcX(Canvas, x2)
        y2 = CalcY(Canvas, y2)
        Canvas.Line(x1, y1, x2, y2, Color)
    End Sub
    Sub Box(ByVal Canvas As cCanvas, _
       ByVal x1 As Double, ByVal y1 As Double, _
       ByVal x2 As Double, ByVal y2 As Double, _
       Optional ByVal Color As cColor = Nothing, Optional ByVal Fill As Boolean = False)
        x1 = CalcX(Canvas, x1)
        y1 = CalcY(Canvas, y1)
        x2 = CalcX(Canvas, x2)
        y2 = CalcY(Canvas, y2)
        Canvas.Box(x1, y1, x2, y2, Color, Fill)
    End Sub
    '------------------------------------------------------------------------------
    '親オブジェクトに基づき文字列を描画します。
    '------------------------------------------------------------------------------
    Sub FrameText(ByVal Canvas As cCanvas, ByVal Text As String, ByVal Pos As Integer, _
        Optional ByVal Color As cColor = Nothing, Optional ByVal ox As Integer = 0, Optional ByVal oy As Integer = 0)
        Dim lineX, lineY As Integer
        ' Anchors come from both this canvas's area and its Parent, and the text is drawn on the
        ' Parent, so Canvas must have one.
        Dim owner As cCanvas = Canvas.Parent
        Dim px, py As Integer
        Dim align As ContentAlignment

        ' Pos is a two-digit code: the tens digit picks the horizontal anchor and the ones digit
        ' the vertical one, while 100 goes to the rotated-text branch. For example, Pos 21 anchors
        ' at x = Canvas.AreaX1 and y = 0 with TopRight alignment, so the text ends at the left
        ' edge of the plot area.
        If Pos <> 100 Then
            ' For the tens digit, 1 uses x 0, 2 to 4 the area's left edge, 6 to 8 its right edge,
            ' 9 the owner's AreaX2, 5 the owner's centre and 0 the area's centre. A lineX of -1, 0
            ' or 1 makes the text extend right of, across or left of that point.
            Select Case Math.Floor(Pos / 10)
                Case 1 : px = 0 : lineX = -1
                Case 2 : px = Canvas.AreaX1 : lineX = 1
                Case 3 : px = Canvas.AreaX1
                Case 4 : px = Canvas.AreaX1 : lineX = -1
                Case 5 : px = (owner.AreaX1 + owner.AreaX2) / 2
                Case 6 : px = Canvas.AreaX2 : lineX = 1
                Case 7 : px = Canvas.AreaX2
                Case 8 : px = Canvas.AreaX2 : lineX = -1
                Case 9 : px = owner.AreaX2 : lineX = 1
                Case 0 : px = (Canvas.AreaX1 + Canvas.AreaX2) / 2
            End Select
            ' The ones digit follows the same scheme on the vertical axis, except that digit 4
            ' adds 1 to AreaY1.
            Select Case Pos Mod 10
                Case 1 : py = 0 : lineY = -1
                Case 2 : py = Canvas.AreaY1 : lineY = 1
                Case 3 : py = Canvas.AreaY1
                Case 4 : py = Canvas.AreaY1 + 1 : lineY = -1
                Case 5 : py = (owner.AreaY1 + owner.AreaY2) / 2
                Case 6 : py = Canvas.AreaY2 : lineY = 1
                Case 7 : py = Canvas.AreaY2
                Case 8 : py = Canvas.AreaY2 : lineY = -1
                Case 9 : py = owner.AreaY2 : lineY = 1
                Case 0 : py = (Canvas.AreaY1 + Canvas.AreaY2) / 2
            End Select

            ' These nine tests cover every pair of lineX and lineY values from -1, 0 and 1, so
            ' align is always assigned: -1 gives Top or Left, 0 Middle or Center, and 1 Bottom or
            ' Right.
            If lineX = -1 And lineY = -1 Then align = ContentAlignment.TopLeft
            If lineX = 0 And lineY = -1 Then align = ContentAlignment.TopCenter
            If lineX = 1 And lineY = -1 Then align = ContentAlignment.TopRight
            If lineX = -1 And lineY = 0 Then align = ContentAlignment.MiddleLeft
            If lineX = 0 And lineY = 0 Then align = ContentAlignment.MiddleCenter
            If lineX = 1 And lineY = 0 Then align = ContentAlignment.MiddleRight
            If lineX = -1 And lineY = 1 Then align = ContentAlignment.BottomLeft
            If lineX = 0 And lineY = 1 Then align = ContentAlignment.BottomCenter
            If lineX = 1 And lineY = 1 Then align = ContentAlignment.BottomRight
            If IsNothing(Color) Then Color = New cColor

            ' The caller's Color is changed in place and restored after drawing, so a shared
            ' instance keeps its own Align and Clip; clipping is turned off only for this call.
            Dim olda As ContentAlignment = Color.Align
            Dim oldc As Boolean = Color.Clip
            Color.Align = align
            Color.Clip = False
            ' ox and oy count character cells and are turned into pixels here before being added
            ' to the anchor.
            ox = ox * Canvas.TextSizeX("0")
            oy = oy * Canvas.TextSizeY("0")
            owner.Text(Text, px + ox, py + oy, Color)
            Color.Align = olda
            Color.Clip = oldc
        Else
            ' For Pos 100 the text is drawn at x 0, rotated to 270 degrees; adding half the text's
            ' width to the owner's vertical middle centres the rotated string on it. Here Color is
            ' cloned rather than restored, so the caller's instance never gets the angle.
            py = (owner.AreaY1 + owner.AreaY2) / 2 + owner.TextSizeX(Text) / 2
            If IsNothing(Color) Then Color = New cColor Else Color = Color.Clone
            Color.Angle = 270
            owner.Text(Text, px, py, Color)
        End If
    End Sub

    '------------------------------------------------------------------------------
    'グラフの連続した波形を書き込みます。
    '------------------------------------------------------------------------------
    Sub DrawLine(ByVal Canvas As cCanvas, ByVal PosX As List(Of Double), ByVal PosY As List(Of Integer), Optional ByVal Color As cColor = Nothing, Optional ByVal Fill As Boolean = False)
        ' An empty PosY returns early; the loop runs over PosX.Count, so PosY must hold at least
        ' as many items as PosX.
        If PosY.Count = 0 Then Return
        Dim dx As New List(Of Double), dy As New List(Of Double)
        For i As Integer = 0 To PosX.Count - 1
            dx.Add(CalcX(Canvas, PosX(i)))
            dy.Add(CalcY(Canvas, PosY(i)))
        Next
        ' The converted points go to cCanvas in a single polyline call, filled when Fill is set.
        Canvas.Line(dx, dy, Color, Fill)
    End Sub
    Sub DrawLine(ByVal Canvas As cCanvas, ByVal PosX As List(Of Double), ByVal PosY As List(Of Double), Optional ByVal Color As cColor = Nothing, Optional ByVal Fill As Boolean = False)
        ' This overload does nothing unless isObject accepts both lists, and it pairs points only
        ' up to the shorter list's length, so extra values in either list are ignored.
        If isObject(PosX) And isObject(PosY) Then
            If PosY.Count = 0 Then Return
            Dim dx As New List(Of Double), dy As New List(Of Double)
            For i As Integer = 0 To Math.Min(PosX.Count, PosY.Count) - 1
                dx.Add(CalcX(Canvas, PosX(i)))
                dy.Add(CalcY(Canvas, PosY(i)))
            Next
            Canvas.Line(dx, dy, Color, Fill)
        End If
    End Sub

    '------------------------------------------------------------------------------
    'グラフの実座標にデータを書き込みます。
    '------------------------------------------------------------------------------
    Sub Mark(ByVal Canvas As cCanvas, ByVal px As Double, ByVal py As Double, ByVal Mark As GraphMark, Optional ByVal Color As cColor = Nothing, Optional ByVal Fill As Boolean = False, Optional ByVal Size As Double = 1)
        ' Size is a multiple of 5 pixels: the default 1 draws a cross or square from 5 pixels left
        ' and above the point to 5 pixels right and below it. Dot ignores Size, and Null draws
        ' nothing, as does any value with no case.
        px = CalcX(Canvas, px)
        py = CalcY(Canvas, py)
        Size *= 5
        Select Case Mark
            Case GraphMark.Dot
                Canvas.Plot(px, py, Color)
            Case GraphMark.Cross
                Canvas.Line(px - Size, py - Size, px + Size, py + Size, Color)
                Canvas.Line(px - Size, py + Size, px + Size, py - Size, Color)
            Case GraphMark.Null
            Case GraphMark.Square
                Canvas.Box(px - Size, py - Size, px + Size, py + Size, Color, Fill)
        End Select
    End Sub
    ''' <summary>
    ''' This works like Text, but the requested alignment is put on a clone of Color, or on a new
    ''' cColor, so the caller's instance is never changed.
    ''' </summary>
    Sub Text2(ByVal Canvas As cCanvas, ByVal Text As String, ByVal px As Double, ByVal py As Double, Optional ByVal Align As ContentAlignment = ContentAlignment.TopLeft, Optional ByVal Color As cColor = Nothing, Optional ByVal OffsetX As Double = 0, Optional ByVal OffsetY As Double = 0)
        px = CalcX(Canvas, px)
        py = CalcY(Canvas, py)
        px += Canvas.TextSizeX("0") * OffsetX
        py += Canvas.TextSizeY("0") * OffsetY
        If IsNothing(Color) Then Color = New cColor Else Color = Color.Clone
        Color.Align = Align
        Canvas.Text(Text, px, py, Color)
    End Sub
    Sub LineY(ByVal Canvas As cCanvas, ByVal px As Double, Optional ByVal Color As cColor = Nothing)
        ' This draws a vertical line at the real x value px across the whole Y scale; Val parses
        ' the two bounds, which CalcY then maps to the bottom and top rows.
        Line(Canvas, px, Val(GraphY1), px, Val(GraphY2), Color)
    End Sub

    '******************************************************************************
    'プロファイルの最大、最小、グラフスケールを設定します。
    '------------------------------------------------------------------------------
    '制限を設定後にグラフスケールを設定し、Buildを実行してください。
    '******************************************************************************
    Sub CalcProfile(ByVal DataX As List(Of Double), ByVal DataY As List(Of Double), Optional ByVal ScaleY As Double = 1.2)
        ' CalcLimit sets the bounds first; then the Y range is made to start at 0 and its top is
        ' raised by ScaleY before Build runs. Data peaking at 50 with the default 1.2 gives a Y
        ' scale of 0 to 60.
        CalcLimit(DataX, DataY)
        GraphY1 = 0
        GraphY2 = Val(GraphY2) * ScaleY
        Build()
    End Sub
    Sub CalcLimitSub(ByVal DataX As List(Of Double), ByVal DataY As List(Of Double), Optional ByVal ScaleY As Double = 1.2)
        CalcLimit(DataX, DataY)
        ' With ScaleY above 1, each Y bound moves away from the data, dividing or multiplying by
        ' its sign so the move is outward: -10 to 50 becomes -12 to 60, and 5 to 50 becomes about
        ' 4.17 to 60. A bound of 0 stays 0.
        If Val(GraphY1) < 0 Then
            GraphY1 = Val(GraphY1) * ScaleY
        Else
            GraphY1 = Val(GraphY1) / ScaleY
        End If
        If Val(GraphY2) < 0 Then
            GraphY2 = Val(GraphY2) / ScaleY
        Else
            GraphY2 = Val(GraphY2) * ScaleY
        End If
        Build()
    End Sub
    Sub CalcLimit(ByVal DataX As List(Of Double), ByVal DataY As List(Of Double))
        ' An axis is processed only when isObject accepts its list, and an axis whose list fails
        ' keeps its current bounds. An empty list resets that axis to 0 to 1.
        If isObject(DataX) Then
            GraphX1 = 0 : GraphX2 = 1           'データがない場合に表示される最小範囲
            If DataX.Count <> 0 Then
                Dim x1, x2 As Double, px As Double
                x1 = DataX(0) : x2 = DataX(0)
                ' One pass finds both the minimum and the maximum, seeded with the first element
                ' so no sentinel value is needed.
                For Each px In DataX
                    x1 = System.Math.Min(x1, px)
                    x2 = System.Math.Max(x2, px)
                Next
                GraphX1 = x1 : GraphX2 = x2
                ' The comparison is between the stored texts. When all values are equal, 1 is
                ' added to the converted upper bound, so all X values of 5 give bounds 5 to 6 and
                ' the scale never has zero width.
                If GraphX1 = GraphX2 Then GraphX2 += 1             '最大、最小が等しい場合に1を加算
            End If
        End If
        If isObject(DataY) Then
            GraphY1 = 0 : GraphY2 = 1           'データがない場合に表示される最小範囲
            If DataY.Count <> 0 Then
                Dim y1, y2 As Double, py As Double
                y1 = DataY(0) : y2 = DataY(0)
                For Each py In DataY
                    y1 = System.Math.Min(y1, py)
                    y2 = System.Math.Max(y2, py)
                Next
                GraphY1 = y1 : GraphY2 = y2
                If GraphY1 = GraphY2 Then GraphY2 += 1             '最大、最小が等しい場合に1を加算
            End If
        End If
    End Sub
    '------------------------------------------------------------------------------
    'ドラッグを開始します。
    '------------------------------------------------------------------------------
    Event DragStart(ByVal px As Double, ByVal p1 As Double, ByVal Button As System.Windows.Forms.MouseButtons, ByVal AreaX As Integer, ByVal AreaY As Integer)
    '------------------------------------------------------------------------------
    'ドラッグ中のマウス動作を行います。数値表示を更新します。
    '------------------------------------------------------------------------------
    Event DragMove(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal sx As Double, ByVal sy As Double, ByVal Button As System.Windows.Forms.MouseButtons, ByVal AreaX As Integer, ByVal AreaY As Integer)
    '------------------------------------------------------------------------------
    'ドラッグを完了します。
    '------------------------------------------------------------------------------
    Event DragEnd(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal Button As System.Windows.Forms.MouseButtons, ByVal AreaX As Integer, ByVal AreaY As Integer)
    '------------------------------------------------------------------------------
    'マウスの動作イベントを実行します。
    '------------------------------------------------------------------------------
    Event MouseMove(ByVal px As Double, ByVal py As Double, ByVal InOut As Boolean, ByVal AreaX As Integer, ByVal AreaY As Integer)
    '------------------------------------------------------------------------------
    'マウスのダブルクリックで実行するイベントを記述します。
    '------------------------------------------------------------------------------
    Event DoubleClick(ByVal px As Double, ByVal py As Double, ByVal Button As System.Windows.Forms.MouseButtons)
    ''' <summary>
    ''' The Raise methods only forward their arguments to the matching event; RaiseDragStart passes
    ''' its py argument into the event's p1 parameter.
    ''' </summary>
    Sub RaiseDragStart(ByVal px As Double, ByVal py As Double, ByVal Button As System.Windows.Forms.MouseButtons, ByVal AreaX As Integer, ByVal AreaY As Integer)
        RaiseEvent DragStart(px, py, Button, AreaX, AreaY)
    End Sub
    Sub RaiseDragMove(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal sx As Double, ByVal sy As Double, ByVal Button As System.Windows.Forms.MouseButtons, ByVal AreaX As Integer, ByVal AreaY As Integer)
        RaiseEvent DragMove(x1, y1, x2, y2, sx, sy, Button, AreaX, AreaY)
    End Sub
    Sub RaiseDragEnd(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal Button As System.Windows.Forms.MouseButtons, ByVal AreaX As Integer, ByVal AreaY As Integer)
        RaiseEvent DragEnd(x1, y1, x2, y2, Button, AreaX, AreaY)
    End Sub
    ''' <summary>
    ''' InOut is passed through unchanged; nothing in this class tests it.
    ''' </summary>
    Sub RaiseMouseMove(ByVal px As Double, ByVal py As Double, ByVal InOut As Boolean, ByVal AreaX As Integer, ByVal AreaY As Integer)
        RaiseEvent MouseMove(px, py, InOut, AreaX, AreaY)
    End Sub
    Sub RaiseDoubleClick(ByVal px As Double, ByVal py As Double, ByVal Button As System.Windows.Forms.MouseButtons)
        RaiseEvent DoubleClick(px, py, Button)
    End Sub
    '------------------------------------------------------------------------------
    'マウスホイールの動作イベントを実行します。
    '------------------------------------------------------------------------------
    Event Wheel(ByVal Delta As Integer)
    ''' <summary>
    ''' The wheel Delta is forwarded unchanged, with its sign intact, to Wheel handlers.
    ''' </summary>
    Sub RaiseWheel(ByVal Delta As Integer)
        RaiseEvent Wheel(Delta)
    End Sub
End Class
