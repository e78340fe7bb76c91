''' <summary>
''' A canvas is the rectangle AreaX1..AreaX2 by AreaY1..AreaY2, placed in its Parent's coordinates,
''' and canvases nest into a tree whose root is a cGraphic. The helpers (Plot, Line, Box, Text,
''' Frame*) build point arrays in local coordinates and call the overridable DrawLine, DrawText and
''' DrawBitmap. A plain cCanvas passes each of these to its Parent after adding its own origin to
''' the offset, so the offset gains every level's AreaX1 and AreaY1 until the root draws. Text sizes
''' are asked of the root in the same way, which means a child canvas needs a non-null Parent.
''' </summary>
Public Class cCanvas
    ''' <summary>
    ''' Next canvas up the chain; draw calls and text measurement are forwarded here, and the root
    ''' has none.
    ''' </summary>
    Public Parent As cCanvas
    ''' <summary>
    ''' Inclusive bounds in parent coordinates, so a canvas from 10 to 19 is 10 pixels wide.
    ''' </summary>
    Public AreaX1 As Integer, AreaY1 As Integer, AreaX2 As Integer, AreaY2 As Integer
    Public Active As Boolean = True
    ''' <summary>
    ''' Copied from the parent at construction; when set, DrawButton draws only the label without
    ''' the button face.
    ''' </summary>
    Public Print As Boolean
    Public Overridable Function GetGrahics() As Graphics
        Return Parent.GetGrahics
    End Function

    Sub New()
    End Sub

    Sub New(ByVal Parent As cCanvas, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer)
        Me.Parent = Parent
        AreaX1 = x1
        AreaY1 = y1
        AreaX2 = x2
        AreaY2 = y2
        ' Parent is dereferenced here, so this constructor cannot build a root canvas.
        Print = Parent.Print
    End Sub

    ''' <summary>
    ''' Root-style area from 0 to sx-1 and sy-1, with no parent.
    ''' </summary>
    Sub New(ByVal sx As Integer, ByVal sy As Integer)
        AreaX2 = sx - 1
        AreaY2 = sy - 1
    End Sub

    ''' <summary>
    ''' Width from the inclusive bounds: AreaX1 = 10 and AreaX2 = 19 give 10.
    ''' </summary>
    <DebuggerStepThrough()> _
    Public Function SizeX() As Integer
        Return AreaX2 - AreaX1 + 1
    End Function
    <DebuggerStepThrough()> _
    Public Function SizeY() As Integer
        Return AreaY2 - AreaY1 + 1
    End Function

    Function NewCanvas(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer) As cCanvas
        Return New cCanvas(Me, x1, y1, x2, y2)
    End Function
    ''' <summary>
    ''' Column spanning the full height from x1 to x2.
    ''' </summary>
    Function NewCanvas(ByVal x1 As Integer, ByVal x2 As Integer) As cCanvas
        Return New cCanvas(Me, x1, 0, x2, SizeY - 1)
    End Function


    ''' <summary>
    ''' Adds this canvas's origin to the offset and passes the call up; the clip rectangle stays in
    ''' local size and is only shifted at the root.
    ''' </summary>
    Overridable Sub DrawLine(ByVal px As Double(), ByVal py As Double(), ByVal Color As cColor, ByVal Fill As Boolean, ByVal Offset As Point, ByVal Clip As Rectangle)
        Parent.DrawLine(px, py, Color, Fill, CalcOffset(Offset), Clip)
    End Sub

    Overridable Sub DrawText(ByVal Text As String, ByVal px As Integer, ByVal py As Integer, ByVal Color As cColor, ByVal Offset As Point, ByVal Clip As Rectangle)
        Parent.DrawText(Text, px, py, Color, CalcOffset(Offset), Clip)
    End Sub
    Overridable Sub DrawBitmap(ByVal Bitmap As cBitmap, ByVal px As Integer, ByVal py As Integer, ByVal sx As Integer, ByVal sy As Integer, ByVal Offset As Point)
        Parent.DrawBitmap(Bitmap, px, py, sx, sy, CalcOffset(Offset))
    End Sub

    <DebuggerStepThrough()> _
    Function CalcOffset(ByVal Offset As Point) As Point
        Offset.X += AreaX1
        Offset.Y += AreaY1
        Return Offset
    End Function


    <DebuggerStepThrough()> _
    Function GetColor(ByVal Color As cColor) As cColor
        If isObject(Color) Then
            Return Color
        End If
        Return New cColor
    End Function
    <DebuggerStepThrough()> _
    Function GetClip(ByVal Color As cColor) As Rectangle
        If isObject(Color) Then
            If Color.Clip Then
                Return New Rectangle(0, 0, SizeX, SizeY)
            End If
        Else
            Return New Rectangle(0, 0, SizeX, SizeY)
        End If
    End Function

    ''' <summary>
    ''' Draws a segment from (px, py) to (px, py + 1); Color is passed on unchanged and the root
    ''' substitutes a default when it is Nothing.
    ''' </summary>
    Sub Plot(ByVal px As Integer, ByVal py As Integer, Optional ByVal Color As cColor = Nothing)
        Dim xx(1) As Double, yy(1) As Double
        xx(0) = px : yy(0) = py
        xx(1) = px : yy(1) = py + 1
        DrawLine(xx, yy, Color, False, New Point(0, 0), GetClip(Color))
    End Sub
    Sub Line(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, Optional ByVal Color As cColor = Nothing, Optional ByVal Fill As Boolean = False)
        Dim xx(1) As Double, yy(1) As Double
        xx(0) = x1 : yy(0) = y1
        xx(1) = x2 : yy(1) = y2
        DrawLine(xx, yy, GetColor(Color), Fill, New Point(0, 0), GetClip(Color))
    End Sub

    Sub Line(ByVal px As List(Of Double), ByVal py As List(Of Double), Optional ByVal Color As cColor = Nothing, Optional ByVal Fill As Boolean = False)
        ' py.Count decides how many points are used, so px needs at least as many; an empty list
        ' draws nothing and a single point becomes a zero-length line.
        Select Case py.Count
            Case 0
            Case 1
                Line(CInt(px(0)), CInt(py(0)), CInt(px(0)), CInt(py(0)), Color, Fill)
            Case Else
                Dim xx(px.Count - 1) As Double, yy(py.Count - 1) As Double
                For Index = 0 To py.Count - 1
                    xx(Index) = px(Index)
                    yy(Index) = py(Index)
                Next
                DrawLine(xx, yy, GetColor(Color), Fill, New Point(0, 0), GetClip(Color))
        End Select
    End Sub
    Sub Box(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, Optional ByVal Color As cColor = Nothing, Optional ByVal Fill As Boolean = False)
        ' Five points, with the last repeating the first, so an outline closes all four sides and
        ' a fill gets the same polygon.
        Dim xx(4) As Double, yy(4) As Double
        xx(0) = x1 : yy(0) = y1
        xx(1) = x2 : yy(1) = y1
        xx(2) = x2 : yy(2) = y2
        xx(3) = x1 : yy(3) = y2
        xx(4) = x1 : yy(4) = y1
        DrawLine(xx, yy, GetColor(Color), Fill, New Point(0, 0), GetClip(Color))
    End Sub
    Sub Text(ByVal Text As String, ByVal px As Integer, ByVal py As Integer, Optional ByVal Color As cColor = Nothing, Optional ByVal ox As Double = 0, Optional ByVal oy As Double = 0)
        ' Empty or blank text is skipped before any measuring.
        If Trim(Text) = "" Then Exit Sub
        ' ox and oy are fractions of the text size: ox = -0.5 with a width of 40 moves the text 20
        ' pixels left, centring it on px.
        ox *= TextSizeX(Text)
        oy *= TextSizeY(Text)
        DrawText(Text, CInt(px + ox), CInt(py + oy), GetColor(Color), New Point(0, 0), GetClip(Color))
    End Sub
    Sub Image(ByVal Bitmap As cBitmap, Optional ByVal px As Integer = 0, Optional ByVal py As Integer = 0)
        DrawBitmap(Bitmap, px, py, Bitmap.SizeX, Bitmap.SizeY, New Point(0, 0))
    End Sub
    ''' <summary>
    ''' Walks up to the root adding each AreaX1: grandchild at 5 under child at 10 under root at 0
    ''' gives CalcX(3) = 18.
    ''' </summary>
    <DebuggerStepThrough()> _
    Function CalcX(ByVal px As Integer) As Integer
        px += AreaX1
        If isObject(Parent) Then Return Parent.CalcX(px) Else Return px
    End Function
    <DebuggerStepThrough()> _
    Function CalcY(ByVal py As Integer) As Integer
        py += AreaY1
        If isObject(Parent) Then Return Parent.CalcY(py) Else Return py
    End Function

    ''' <summary>
    ''' Default text "0" measures one character; the result comes from the root's font measurement.
    ''' </summary>
    <DebuggerStepThrough()> _
    Overridable Function TextSizeX(Optional ByVal Text As String = "0", Optional ByVal Color As cColor = Nothing) As Integer
        Return Parent.TextSizeX(Text, Me.GetColor(Color))
    End Function
    <DebuggerStepThrough()> _
    Overridable Function TextSizeY(Optional ByVal Text As String = "0", Optional ByVal Color As cColor = Nothing) As Integer
        Return Parent.TextSizeY(Text, Me.GetColor(Color))
    End Function

    ''' <summary>
    ''' Two-pixel edge: dark lines along the top and left, light lines along the bottom and right,
    ''' giving an inset look.
    ''' </summary>
    Sub FrameBox3D()
        Const x1 As Integer = 0, y1 As Integer = 0
        Dim x2 As Integer = SizeX - 1, y2 As Integer = SizeY - 1
        Line(x1 + 0, y1 + 0, x2 - 1, y1 + 0, basColor.ColorControlDark, False)
        Line(x1 + 0, y1 + 0, x1 + 0, y2 - 1, basColor.ColorControlDark, False)
        Line(x1 + 1, y1 + 1, x2 - 2, y1 + 1, basColor.ColorControlDarkDark, False)
        Line(x1 + 1, y1 + 1, x1 + 1, y2 - 2, basColor.ColorControlDarkDark, False)
        '--
        Line(x1 + 0, y2 - 0, x2 - 0, y2 - 0, basColor.ColorControlLightLight, False)
        Line(x2 - 0, y1 + 0, x2 - 0, y2 - 0, basColor.ColorControlLightLight, False)
        Line(x1 + 1, y2 - 1, x2 - 1, y2 - 1, basColor.ColorControlLight, False)
        Line(x2 - 1, y1 + 1, x2 - 1, y2 - 1, basColor.ColorControlLight, False)
    End Sub
    ''' <summary>
    ''' Alignment -1 places the text 2 pixels from the left, +1 places it 2 pixels from the right,
    ''' and 0 centres it.
    ''' </summary>
    Sub FrameText(ByVal Text As String, Optional ByVal Alignment As Integer = 0, Optional ByVal Color As cColor = Nothing)
        Const pad As Integer = 2
        Dim x As Integer, sx As Integer = TextSizeX(Text, Color), sy As Integer = TextSizeY(Text, Color)
        Select Case Alignment
            Case -1 : x = pad
            ' Integer results of / are rounded on assignment: SizeX = 100 and sx = 30 give x = 35.
            Case 0 : x = SizeX / 2 - sx / 2
            Case +1 : x = SizeX - sx - pad
        End Select
        Me.Text(Text, x, SizeY / 2 - sy / 2 + 1, Me.GetColor(Color))
    End Sub
    Sub FrameBox(Optional ByVal Color As cColor = Nothing, Optional ByVal [Step] As Integer = 0)
        Color = GetColor(Color)
        ' Clip is set on the caller's cColor itself when one is given, because GetColor returns
        ' that same object; a negative Step draws outside the area with clipping off.
        Color.Clip = [Step] >= 0
        Box([Step], [Step], SizeX - [Step] - 1, SizeY - [Step] - 1, Color, False)
    End Sub
    Sub FrameFill(Optional ByVal Color As cColor = Nothing)
        Box(0, 0, SizeX - 1, SizeY - 1, GetColor(Color), True)
    End Sub
    ''' <summary>
    ''' Pad 3 keeps TopLeft at (3, 3); every result is moved down 3 more pixels when drawn.
    ''' </summary>
    Sub FrameText2(ByVal Text As String, Optional ByVal Alignment As ContentAlignment = ContentAlignment.MiddleCenter, Optional ByVal Color As cColor = Nothing)
        Const Pad As Integer = 3
        Dim x1 As Integer = 0, y1 As Integer = 0, x2 As Integer = SizeX - 1, y2 As Integer = SizeY - 1
        Dim rx0 As Integer = Pad, ry0 As Integer = Pad
        Dim sx As Integer = TextSizeX(Text, Color), sy As Integer = TextSizeY(Text, Color)
        ' Midpoint of the inclusive bounds: SizeX = 100 gives x2 = 99 and rx = 50 after rounding,
        ' so sx = 20 centres at rx0 = 40.
        Dim rx As Integer = (x1 + x2) / 2
        Dim ry As Integer = (y1 + y2) / 2
        Select Case Alignment
            Case ContentAlignment.TopLeft
            Case ContentAlignment.TopCenter : rx0 = rx - sx / 2
            Case ContentAlignment.TopRight : rx0 = x2 - sx - Pad
            Case ContentAlignment.MiddleLeft : ry0 = ry - sy / 2
            Case ContentAlignment.MiddleCenter : rx0 = rx - sx / 2 : ry0 = ry - sy / 2
            Case ContentAlignment.MiddleRight : rx0 = x2 - sx - Pad : ry0 = ry - sy / 2
            Case ContentAlignment.BottomLeft : ry0 = y2 - sy
            Case ContentAlignment.BottomCenter : rx0 = rx - sx / 2 : ry0 = y2 - sy
            Case ContentAlignment.BottomRight : rx0 = x2 - sx - Pad : ry0 = y2 - sy
        End Select
        Me.Text(Text, rx0, ry0 + 3, Me.GetColor(Color))
    End Sub

    Sub FrameSeparator(ByVal Dock As DockStyle)
        Dim x1 As Integer = 0, y1 As Integer = 0, x2 As Integer = SizeX - 1, y2 As Integer = SizeY - 1
        ' Both colours turn clipping off so the lines are drawn even on the canvas border.
        Dim C1 As cColor = basColor.ColorControlDark.newcolor(Clip:=False)
        Dim C2 As cColor = basColor.ColorControlLightLight.newcolor(Clip:=False)
        ' The two lines, dark then light, run along the side opposite the dock: Left docking draws
        ' them at the right edge.
        Select Case Dock
            Case DockStyle.Left
                Line(x2 - 1, y1, x2 - 1, y2, C1, False)
                Line(x2 - 0, y1, x2 - 0, y2, C2, False)
            Case DockStyle.Top
                Line(x1, y2 - 1, x2, y2 - 1, C1, False)
                Line(x1, y2 - 0, x2, y2 - 0, C2, False)
            Case DockStyle.Right
                Line(x1 + 0, y1, x1 + 0, y2, C1, False)
                Line(x1 + 1, y1, x1 + 1, y2, C2, False)
            Case DockStyle.Bottom
                Line(x1, y1 + 0, x2, y1 + 0, C1, False)
                Line(x1, y1 + 1, x2, y1 + 1, C2, False)
        End Select
    End Sub
    ''' <summary>
    ''' Passes the canvas size as the requested bitmap size.
    ''' </summary>
    Sub FrameImage(ByVal Bitmap As cBitmap)
        DrawBitmap(Bitmap, 0, 0, SizeX, SizeY, New Point(0, 0))
    End Sub
    Sub FrameImage(ByVal Bitmap As cBitmap, ByVal Alignment As ContentAlignment, Optional ByVal px As Integer = 0, Optional ByVal py As Integer = 0)
        Const Pad As Integer = 0
        Dim x1 As Integer = 0, y1 As Integer = 0, x2 As Integer = SizeX - 1, y2 As Integer = SizeY - 1
        Dim rx0 As Integer = Pad, ry0 As Integer = Pad
        Dim sx As Integer = Bitmap.SizeX, sy As Integer = Bitmap.SizeY
        ' Top-left corner that centres the bitmap: SizeX = 100 and sx = 20 give 49.5 - 10 = 39.5,
        ' rounded to 40.
        Dim rx As Integer = (x1 + x2) / 2 - sx / 2
        Dim ry As Integer = (y1 + y2) / 2 - sy / 2
        Select Case Alignment
            Case ContentAlignment.TopLeft
            Case ContentAlignment.TopCenter : rx0 = rx
            Case ContentAlignment.TopRight : rx0 = x2 - sx - Pad
            Case ContentAlignment.MiddleLeft : ry0 = ry
            Case ContentAlignment.MiddleCenter : rx0 = rx : ry0 = ry
            Case ContentAlignment.MiddleRight : rx0 = x2 - sx - Pad : ry0 = ry
            Case ContentAlignment.BottomLeft : ry0 = y2 - sy - Pad
            Case ContentAlignment.BottomCenter : rx0 = rx : ry0 = y2 - sy - Pad
            Case ContentAlignment.BottomRight : rx0 = x2 - sx - Pad : ry0 = y2 - sy - Pad
        End Select

        ' px and py are applied through the offset, shifting the aligned position.
        DrawBitmap(Bitmap, rx0, ry0, sx, sy, New Point(px, py))
    End Sub

    ''' <summary>
    ''' With Print set only the label is drawn; otherwise the face is filled and outlined, and a
    ''' raised button adds light top and left edges and moves its label 1 pixel right and down.
    ''' </summary>
    Sub DrawButton(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, ByVal Text As String, ByVal Push As Boolean)
        If Not Print Then
            Box(x1, y1, x2, y2, basColor.ColorControl, True)
            Box(x1, y1, x2, y2, basColor.ColorControlDark)
            If Not Push Then
                Line(x1, y1, x2, y1, basColor.ColorControlLightLight)
                Line(x1, y1, x1, y2, basColor.ColorControlLightLight)
                BoxText(Text, x1 + 1, y1 + 1, x2, y2)
            Else
                BoxText(Text, x1, y1, x2, y2)
            End If
        Else
            BoxText(Text, x1, y1, x2, y2)
        End If
    End Sub
    Sub BoxText(ByVal Text As String, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, Optional ByVal Color As cColor = Nothing, Optional ByVal Align As Integer = 0)
        Select Case Align
            ' Align 0 centres, -1 insets 5 pixels from x1, +1 right-aligns 5 pixels before x2.
            Case 0 : x1 = (x1 + x2) / 2 - TextSizeX(Text) / 2
            Case -1 : x1 += 5
            Case +1 : x1 = x2 - TextSizeX(Text) - 5
        End Select
        ' Centres vertically, then moves 2 pixels down.
        y1 = (y1 + y2) / 2 - TextSizeY(Text) / 2 + 2
        Me.Text(Text, x1, y1, Color)
    End Sub
    <DebuggerStepThrough()> _
    Function isRange(ByVal px As Integer, ByVal py As Integer) As Boolean
        Return isRangeX(px) And isRangeY(py)
    End Function
    <DebuggerStepThrough()> _
    Function isRangeX(ByVal px As Integer) As Boolean
        Return RangeCheck(AreaX1, px, AreaX2) = 0
    End Function
    <DebuggerStepThrough()> _
    Function isRangeY(ByVal py As Integer) As Boolean
        Return RangeCheck(AreaY1, py, AreaY2) = 0
    End Function


    ''' <summary>
    ''' Same as BoxText but with no inset for left or right alignment.
    ''' </summary>
    Sub BoxText2(ByVal Text As String, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, Optional ByVal Color As cColor = Nothing, Optional ByVal Align As Integer = 0)
        Select Case Align
            Case 0 : x1 = (x1 + x2) / 2 - TextSizeX(Text) / 2
            Case -1 : x1 += 0
            Case +1 : x1 = x2 - TextSizeX(Text) - 0
        End Select
        y1 = (y1 + y2) / 2 - TextSizeY(Text) / 2 + 2
        Me.Text(Text, x1, y1, Color)
    End Sub

End Class
