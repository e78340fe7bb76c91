' Holds a two-dimensional table of column titles, row titles, cell text, alignment, colour and
' per-cell selection flags, and lays it out, paints it on a cCanvas and exports it. Layout runs in
' a fixed order: CalcSizeX and CalcSizeY fill one size per title column or row, then per data
' column or row. CalcCellX and CalcCellY turn those sizes into boundary coordinates from a scroll
' position, and Draw, GetCellX/Y and CalcMouseX/Y all read those boundary lists. Selection state
' is Flag_ plus the counters FlagXY_, FlagX_ and FlagY_, which stay consistent only while every
' change goes through the Flag setter. The same data can also go out as tab-separated text, a CSV
' file or a DataGridView.
Imports System.Text
Imports System.IO
Imports System.Drawing.Drawing2D
Imports System.Math

''' <summary>多次元データクラスをリストビュー化したクラス</summary>
Public Class cListViewYY
    ''' <summary>Xの間隔</summary>
    Public SpaceX As New cDim(Of Integer)
    ''' <summary>Xの見出し</summary>
    Public TitleX As New cDim2(Of String)
    ''' <summary>Yの見出し</summary>
    Public TitleY As New cDim2(Of String)
    ''' <summary>テキスト</summary>
    Public Text As New cDim2(Of String)
    ''' <summary>位置</summary>
    Public Align As New cDim2(Of Integer)
    ''' <summary>色</summary>
    Public Color As New cDim2(Of Color)
    ''' <summary>すべてのセルがフラグの場合真</summary>
    Public FlagXY_ As Integer
    ''' <summary>セルのフラグの数</summary>
    Public FlagX_ As New cDim(Of Integer)
    ''' <summary>セルのフラグの数</summary>
    Public FlagY_ As New cDim(Of Integer)
    ''' <summary>セルのフラグ</summary>
    Public Flag_ As New cDim2(Of Boolean)

    Sub New()
        ' Black is set as the Default of the Color table before any cell colour is written.
        Color.Default = Drawing.Color.Black
    End Sub
    Function Clone() As cListViewYY
        ' Each table is copied through its own Clone, and the flag counters are copied with Flag_
        ' so the copy's totals match its flags; the new instance starts with no event handlers
        ' attached.
        Clone = New cListViewYY
        With Clone
            .FlagXY_ = FlagXY_
            .FlagX_ = FlagX_.Clone
            .FlagY_ = FlagY_.Clone
            .Flag_ = Flag_.Clone

            .SpaceX = SpaceX.Clone
            .TitleX = TitleX.Clone
            .TitleY = TitleY.Clone
            .Text = Text.Clone
            .Align = Align.Clone
            .Color = Color.Clone
        End With
    End Function

    ''' <summary>大きさを取得する</summary>
    Function LengthX() As Integer
        ' Takes the larger of the title and text widths, so a column that has a title but no text
        ' still counts; with TitleX.LengthX = 5 and Text.LengthX = 3 the result is 5.
        LengthX = Max(TitleX.LengthX, Text.LengthX)
    End Function
    ''' <summary>大きさを取得する</summary>
    Function LengthY() As Integer
        ' Takes the larger of the row-title and text heights, so a row that has only a title still
        ' counts.
        LengthY = Max(TitleY.LengthY, Text.LengthY)
    End Function
    ''' <summary>見出しの大きさを取得する</summary>
    Function TitleLengthX() As Integer
        ' The count of row-title columns at the left comes from TitleY's X length, because each
        ' row can carry several titles side by side.
        Return TitleY.LengthX
    End Function
    ''' <summary>見出しの大きさを取得する</summary>
    Function TitleLengthY() As Integer
        ' The count of column-title rows at the top comes from TitleX's Y length, because each
        ' column can carry several stacked titles.
        Return TitleX.LengthY
    End Function

    ''' <summary>クリア</summary>
    Sub Clear()
        ' Only content tables are emptied; Flag_, the flag counters and SpaceX keep their values.
        TitleX.Clear()
        TitleY.Clear()
        Text.Clear()
        Align.Clear()
        Color.Clear()
    End Sub
    Sub AddX(ByVal ParamArray Title() As String)
        Dim x As Integer
        ' The new column goes at index TitleX.LengthX, and each argument fills one title row, so
        ' AddX("A", "B") puts "A" in title row 0 and "B" in title row 1 of that column.
        x = TitleX.LengthX
        For i As Integer = 0 To Title.Count - 1
            TitleX(x, i) = Title(i)
        Next
    End Sub
    Sub AddY(ByVal ParamArray Title() As String)
        Dim y As Integer
        ' The new row goes at index TitleY.LengthY, and the arguments fill the row-title columns
        ' from left to right.
        y = TitleY.LengthY
        For i As Integer = 0 To Title.Count - 1
            TitleY(i, y) = Title(i)
        Next
    End Sub
    ''' <summary>設定する</summary>
    Sub Setup(ByVal px As Integer, ByVal py As Integer, ByVal Text As String, Optional ByVal Align As Integer = eAlign.Left)
        ' The parameter Text hides the field of the same name, so Me is needed to reach the table;
        ' colour and flag of the cell are left as they are.
        Me.Text(px, py) = Text
        Me.Align(px, py) = Align
    End Sub

    ''' <summary>Xの幅を得る</summary>
    Function CalcSizeX(ByVal Canvas As cCanvas, ByVal Size As cDim(Of Integer), Optional ByVal Fill As Boolean = False) As Integer
        ' Size receives the row-title column widths first, then one width per data column, each
        ' including 3 for the grid line; the return value is their sum, and CalcCellX reads Size
        ' in that same order.
        Dim c As Integer
        Dim w As Integer
        Size.Clear()
        For y As Integer = 0 To TitleY.LengthX - 1
            ' Row-title columns start at a minimum of 20, and each title adds 10 of padding; a
            ' widest title measuring 35 gives c = 45, stored as 48.
            c = 20
            For x As Integer = 0 To LengthY() - 1
                c = Max(c, Canvas.TextSizeX(TitleY(y, x)) + 10)
            Next
            Size.Add(c + 3)
            CalcSizeX += c + 3
        Next
        For x As Integer = 0 To LengthX() - 1
            w = 0
            ' SpaceX(x) reserves room for that many "0" characters, so a column keeps a minimum
            ' width even when its text is shorter.
            w = Max(w, Canvas.TextSizeX(New String("0", SpaceX(x))))
            For y As Integer = 0 To TitleLengthY() - 1
                w = Max(w, Canvas.TextSizeX(TitleX(x, y)) + 10)
            Next
            For y As Integer = 0 To LengthY() - 1
                w = Max(w, Canvas.TextSizeX(Text(x, y)) + 10)
            Next
            If Fill = True And x = LengthX() - 1 Then
                ' With Fill the last data column takes the rest of the canvas: CalcSizeX still
                ' holds the running total here, so with Canvas.SizeX = 500 and 400 used, w = 97,
                ' stored as 100, and the total becomes 500.
                w = Canvas.SizeX - CalcSizeX - 3
            End If
            Size.Add(w + 3)
            CalcSizeX += w + 3
        Next

    End Function
    ''' <summary>Yの幅を得る</summary>
    Function CalcSizeY(ByVal Canvas As cCanvas, ByVal Size As cDim(Of Integer)) As Integer
        Dim w As Integer

        Size.Clear()
        w = 18
        ' Every row gets the same height: 18 on screen, or the measured height of "0" plus 3 when
        ' printing; Size gets title rows first, then data rows.
        If Canvas.Print = True Then
            w = Canvas.TextSizeY("0") + 2 + 1 'デフォルトのサイズ
        Else
            w = 18
        End If

        For y As Integer = 0 To TitleLengthY() - 1
            Size.Add(w)
            CalcSizeY += w
        Next
        For y As Integer = 0 To LengthY() - 1
            Size.Add(w)
            CalcSizeY += w
        Next
    End Function
    ''' <summary>Xの位置を計算</summary>
    Function CalcCellX(ByVal Canvas As cCanvas, ByVal CellX As cDim(Of Integer), ByVal SizeX As cDim(Of Integer), ByVal px As Integer, ByVal nx As Integer) As Integer
        ' Boundaries start at -1, so the first grid line sits just outside the drawing area; title
        ' columns always come first, then data columns from px on, whose sizes sit TitleLengthX
        ' places later in SizeX. The return value is the number of data columns placed, and CellX
        ' then has TitleLengthX + count + 1 entries.
        Dim c As Integer = -1
        CellX.Clear()
        CellX.Add(c)
        For x As Integer = 0 To TitleLengthX() - 1
            c += SizeX(x)
            CellX.Add(c)
        Next

        For x As Integer = px To LengthX() - 1
            c += SizeX(x + TitleLengthX)
            ' Worked case: title 48, columns 100 each, canvas 220, px = 0 gives c = 47, then 147
            ' (kept, count 1), then 247 (past the edge). With nx = -1 that partly visible column
            ' is kept (count 2); otherwise the loop stops at 1. A positive nx also caps the count.
            If Canvas.SizeX < c Then
                If nx = -1 Then
                    CellX.Add(c)
                    CalcCellX += 1
                End If
                Exit For
            Else
                CellX.Add(c)
                CalcCellX += 1
                If nx > 0 AndAlso CalcCellX >= nx Then Exit For
            End If
        Next
    End Function
    ''' <summary>Yの位置を計算</summary>
    Function CalcCellY(ByVal Canvas As cCanvas, ByVal CellY As cDim(Of Integer), ByVal SizeY As cDim(Of Integer), ByVal py As Integer, ByVal ny As Integer) As Integer
        ' Works the same way as CalcCellX on rows: title rows first, then data rows from py, with
        ' ny = -1 keeping the last partly visible row and a positive ny capping the count.
        Dim c As Integer = -1
        CellY.Clear()
        CellY.Add(c)
        For y As Integer = 0 To TitleLengthY() - 1
            c += SizeY(y)
            CellY.Add(c)
        Next

        For y As Integer = py To LengthY() - 1
            c += SizeY(y + TitleLengthY)
            If Canvas.SizeY < c Then
                If ny = -1 Then
                    CellY.Add(c)
                    CalcCellY += 1
                End If
                Exit For
            Else
                CellY.Add(c)
                CalcCellY += 1
                If ny > 0 AndAlso CalcCellY >= ny Then Exit For
            End If
        Next
    End Function
    Function CalcMouseX(ByVal Cell As cDim(Of Integer), ByVal px As Integer, ByVal sx As Integer) As Integer
        ' Returns on the first boundary pair isRange accepts: -1 for a title column, otherwise the
        ' data column adjusted by the scroll sx. With TitleLengthX = 1, Cell = {-1, 47, 147, 247},
        ' px = 100 and sx = 3, the hit is x = 1, giving 1 - 1 + 3 = 3.
        For x As Integer = 0 To Cell.Length - 2
            If isRange(Cell(x), px, Cell(x + 1)) = True Then
                If x < TitleLengthX() Then
                    Return -1
                Else
                    Return x - TitleLengthX() + sx
                End If
            End If
        Next
    End Function
    Function CalcMouseY(ByVal Cell As cDim(Of Integer), ByVal py As Integer, ByVal sy As Integer) As Integer
        ' Same mapping as CalcMouseX for rows: -1 for a title row, otherwise the data row adjusted
        ' by the scroll sy.
        For y As Integer = 0 To Cell.Length - 2
            If isRange(Cell(y), py, Cell(y + 1)) = True Then
                If y < TitleLengthY() Then
                    Return -1
                Else
                    Return y - TitleLengthY() + sy
                End If
            End If
        Next
    End Function
    Function GetCellX(ByVal CellX As cDim(Of Integer), ByVal px As Integer, ByVal sx As Integer) As Integer
        ' This is the reverse of CalcMouseX: it gives the left boundary of data column px when
        ' scrolled to sx, so px must lie among the columns CalcCellX placed.
        Return CellX(px - sx + TitleLengthX)
    End Function
    Function GetCellY(ByVal CellY As cDim(Of Integer), ByVal py As Integer, ByVal sy As Integer) As Integer
        ' Gives the top boundary of data row py when scrolled to sy, with the same visibility
        ' requirement as GetCellX.
        Return CellY(py - sy + TitleLengthY)
    End Function

    ''' <summary>
    ''' Raised from the Flag setter once for each cell whose flag actually changes, so bulk setters
    ''' raise it once per changed cell.
    ''' </summary>
    Event FlagUpdate()
    ''' <summary>すべてのセルのフラグを得る、すべてをフラグの設定するとき</summary>
    Property FlagXY() As Boolean
        Get
            ' True when the count of flagged cells equals the cell count of a non-empty table; the
            ' count is trusted as kept by the Flag setter.
            Return FlagXY_ = LengthX() * LengthY() And LengthX() * LengthY() <> 0
        End Get
        Set(ByVal value As Boolean)
            For x As Integer = 0 To LengthX() - 1
                ' The column pass already sets every cell, so the row pass only meets cells
                ' already at value and the setter's equality check keeps the counters from
                ' changing twice.
                FlagX(x) = value
            Next
            For y As Integer = 0 To LengthY() - 1
                FlagY(y) = value
            Next
        End Set
    End Property
    ''' <summary>Xのセルのすべてのフラグを得る、すべてをフラグの設定するとき</summary>
    Default Property FlagX(ByVal cx As Integer) As Boolean
        Get
            ' This is the default property, so list(x) reads column x, which counts as selected
            ' when its counter equals LengthY on a non-empty table.
            Return FlagX_(cx) = LengthY() And LengthY() <> 0
        End Get
        Set(ByVal value As Boolean)
            ' Goes cell by cell through Flag so the counters and the FlagUpdate event stay in
            ' step.
            For y As Integer = 0 To LengthY() - 1
                Me.Flag(cx, y) = value
            Next
        End Set
    End Property
    ''' <summary>Yのセルのすべてのフラグを得る、すべてをフラグの設定するとき</summary>
    Property FlagY(ByVal cy As Integer) As Boolean
        Get
            ' A row counts as selected when its counter equals LengthX on a non-empty table.
            Return FlagY_(cy) = LengthX() And LengthX() <> 0
        End Get
        Set(ByVal value As Boolean)
            For x As Integer = 0 To LengthX() - 1
                Me.Flag(x, cy) = value
            Next
        End Set
    End Property
    ''' <summary>セルのフラグを得る、セルのフラグを設定するとき</summary>
    Property Flag(ByVal cx As Integer, ByVal cy As Integer) As Boolean
        Get
            Return Flag_(cx, cy)
        End Get
        Set(ByVal value As Boolean)
            ' Counters move only on a real change, so setting a flag to its current value twice
            ' never counts it twice.
            If Flag_(cx, cy) <> value Then
                Flag_(cx, cy) = value
                FlagXY_ += IIf(value, 1, -1)
                FlagX_(cx) += IIf(value, 1, -1)
                FlagY_(cy) += IIf(value, 1, -1)
                RaiseEvent FlagUpdate()
            End If
        End Set
    End Property
    ''' <summary>範囲を設定する</summary>
    Sub FillFlag(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, ByVal Flag As Boolean)
        ' The loop variables are Object and the Step comes from IIf, so the corners may be given
        ' in either order and both ends are included; x1 = 3, x2 = 1 visits 3, 2, 1.
        For y As Object = y1 To y2 Step IIf(y1 < y2, 1, -1)
            For x As Object = x1 To x2 Step IIf(x1 < x2, 1, -1)
                Me.Flag(x, y) = Flag
            Next
        Next
    End Sub
    ''' <summary>Xの範囲を設定する</summary>
    Sub FillFlagX(ByVal y1 As Integer, ByVal y2 As Integer, ByVal Flag As Boolean)
        ' Sets whole rows y1 to y2 through FlagY, in either order.
        For y As Object = y1 To y2 Step IIf(y1 < y2, 1, -1)
            FlagY(y) = Flag
        Next
    End Sub
    ''' <summary>Yの範囲を設定する</summary>
    Sub FillFlagY(ByVal x1 As Integer, ByVal x2 As Integer, ByVal Flag As Boolean)
        ' Sets whole columns x1 to x2 through FlagX, in either order.
        For x As Object = x1 To x2 Step IIf(x1 < x2, 1, -1)
            FlagX(x) = Flag
        Next
    End Sub

    ''' <summary>リストビューを表示する</summary>
    Sub Draw(ByVal Canvas As cCanvas, ByVal CellX As cDim(Of Integer), ByVal CellY As cDim(Of Integer), ByVal px As Integer, ByVal py As Integer)
        Dim sx As Integer
        Dim sy As Integer

        ' CellX and CellY must come from CalcCellX and CalcCellY with the same px and py; nothing
        ' is drawn when the canvas is not active.
        If Canvas.Active = False Then Exit Sub
        With Me
            ' The mesh is drawn again at the end so grid lines covered by title buttons or filled
            ' cell boxes are painted back on top.
            .DrawMesh(Canvas, CellX, CellY, 0, 0)
            .DrawTitleXY(Canvas, CellX, CellY, .FlagXY)
            ' sx is one past the last visible column: with 4 entries in CellX, TitleLengthX = 1
            ' and px = 5, sx = 7, so columns 5 and 6 are drawn.
            sx = CellX.Length - .TitleLengthX() + px - 1
            sy = CellY.Length - .TitleLengthY() + py - 1
            For x As Integer = px To sx - 1
                For y As Integer = 0 To .TitleLengthY - 1
                    .DrawTitleX(Canvas, CellX, CellY, x, y, px, .FlagX(x))
                Next
            Next
            For x As Integer = 0 To .TitleLengthX() - 1
                For y As Integer = py To sy - 1
                    .DrawTitleY(Canvas, CellX, CellY, x, y, py, .FlagY(y))
                Next
            Next
            For x As Integer = px To sx - 1
                For y As Integer = py To sy - 1
                    .DrawText(Canvas, CellX, CellY, x, y, px, py, .Flag(x, y), .Align(x, y), .Color(x, y))
                Next
            Next

            .DrawMesh(Canvas, CellX, CellY, 0, 0)
        End With
    End Sub
    ''' <summary>罫線を描く</summary>
    Sub DrawMesh(ByVal Canvas As cCanvas, ByVal CellX As cDim(Of Integer), ByVal CellY As cDim(Of Integer), ByVal PosX As Integer, ByVal PosY As Integer)
        Dim Color As cColor = ColorBlack.NewColor(1, ContentAlignment.TopLeft, 0, False, False)

        With Canvas
            Dim w As Integer
            Dim h As Integer
            Dim x As Integer
            Dim y As Integer
            Dim x2 As Integer
            Dim y2 As Integer

            '罫線
            w = CellX(CellX.Length - 1)
            ' w and h are the last boundaries, the right and bottom edges of the grid.
            h = CellY(CellY.Length - 1)
            x = CellX(TitleLengthX)
            y = CellY(TitleLengthY)
            .Line(0 - 1, 0 - 1, w, 0 - 1, Color, False)
            .Line(0 - 1, 0 - 1, 0 - 1, h, Color, False)
            For cx As Integer = 1 To CellX.Length - 1
                x2 = CellX(cx)
                ' Lines between row-title columns start below the column-title rows, and the
                ' horizontal lines below them start right of the row titles, so the top-left
                ' corner stays one undivided block, matching DrawTitleXY.
                y2 = IIf(cx > TitleLengthX - 1, 0 - 1, y)
                .Line(x2, y2, x2, h, Color, False)
            Next
            For cy As Integer = 1 To CellY.Length - 1
                x2 = IIf(cy > TitleLengthY - 1, 0 - 1, x)
                y2 = CellY(cy)
                .Line(x2, y2, w, y2, Color, False)
            Next
            .Line(w, 0 - 1, w, h, Color, False)
            .Line(0 - 1, h, w, h, Color, False)
        End With
    End Sub
    ''' <summary>見出しを含む大見出しを描く</summary>
    Sub DrawTitleXY(ByVal Canvas As cCanvas, ByVal CellX As cDim(Of Integer), ByVal CellY As cDim(Of Integer), ByVal Push As Boolean)
        Dim x1 As Integer
        Dim y1 As Integer
        Dim x2 As Integer
        Dim y2 As Integer

        ' The corner block exists only when there are both row titles and column titles; it spans
        ' all of them and is pushed when every cell is flagged.
        If TitleLengthX() = 0 Or TitleLengthY() = 0 Then Exit Sub
        '見出し

        x1 = CellX(0) + 1
        ' Coordinates are inset by 1 so the button stays inside the grid lines.
        y1 = CellY(0) + 1
        x2 = CellX(TitleLengthX) - 1
        y2 = CellY(TitleLengthY) - 1
        With Canvas
            .DrawButton(x1, y1, x2, y2, "", Push)
        End With
    End Sub
    ''' <summary>Xの見出しを描く</summary>
    Sub DrawTitleX(ByVal Canvas As cCanvas, ByVal CellX As cDim(Of Integer), ByVal CellY As cDim(Of Integer), ByVal cx As Integer, ByVal cy As Integer, ByVal PosX As Integer, ByVal Push As Boolean)
        Dim cx2 As Integer
        Dim x1 As Integer
        Dim y1 As Integer
        Dim x2 As Integer
        Dim y2 As Integer

        ' The data column is shifted by the scroll and moved past the row-title slots; cy is used
        ' as is because title rows do not scroll.
        cx2 = cx - PosX + TitleLengthX
        x1 = CellX(cx2) + 1
        y1 = CellY(cy) + 1
        x2 = CellX(cx2 + 1) - 1
        y2 = CellY(cy + 1) - 1
        With Canvas
            ' In print mode the rectangle moves 2 units up, as in DrawTitleY and DrawText.
            If .Print = True Then
                y1 -= 2
                y2 -= 2
            End If
            .DrawButton(x1, y1, x2, y2, TitleX(cx, cy), Push)
        End With
    End Sub
    ''' <summary>Yの見出しを描く</summary>
    Sub DrawTitleY(ByVal Canvas As cCanvas, ByVal CellX As cDim(Of Integer), ByVal CellY As cDim(Of Integer), ByVal cx As Integer, ByVal cy As Integer, ByVal PosY As Integer, ByVal Push As Boolean)
        Dim cy2 As Integer
        Dim x1 As Integer
        Dim y1 As Integer
        Dim x2 As Integer
        Dim y2 As Integer

        ' The data row is shifted by the scroll and moved past the column-title slots; cx is used
        ' as is because row-title columns do not scroll.
        cy2 = cy - PosY + TitleLengthY
        x1 = CellX(cx) + 1
        y1 = CellY(cy2) + 1
        x2 = CellX(cx + 1) - 1
        y2 = CellY(cy2 + 1) - 1
        With Canvas
            If .Print = True Then
                y1 -= 2
                y2 -= 2
            End If

            .DrawButton(x1, y1, x2, y2, TitleY(cx, cy), Push)
        End With
    End Sub
    ''' <summary>セルのデータを描く</summary>
    Sub DrawText(ByVal Canvas As cCanvas, ByVal CellX As cDim(Of Integer), ByVal CellY As cDim(Of Integer), ByVal cx As Integer, ByVal cy As Integer, ByVal PosX As Integer, ByVal PosY As Integer, ByVal Flag As Boolean, ByVal Align As Integer, ByVal Color As Color)
        Dim cx2 As Integer
        Dim cy2 As Integer
        Dim x1 As Integer
        Dim y1 As Integer
        Dim x2 As Integer
        Dim y2 As Integer

        ' Flagged cells show white text on black, even when red; otherwise red cells get a red box
        ' slightly larger than the cell with white text, and any other colour is not passed to
        ' BoxText.
        cx2 = cx - PosX + TitleLengthX
        cy2 = cy - PosY + TitleLengthY
        x1 = CellX(cx2) + 1
        y1 = CellY(cy2) + 1
        x2 = CellX(cx2 + 1) - 1
        y2 = CellY(cy2 + 1) - 1
        With Canvas
            If .Print = True Then
                y1 -= 2
                y2 -= 2
            End If
            If Flag = True Then
                .Box(x1 + 1, y1 + 1, x2, y2, ColorBlack, True)
                .BoxText(Text(cx, cy), x1, y1, x2, y2, ColorWhite, Align)
            ElseIf Color = Drawing.Color.Red Then
                .Box(x1 - 1, y1 + 2 - 1, x2 + 1, y2 + 2 + 1, ColorRed, True)
                .BoxText(Text(cx, cy), x1, y1, x2, y2, ColorWhite, Align)
            Else
                .BoxText(Text(cx, cy), x1, y1, x2, y2, Nothing, Align)
            End If
        End With
    End Sub

    ''' <summary>フラグのテキストを得る</summary>
    Function LineCopy() As String
        ' The bounding rectangle of all flagged cells is found first, and every cell inside it is
        ' copied, flagged or not; cells flagged at (2,1) and (3,4) give columns 2 to 3 and rows 1
        ' to 4.
        Dim x1 As Integer
        Dim y1 As Integer
        Dim x2 As Integer
        Dim y2 As Integer
        Dim str As String
        LineCopy = ""
        With Me
            x1 = .LengthX - 1
            y1 = .LengthY - 1
            For x As Integer = 0 To .LengthX - 1
                For y As Integer = 0 To .LengthY - 1
                    If .Flag(x, y) = False Then Continue For
                    x1 = Min(x1, x)
                    y1 = Min(y1, y)
                    x2 = Max(x2, x)
                    y2 = Max(y2, y)
                Next
            Next
            For y As Integer = y1 To y2
                str = ""
                For x As Integer = x1 To x2
                    ' Cells are tab-separated, and each row ends with CRLF.
                    str &= IIf(x <> x1, vbTab, "") & .Text(x, y)
                Next
                LineCopy &= str & ControlChars.CrLf
            Next
        End With
    End Function
    ''' <summary>選択中のセルにデータをセットする</summary>
    Sub LinePaste(ByVal Text As String, ByVal px As Integer, ByVal py As Integer)
        Dim sLine() As String
        Dim sTab() As String
        ' Clipboard text is split on CRLF and tab and written from (px, py); a trailing CRLF, as
        ' LineCopy produces, gives a last empty line that writes an empty string into column px of
        ' the next row.
        sLine = Split(My.Computer.Clipboard.GetText, vbCrLf)
        For py2 As Integer = 0 To sLine.Length - 1
            sTab = Split(sLine(py2), vbTab)
            For px2 As Integer = 0 To sTab.Length - 1
                Me.Text(px2 + px, py2 + py) = sTab(px2)
            Next
        Next
    End Sub

    ''' <summary>選択中の行に行を挿入する</summary>
    Sub LineInsert()
        ' Rows are moved from the bottom up so no row is overwritten before it is moved; y1 equals
        ' y on each pass, and each row moves down by the number of selected rows at or above it.
        ' With row 1 of 4 selected, rows 3, 2, 1 move to 4, 3, 2, and row 1 is left empty; only
        ' Text moves.
        Dim y1 As Integer = LengthY() - 1
        For y As Integer = (y1) To 0 Step -1
            Dim y2 As Integer = y
            For v As Integer = 0 To y1
                If FlagY(v) = True Then y2 += 1
            Next
            If y2 <> y1 Then
                For x As Integer = 0 To LengthX() - 1
                    Text(x, y2) = Text(x, y1)
                    Text(x, y1) = ""
                Next
            End If
            y1 -= 1
        Next
    End Sub
    ''' <summary>選択中の行を削除する</summary>
    Sub LineDelete()
        Dim y2 As Integer
        Dim x2 As Integer

        ' Flagged cells are emptied first; then rows that are fully selected are dropped by
        ' copying kept rows up to the write index y2 and emptying the tail, and columns are
        ' compacted the same way with x2. With row 1 of 4 selected, rows 0, 2, 3 end at 0, 1, 2.
        ' Only Text moves.
        With Me
            For y As Integer = 0 To .LengthY - 1
                For x As Integer = 0 To .LengthX - 1
                    If .Flag(x, y) = True Then
                        .Text(x, y) = ""
                    End If
                Next
            Next
            For y As Integer = 0 To .LengthY - 1
                If .FlagY(y) = False Then
                    For x As Integer = 0 To .LengthX - 1
                        .Text(x, y2) = .Text(x, y)
                    Next
                    y2 += 1
                End If
            Next
            For y As Integer = y2 To .LengthY - 1
                For x As Integer = 0 To .LengthX - 1
                    .Text(x, y) = ""
                Next
            Next
            For x As Integer = 0 To .LengthX - 1
                If .FlagX(x) = False Then
                    For y As Integer = 0 To .LengthY - 1
                        .Text(x2, y) = .Text(x, y)
                    Next
                    x2 += 1
                End If
            Next
            For x As Integer = x2 To .LengthX - 1
                For y As Integer = 0 To .LengthY - 1
                    .Text(x, y) = ""
                Next
            Next
        End With
    End Sub
    ''' <summary>リストデータを得る</summary>
    Function LineList() As String
        Dim str As String = ""
        Dim strTabY As String

        With Me
            ' Title lines get TitleLengthX - 1 tabs, then a tab before each column title; with
            ' TitleLengthX = 2 titles begin after two tabs, matching the two row-title fields of
            ' data lines.
            For y As Integer = 0 To .TitleLengthY() - 1
                strTabY = ""
                For x As Integer = 0 To .TitleLengthX() - 1
                    strTabY &= IIf(x <> 0, vbTab, "")
                Next
                For x As Integer = 0 To .LengthX - 1
                    strTabY &= vbTab & .TitleX(x, y)
                Next
                str &= strTabY & vbCrLf
            Next
            For y As Integer = 0 To .LengthY - 1
                strTabY = ""
                For x As Integer = 0 To .TitleLengthX() - 1
                    ' Data lines join the row titles with tabs, then add a tab and the text of
                    ' each column.
                    strTabY &= IIf(x <> 0, vbTab, "") & .TitleY(x, y)
                Next
                For x As Integer = 0 To .LengthX - 1
                    strTabY &= vbTab & .Text(x, y)
                Next
                str &= strTabY & vbCrLf
            Next
        End With
        Return str
    End Function

    ''' <summary>更新があった</summary>
    Event Update()
    Sub RaiseUpdate()
        ' Events can only be raised inside their own class, so outside code raises Update through
        ' this method.
        RaiseEvent Update()
    End Sub

    Sub CSVSave(ByVal Path As String)
        Using File As New cFile(Path, OpenMode.Output, False)
            Dim sb As StringBuilder
            With Me
                ' Title lines start with one comma per row-title column, so column titles line up
                ' with the text after the row titles in data lines.
                For y As Integer = 0 To .TitleLengthY - 1
                    sb = New StringBuilder
                    sb.Append(New String(",", .TitleLengthX))
                    For x As Integer = 0 To .LengthX - 1
                        sb.Append(IIf(x <> 0, ",", "") & .TitleX(x, y))
                    Next
                    File.Write(sb.ToString)
                Next
                For y As Integer = 0 To .LengthY - 1
                    sb = New StringBuilder
                    For x As Integer = 0 To .TitleLengthX - 1
                        ' In data lines a comma goes before a value whenever the line already has
                        ' content.
                        sb.Append(IIf(sb.Length <> 0, ",", "") & .TitleY(x, y))
                    Next
                    For x As Integer = 0 To .LengthX - 1
                        sb.Append(IIf(sb.Length <> 0, ",", "") & .Text(x, y))
                    Next
                    File.Write(sb.ToString)
                Next
            End With
        End Using
    End Sub

    ''' <summary>空行を削除する</summary>
    Sub ArrangeY()
        ' Columns whose text is empty in every row are removed: the title, text, alignment, colour
        ' and flag of each kept column move left to write index px; columns 0 to 3 with column 1
        ' empty become 0, 2, 3 at 0, 1, 2.
        Dim px As Integer
        Dim f As Boolean
        With Me
            px = 0
            For x1 As Integer = 0 To .LengthX - 1
                f = False
                For y1 As Integer = 0 To .LengthY - 1
                    If .Text(x1, y1) <> "" Then
                        f = True
                    End If
                Next
                If f = True Then
                    For y2 As Integer = 0 To .TitleLengthY - 1
                        .TitleX(px, y2) = .TitleX(x1, y2)
                    Next
                    For y2 As Integer = 0 To .LengthY - 1
                        .Text(px, y2) = .Text(x1, y2)
                        .Align(px, y2) = .Align(x1, y2)
                        .Color(px, y2) = .Color(x1, y2)
                        ' Flags move through the Flag setter so the counters follow them.
                        .Flag(px, y2) = .Flag(x1, y2)
                    Next
                    px += 1
                End If
            Next
            For x2 As Integer = px To .LengthX - 1
                ' Flags of the leftover columns are cleared before truncation so the counters drop
                ' those cells while they still exist; only TitleX and Text are shortened.
                .FlagX(x2) = False
            Next
            .TitleX.SetLength(px, .TitleLengthY())
            .Text.SetLength(px, .LengthY)
        End With
    End Sub

    ''' <summary>クリアー</summary>
    Sub ClearDataGridView(ByVal Grid As System.Windows.Forms.DataGridView)
        With Grid
            ' Leaves the grid empty and read-only, with no new-row line and rows sized to their
            ' content.
            .Columns.Clear()
            .Rows.Clear()
            .AllowUserToAddRows = False
            .ReadOnly = True
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells
        End With
    End Sub
    ''' <summary>すべてを設定する</summary>
    Sub SetDataGridView(ByVal Grid As System.Windows.Forms.DataGridView, Optional ByVal Font As Font = Nothing)
        Dim dgvr As DataGridViewRow
        With Me
            ' A grid that already matches the table's size is only refreshed in place; otherwise
            ' it is rebuilt, showing only title row 0 as column headers and row-title column 0 as
            ' row headers.
            If Grid.RowCount = .LengthY() And Grid.ColumnCount = .LengthX Then
                UpdateDataGridView(Grid, Me, Font)
            Else
                '一度クリアーする
                ClearDataGridView(Grid)

                'ヘッダーの幅を自動調整する
                Grid.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders

                'ここで列ヘッダーの追加を行う
                For x As Integer = 0 To .LengthX - 1
                    Grid.Columns.Add(.TitleX(x, 0), .TitleX(x, 0))
                    Grid.Columns(Grid.Columns.Count - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
                    ' Sorting is off so grid rows stay in table order and UpdateDataGridView can
                    ' write by index.
                    Grid.Columns(Grid.Columns.Count - 1).SortMode = DataGridViewColumnSortMode.NotSortable
                    Grid.Columns(Grid.Columns.Count - 1).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                Next
                'セルに値を設定する
                For y As Integer = 0 To .LengthY - 1
                    Grid.Rows.Add()
                    dgvr = Grid.Rows(Grid.RowCount - 1)
                    dgvr.HeaderCell.Value = .TitleY(0, y)
                    For x As Integer = 0 To .LengthX - 1
                        dgvr.Cells(x).Value = .Text(x, y)
                        If isObject(Font) Then dgvr.Cells(x).Style.Font = Font
                        ' Only eAlign.Right is mapped; other values keep the grid's default
                        ' alignment.
                        If .Align(x, y) = eAlign.Right Then
                            dgvr.Cells(x).Style.Alignment = DataGridViewContentAlignment.MiddleRight
                        End If
                        dgvr.Cells(x).Style.ForeColor = .Color(x, y)
                    Next
                Next
            End If
        End With
    End Sub
    ''' <summary>DataGridViewを更新する ,</summary>
    Sub UpdateDataGridView(ByVal Grid As System.Windows.Forms.DataGridView, ByVal List As cListViewYY, Optional ByVal Font As Font = Nothing)
        Dim dgvr As DataGridViewRow
        With Grid
            ' Data comes from List, not Me, and the grid must already have at least List's rows
            ' and columns, which SetDataGridView checks before calling this.
            For y As Integer = 0 To List.LengthY - 1
                dgvr = .Rows(y)
                For x As Integer = 0 To List.LengthX - 1
                    dgvr.Cells(x).Value = List.Text(x, y)
                    If isObject(Font) Then dgvr.Cells(x).Style.Font = Font
                    If List.Align(x, y) = eAlign.Right Then
                        dgvr.Cells(x).Style.Alignment = DataGridViewContentAlignment.MiddleRight
                    End If
                    dgvr.Cells(x).Style.ForeColor = List.Color(x, y)
                Next
            Next
        End With
    End Sub

End Class
