Imports System.Drawing
Imports System.Windows.Forms

'ReadCorFile のデータの 3D 描画（pf3D と ValraBex の cls3DDraw が共に使う）
Partial Public Class cls3DDraw
    ''' <summary>
    ''' Draws the grid that ReadCorFile returns into oPic.Image as a 3D mesh: ring r at radius
    ''' r / RMax of the outer circle, column c at c * 360 / columns + AddAngle degrees, height
    ''' value * PeakTimes, seen from EyeAngle degrees above the plane. Cells are painted far to
    ''' near, so nearer ones hide those behind. The caption shows file, date and sample.
    ''' </summary>
    Public Function MyReDrowCtrl(ByVal fData(,) As Single, ByVal oPic As PictureBox) As Boolean
        On Error GoTo L0
        Dim g As Graphics
        Dim W, H, R, C, C2, RMax, CMax, NCol As Integer
        Dim fRadius, fCx, fCy, fSin, fCos, fTh, fX, fY, fZ As Single
        Dim oPt(,) As PointF
        Dim fDepth(,) As Single
        Dim oCells As New List(Of KeyValuePair(Of Single, Integer))   '奥行き, R * NCol + C
        Dim oRing() As PointF

        If fData Is Nothing OrElse oPic Is Nothing OrElse oPic.Image Is Nothing Then Exit Function
        W = oPic.Image.Width
        H = oPic.Image.Height
        RMax = fData.GetUpperBound(0)
        CMax = fData.GetUpperBound(1)
        NCol = CMax + 1

        '背景
        g = Graphics.FromImage(oPic.Image)
        moBKBrsh = New SolidBrush(moBkClr)
        g.FillRectangle(moBKBrsh, 0, 0, W, H)
        If moStrFont Is Nothing Then moStrFont = New Font("MS UI Gothic", 12)
        If moStrBrush Is Nothing Then moStrBrush = New SolidBrush(moFontClr)

        If RMax >= 1 Then
            fRadius = Math.Min(W, H) * 0.4
            fCx = W / 2
            fCy = H / 2 + H * 0.08
            fSin = Math.Sin(mfEyeAngle * Math.PI / 180)
            fCos = Math.Cos(mfEyeAngle * Math.PI / 180)

            '投影（奥行きは大きいほど遠い）
            ReDim oPt(RMax, CMax)
            ReDim fDepth(RMax, CMax)
            ReDim oRing(CMax)
            For C = 0 To CMax
                fTh = (C * 360.0 / NCol + mfAddAngle) * Math.PI / 180
                For R = 0 To RMax
                    fX = fRadius * R / RMax * Math.Cos(fTh)
                    fY = fRadius * R / RMax * Math.Sin(fTh)
                    fZ = fData(R, C) * mfPeakTimes
                    If Single.IsNaN(fZ) Then fZ = 0
                    oPt(R, C) = New PointF(fCx + fX, fCy - (fY * fSin + fZ * fCos))
                    fDepth(R, C) = fY * fCos - fZ * fSin
                Next
                oRing(C) = New PointF(fCx + fX, fCy - fY * fSin)
            Next

            'メッシュ（遠い順）
            For R = 0 To RMax - 1
                For C = 0 To CMax
                    C2 = (C + 1) Mod NCol
                    oCells.Add(New KeyValuePair(Of Single, Integer)(fDepth(R, C) + fDepth(R, C2) + fDepth(R + 1, C2) + fDepth(R + 1, C), R * NCol + C))
                Next
            Next
            oCells.Sort(Function(a, b) b.Key.CompareTo(a.Key))
            Dim oPen As New Pen(moDtClr)
            For Each oCell In oCells
                R = oCell.Value \ NCol
                C = oCell.Value Mod NCol
                C2 = (C + 1) Mod NCol
                Dim oPoly() As PointF = {oPt(R, C), oPt(R, C2), oPt(R + 1, C2), oPt(R + 1, C)}
                g.FillPolygon(moBKBrsh, oPoly)
                g.DrawPolygon(oPen, oPoly)
            Next

            '外枠
            g.DrawPolygon(New Pen(moOutClr, 2), oRing)
        End If

        'タイトル
        g.DrawString(ShortFileName(msCorFile) & vbCrLf & msDate & vbCrLf & msSampleName, moStrFont, moStrBrush, 4, 4)
        g.Dispose()
        oPic.Invalidate()
        Return True
L0:
        Trace.WriteLine("cls3DDraw:MyReDrowCtrl, ERR:" & Err.Description)
    End Function
End Class
