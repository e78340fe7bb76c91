' Wraps a GDI+ bitmap as a root drawing surface, so the canvas drawing methods render into its
' pixels through a Graphics that GetGrahics creates on first use and Release disposes; Save writes
' a copy of the pixels in the stored Format.
Imports System.Drawing.Imaging
Public Class cBitmap
    Inherits cGraphic
    Implements IDisposable

    Public Format As ImageFormat
    Public Bitmap As Bitmap

    Sub Save(ByVal path As String)
        Using Bitmap As New Bitmap(Me.Bitmap)
            Bitmap.Save(path, Format)
        End Using
    End Sub

    Sub New(ByVal Bitmap As Bitmap, ByVal Format As ImageFormat, Optional ByVal SizeX As Integer = 0, Optional ByVal SizeY As Integer = 0)
        MyBase.New(Nothing, Bitmap.Width, Bitmap.Height)
        Me.Bitmap = Bitmap
        Me.Format = Format
        ' A nonzero SizeX draws the source scaled into a new SizeX by SizeY bitmap and shrinks the
        ' area to match, so SizeY must then be positive as well.
        If SizeX <> 0 Then 'Rescale
            Dim XY As New Bitmap(SizeX, SizeY)
            Using g As Graphics = System.Drawing.Graphics.FromImage(XY)
                g.DrawImage(Bitmap, 0, 0, SizeX, SizeY)
            End Using
            Me.Bitmap = XY
            Me.AreaX2 = SizeX - 1
            Me.AreaY2 = SizeY - 1
        End If
    End Sub

    Sub New(ByVal SizeX As Integer, ByVal SizeY As Integer)
        MyBase.New(Nothing, SizeX, SizeY)
        ' Math.Max keeps the GDI+ bitmap at least 1 by 1 even for a zero size, while the area
        ' still follows SizeX and SizeY.
        Bitmap = New Bitmap(Math.Max(1, SizeX), Math.Max(1, SizeY))
        Format = ImageFormat.Png
        Box(0, 0, SizeX - 1, SizeY - 1, basColor.ColorWhite, True)
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        ' The Graphics drawing on the bitmap is disposed before the bitmap.
        Release()
        If isObject(Bitmap) Then
            Bitmap.Dispose()
            Bitmap = Nothing
        End If
    End Sub

    Overrides Function GetGrahics() As Graphics
        If IsNothing(Graphics) Then
            Graphics = System.Drawing.Graphics.FromImage(Bitmap)
        End If
        Return MyBase.GetGrahics
    End Function

    Overrides Sub Release()
        If isObject(Graphics) Then
            Graphics.Dispose()
            Graphics = Nothing
        End If
    End Sub

    Public Sub Clear()
        FrameFill(basColor.ColorWhite)
    End Sub

End Class
