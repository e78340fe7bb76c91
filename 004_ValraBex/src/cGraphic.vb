''' <summary>
''' Draws circles, polylines, text and bitmaps onto a GDI+ Graphics surface, either one created from
''' a control or one supplied by the caller with an explicit size. Each drawing call turns its
''' offset with CalcOffset, asks Ready for the surface with the clip set or cleared, shifts the
''' coordinates by the offset and then paints. A shared cColor carries pen width, colour, text
''' alignment, rotation and bold, and a Nothing colour becomes a default cColor. When this object
''' holds no Graphics of its own, GetGrahics falls back to the parent's surface, so many objects can
''' draw on one surface.
''' </summary>
Public Class cGraphic
  Inherits cPaper
  Public Paper As Boolean
  Public Graphics As Graphics
  Public Sub New(Control As Control)
    ' The base gets no margin, the minimum date and a count of zero. AreaX2 and AreaY2 hold the
    ' last pixel index, so a control 640 pixels wide gives AreaX2 = 639.
    MyBase.New(Nothing, Date.MinValue, 0)
    Me.Graphics = Control.CreateGraphics()
    Me.AreaX2 = Control.Width - 1
    Me.AreaY2 = Control.Height - 1
  End Sub
  Public Sub New(Graphics As Graphics, SizeX As Integer, SizeY As Integer)
    MyBase.New(Nothing, Date.MinValue, 0)
    Me.Graphics = Graphics
    Me.AreaX2 = SizeX - 1
    Me.AreaY2 = SizeY - 1
  End Sub
  Public Sub New(Margin As ActionPaper, DateTime As String, Count As Integer, Graphics As Graphics, SizeX As Integer, SizeY As Integer)
    MyBase.New(Margin, CDate(DateTime), Count)
    Me.Graphics = Graphics
    Me.AreaX2 = SizeX - 1
    Me.AreaY2 = SizeY - 1
  End Sub
  Public Overrides Sub Dispose()
    ' Only a surface this object holds is disposed; one borrowed through Parent is left to its
    ' owner.
    If isObject(Graphics) Then Graphics.Dispose()
    MyBase.Dispose()
  End Sub
  Public Function DefaultFont() As Font
    Return Control.DefaultFont
  End Function
  Public Overrides Function GetGrahics() As Graphics
    If isObject(Graphics) Then Return Graphics
    Return Parent.GetGrahics
  End Function
  Public Overridable Sub Release()

  End Sub
  ''' <summary>
  ''' The surface may be shared and reused, so every call must either set a clip or clear it. A
  ''' nonzero Clip.Width sets a clip moved by the offset, and a zero width resets it so that no clip
  ''' left by an earlier call stays in force.
  ''' </summary>
  Private Function Ready(Offset As Point, Clip As Rectangle) As Graphics
    Dim Graphics As Graphics = GetGrahics()
    If Clip.Width Then
      Dim Rect As New Rectangle(Clip.X + Offset.X, Clip.Y + Offset.Y, Clip.Width, Clip.Height)
      Graphics.SetClip(Rect)
    Else
      Graphics.ResetClip()
    End If
    Return Graphics
  End Function
  Public Overrides Sub DrawCircle(px As Integer, py As Integer, Radius As Integer, Color As cColor, Fill As Boolean, Offset As Point, Clip As Rectangle)
    If isNothing(Color) Then Color = New cColor
    Offset = CalcOffset(Offset)
    Dim Graphics As Graphics = Ready(Offset, Clip)
    px += Offset.X
    py += Offset.Y
    If Fill = False Then
      Using CirclePen As New Pen(ConvColor(Color.Color), Color.Size)
        ' The circle is drawn in its bounding square, so a centre of (50,40) with radius 10 gives
        ' the rectangle (40,30,20,20).
        Graphics.DrawEllipse(CirclePen, px - Radius, py - Radius, Radius * 2, Radius * 2)
      End Using
    Else
      Using CircleBrush As New SolidBrush(ConvColor(Color.Color))
        Graphics.FillEllipse(CircleBrush, px - Radius, py - Radius, Radius * 2, Radius * 2)
      End Using
    End If
    Graphics = Nothing
  End Sub
  Public Overrides Sub DrawLine(px() As Double, py() As Double, Color As cColor, Fill As Boolean, Offset As Point, Clip As Rectangle)
    If isNothing(Color) Then Color = New cColor
    Offset = CalcOffset(Offset)
    ' The point count comes from py, so px must hold at least as many values.
    Dim Point(py.Count - 1) As PointF
    If Print = False Then
      For I As Integer = 0 To py.Count - 1
        ' On screen the points are rounded to whole pixels; for print the fractional positions are
        ' kept.
        Point(I).X = CInt(px(I) + Offset.X)
        Point(I).Y = CInt(py(I) + Offset.Y)
      Next
    Else
      For I As Integer = 0 To py.Count - 1
        Point(I).X = px(I) + Offset.X
        Point(I).Y = py(I) + Offset.Y
      Next
    End If
    Dim Graphics As Graphics = Ready(Offset, Clip)
    If Fill = False Then
      Using LinePen As New Pen(ConvColor(Color.Color), Color.Size)
        Graphics.DrawLines(LinePen, Point)
      End Using
    Else
      Using LineBrush As New SolidBrush(ConvColor(Color.Color))
        ' Fill closes the points into a polygon, while the unfilled path stays an open polyline.
        Graphics.FillPolygon(LineBrush, Point)
      End Using
    End If
    Graphics = Nothing
  End Sub
  Public Overrides Sub DrawText(Text As String, px As Integer, py As Integer, Color As cColor, Offset As Point, Clip As Rectangle)
    If isNothing(Color) Then Color = New cColor
    Offset = CalcOffset(Offset)
    Dim Graphics As Graphics = Ready(Offset, Clip)
    Dim Font As Font = Me.DefaultFont()
    ' A colour size other than 1 builds its own font at Size × 9 points. Only that font is
    ' disposed at the end, because the default font is not owned here.
    If Color.Size <> 1.0 Then
      Font = New Font("MSゴシック", CSng(Color.Size * 9))
    End If
    Dim Work As SizeF = Graphics.MeasureString(Text, Font)
    Dim TextX As Integer = CInt(Math.Ceiling(Work.Width))
    Dim TextY As Integer = CInt(Math.Ceiling(Work.Height))
    Dim OffsetX, OffsetY As Integer
    ' The measured text size moves the anchor so that it lands on the named corner, edge or
    ' centre; a 40×12 text with MiddleCenter gives OffsetX = -20 and OffsetY = -6. TopLeft leaves
    ' both at zero.
    Select Case Color.Align
      Case ContentAlignment.TopLeft
      Case ContentAlignment.TopCenter
        OffsetX -= TextX / 2
      Case ContentAlignment.TopRight
        OffsetX -= TextX
      Case ContentAlignment.MiddleLeft
        OffsetY -= TextY / 2
      Case ContentAlignment.MiddleCenter
        OffsetX -= TextX / 2
        OffsetY -= TextY / 2
      Case ContentAlignment.MiddleRight
        OffsetX -= TextX
        OffsetY -= TextY / 2
      Case ContentAlignment.BottomLeft
        OffsetY -= TextY
      Case ContentAlignment.BottomCenter
        OffsetX -= TextX / 2
        OffsetY -= TextY
      Case ContentAlignment.BottomRight
        OffsetX -= TextX
        OffsetY -= TextY
    End Select
    px += Offset.X
    py += Offset.Y
    Dim TextBrush As New SolidBrush(ConvColor(Color.Color))
    If Color.Angle = 0 Then
      Graphics.DrawString(Text, Font, TextBrush, CalcX(px) + OffsetX, CalcY(py) + OffsetY)
      If Color.Bold Then
        ' Bold is imitated by drawing the same text a second time one pixel to the right.
        Graphics.DrawString(Text, Font, TextBrush, CalcX(px) + OffsetX + 1, CalcY(py) + OffsetY)
      End If
    Else
      ' Rotation pivots on the anchor: the origin is moved there, rotated, and the text is drawn
      ' at the alignment offset. ResetTransform then stops the rotation from carrying into later
      ' calls on the same surface.
      Graphics.TranslateTransform(CalcX(px), CalcY(py))
      Graphics.RotateTransform(Color.Angle)
      Graphics.DrawString(Text, Font, TextBrush, OffsetX, OffsetY)
      Graphics.ResetTransform()
    End If
    TextBrush.Dispose()
    If Color.Size <> 1.0 Then Font.Dispose()
    Graphics = Nothing
  End Sub
  Public Overrides Sub DrawBitmap(Bitmap As cBitmap, px As Integer, py As Integer, sx As Integer, sy As Integer, Offset As Point)
    Offset = CalcOffset(Offset)
    ' A Nothing Rectangle has width zero, so bitmaps are always drawn with the clip cleared.
    Dim Graphics As Graphics = Ready(Offset, Nothing)
    px += Offset.X
    py += Offset.Y
    ' Only when the requested size equals SizeX() and SizeY() is the image drawn at that size; any
    ' other request draws it at its natural size.
    If sx = SizeX() And sy = SizeY() Then
      Graphics.DrawImage(Bitmap.Bitmap, px, py, SizeX(), SizeY())
    Else
      Graphics.DrawImage(Bitmap.Bitmap, px, py)
    End If
    Graphics = Nothing
  End Sub
  Public Overrides Function TextSizeX(Optional Text As String = "0", Optional Color As cColor = Nothing) As Integer
    ' The font is the default size scaled by the colour size, and Using releases it once it has
    ' been measured. The default text "0" gives the width or height of one digit.
    Using TextFont As New Font("", DefaultFont.Size * GetColor(Color).Size)
      Return CInt(Math.Ceiling(GetGrahics.MeasureString(Text, TextFont).Width))
    End Using
  End Function
  Public Overrides Function TextSizeY(Optional Text As String = "0", Optional Color As cColor = Nothing) As Integer
    Using TextFont As New Font("", DefaultFont.Size * GetColor(Color).Size)
      Return CInt(Math.Ceiling(GetGrahics.MeasureString(Text, TextFont).Height))
    End Using
  End Function
  Public Overrides Function CalcScaleX(Size As Integer) As Integer
    ' One scale unit is 1.6 digit widths, so Size 10 with a digit 7 pixels wide gives CInt(10 × 7
    ' × 1.6) = 112.
    Return CInt(Size * TextSizeX() * 1.6)
  End Function
  Public Overrides Function CalcScaleY(Size As Integer) As Integer
    ' Rows use the digit height with a factor of 1.1, so Size 10 with a 12-pixel digit gives 132.
    Return CInt(Size * TextSizeY() * 1.1)
  End Function
End Class
