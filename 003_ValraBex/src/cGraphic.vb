''' <summary>
''' Root canvas holding the GDI+ Graphics that every draw call in the tree reaches. DrawLine,
''' DrawText and DrawBitmap add this level's origin to the offset gathered from the child canvases,
''' then call Ready to set or clear clipping on the shared Graphics before drawing. Text is measured
''' with the control default font, scaled by the colour's Size, and GetGrahics falls back to the
''' Parent when no Graphics is held.
''' </summary>
Public Class cGraphic
    Inherits cCanvas
    Public Graphics As Graphics
    Sub New(ByVal Graphics As Graphics, ByVal SizeX As Integer, ByVal SizeY As Integer)
        Me.Graphics = Graphics
        Me.AreaX2 = SizeX - 1
        Me.AreaY2 = SizeY - 1
    End Sub

    Function DefaultFont() As Font
        Return Control.DefaultFont
    End Function
    Overrides Function GetGrahics() As Graphics
        If isObject(Graphics) Then Return Graphics Else Return Parent.GetGrahics
    End Function


    Overridable Sub Release()
    End Sub
    ''' <summary>
    ''' Clipping is reset whenever the clip has zero width, so a clip left over from an earlier call
    ''' does not carry into this draw; otherwise the local clip is moved by the offset.
    ''' </summary>
    Private Function Ready(ByVal Offset As Point, ByVal Clip As Rectangle) As Graphics
        Ready = GetGrahics()
        If Clip.Width <> 0 Then
            Dim rc As New Rectangle(Clip.X + Offset.X, Clip.Y + Offset.Y, Clip.Width, Clip.Height)
            Ready.SetClip(rc)
        Else
            Ready.ResetClip()
        End If
    End Function
    Overrides Sub DrawLine(ByVal px As Double(), ByVal py As Double(), ByVal Color As cColor, ByVal Fill As Boolean, ByVal Offset As Point, ByVal Clip As Rectangle)
        If IsNothing(Color) Then Color = New cColor
        Offset = CalcOffset(Offset)

        ' Point count follows py; the Double coordinates are rounded to integer pixels after the
        ' offset is added.
        Dim P(py.Count - 1) As Point
        For Index = 0 To py.Count - 1
            P(Index).X = px(Index) + Offset.X
            P(Index).Y = py(Index) + Offset.Y
        Next
        Dim g = Ready(Offset, Clip)
        ' An outline uses a pen of width Color.Size, while a fill ignores the size.
        If Not Fill Then
            Using pn As New Pen(ConvColor(Color.Color), Color.Size)
                g.DrawLines(pn, P)
            End Using
        Else
            Using br As New SolidBrush(ConvColor(Color.Color))
                g.FillPolygon(br, P)
            End Using
        End If
        g = Nothing
    End Sub
    Overrides Sub DrawText(ByVal Text As String, ByVal px As Integer, ByVal py As Integer, ByVal Color As cColor, ByVal Offset As Point, ByVal Clip As Rectangle)
        If IsNothing(Color) Then Color = New cColor
        Offset = CalcOffset(Offset)
        Dim g = Ready(Offset, Clip)
        Dim xx As SizeF = g.MeasureString(Text, DefaultFont)
        Dim ux As Integer = Math.Ceiling(xx.Width)
        Dim uy As Integer = Math.Ceiling(xx.Height)
        Dim x As Integer, y As Integer
        ' x and y start at 0 and move back by the measured size: MiddleCenter with a 40 by 14 text
        ' gives x = -20 and y = -7.
        Select Case Color.Align
            Case ContentAlignment.TopLeft
            Case ContentAlignment.TopCenter : x -= ux / 2
            Case ContentAlignment.TopRight : x -= ux
            Case ContentAlignment.MiddleLeft : y -= uy / 2
            Case ContentAlignment.MiddleCenter : x -= ux / 2 : y -= uy / 2
            Case ContentAlignment.MiddleRight : x -= ux : y -= uy / 2
            Case ContentAlignment.BottomLeft : y -= uy
            Case ContentAlignment.BottomCenter : x -= ux / 2 : y -= uy
            Case ContentAlignment.BottomRight : x -= ux : y -= uy
        End Select
        px += Offset.X
        py += Offset.Y

        Dim df = DefaultFont()

        Using br As New SolidBrush(ConvColor(Color.Color))
        If Color.Angle = 0 Then
            g.DrawString(Text, df, br, CalcX(px) + x, CalcY(py) + y)
            ' Bold is imitated by drawing the string again 1 pixel to the right.
            If Color.Bold Then
                g.DrawString(Text, df, br, CalcX(px) + x + 1, CalcY(py) + y)
            End If

        Else
            ' The origin moves to the anchor before rotating, so the text turns about that point;
            ' ResetTransform keeps the rotation out of later draws.
            g.TranslateTransform(CalcX(px), CalcY(py))
            g.RotateTransform(Color.Angle)
            g.DrawString(Text, df, br, x, y)
            g.ResetTransform()
        End If
        End Using

        g = Nothing
    End Sub
    Overrides Sub DrawBitmap(ByVal Bitmap As cBitmap, ByVal px As Integer, ByVal py As Integer, ByVal sx As Integer, ByVal sy As Integer, ByVal Offset As Point)
        Offset = CalcOffset(Offset)
        Dim rc As Rectangle
        ' rc is an empty rectangle, so Ready clears any clipping before the bitmap is drawn.
        Dim g = Ready(Offset, rc)
        px += Offset.X
        py += Offset.Y
        ' Stretches only when the requested size matches this canvas; otherwise the bitmap is
        ' drawn at its own size.
        If sx = SizeX And sy = SizeY Then
            g.DrawImage(Bitmap.Bitmap, px, py, SizeX, SizeY)
        Else
            g.DrawImage(Bitmap.Bitmap, px, py)
        End If

        g = Nothing
    End Sub
    Overrides Function TextSizeX(Optional ByVal Text As String = "0", Optional ByVal Color As cColor = Nothing) As Integer
        ' The font size is the default size times Color.Size, so a Size of 2 measures text at
        ' twice the default font size.
        Using fnt As New Font("", DefaultFont.Size * GetColor(Color).Size)
            Return Math.Ceiling(GetGrahics.MeasureString(Text, fnt).Width)
        End Using
    End Function
    Overrides Function TextSizeY(Optional ByVal Text As String = "0", Optional ByVal Color As cColor = Nothing) As Integer
        Using fnt As New Font("", DefaultFont.Size * GetColor(Color).Size)
            Return Math.Ceiling(GetGrahics.MeasureString(Text, fnt).Height)
        End Using
    End Function
End Class
