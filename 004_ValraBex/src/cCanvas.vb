''' <summary>
''' Splits a drawing surface into nested rectangular regions, each holding its parent and its own
''' area in the parent's coordinates. Callers draw in local coordinates through Line, Box, Text,
''' Circle, Image and the Frame helpers. These reduce to the four overridable Draw methods, which in
''' this class pass the call to the parent with the offset grown by this area's top-left corner, and
''' only while Active holds for the whole chain. Text measurement is likewise passed up to the
''' parent. A Nothing colour becomes a new default cColor, and the clip is the canvas-local
''' rectangle unless the colour turns clipping off.
''' </summary>
Public Class cCanvas
	Implements IDisposable

	Public Parent As cCanvas
	Public AreaX1, AreaY1, AreaX2, AreaY2 As Integer
	Public Print As Boolean


	''' <summary>
	''' Lays the items out as stacked rows of three cells: the widest title sets the left column,
	''' the widest unit sets the right column, and the value takes the space between. Each row is
	''' one text height tall, and row tops advance by that height. Titles are right-aligned, units
	''' are centred, and each value uses its own Align.
	''' </summary>
	Public Sub DrawItem(ByVal Item As List(Of cValueItem))
		Dim py As Integer
		Dim tx, ux As Integer
		Dim sy As Integer
		For Each v1 As cValueItem In Item
			tx = Math.Max(tx, TextSizeX(v1.Title))
			ux = Math.Max(ux, TextSizeX(v1.Unit))
		Next
		sy = TextSizeY()
		For Each v1 As cValueItem In Item
			Dim c1, c2, c3 As cCanvas
			c1 = NewCanvas(0, py, tx, py + sy)
			c2 = NewCanvas(tx, py, SizeX - ux, py + sy)
			c3 = NewCanvas(SizeX - ux, py, SizeX, py + sy)
			py += sy
			c1.FrameText(v1.Title, 1)
			c2.FrameText(v1.Value, v1.Align)
			c3.FrameText(v1.Unit, 0)
		Next
	End Sub


	Public Sub New()
	End Sub
	Public Sub New(ByVal Parent As cCanvas, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer)
		Me.Parent = Parent
		AreaX1 = x1
		AreaY1 = y1
		AreaX2 = x2
		AreaY2 = y2
		Print = Parent.Print
	End Sub
	''' <summary>
	''' Builds a parentless area of sx by sy. Because the bounds are inclusive, AreaX2 is sx - 1 and
	''' SizeX gives back sx.
	''' </summary>
	Public Sub New(ByVal sx As Integer, ByVal sy As Integer)
		AreaX2 = sx - 1
		AreaY2 = sy - 1
	End Sub
	<DebuggerStepThrough()> _
	Public Function SizeX() As Integer
		Return AreaX2 - AreaX1 + 1
	End Function
	<DebuggerStepThrough()> _
	Public Function SizeY() As Integer
		Return AreaY2 - AreaY1 + 1
	End Function
	Public Function NewCanvas(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer) As cCanvas
		Return New cCanvas(Me, x1, y1, x2, y2)
	End Function
	''' <summary>
	''' Makes a column from x1 to x2 that spans the full height of this canvas.
	''' </summary>
	Public Function NewCanvas(ByVal x1 As Integer, ByVal x2 As Integer) As cCanvas
		Return New cCanvas(Me, x1, 0, x2, SizeY() - 1)
	End Function
	''' <summary>
	''' The x bounds are fractions of this canvas's width. For example, with a width of 200, 0.25
	''' and 0.5 give x from 50 to 100.
	''' </summary>
	Public Function NewCanvas2(ByVal x1 As Double, ByVal x2 As Double) As cCanvas
		Return New cCanvas(Me, CInt(x1 * SizeX), 0, CInt(x2 * SizeX), SizeY() - 1)
	End Function


	''' <summary>
	''' The offset collects each level's AreaX1 and AreaY1 on its way up. The clip rectangle is
	''' passed through unchanged, so it stays in the coordinates of the canvas that built it.
	''' </summary>
	Public Overridable Sub DrawCircle(ByVal px As Integer, ByVal py As Integer, ByVal Radius As Integer, ByVal Color As cColor, ByVal Fill As Boolean, ByVal Offset As Point, ByVal Clip As Rectangle)
		If Active() Then Parent.DrawCircle(px, py, Radius, Color, Fill, CalcOffset(Offset), Clip)
	End Sub
	Public Overridable Sub DrawLine(ByVal px As Double(), ByVal py As Double(), ByVal Color As cColor, ByVal Fill As Boolean, ByVal Offset As Point, ByVal Clip As Rectangle)
		If Active() Then Parent.DrawLine(px, py, Color, Fill, CalcOffset(Offset), Clip)
	End Sub
	Public Overridable Sub DrawText(ByVal Text As String, ByVal px As Integer, ByVal py As Integer, ByVal Color As cColor, ByVal Offset As Point, ByVal Clip As Rectangle)
		If Active() Then Parent.DrawText(Text, px, py, Color, CalcOffset(Offset), Clip)
	End Sub
	Public Overridable Sub DrawBitmap(ByVal Bitmap As cBitmap, ByVal px As Integer, ByVal py As Integer, ByVal sx As Integer, ByVal sy As Integer, ByVal Offset As Point)
		If Active() Then Parent.DrawBitmap(Bitmap, px, py, sx, sy, CalcOffset(Offset))
	End Sub
	<DebuggerStepThrough()> _
	Public Function CalcOffset(ByVal Offset As Point) As Point
		Offset.X += AreaX1
		Offset.Y += AreaY1
		Return Offset
	End Function
	<DebuggerStepThrough()> _
	Public Function GetColor(ByVal Color As cColor) As cColor
		If isObject(Color) Then
			Return Color
		Else
			Return New cColor()
		End If
	End Function

	<DebuggerStepThrough()> _
	Public Function GetClip(ByVal Color As cColor) As Rectangle
		If isObject(Color) Then
			If Color.Clip Then
				Return New Rectangle(0, 0, SizeX(), SizeY())
			End If
		Else
			Return New Rectangle(0, 0, SizeX(), SizeY())
		End If
	End Function
	''' <summary>
	''' Draws a single point as a two-point segment from py to py + 1.
	''' </summary>
	Public Sub Plot(ByVal px As Integer, ByVal py As Integer, Optional ByVal Color As cColor = Nothing)
		Dim x1(1), y1(1) As Double
		x1(0) = px
		y1(0) = py
		x1(1) = px
		y1(1) = py + 1
		DrawLine(x1, y1, Color, False, New Point(0, 0), GetClip(Color))
	End Sub


	Public Sub Line(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, Optional ByVal Color As cColor = Nothing, Optional ByVal Fill As Boolean = False)
		Dim axis1(1), axis2(1) As Double
		axis1(0) = x1
		axis2(0) = y1
		axis1(1) = x2
		axis2(1) = y2
		DrawLine(axis1, axis2, GetColor(Color), Fill, New Point(0, 0), GetClip(Color))
	End Sub
	''' <summary>
	''' An empty list draws nothing, and a single point becomes a zero-length line with its
	''' coordinates rounded to Integer. Otherwise the point count comes from py, so px needs at
	''' least as many entries.
	''' </summary>
	Public Sub Line(ByVal px As List(Of Double), ByVal py As List(Of Double), Optional ByVal Color As cColor = Nothing, Optional ByVal Fill As Boolean = False)
		Select Case py.Count
			Case 0
			Case 1
				Line(CInt(px(0)), CInt(py(0)), CInt(px(0)), CInt(py(0)), Color, Fill)
			Case Else
				Dim x1(px.Count - 1), y1(py.Count - 1) As Double
				For i As Integer = 0 To py.Count - 1
					x1(i) = px(i)
					y1(i) = py(i)
				Next
				DrawLine(x1, y1, GetColor(Color), Fill, New Point(0, 0), GetClip(Color))
		End Select
	End Sub
	Public Sub Circle(ByVal px As Integer, ByVal py As Integer, ByVal Radius As Integer, Optional ByVal Color As cColor = Nothing, Optional ByVal Fill As Boolean = False)
		DrawCircle(px, py, Radius, GetColor(Color), Fill, New Point(0, 0), GetClip(Color))
	End Sub
	''' <summary>
	''' Five points are used so the path returns to the first corner and closes the rectangle
	''' outline.
	''' </summary>
	Public Sub Box(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, Optional ByVal Color As cColor = Nothing, Optional ByVal Fill As Boolean = False)
		Dim axis1(4), axis2(4) As Double
		axis1(0) = x1
		axis2(0) = y1
		axis1(1) = x2
		axis2(1) = y1
		axis1(2) = x2
		axis2(2) = y2
		axis1(3) = x1
		axis2(3) = y2
		axis1(4) = x1
		axis2(4) = y1
		DrawLine(axis1, axis2, GetColor(Color), Fill, New Point(0, 0), GetClip(Color))
	End Sub
	''' <summary>
	''' Whitespace-only text is skipped. ox and oy are fractions of the text's own size, so ox =
	''' -0.5 on text 40 wide moves it 20 left and centres it on px.
	''' </summary>
	Public Sub Text(ByVal Text As String, ByVal px As Integer, ByVal py As Integer, Optional ByVal Color As cColor = Nothing, Optional ByVal ox As Double = 0, Optional ByVal oy As Double = 0)
		If Trim(Text) <> "" Then
			ox *= TextSizeX(Text)
			oy *= TextSizeY(Text)
			DrawText(Text, CInt(px + ox), CInt(py + oy), GetColor(Color), New Point(0, 0), GetClip(Color))
		End If
	End Sub
	Public Sub Image(ByVal Bitmap As cBitmap, Optional ByVal px As Integer = 0, Optional ByVal py As Integer = 0)
		DrawBitmap(Bitmap, px, py, Bitmap.SizeX, Bitmap.SizeY, New Point(0, 0))
	End Sub

	<DebuggerStepThrough()> _
	Public Function CalcX(ByVal px As Integer) As Integer
		px += AreaX1
		If isObject(Parent) Then Return Parent.CalcX(px) Else Return px
	End Function
	<DebuggerStepThrough()> _
	Public Function CalcY(ByVal py As Integer) As Integer
		py += AreaY1
		If isObject(Parent) Then Return Parent.CalcY(py) Else Return py
	End Function

	<DebuggerStepThrough()> _
	Public Overridable Function TextSizeX(Optional ByVal Text As String = "0", Optional ByVal Color As cColor = Nothing) As Integer
		Return Parent.TextSizeX(Text, GetColor(Color))
	End Function
	<DebuggerStepThrough()> _
	Public Overridable Function TextSizeY(Optional ByVal Text As String = "0", Optional ByVal Color As cColor = Nothing) As Integer
		Return Parent.TextSizeY(Text, GetColor(Color))
	End Function

	''' <summary>
	''' Draws a sunken border: two dark lines on the top and left, and two light lines on the bottom
	''' and right, with the inner line of each pair one pixel in.
	''' </summary>
	Public Sub FrameBox3D()
		Dim x1, x2, y1, y2 As Integer
		x1 = 0
		y1 = 0
		x2 = SizeX() - 1
		y2 = SizeY() - 1
		Line(x1, y1, x2 - 1, y1, ColorControlDark)
		Line(x1, y1, x1, y2 - 1, ColorControlDark)
		Line(x1 + 1, y1 + 1, x2 - 2, y1 + 1, ColorControlDarkDark)
		Line(x1 + 1, y1 + 1, x1 + 1, y2 - 2, ColorControlDarkDark)

		Line(x1, y2, x2, y2, ColorControlLightLight)
		Line(x2, y1, x2, y2, ColorControlLightLight)
		Line(x1 + 1, y2 - 1, x2 - 1, y2 - 1, ColorControlLight)
		Line(x2 - 1, y1 + 1, x2 - 1, y2 - 1, ColorControlLight)

	End Sub
	''' <summary>
	''' Alignment -1 puts the text at x = 1, 0 centres it, and 1 places it at SizeX - sx - 1. Any
	''' other value leaves x at 0. For example, with a width of 100 and text 30 wide, centre gives
	''' 35 and right gives 69. The vertical centre is shifted down by 2.
	''' </summary>
	Public Sub FrameText(ByVal Text As String, Optional ByVal Alignment As Integer = 0, Optional ByVal Color As cColor = Nothing)
		Dim b As Integer = -1
		Dim sx As Integer = TextSizeX(Text, Color) + 0
		Dim sy As Integer = TextSizeY(Text, Color) + 0
		Dim x As Integer
		Select Case Alignment
			Case -1
				x = b + 2
			Case 0
				x = CInt(SizeX() / 2 - sx / 2)
			Case 1
				x = SizeX() - sx - b - 2
		End Select
		Me.Text(Text, x, CInt(SizeY() / 2 - sy / 2 + 1 + 1), GetColor(Color))
	End Sub
	''' <summary>
	''' Step insets the outline on every side. A negative Step pushes it outside the area and also
	''' turns clipping off so that it can still be seen.
	''' </summary>
	Public Sub FrameBox(Optional ByVal Color As cColor = Nothing, Optional ByVal [Step] As Integer = 0)
		Color = GetColor(Color)
		Color.Clip = ([Step] >= 0)
		Box([Step], [Step], SizeX() - [Step] - 1, SizeY() - [Step] - 1, Color)
	End Sub
	Public Sub FrameFill(Optional ByVal Color As cColor = Nothing)
		Box(0, 0, SizeX() - 1, SizeY() - 1, GetColor(Color), True)
	End Sub
	''' <summary>
	''' Keeps a 3-pixel margin on the left, top and right. Bottom rows sit flush at y2 - sy, and
	''' every position is then moved down 3 before drawing.
	''' </summary>
	Public Sub FrameText2(ByVal Text As String, Optional ByVal Alignment As ContentAlignment = ContentAlignment.MiddleCenter, Optional ByVal Color As cColor = Nothing)
		Dim b As Integer = 3
		Dim px1, px2, py1, py2 As Integer
		Dim sx, sy As Integer
		Dim x1, x2, y1, y2 As Integer
		x1 = 0
		y1 = 0
		x2 = SizeX() - 1
		y2 = SizeY() - 1
		px1 = b
		py1 = b
		sx = TextSizeX(Text, Color)
		sy = TextSizeY(Text, Color)
		px2 = CInt((x1 + x2) / 2)
		py2 = CInt((y1 + y2) / 2)
		Select Case Alignment
			Case ContentAlignment.TopLeft
			Case ContentAlignment.TopCenter
				px1 = CInt(px2 - sx / 2)
			Case ContentAlignment.TopRight
				px1 = x2 - sx - b

			Case ContentAlignment.MiddleLeft
				py1 = CInt(py2 - sy / 2)
			Case ContentAlignment.MiddleCenter
				px1 = CInt(px2 - sx / 2)
				py1 = CInt(py2 - sy / 2)
			Case ContentAlignment.MiddleRight
				px1 = x2 - sx - b
				py1 = CInt(py2 - sy / 2)

			Case ContentAlignment.BottomLeft
				py1 = y2 - sy
			Case ContentAlignment.BottomCenter
				px1 = CInt(px2 - sx / 2)
				py1 = y2 - sy
			Case ContentAlignment.BottomRight
				px1 = x2 - sx - b
				py1 = y2 - sy
		End Select
		Me.Text(Text, px1, py1 + 3, GetColor(Color))

	End Sub
	''' <summary>
	''' Draws a two-line etched groove, dark then light, on the edge facing away from the dock side.
	''' For example, Left puts it on the right edge. Both colours have clipping off.
	''' </summary>
	Public Sub FrameSeparator(ByVal Dock As DockStyle)
		Dim c1, c2 As cColor
		Dim x1, x2, y1, y2 As Integer
		x1 = 0
		y1 = 0
		x2 = SizeX() - 1
		y2 = SizeY() - 1
		c1 = ColorControlDark.newcolor(Clip:=False)
		c2 = ColorControlLightLight.newcolor(Clip:=False)
		Select Case Dock
			Case DockStyle.Left
				Line(x2 - 1, y1, x2 - 1, y2, c1)
				Line(x2 - 0, y1, x2 - 0, y2, c2)
			Case DockStyle.Top
				Line(x1, y2 - 1, x2, y2 - 1, c1)
				Line(x1, y2 - 0, x2, y2 - 0, c2)
			Case DockStyle.Right
				Line(x1 + 0, y1, x1 + 0, y2, c1)
				Line(x1 + 1, y1, x1 + 1, y2, c2)
			Case DockStyle.Bottom
				Line(x1, y1 + 0, x2, y1 + 0, c1)
				Line(x1, y1 + 1, x2, y1 + 1, c2)
		End Select

	End Sub
	''' <summary>
	''' Stretches the bitmap to the full size of the canvas.
	''' </summary>
	Public Sub FrameImage(ByVal Bitmap As cBitmap)
		DrawBitmap(Bitmap, 0, 0, SizeX, SizeY, New Point(0, 0))
	End Sub
	''' <summary>
	''' Draws the bitmap at its own size within the canvas. px and py are not part of the alignment;
	''' they are added afterwards as an extra offset.
	''' </summary>
	Public Sub FrameImage(ByVal Bitmap As cBitmap, ByVal Alignment As ContentAlignment, Optional ByVal px As Integer = 0, Optional ByVal py As Integer = 0)
		Dim b As Integer = 0
		Dim px1, px2, py1, py2 As Integer
		Dim sx, sy As Integer
		Dim x1, x2, y1, y2 As Integer
		x1 = 0
		y1 = 0
		x2 = SizeX() - 1
		y2 = SizeY() - 1
		px1 = b
		py1 = b
		sx = Bitmap.SizeX
		sy = Bitmap.SizeY
		px2 = CInt((x1 + x2) / 2 - sx / 2)
		py2 = CInt((y1 + y2) / 2 - sy / 2)
		Select Case Alignment
			Case ContentAlignment.TopLeft
			Case ContentAlignment.TopCenter
				px1 = px2
			Case ContentAlignment.TopRight
				px1 = x2 - sx - b

			Case ContentAlignment.MiddleLeft
				py1 = py2
			Case ContentAlignment.MiddleCenter
				px1 = px2
				py1 = py2
			Case ContentAlignment.MiddleRight
				px1 = x2 - sx - b
				py1 = py2

			Case ContentAlignment.BottomLeft
				py1 = y2 - sy - b
			Case ContentAlignment.BottomCenter
				px1 = px2
				py1 = y2 - sy - b
			Case ContentAlignment.BottomRight
				px1 = x2 - sx - b
				py1 = y2 - sy - b
		End Select
		DrawBitmap(Bitmap, px1, py1, sx, sy, New Point(px, py))
	End Sub

	''' <summary>
	''' In print mode only the caption is drawn. On screen the face is filled and outlined, and a
	''' raised button also gets light top and left edges with its caption moved one pixel right and
	''' down.
	''' </summary>
	Public Sub DrawButton(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, ByVal Text As String, ByVal Push As Boolean)
		If Not Print Then
			Box(x1, y1, x2, y2, ColorControl, True)
			Box(x1, y1, x2, y2, ColorControlDark)
			If Not Push Then
				Line(x1, y1, x2, y1, ColorControlLightLight)
				Line(x1, y1, x1, y2, ColorControlLightLight)
				BoxText(Text, x1 + 1, y1 + 1, x2, y2)
			Else
				BoxText(Text, x1, y1, x2, y2)
			End If
		Else
			BoxText(Text, x1, y1, x2, y2)
		End If
	End Sub
	''' <summary>
	''' Align 0 centres the text between x1 and x2, -1 and 1 keep a 5-pixel margin, and other values
	''' keep x1. The vertical position is centred with 2 added.
	''' </summary>
	Public Sub BoxText(ByVal Text As String, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, Optional ByVal Color As cColor = Nothing, Optional ByVal Align As Integer = 0)
		Select Case Align
			Case 0
				x1 = CInt((x1 + x2) / 2 - TextSizeX(Text) / 2)
			Case -1
				x1 += 5
			Case 1
				x1 = x2 - TextSizeX(Text) - 5
		End Select
		y1 = CInt((y1 + y2) / 2 - TextSizeY(Text) / 2 + 2)

		Me.Text(Text, x1, y1, Color)
	End Sub
	<DebuggerStepThrough()> _
	Public Function isRange(ByVal px As Integer, ByVal py As Integer) As Boolean
		' The test is against AreaX1..AreaX2 and AreaY1..AreaY2, which are in the parent's
		' coordinates. Because And is used, both range checks always run.
		Return isRangeX(px) And isRangeY(py)
	End Function
	<DebuggerStepThrough()> _
	Public Function isRangeX(ByVal px As Integer) As Boolean
		Return RangeCheck(AreaX1, px, AreaX2) = 0
	End Function
	<DebuggerStepThrough()> _
	Public Function isRangeY(ByVal py As Integer) As Boolean
		Return RangeCheck(AreaY1, py, AreaY2) = 0
	End Function
	Public Overridable Function GetGrahics() As System.Drawing.Graphics
		Return Parent.GetGrahics()
	End Function
	''' <summary>
	''' Same layout as BoxText but with no horizontal margin.
	''' </summary>
	Public Sub BoxText2(ByVal Text As String, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, Optional ByVal Color As cColor = Nothing, Optional ByVal Align As Integer = 0)

		Select Case Align
			Case 0
				x1 = CInt((x1 + x2) / 2 - TextSizeX(Text) / 2)
			Case -1
				x1 += 0
			Case 1
				x1 = x2 - TextSizeX(Text) - 0
		End Select
		y1 = CInt((y1 + y2) / 2 - TextSizeY(Text) / 2 + 2)
		Me.Text(Text, x1, y1, Color)
	End Sub
	''' <summary>
	''' Asks each parent in turn, so the root canvas decides whether drawing happens anywhere
	''' beneath it.
	''' </summary>
	Public Overridable Function Active() As Boolean
		If isObject(Parent) Then
			Return Parent.Active
		Else
			Return True
		End If
	End Function
	Public Overridable Sub Dispose() Implements System.IDisposable.Dispose
	End Sub
End Class
