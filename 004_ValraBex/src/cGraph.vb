''' <summary>
''' Maps a data-space rectangle onto a cCanvas and draws points, lines, boxes, circles, marks and
''' text given in data coordinates. The range is held as four strings, GraphX1 to GraphY2, plus the
''' LogX and LogY flags. CalcX and CalcY turn a data value into a pixel, pairing the lower X bound
''' with pixel 0 and the lower Y bound with the bottom row, and MouseX and MouseY run the same
''' pairing the other way. When cFalse holds for a log flag, values go through CalcLog, with the
''' clamping minimum supplied by whoever handles MinLogXEvent or MinLogYEvent. CalcLimit,
''' CalcProfile and CalcLimitSub fit the range to data lists, and the last two then call Build.
''' </summary>
Public Class cGraph
    Inherits cCore

    ''' <summary>
    ''' Bounds are stored as text. CalcX and CalcY read them with CDbl, while LineY, CalcProfile and
    ''' CalcLimitSub read them with Val, and CalcLimit writes numbers into them through implicit
    ''' string conversion.
    ''' </summary>
    Public GraphX1 As String
    Public GraphY1 As String
    Public GraphX2 As String
    Public GraphY2 As String
    ''' <summary>
    ''' Log-scale flags are kept as text so they serialize, and isLogX and isLogY read and write
    ''' them through GetBool and SetBool.
    ''' </summary>
    Public LogX As String
    Public LogY As String

    Public Sub New()
    End Sub
    ''' <summary>
    ''' Unlike SetGraph, this stores the four bounds without calling Update.
    ''' </summary>
    Public Sub New(GraphX1 As String, GraphY1 As String, GraphX2 As String, GraphY2 As String)
        Me.GraphX1 = GraphX1
        Me.GraphY1 = GraphY1
        Me.GraphX2 = GraphX2
        Me.GraphY2 = GraphY2
    End Sub

    Public Event Reset()
    ''' <summary>
    ''' Bounds and log flags are emptied before Reset is raised, so listeners already see the
    ''' cleared state.
    ''' </summary>
    Public Sub Clear()
        GraphX1 = Nothing
        GraphY1 = Nothing
        GraphX2 = Nothing
        GraphY2 = Nothing
        LogX = Nothing
        LogY = Nothing
        RaiseEvent Reset()
    End Sub
    ''' <summary>
    ''' Excluded from XML so only the LogX text is written, and the Boolean is derived from it on
    ''' every access.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()>
    Public Property isLogX As Boolean
        Get
            Return GetBool(LogX)
        End Get
        Set(Value As Boolean)
            LogX = SetBool(Value)
        End Set
    End Property
    <Xml.Serialization.XmlIgnore()>
    Public Property isLogY As Boolean
        Get
            Return GetBool(LogY)
        End Get
        Set(Value As Boolean)
            LogY = SetBool(Value)
        End Set
    End Property
    ''' <summary>
    ''' Handlers get the return value by reference and may set it; with no handler the result stays
    ''' 0.
    ''' </summary>
    Public Event MinLogXEvent(ByRef logX As Double)
    Public Event MinLogYEvent(ByRef logY As Double)
    ''' <summary>　ゼロを避けるため仮のスケール（ゼロの意味なし）　</summary>
    Function MinLogX() As Double
        ' The function's own return variable is passed ByRef, so whatever a handler writes becomes
        ' the result, and the event fires on every call, three times per CalcX in log mode.
        RaiseEvent MinLogXEvent(MinLogX)
    End Function
    ''' <summary>　ゼロを避けるため仮のスケール（ゼロの意味なし）　</summary>
    Function MinLogY() As Double
        RaiseEvent MinLogYEvent(MinLogY)
    End Function
    Sub SetGraph(GraphX1 As String, GraphY1 As String, GraphX2 As String, GraphY2 As String)
        Me.GraphX1 = GraphX1
        Me.GraphY1 = GraphY1
        Me.GraphX2 = GraphX2
        Me.GraphY2 = GraphY2
        ' Update runs only after all four bounds are stored, so it never sees a half-changed
        ' range.
        Update()
    End Sub
    Function CalcX(Canvas As cCanvas, px As Double) As Double
        Dim gx1 = CDbl(Me.GraphX1)
        Dim gx2 = CDbl(Me.GraphX2)
        ' Bounds and value all go through the same CalcLog, so with bounds 1 and 1000 CalcLine
        ' receives 0 and 3 as the X bounds.
        If cFalse(LogX) Then
            gx1 = CalcLog(gx1, MinLogX)
            gx2 = CalcLog(gx2, MinLogX)
            px = CalcLog(px, MinLogX)
        End If
        ' GraphX1 is paired with pixel 0 and GraphX2 with SizeX - 1, and the mapped value is
        ' handed to RangeLimit between -10000 and 10000.
        Return RangeLimit(-10000, CalcLine(gx1, 0, gx2, Canvas.SizeX - 1, px), 10000)
    End Function
    Function CalcY(Canvas As cCanvas, py As Double) As Double
        Dim gy1 = CDbl(Me.GraphY1)
        Dim gy2 = CDbl(Me.GraphY2)
        If cFalse(LogY) Then
            gy1 = CalcLog(gy1, MinLogY)
            gy2 = CalcLog(gy2, MinLogY)
            py = CalcLog(py, MinLogY)
        End If
        ' NaN passes through CalcLog because Math.Max returns NaN when either argument is NaN, so
        ' it is caught here and drawn at pixel 0.
        If Double.IsNaN(py) Then
            Return 0
        End If
        ' The pairing is flipped against CalcX: GraphY1 goes with the bottom row SizeY - 1 and
        ' GraphY2 with row 0.
        Return RangeLimit(-10000, CalcLine(gy1, Canvas.SizeY - 1, gy2, 0, py), 10000)
    End Function
    ''' <summary>　マウスの座標に変換(X)　正負を逆にしてCalcX　</summary>
    Function MouseX(Canvas As cCanvas, px As Integer) As Double
        Dim gx1 = CDbl(Me.GraphX1)
        Dim gx2 = CDbl(Me.GraphX2)
        ' The pixel and bound pairs swap places relative to CalcX so the pixel is the input. In
        ' log mode the result is a Log10 value, so 10 ^ returns it to data: bounds 1 and 100
        ' become 0 and 2, and a result of 1 gives 10.
        If cFalse(LogX) Then
            gx1 = CalcLog(gx1, MinLogX)
            gx2 = CalcLog(gx2, MinLogX)
            Return 10 ^ CalcLine(0, gx1, Canvas.SizeX - 1, gx2, px)
        End If
        Return CalcLine(0, gx1, Canvas.SizeX - 1, gx2, px)
    End Function
    ''' <summary>　マウスの座標に変換(Y)　正負を逆にしてCalcY　</summary>
    Function MouseY(Canvas As cCanvas, py As Integer) As Double
        Dim gy1 = CDbl(Me.GraphY1)
        Dim gy2 = CDbl(Me.GraphY2)
        ' Same inverse as MouseX, with the bottom row paired with GraphY1 as in CalcY.
        If cFalse(LogY) Then
            gy1 = CalcLog(gy1, MinLogY)
            gy2 = CalcLog(gy2, MinLogY)
            Return 10 ^ CalcLine(Canvas.SizeY - 1, gy1, 0, gy2, py)
        End If
        Return CalcLine(Canvas.SizeY - 1, gy1, 0, gy2, py)
    End Function
    Function CalcLog(Data As Double, Min As Double) As Double
        ' The value is clamped to Min first and then to 1e-9, so Log10 never gets zero or a
        ' negative number. With Min 0 (no handler), Data 100 gives 2 and Data -5 gives -9.
        CalcLog = Math.Log10(Math.Max(0.000000001, Math.Max(Min, Data)))
    End Function
    Sub CalcAngle(ByRef px As Double, ByRef py As Double, Angle As Double, Length As Double)
        ' Zero or negative lengths use 180 - Angle with length -Length, so Angle 30 with Length -2
        ' becomes angle 150 with length 2, and Length 0 gives 0 for both outputs.
        If Length > 0 Then
            px = Math.Cos(DegToRad(Angle)) * Length
            py = Math.Sin(DegToRad(Angle)) * Length
        Else
            px = Math.Cos(DegToRad(-Angle + 180)) * -Length
            py = Math.Sin(DegToRad(-Angle + 180)) * -Length
        End If
    End Sub

    Event Draw(ByVal Canvas As cCanvas)
    ''' <summary>
    ''' Lets outside code fire Draw, since VB allows RaiseEvent only inside the declaring class.
    ''' </summary>
    Sub RaiseDraw(Canvas As cCanvas)
        RaiseEvent Draw(Canvas)
    End Sub
    ''' <summary>　マウスドラッグ　</summary>
    Event Drag(ByVal Canvas As cCanvas, x1 As Double, y1 As Double, x2 As Double, y2 As Double)
    ''' <summary>　マウスドラッグ　</summary>
    Sub RaiseDrag(Canvas As cCanvas, x1 As Double, y1 As Double, x2 As Double, y2 As Double)
        ' Forwards the four coordinates to Drag handlers unchanged, for the same reason as
        ' RaiseDraw.
        RaiseEvent Drag(Canvas, x1, y1, x2, y2)
    End Sub
    ''' <summary>　一点プロット　</summary>
    Sub Plot(Canvas As cCanvas, px As Double, py As Double, Optional Color As cColor = Nothing)
        px = CalcX(Canvas, px)
        py = CalcY(Canvas, py)
        Canvas.Plot(px, py, Color)
    End Sub
    ''' <summary>　文字出力　</summary>
    Sub Text(Canvas As cCanvas, Text As String, px As Double, py As Double, Optional Color As cColor = Nothing, Optional OffsetX As Double = Nothing, Optional OffsetY As Double = Nothing)
        px = CalcX(Canvas, px)
        py = CalcY(Canvas, py)
        ' Offsets count character cells: OffsetX 1 shifts by the width of "0", and omitted offsets
        ' are 0 and add nothing.
        px += (Canvas.TextSizeX("0") * OffsetX)
        py += (Canvas.TextSizeY("0") * OffsetY)
        Canvas.Text(Text, px, py, Color)
    End Sub
    ''' <summary>　線　</summary>
    Sub Line(Canvas As cCanvas, x1 As Double, y1 As Double, x2 As Double, y2 As Double, Optional Color As cColor = Nothing)
        x1 = CalcX(Canvas, x1)
        y1 = CalcY(Canvas, y1)
        x2 = CalcX(Canvas, x2)
        y2 = CalcY(Canvas, y2)
        Canvas.Line(x1, y1, x2, y2, Color)
    End Sub
    ''' <summary>　四角　</summary>
    Sub Box(Canvas As cCanvas, x1 As Double, y1 As Double, x2 As Double, y2 As Double, Optional Color As cColor = Nothing, Optional Fill As Boolean = Nothing)
        x1 = CalcX(Canvas, x1)
        y1 = CalcY(Canvas, y1)
        x2 = CalcX(Canvas, x2)
        y2 = CalcY(Canvas, y2)
        Canvas.Box(x1, y1, x2, y2, Color, Fill)
    End Sub
    ''' <summary>　枠外に文字出力　</summary>
    Sub FrameText(Canvas As cCanvas, Text As String, Pos As Integer, Optional Color As cColor = Nothing, Optional ox As Integer = Nothing, Optional oy As Integer = Nothing)
        Dim osx As Integer
        Dim osy As Integer
        With Canvas.Parent
            Dim cx As Integer
            Dim cy As Integer
            ' Pos is a two-digit code, where the tens digit picks the X anchor and the units digit
            ' the Y anchor. The value 100 alone means rotated text at X 0.
            If Pos <> 100 Then
                ' Tens 1 and 9 are the parent's outer edges, 2 to 4 the area's left edge, 6 to 8
                ' its right edge, and 5 and 0 its middle, while osx records the side the text sits
                ' on. A tens value of 10 or more matches no case and leaves cx and osx at 0.
                Select Case Math.Floor(Pos / 10)
                    Case 1
                        cx = 0
                        osx = -1
                    Case 2
                        cx = Canvas.AreaX1
                        osx = 1
                    Case 3
                        cx = Canvas.AreaX1
                    Case 4
                        cx = Canvas.AreaX1
                        osx = -1
                    Case 5
                        ' Integer cx stores the midpoint rounded.
                        cx = (Canvas.AreaX1 + Canvas.AreaX2) / 2
                    Case 6
                        cx = Canvas.AreaX2
                        osx = 1
                    Case 7
                        cx = Canvas.AreaX2
                    Case 8
                        cx = Canvas.AreaX2
                        osx = -1
                    Case 9
                        cx = .SizeX
                        osx = 1
                    Case 0
                        cx = (Canvas.AreaX1 + Canvas.AreaX2) / 2
                End Select
                ' Same scheme for Y, except case 4 anchors one pixel below AreaY1.
                Select Case Pos Mod 10
                    Case 1
                        cy = 0
                        osy = -1
                    Case 2
                        cy = Canvas.AreaY1
                        osy = 1
                    Case 3
                        cy = Canvas.AreaY1
                    Case 4
                        cy = Canvas.AreaY1 + 1
                        osy = -1
                    Case 5
                        cy = (Canvas.AreaY1 + Canvas.AreaY2) / 2
                    Case 6
                        cy = Canvas.AreaY2
                        osy = 1
                    Case 7
                        cy = Canvas.AreaY2
                    Case 8
                        cy = Canvas.AreaY2
                        osy = -1
                    Case 9
                        cy = .SizeY
                        osy = 1
                    Case 0
                        cy = (Canvas.AreaY1 + Canvas.AreaY2) / 2
                End Select
                ' osx -1, 0 or 1 selects Left, Center or Right, and osy -1, 0 or 1 selects Top,
                ' Middle or Bottom. Pos 12 thus draws BottomLeft at X 0 and Y AreaY1.
                Dim ContentAlignment As ContentAlignment
                If osx = -1 And osy = -1 Then ContentAlignment = ContentAlignment.TopLeft
                If osx = 0 And osy = -1 Then ContentAlignment = ContentAlignment.TopCenter
                If osx = 1 And osy = -1 Then ContentAlignment = ContentAlignment.TopRight
                If osx = -1 And osy = 0 Then ContentAlignment = ContentAlignment.MiddleLeft
                If osx = 0 And osy = 0 Then ContentAlignment = ContentAlignment.MiddleCenter
                If osx = 1 And osy = 0 Then ContentAlignment = ContentAlignment.MiddleRight
                If osx = -1 And osy = 1 Then ContentAlignment = ContentAlignment.BottomLeft
                If osx = 0 And osy = 1 Then ContentAlignment = ContentAlignment.BottomCenter
                If osx = 1 And osy = 1 Then ContentAlignment = ContentAlignment.BottomRight
                If isNothing(Color) Then
                    Color = New cColor
                End If
                ' The caller's cColor is changed in place, so Align and Clip are saved here and
                ' restored after drawing.
                Dim ictmp = Color.Align
                Dim iltmp = Color.Clip
                Color.Align = ContentAlignment
                Color.Clip = False
                ' oy counts text lines: it is multiplied by the height of "0" and, being Integer,
                ' rounded.
                oy *= Canvas.TextSizeY("0")
                .Text(Text, cx, cy + oy, Color)
                Color.Align = ictmp
                Color.Clip = iltmp
            Else
                ' Half the text's TextSizeX is added to the parent's mid-height, and cx stays 0.
                cy = .SizeY / 2 + .TextSizeX(Text) / 2
                If isNothing(Color) Then
                    Color = New cColor
                Else
                    ' Clone here, unlike the branch above, so setting Angle leaves the caller's
                    ' object alone.
                    Color = Color.Clone
                End If
                Color.Angle = 270
                .Text(Text, cx, cy, Color)
            End If
        End With
    End Sub
    ''' <summary>　リスト一括ライン出力　</summary>
    Sub DrawLine(Canvas As cCanvas, PosX As List(Of Double), PosY As List(Of Integer), Optional Color As cColor = Nothing, Optional Fill As Boolean = Nothing)
        ' An empty Y list draws nothing. Otherwise only pairs up to the shorter list are
        ' converted, with each Integer Y widened to Double.
        If PosY.Count = 0 Then
            Exit Sub
        End If
        Dim cx As New List(Of Double)
        Dim cy As New List(Of Double)
        For Index = 0 To Math.Min(PosX.Count, PosY.Count) - 1
            cx.Add(CalcX(Canvas, PosX(Index)))
            cy.Add(CalcY(Canvas, PosY(Index)))
        Next
        Canvas.Line(cx, cy, Color, Fill)
    End Sub
    ''' <summary>　リスト一括ライン出力　</summary>
    Sub DrawLine(Canvas As cCanvas, PosX As List(Of Double), PosY As List(Of Double), Optional Color As cColor = Nothing, Optional Fill As Boolean = Nothing)
        ' Nothing for either list skips drawing, but an empty PosX with a non-empty PosY still
        ' passes empty lists to Canvas.Line.
        If isObject(PosX) And isObject(PosY) Then
            If PosY.Count = 0 Then
                Exit Sub
            End If
            Dim cx As New List(Of Double)
            Dim cy As New List(Of Double)
            For Index = 0 To Math.Min(PosX.Count, PosY.Count) - 1
                cx.Add(CalcX(Canvas, PosX(Index)))
                cy.Add(CalcY(Canvas, PosY(Index)))
            Next
            Canvas.Line(cx, cy, Color, Fill)
        End If
    End Sub
    ''' <summary>　円　</summary>
    Sub DrawCircle(Canvas As cCanvas, PosX As Double, PosY As Double, Radius As Double, Optional Color As cColor = Nothing, Optional Fill As Boolean = Nothing)
        ' The pixel radius is the X-pixel distance from PosX to PosX + Radius, with both mapped as
        ' X data values.
        Canvas.Circle(CalcX(Canvas, PosX), CalcY(Canvas, PosY), CalcX(Canvas, PosX + Radius) - CalcX(Canvas, PosX), Color, Fill)
    End Sub

    ''' <summary>　マーク描画　</summary>
    Sub Mark(Canvas As cCanvas, px As Double, py As Double, Mark As GraphMark, Optional Color As cColor = Nothing, Optional Fill As Boolean = Nothing, Optional Size As Double = 1)
        px = CalcX(Canvas, px)
        py = CalcY(Canvas, py)
        ' Size is a multiplier: the default 1 gives a 5-pixel half-width, so Cross and Box span 10
        ' pixels across.
        Size *= 5
        Select Case Mark
            Case GraphMark.Plot
                Canvas.Plot(px, py, Color)
            Case GraphMark.Cross
                Canvas.Line(px - Size, py - Size, px + Size, py + Size, Color)
                Canvas.Line(px - Size, py + Size, px + Size, py - Size, Color)
            Case GraphMark.Round
            Case GraphMark.Box
                Canvas.Box(px - Size, py - Size, px + Size, py + Size, Color, Fill)
        End Select
    End Sub


    ''' <summary>
    ''' Like Text, but it aligns by Align on a cloned cColor, so the caller's color keeps its own
    ''' alignment.
    ''' </summary>
    Sub Text2(Canvas As cCanvas, Text As String, px As Double, py As Double, Optional Align As ContentAlignment = ContentAlignment.TopLeft, Optional Color As cColor = Nothing, Optional OffsetX As Double = Nothing, Optional OffsetY As Double = Nothing)
        px = CalcX(Canvas, px)
        py = CalcY(Canvas, py)
        px += (Canvas.TextSizeX("0") * OffsetX)
        py += (Canvas.TextSizeY("0") * OffsetY)
        If isNothing(Color) Then
            Color = New cColor
        Else
            Color = Color.Clone
        End If
        Color.Align = Align
        Canvas.Text(Text, px, py, Color)
    End Sub
    Sub LineY(Canvas As cCanvas, px As Double, Optional Color As cColor = Nothing)
        ' Draws at data X px from GraphY1 to GraphY2, and Val turns a Nothing or non-numeric bound
        ' into 0.
        Line(Canvas, px, Val(GraphY1), px, Val(GraphY2), Color)
    End Sub
    Function CheckMarker(Canvas As cCanvas, cx As Double, cy As Double, dx As Double, dy As Double) As Boolean
        ' Both points are compared in pixels, so the 5-pixel tolerance is fixed on screen whatever
        ' the data scale, and RangeCheck must give 0 on both axes.
        cx = CalcX(Canvas, cx)
        cy = CalcY(Canvas, cy)
        dx = CalcX(Canvas, dx)
        dy = CalcY(Canvas, dy)
        Dim SNAP_SIZE = 5
        Return RangeCheck(dx - SNAP_SIZE, cx, dx + SNAP_SIZE) = 0 And RangeCheck(dy - SNAP_SIZE, cy, dy + SNAP_SIZE) = 0
    End Function
    Sub CalcProfile(DataX As List(Of Double), DataY As List(Of Double), Optional ScaleY As Double = 1.2)
        ' X and the Y maximum are fitted to the data, but the Y bottom is pinned at 0 and the top
        ' is raised by ScaleY, so Y data 2 to 8 gives 0 to 9.6 before Build.
        CalcLimit(DataX, DataY)
        GraphY1 = 0
        GraphY2 = Val(GraphY2) * ScaleY
        Build()
    End Sub
    Sub CalcLimitSub(DataX As List(Of Double), DataY As List(Of Double), Optional ScaleY As Double = 1.2)
        CalcLimit(DataX, DataY)
        ' Each bound moves outward: with ScaleY 1.2, -4..10 becomes -4.8..12, 5..10 becomes about
        ' 4.17..12, and -10..-5 becomes -12..about -4.17.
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
    Sub CalcLimit(DataX As List(Of Double), DataY As List(Of Double))
        ' A Nothing list leaves that axis untouched, while an empty list resets it to 0..1.
        If isObject(DataX) Then
            GraphX1 = 0
            GraphX2 = 1
            If DataX.Count Then
                Dim MinX As Double = DataX(0)
                Dim MaxX As Double = DataX(0)
                For Each tmp In DataX
                    MinX = Math.Min(MinX, tmp)
                    MaxX = Math.Max(MaxX, tmp)
                Next
                GraphX1 = MinX
                GraphX2 = MaxX
                ' Equal min and max would give a zero-width range, so the top is raised by 1.
                ' Using += on the String adds numerically, turning "3" into "4".
                If GraphX1 = GraphX2 Then
                    GraphX2 += 1
                End If
            End If
        End If
        If isObject(DataY) Then
            GraphY1 = 0
            GraphY2 = 1
            If DataY.Count Then
                Dim MinY As Double = DataY(0)
                Dim MaxY As Double = DataY(0)
                For Each tmp In DataY
                    MinY = Math.Min(MinY, tmp)
                    MaxY = Math.Max(MaxY, tmp)
                Next
                GraphY1 = MinY
                GraphY2 = MaxY
                ' Same zero-width guard as for X.
                If GraphY1 = GraphY2 Then
                    GraphY2 += 1
                End If
            End If
        End If
    End Sub

End Class
