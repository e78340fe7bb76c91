' Renders a paper layout into a live Excel worksheet through late-bound COM. The constructor
' starts Excel, opens a new workbook and narrows the used columns into a fine grid. The drawing
' overrides then turn layout positions into merged, bordered cells or into floating shapes. Cell
' output goes through SetCell, which adds the margins and the page offset to grid coordinates,
' while shapes use CalcDX/CalcDY in points, with pages stacked down the sheet. SetCell2 and
' DrawList turn point positions back into grid cells by dividing by 13.5, the inverse of
' CalcScaleX/CalcScaleY.
Imports System.Windows.Forms
Imports System.Drawing

Public Class cExcel : Inherits cPaper
    Public Sub New(ByVal Margin As ActionPaper, ByVal DateTime As System.DateTime, ByVal Count As Integer)
        MyBase.New(Margin, DateTime, Count)
        'エクセルの起動
        Excel = CreateObject("Excel.Application")
        Book = Excel.Workbooks.Add()
        Sheet = Book.Sheets("Sheet1")
        Excel.Visible = True

        With Sheet
            ' Page margins are zeroed, so the layout's own margins come only from the
            ' MarginX/MarginY cells that SetCell adds.
            .PageSetup.LeftMargin = 0
            .PageSetup.TopMargin = 0
            .PageSetup.RightMargin = 0
            .PageSetup.BottomMargin = 0

            'セルの横幅を設定
            .Columns(ColumnName(0) + ":" + ColumnName(LengthX - 1)).ColumnWidth = 1.63
        End With
    End Sub

    Public Overrides Function TextSizeX(Optional ByVal Text As String = "0", Optional ByVal Color As cColor = Nothing) As Integer
        ' Estimated width in points is 8 per unit of Size, halved per ANSI byte; e.g. AnsiLength 6
        ' at Size 1 gives 8*6*1/2 = 24.
        Return 8 * AnsiLength(Text) * GetColor(Color).Size / 2
    End Function

    Public Overrides Function TextSizeY(Optional ByVal Text As String = "0", Optional ByVal Color As cColor = Nothing) As Integer
        Return 8 * GetColor(Color).Size
    End Function

    Public Overrides Function CalcScaleX(ByVal Size As Integer) As Integer
        ' Layout units become points at 13.5 each, rounded to Integer on return; e.g. 3 gives
        ' 40.5, which VB rounds to the even 40.
        Return 13.5 * Size
    End Function
    Public Overrides Function CalcScaleY(ByVal Size As Integer) As Integer
        Return 13.5 * Size
    End Function

    ''' <summary>
    ''' Builds an A1 reference from zero-based indices, with the row shifted to Excel's 1-based
    ''' numbering, so (2, 0) gives "C1".
    ''' </summary>
    Public Function CellName(ByVal px As Integer, ByVal py As Integer) As String
        Return ColumnName(px) + CStr(py + 1)
    End Function

    Public Function ColumnName(ByVal no As Integer) As String
        ' Mod binds tighter than +, so this is the letter for no Mod 26; e.g. 27 gives "B", and
        ' the branch below prefixes "A" to make "AB". The only prefix ever produced is A.
        Dim n As String = Chr(65 + no Mod 26)

        If no < 26 Then
            Return n
        Else
            Return "A" + n
        End If
    End Function

    Public Sub SetCell(ByVal x1 As Integer, ByVal x2 As Integer, ByVal py As Integer, ByVal Text As String, _
        Optional ByVal Align As Integer = 0, Optional ByVal Color As cColor = Nothing, _
        Optional ByVal Back As cColor = Nothing, Optional ByVal Frame As Integer = 4)
        Const xlLeft As Integer = -4131
        Const xlCenter As Integer = -4108
        Const xlRight As Integer = -4152

        ' Grid coordinates are content-relative; margins and the page index make them absolute,
        ' each page taking LengthY rows plus a top and a bottom margin.
        x1 += MarginX
        x2 += MarginX
        py += MarginY + (Page - 1) * (LengthY + MarginY * 2)

        ' x2 is an exclusive end; e.g. x1=0, x2=3, py=0 with MarginX=1, MarginY=2 and Page=1
        ' merges B3:D3.
        x2 -= 1

        With Sheet
            Dim name As String = CellName(x1, py)
            With .Range(name + ":" + CellName(x2, py))
                .MergeCells = True

                ' Border indices are Excel's edges (7 left, 8 top, 9 bottom, 10 right), and
                ' LineStyle 1 is continuous. Frame 0 draws no borders and 2 draws only top and
                ' bottom, while 1 adds left, 3 adds right and 4 draws all four.
                If Frame <> 0 Then
                    .Borders(8).LineStyle = 1
                    .Borders(9).LineStyle = 1
                End If

                If Frame = 1 Or Frame = 4 Then
                    .Borders(7).LineStyle = 1
                End If

                If Frame = 3 Or Frame = 4 Then
                    .Borders(10).LineStyle = 1
                End If
            End With

            ' Alignment, value and colours go on the first cell, the one Excel displays for a
            ' merged range.
            With .Range(name)
                Select Case Align
                    Case -1 'Left
                        .HorizontalAlignment = xlLeft
                        ' The text format is set before the value is written, so left-aligned text
                        ' is kept as typed instead of being parsed as a number.
                        .NumberFormatLocal = "@"
                    Case 0 'Center
                        .HorizontalAlignment = xlCenter
                    Case 1 'Right
                        .HorizontalAlignment = xlRight
                End Select

                .FormulaR1C1 = Text
                .ShrinkToFit = True

                If isObject(Color) Then
                    Dim col As System.Drawing.Color = ConvColor(Color.Color)
                    ' RGB packs red into the low byte, the order Excel's Color property expects.
                    .Font.Color = RGB(col.R, col.G, col.B)
                End If

                If isObject(Back) Then
                    Dim col As System.Drawing.Color = ConvColor(Back.Color)
                    .Interior.Color = RGB(col.R, col.G, col.B)
                End If
            End With
        End With
    End Sub

    Public Function CalcDX(ByVal Pos As Integer) As Integer
        Return Pos
    End Function
    Public Function CalcDY(ByVal Pos As Integer) As Integer
        ' Shapes are placed in points, so each later page is moved down by whole SizeY() heights;
        ' CalcDX has no page term because pages stack vertically.
        Return Pos + (Page - 1) * SizeY()
    End Function

    Public Overrides Sub DrawLine(ByVal px() As Double, ByVal py() As Double, _
        ByVal Color As cColor, ByVal Fill As Boolean, _
        ByVal Offset As System.Drawing.Point, ByVal Clip As Rectangle)
        Dim px0 As Double = px(0)
        Dim py0 As Double = py(0)

        ' Draws the points as separate straight shapes, one per consecutive pair; with fewer than
        ' two points the loop does not run.
        For n As Integer = 1 To px.Count - 1
            Dim line = Sheet.Shapes.AddLine( _
                CalcDX(px0 + Offset.X), CalcDY(py0 + Offset.Y), _
            CalcDX(px(n) + Offset.X), CalcDY(py(n) + Offset.Y))

            If isObject(Color) Then
                With ConvColor(Color.Color)
                    line.Line.ForeColor.rgb = RGB(.R, .G, .B)
                End With
            End If

            ' The end of this segment becomes the start of the next.
            px0 = px(n) : py0 = py(n)
        Next
    End Sub

    ''' <summary>
    ''' Turns an anchor point into the top-left corner of an sx by sy box; e.g. TopCenter with
    ''' px=100 and sx=40 gives 80, and the bottom alignments also subtract sy from py.
    ''' </summary>
    Public Sub CalcAlign(ByRef px As Integer, ByRef py As Integer, ByVal sx As Integer, ByVal sy As Integer, ByVal Align As ContentAlignment)
        Select Case Align
            Case ContentAlignment.TopCenter, ContentAlignment.BottomCenter, ContentAlignment.MiddleCenter
                px -= sx / 2
            Case ContentAlignment.TopRight, ContentAlignment.MiddleRight, ContentAlignment.BottomRight
                px -= sx
        End Select
        Select Case Align
            Case ContentAlignment.MiddleLeft, ContentAlignment.MiddleCenter, ContentAlignment.MiddleRight
                py -= sy / 2
            Case ContentAlignment.BottomLeft, ContentAlignment.BottomCenter, ContentAlignment.BottomRight
                py -= sy
        End Select
    End Sub

    Public Overrides Sub DrawText(ByVal Text As String, ByVal px As Integer, ByVal py As Integer, ByVal Color As cColor, ByVal Offset As System.Drawing.Point, ByVal Clip As Rectangle)
        px = CalcDX(px + Offset.X)
        Dim sx As Integer = TextSizeX(Text, Color)
        py = CalcDY(py + Offset.Y)
        Dim sy As Integer = TextSizeY(Text, Color)

        ' Color is read directly for Align here and for Size below, so it must not be Nothing.
        CalcAlign(px, py, sx, sy, Color.Align)

        ' The box is lifted 4 points and made 1.5 times wider and 2 times higher than the
        ' estimate, with the same 8 * Size font rule as TextSizeY.
        With Sheet.Shapes.AddTextBox(1, px, py - 4, sx * 1.5, sy * 2)
            .TextFrame.MarginLeft = 0
            .TextFrame.MarginRight = 0
            .TextFrame.MarginTop = 0
            .TextFrame.MarginBottom = 0

            .Fill.Visible = False
            .Line.Visible = False

            .TextFrame.Characters.Text = Text
            .TextFrame.Characters.Font.Size = 8 * Color.Size
        End With
    End Sub

    Public Overrides Sub DrawBitmap(ByVal Bitmap As cBitmap, ByVal px As Integer, _
        ByVal py As Integer, ByVal sx As Integer, ByVal sy As Integer, _
        ByVal Offset As Point)
        Dim path As String = WorkPath("Office.image")
        ' One fixed work file is overwritten on each call. AddPicture is told not to link (False)
        ' but to save with the document (True), so Excel keeps its own copy.
        Bitmap.Save(path)

        Dim picture As Object = Sheet.Shapes.Addpicture(path, False, True, Left:=CalcDX(px + Offset.X), top:=CalcDY(py + Offset.Y), width:=sx, height:=sy)
    End Sub

    Public Overrides Sub BlockText(ByVal Title As String, Optional ByVal Pos As Double = 0, Optional ByVal Feed As Boolean = True)
        If Title = "" Then Return
        GetCanvas(1, 0, False)

        ' Spans one column per ANSI byte from Pos on the current Cursor row, left aligned and
        ' unframed.
        SetCell(Pos, Pos + AnsiLength(Title), Cursor, Title, -1, Nothing, Nothing, 0)

        LineFeed(1)
    End Sub

    Public Overrides Sub WriteHeader(ByVal Text As String, Optional ByVal Align As Integer = 0)
        ' Width in columns is half the ANSI length, rounded up; e.g. LengthX=40 and AnsiLength 9
        ' give SizeX=5 and PosX=17.5, rounded to 18, so columns 18 to 22 are used.
        Dim SizeX As Integer = Math.Ceiling(AnsiLength(Text) / 2)
        Dim PosX As Integer = LengthX / 2 - SizeX / 2

        Select Case Align
            Case -1 'Left
                ' Row -1 becomes the last top-margin row once SetCell adds MarginY; an Align other
                ' than -1, 0 or 1 writes nothing.
                SetCell(0, SizeX, -1, Text, -1, Nothing, Nothing, 0)
            Case 0 'Center
                SetCell(PosX, PosX + SizeX, -1, Text, 0, Nothing, Nothing, 0)
            Case 1 'Right
                SetCell(LengthX - SizeX, LengthX, -1, Text, 1, Nothing, Nothing, 0)
        End Select
    End Sub

    Public Overrides Sub WriteFooter(ByVal Text As String, Optional ByVal Align As Integer = 0)
        Dim SizeX As Integer = Math.Ceiling(AnsiLength(Text) / 2)
        Dim PosX As Integer = LengthX / 2 - SizeX / 2

        Select Case Align
            Case -1 'Left
                ' Row LengthY is the first row below the content, inside the bottom margin.
                SetCell(0, SizeX, LengthY, Text, -1, Nothing, Nothing, 0)
            Case 0 'Center
                SetCell(PosX, PosX + SizeX, LengthY, Text, 0, Nothing, Nothing, 0)
            Case 1 'Right
                SetCell(LengthX - SizeX, LengthX, LengthY, Text, 1, Nothing, Nothing, 0)
        End Select
    End Sub

    Public Overrides Sub DrawList(ByVal PosX As Integer, ByVal PosY As Integer, ByVal List As cList, _
        ByVal CellX As System.Collections.Generic.List(Of Integer), ByVal CellY As System.Collections.Generic.List(Of Integer), _
        ByVal px As Integer, ByVal py As Integer, Optional ByVal WorkX As Integer = 0)
        ' Scaled to points so they can be added to the CellX/CellY boundaries, which are later
        ' divided back into grid cells.
        PosX = CalcScaleX(PosX)
        PosY = CalcScaleY(PosY)

        '枠を書く
        If List.TitleCountX <> 0 And List.TitleCountY <> 0 Then
            ' Only the first title column and row are framed as the corner cell.
            SetCell2(CellX(0) + PosX, CellX(1) + PosX, CellY(0) + PosY, "", 0, Nothing, Nothing, 4)
        End If

        ' CellX holds boundaries, one more than the column count; e.g. CellX.Count=6,
        ' TitleCountX=1 and px=2 give EndX=6, so data columns 2 to 5 land in slots 1 to 4.
        Dim EndX As Integer = CellX.Count - List.TitleCountX + px - 1
        Dim EndY As Integer = CellY.Count - List.TitleCountY + py - 1

        'タイトルXを書く
        For nx As Integer = px To EndX - 1
            For ny As Integer = 0 To List.TitleCountY - 1
                ' Data column nx is drawn in the slot after the title columns, so the window
                ' starting at px appears at the left.
                Dim sx As Integer = nx - px + List.TitleCountX
                SetCell2(CellX(sx) + PosX, CellX(sx + 1) + PosX, CellY(ny) + PosY, List.TitleX(nx, ny), 0, Nothing, Nothing, 4)
            Next
        Next

        'タイトルYを書く
        For nx As Integer = 0 To List.TitleCountX - 1
            For ny As Integer = py To EndY - 1
                Dim sy As Integer = ny - py + List.TitleCountY
                SetCell2(CellX(nx) + PosX, CellX(nx + 1) + PosX, CellY(sy) + PosY, List.TitleY(nx, ny), 0, Nothing, Nothing, 4)
            Next
        Next

        '値を書く
        For x As Integer = px To EndX - 1
            Dim ux As Integer = 0
            Dim ex As Integer = 0

            For y As Integer = py To EndY - 1
                ' Title and unit widths are the maximum over the whole column, so the sub-cells
                ' line up in each row, even where a row has no title or unit.
                ux = Math.Max(ux, Math.Ceiling(AnsiLength(List.Cell(x, y).Title) / 2))
                ex = Math.Max(ex, Math.Ceiling(AnsiLength(List.Cell(x, y).Unit) / 2))
            Next

            For y As Integer = py To EndY - 1
                Dim sx As Integer = x - px + List.TitleCountX
                Dim sy As Integer = y - py + List.TitleCountY

                '座標に変換
                Dim x1 As Integer = CellX(sx) + PosX
                Dim x2 As Integer = CellX(sx + 1) + PosX
                Dim y1 As Integer = CellY(sy) + PosY

                ' Point positions become grid cells with Integer rounding, undoing
                ' CalcScaleX/CalcScaleY.
                x1 /= 13.5
                x2 /= 13.5
                y1 /= 13.5

                Dim color As cColor = Nothing
                Dim back As cColor = Nothing

                ' An empty colour string leaves Nothing here.
                If List.Color(x, y) <> "" Then color = New cColor(List.Color(x, y))
                If List.Back(x, y) <> "" Then back = New cColor(List.Back(x, y))

                Dim Frame As Integer = 4

                ' The title sits right aligned before the value and takes the left edge, so the
                ' value drops its left border (Frame 3).
                If ux <> 0 Then
                    SetCell(x1, x1 + ux, y1, List.Cell(x, y).Title, 1, color, back, 1)
                    Frame = 3
                End If
                If ex <> 0 Then
                    SetCell(x2 - ex, x2, y1, List.Cell(x, y).Unit, -1, color, back, 3)
                    ' The unit takes the right edge. The value keeps only top and bottom (2) when
                    ' a title is present, or top, bottom and left (1) when not, so the pieces form
                    ' one outer box.
                    Frame = IIf(Frame = 3, 2, 1)
                End If

                SetCell(x1 + ux, x2 - ex, y1, List(x, y), List.Align(x, y), color, back, Frame)
            Next
        Next
    End Sub

    Public Sub SetCell2(ByVal x1 As Integer, ByVal x2 As Integer, ByVal py As Integer, ByVal Text As String, _
        Optional ByVal Align As Integer = 0, Optional ByVal Color As cColor = Nothing, _
        Optional ByVal Back As cColor = Nothing, Optional ByVal Frame As Integer = 4)
        ' Point positions become grid indices by dividing by 13.5 with Integer rounding; e.g. 27
        ' gives 2 and 40 (2.96) gives 3.
        x1 /= 13.5
        x2 /= 13.5
        py /= 13.5

        SetCell(x1, x2, py, Text, Align, Color, Back, Frame)
    End Sub

    ''' <summary>
    ''' Set once in the constructor; each cell and shape is written to Sheet.
    ''' </summary>
    Public Excel As Object
    Public Book As Object
    Public Sheet As Object
End Class
