' Lays out paged reports on a drawing surface: cPaper keeps a row cursor and a page counter, hands
' out row bands through GetCanvas, and starts a new page whenever a band would pass the page
' height, calling the Margin callback each time. Tables are measured by CalcSizeX, cut into column
' slices by CalcCellX and row bands by CalcCellY, then drawn by DrawList over the grid from
' DrawMesh. List and the DrawListX, DrawListY and DrawListXY variants decide whether bands go side
' by side, stack on new pages or split both ways. All sizes are layout units turned into drawing
' coordinates by CalcScaleX and CalcScaleY, and Start must run first because it builds the inner
' Canvas and opens page 1. cBitmap is an in-memory bitmap surface with a lazily created Graphics,
' used for images and for saving to PNG, BMP or JPEG.
#Region ""

Public Class cPaper

    Inherits cCanvas

    ''' <summary>
    ''' Page is 1-based once Start has run and stays 0 before; Cursor is the next free row on the
    ''' current page, in layout rows.
    ''' </summary>
    Public Page As Integer
    Public Count As Integer
    Public Cursor As Integer

    Public Canvas As cCanvas
    ''' <summary>
    ''' Zero-based page number that Active treats as the live page.
    ''' </summary>
    Public Index As Integer

    ''' <summary>
    ''' Called with this paper on every NewPage, so headers and footers can be drawn per page.
    ''' </summary>
    Public Margin As ActionPaper
    Public DateTime As DateTime

    ''' <summary>
    ''' Zero-based column-slice and row-band indices while a table spans pages; the table methods
    ''' reset both to 0 when they finish.
    ''' </summary>
    Public PageX As Integer
    Public PageY As Integer

    ''' <summary>
    ''' Page size in layout units; Start subtracts both margins, so 45 by 66 becomes 39 by 60.
    ''' </summary>
    Public LengthX As Integer = 45
    Public LengthY As Integer = 66
    Public MarginX As Integer = 3
    Public MarginY As Integer = 3

    Sub New(ByVal Margin As ActionPaper, ByVal DateTime As DateTime, ByVal Count As Integer)

        Me.Margin = Margin
        Me.DateTime = DateTime
        Me.Count = Count

    End Sub

    Public Overridable Sub Start(Optional ByVal Horizontal As Boolean = False)

        Dim x, y As Integer

        ' An area wider than tall is treated as landscape by swapping the page lengths.
        If AreaX2 > AreaY2 Then Swap(LengthX, LengthY)

        x = CalcScaleX(MarginX) : y = CalcScaleY(MarginY)

        ' Both assignments belong to the If: with no area set yet, the area comes from the scaled
        ' page size.
        If AreaX2 = 0 Then AreaX2 = CalcScaleX(LengthX) - 1 : AreaY2 = CalcScaleY(LengthY) - 1
        Canvas = NewCanvas(x, y, AreaX2 - x, AreaY2 - y)
        ' From here the lengths measure only the printable region inside the margins, which
        ' GetCanvas and the table code compare the cursor against.
        LengthX = LengthX - MarginX * 2 : LengthY = LengthY - MarginY * 2

        NewPage()

    End Sub

    Public Overridable Sub NewPage()

        ' Resetting Cursor before the callback lets the callback reserve rows with GetCanvas.
        Page += 1 : Cursor = 0
        If IsObject(Margin) Then Margin.Invoke(Me)

    End Sub

    ''' <summary>
    ''' With Index 2, only the third page reports active; before Start every call reports active.
    ''' </summary>
    Public Overrides Function Active() As Boolean

        If Page = 0 Then Return True
        Return Page - 1 = Index

    End Function

    Public Sub LineFeed(Optional ByVal Line As Integer = 1)

        GetCanvas(Line)

    End Sub

    ''' <summary>
    ''' Returns a sub-canvas for the next Size rows and advances the cursor. Example: LengthY 60,
    ''' Cursor 58, Size 3 gives 61 &gt; 60, so a new page starts, rows 0 to 3 are returned and
    ''' Cursor becomes 3.
    ''' </summary>
    Public Function GetCanvas(ByVal Size As Integer, Optional ByVal Pos As Double = 0.0, Optional ByVal Flush As Boolean = True) As cCanvas

        Dim ret As cCanvas

        ' Pos is a fraction of the canvas width, so 0.5 starts the band at the middle.
        Pos = Canvas.SizeX * Pos

        If LengthY <= Cursor Then NewPage()
        ' If the first check already broke the page, this one compares Size with the full page
        ' height.
        If LengthY < Cursor + Size Then NewPage()
        ' Size 0 hands out everything from the cursor to the bottom of the canvas.
        If Size <> 0 Then
            ret = Canvas.NewCanvas(Pos, CalcScaleY(Cursor), Canvas.SizeX - 1, CalcScaleY(Cursor + Size))
        Else
            ret = Canvas.NewCanvas(Pos, CalcScaleY(Cursor), Canvas.SizeX - 1, Canvas.SizeY - 1)
        End If
        ' With Flush False the cursor stays put, so the next call draws over the same rows.
        If Flush Then Cursor += Size : Size = 0

        Return ret

    End Function

    ''' <summary>
    ''' The base bodies have no Return and yield 0, so every layout size here depends on an
    ''' override.
    ''' </summary>
    Public Overridable Function CalcScaleX(ByVal Size As Integer) As Integer
    End Function

    Public Overridable Function CalcScaleY(ByVal Size As Integer) As Integer
    End Function

    Public Overridable Sub WriteHeader(ByVal Text As String, Optional ByVal Align As Integer = eAlign.Center)

        With Canvas
            Select Case Align
                ' Anchored at the bottom edge of the text, the header sits just above the
                ' printable area.
                Case eAlign.Left : Me.Text(Text, .AreaX1, .AreaY1, ColorBlack.NewColor(1, ContentAlignment.BottomLeft))
                Case eAlign.Center : Me.Text(Text, (.AreaX1 + .AreaX2) / 2, .AreaY1, ColorBlack.NewColor(1, ContentAlignment.BottomCenter))
                Case eAlign.Right : Me.Text(Text, .AreaX2, .AreaY1, ColorBlack.NewColor(1, ContentAlignment.BottomRight))
            End Select
        End With

    End Sub

    Public Overridable Sub WriteFooter(ByVal Text As String, Optional ByVal Align As Integer = eAlign.Center)

        With Canvas
            Select Case Align
                ' Anchored at the top edge of the text, the footer sits just below the printable
                ' area.
                Case eAlign.Left : Me.Text(Text, .AreaX1, .AreaY2, ColorBlack.NewColor(1, ContentAlignment.TopLeft))
                Case eAlign.Center : Me.Text(Text, (.AreaX1 + .AreaX2) / 2, .AreaY2, ColorBlack.NewColor(1, ContentAlignment.TopCenter))
                Case eAlign.Right : Me.Text(Text, .AreaX2, .AreaY2, ColorBlack.NewColor(1, ContentAlignment.TopRight))
            End Select
        End With

    End Sub

    Public Overridable Function NewImage(ByVal Canvas As cCanvas) As cCanvas

        ' The image is twice the target size in each direction, to be framed down into the target
        ' by DrawImage.
        Return New cBitmap(Canvas.SizeX * 2, Canvas.SizeY * 2)

    End Function

    ''' <summary>
    ''' Image must be a cBitmap; it is disposed after drawing, so it cannot be reused.
    ''' </summary>
    Public Overridable Sub DrawImage(ByVal Image As cCanvas, ByVal Canvas As cCanvas)

        With CType(Image, cBitmap)
            Canvas.FrameImage(CType(Image, cBitmap))
            .Dispose()
        End With

    End Sub


    Public Sub BlockList(ByVal List As cList, Optional ByVal Title As String = Nothing, Optional ByVal Fill As Boolean = True)

        BlockText(Title)
        Me.List(List, , Fill)

    End Sub

    Public Overridable Sub BlockText(ByVal Title As String, Optional ByVal Pos As Double = 0, Optional ByVal Feed As Boolean = True)

        ' A Nothing title compares equal to "" in Visual Basic, so no row is taken; Feed False
        ' draws the title without moving the cursor.
        If Title <> "" Then GetCanvas(1, , Feed).FrameText2(Title, ContentAlignment.MiddleLeft)

    End Sub

    ''' <summary>
    ''' Draws a table at the cursor, splitting it into row bands and column slices; a band narrow
    ''' enough is placed beside the previous one instead of on a new page.
    ''' </summary>
    Public Sub List(ByVal List As cList, Optional ByVal Pos As Double = 0.0, Optional ByVal Fill As Boolean = False)

        Dim ListSizeX As List(Of Integer), ListSizeY As List(Of Integer), CellX As List(Of Integer)
        Dim PosX As Integer, cyA As Integer, Lz As Integer, ExistsLine As Boolean

        Dim Ly As Integer, Sx As Integer

        Dim Lx As Integer, cx As Integer
        Dim ix As Integer, iy As Integer

        If List.CountX = 0 Or List.CountY = 0 Then Exit Sub

        PageY = 0
        PosX = Pos * LengthX
        cyA = Cursor

        ListSizeX = New List(Of Integer)
        Lx = CalcSizeX(List, ListSizeX, False)

        ' Widens the last column so the table spans the full printable width; a table already
        ' wider gets a negative difference and its last column shrinks.
        If Fill Then ListSizeX(ListSizeX.Count - 1) += CalcScaleX(LengthX) - Lx

        CellX = New List(Of Integer)
        ListSizeY = New List(Of Integer)

        ExistsLine = True
        For iy = 0 To List.CountY - 1 Step 0
            ' ExistsLine False means the previous band left room to its right, so this band reuses
            ' the same page and top row, offset by Sx.
            If iy <> 0 And ExistsLine Then PageY += 1 : NewPage() : PosX = 0 : cyA = 0 : Sx = 0
            Lz = CalcCellY(List, ListSizeY, iy, LengthY - cyA)
            ' When no data row fits below the cursor, the band moves to a fresh page and is
            ' measured again.
            If Lz = 0 And cyA <> 0 Then NewPage() : cyA = 0 : Lz = CalcCellY(List, ListSizeY, iy, LengthY - cyA)

            PageX = 0

            For ix = 0 To List.CountX - 1 Step 0
                ' Each further column slice of the same band gets its own page.
                If ix <> 0 Then PageX += 1 : NewPage() : PosX = 0 : Sx = 0

                Ly = 0
                ' CalcCellX takes at least one column, so ix always advances and the loop ends.
                cx = CalcCellX(List, CellX, ListSizeX, ix, LengthX - PosX, Ly)
                DrawList(PosX, cyA, List, CellX, ListSizeY, ix, iy, Sx)
                ix += cx : Sx += Ly + 2

                ' Checks whether another band as wide as this one would pass the right edge.
                ' Example: width 400 and band 120: Sx 122 gives 242 and then Sx 244 gives 364,
                ' both fitting, but Sx 366 gives 486, so the band after that starts a new page.
                ExistsLine = CalcScaleX(PosX) + Sx + Ly >= CalcScaleX(LengthX)
            Next

            ' The cursor moves past the data rows and the repeated title rows of this band. Bands
            ' side by side share their rows.
            iy += Lz : Cursor = Math.Max(Cursor, cyA + Lz + List.TitleCountY)
        Next

        PageX = 0 : PageY = 0

    End Sub

    ''' <summary>
    ''' Returns the total width and fills Size with the title-column widths followed by the
    ''' data-column widths, in drawing units; CalcCellX relies on that order.
    ''' </summary>
    Public Function CalcSizeX(ByVal List As cList, ByVal Size As List(Of Integer), Optional ByVal Fill As Boolean = False) As Integer

        Dim cx As Integer, cy As Integer, Sx As Integer
        Dim Lx As Integer

        Size.Clear()
        For cx = 0 To List.TitleCountX - 1
            Sx = 0

            For cy = 0 To List.CountY - 1
                ' The "00" prefix pads every measured text by the width of two characters.
                Sx = Math.Max(Sx, TextSizeX("00" & List.TitleY(cx, cy)))
            Next

            Size.Add(Sx) : Lx += Sx
        Next

        For cx = 0 To List.CountX - 1
            Sx = 0

            ' A column's configured size is a minimum width, raised by its longest title or cell
            ' text.
            Sx = Math.Max(Sx, CalcScaleX(List.Columns(cx).Size))
            For cy = 0 To List.TitleCountY - 1
                Sx = Math.Max(Sx, TextSizeX("00" & List.TitleX(cx, cy)))
            Next

            For cy = 0 To List.CountY - 1
                Sx = Math.Max(Sx, TextSizeX("00" & List.Cell(cx, cy).Title & List(cx, cy) & List.Cell(cx, cy).Unit))
            Next
            Size.Add(Sx) : Lx += Sx
        Next

        Return Lx

    End Function

    ''' <summary>
    ''' Fills CellX with cumulative column edges. Title columns are always included. Data
    ''' columns from px are then added while they fit; the first is added even when it does not. Example: titles 40 and data 100, 100, 100
    ''' against a limit of 250 give edges 0, 40, 140, 240 and a return of 2.
    ''' </summary>
    Public Function CalcCellX(ByVal List As cList, ByVal CellX As List(Of Integer), ByVal SizeX As List(Of Integer), ByVal px As Integer, ByVal LengthX As Integer, ByRef LenX2 As Integer) As Integer

        Dim cx As Integer, Lx As Integer, ret As Integer

        CellX.Clear()
        Lx = 0 : CellX.Add(Lx)
        For cx = 0 To List.TitleCountX - 1
            Lx += SizeX(cx) : CellX.Add(Lx)
        Next

        For cx = px To List.CountX - 1
            Lx += SizeX(cx + List.TitleCountX)
            If Lx > CalcScaleX(LengthX) And ret > 0 Then Exit For
            CellX.Add(Lx) : ret += 1
        Next

        ' After an early exit, the total also includes the column that did not fit: 340 in the
        ' example above, while the last edge is 240.
        LenX2 = Lx

        Return ret

    End Function

    ''' <summary>
    ''' Fills CellY with scaled row edges, one layout row per row, title rows first, and returns how
    ''' many data rows from py fit. Example: one title row, limit 5, py 0 and 10 rows give 4 data
    ''' rows and edges at 0 to 5.
    ''' </summary>
    Public Function CalcCellY(ByVal List As cList, ByVal CellY As List(Of Integer), ByVal py As Integer, ByVal LengthY As Integer) As Integer

        Dim cy As Integer, Ly As Integer, ret As Integer

        CellY.Clear()
        Ly = 0 : CellY.Add(CalcScaleY(Ly))
        For cy = 0 To List.TitleCountY - 1
            Ly += 1 : CellY.Add(CalcScaleY(Ly))
        Next

        For cy = py To List.CountY - 1
            Ly += 1
            ' Title rows count against the limit, so the result is 0 when the titles alone fill
            ' the space.
            If Ly > LengthY Then Exit For
            CellY.Add(CalcScaleY(Ly)) : ret += 1
        Next

        Return ret

    End Function

    ''' <summary>
    ''' Draws one slice: column titles, row titles, then cells with their background, colour,
    ''' alignment and unit text.
    ''' </summary>
    Public Overridable Sub DrawList(ByVal PosX As Integer, ByVal PosY As Integer, _
                            ByVal List As cList, ByVal CellX As List(Of Integer), ByVal CellY As List(Of Integer), _
                            ByVal px As Integer, ByVal py As Integer, Optional ByVal WorkX As Integer = 0)

        Dim cx As Integer, cy As Integer, cxA As Integer, cyA As Integer
        Dim s1 As String
        Dim L1, L2 As Integer

        Dim x1 As Integer, x2 As Integer, y1 As Integer, y2 As Integer

        Dim Area As cCanvas = Canvas.NewCanvas(CalcScaleX(PosX) + WorkX, CalcScaleY(PosY), Canvas.AreaX2, Canvas.AreaY2)

        DrawMesh(Area, List, CellX, CellY)

        With Area

            ' The last index is px plus the number of data edges minus one, since CellX holds one
            ' leading edge, the title edges and one edge per data column.
            For cx = px To CellX.Count - List.TitleCountX + px - 2
                For cy = 0 To List.TitleCountY - 1
                    cxA = cx - px + List.TitleCountX : x1 = CellX(cxA) : x2 = CellX(cxA + 1)
                    cyA = cy : y1 = CellY(cyA) : y2 = CellY(cyA + 1)
                    .BoxText2(List.TitleX(cx, cy), x1, y1, x2, y2)
                Next
            Next

            For cx = 0 To List.TitleCountX - 1
                For cy = py To CellY.Count - List.TitleCountY + py - 2
                    cxA = cx : x1 = CellX(cxA) : x2 = CellX(cxA + 1)
                    cyA = cy - py + List.TitleCountY : y1 = CellY(cyA) : y2 = CellY(cyA + 1)
                    .BoxText2(List.TitleY(cx, cy), x1, y1, x2, y2)
                Next
            Next

            For cx = px To CellX.Count - List.TitleCountX + px - 2
                ' L2 is the widest unit text in this column, giving every cell in the column the
                ' same unit area.
                L1 = 0 : L2 = 0
                For cy = py To CellY.Count - List.TitleCountY + py - 2
                    L1 = Math.Max(L1, TextSizeX(List.Cell(cx, cy).Title))
                    L2 = Math.Max(L2, TextSizeX(List.Cell(cx, cy).Unit))
                Next

                For cy = py To CellY.Count - List.TitleCountY + py - 2
                    cxA = cx - px + List.TitleCountX : x1 = CellX(cxA) : x2 = CellX(cxA + 1)
                    cyA = cy - py + List.TitleCountY : y1 = CellY(cyA) : y2 = CellY(cyA + 1)

                    If Basic.IsObject(List.Back(cx, cy)) Then .Box(x1, y1, x2, y2, New cColor(List.Back(cx, cy)))
                    s1 = List.Cell(cx, cy).Title & List(cx, cy)
                    If L2 = 0 Then
                        .BoxText2(s1, x1 + 2, y1, x2 - 2, y2, New cColor(List.Color(cx, cy)), List.Align(cx, cy))
                    Else
                        ' With units, the value ends L2 + 4 before the right edge and the unit
                        ' fills the last L2 + 2: at x2 200 and L2 20, the value runs to 176 and
                        ' the unit from 178.
                        .BoxText2(s1, x1, y1, x2 - L2 - 2 - 2, y2, New cColor(List.Color(cx, cy)), List.Align(cx, cy))
                        .BoxText2(List.Cell(cx, cy).Unit, x2 - L2 - 2, y1, x2, y2, New cColor(List.Color(cx, cy)), eAlign.Left)
                    End If

                Next
            Next
        End With

    End Sub

    Sub DrawMesh(ByVal Canvas As cCanvas, ByVal List As cList, ByVal CellX As List(Of Integer), ByVal CellY As List(Of Integer))

        Dim x1, y1 As Integer, x2, y2 As Integer, x3, y3 As Integer

        With Canvas
            x1 = CellX(CellX.Count - 1) : y1 = CellY(CellY.Count - 1)
            x2 = CellX(List.TitleCountX) : y2 = CellY(List.TitleCountY)

            .Line(0, 0, x1, 0)
            .Line(0, 0, 0, y1)

            For i As Integer = 1 To CellX.Count - 1
                x3 = CellX(i)
                ' Edges between title columns start below the column-title rows, leaving the
                ' corner where the two title areas meet undivided.
                y3 = iif(i > List.TitleCountX - 1, 0, y2)
                .Line(x3, y3, x3, y1)
            Next

            For i As Integer = 1 To CellY.Count - 1
                x3 = iif(i > List.TitleCountY - 1, 0, x2)
                y3 = CellY(i)
                .Line(x3, y3, x1, y3)
            Next

            .Line(x1, 0, x1, y1)
            .Line(0, y1, x1, y1)
        End With

    End Sub

    ''' <summary>
    ''' Picks a layout by comparing table width with page width. Example at page width 400: 500
    ''' splits both ways, 150 goes side by side, and 300 (or exactly 200) gives one band per page.
    ''' </summary>
    Public Sub DrawList(ByVal List As cList)

        Dim ListSizeX As List(Of Integer)
        Dim Lx, Sx As Integer

        If List.CountX = 0 Or List.CountY = 0 Then Exit Sub

        ListSizeX = New List(Of Integer)
        Sx = CalcSizeX(List, ListSizeX, False)

        Lx = CalcScaleX(LengthX)
        If Lx < Sx Then
            DrawListXY(List)
        ElseIf Lx / 2 > Sx Then
            DrawListX(List)
        Else
            DrawListY(List)
        End If

    End Sub

    ''' <summary>
    ''' Splits the table into row bands and column slices, putting every slice and band after the
    ''' first on a new page.
    ''' </summary>
    Public Sub DrawListXY(ByVal List As cList)

        Dim PosX As Integer, cyA As Integer, Lz, Ly As Integer

        Dim ListSizeX As List(Of Integer), ListSizeY As List(Of Integer), CellX As List(Of Integer)
        Dim Lx As Integer, cx As Integer
        Dim ix As Integer, iy As Integer

        ListSizeX = New List(Of Integer)
        Lx = CalcSizeX(List, ListSizeX, False)

        PageY = 0
        PosX = 0
        cyA = Cursor

        CellX = New List(Of Integer)
        ListSizeY = New List(Of Integer)
        For iy = 0 To List.CountY - 1 Step 0
            If iy <> 0 Then PageY += 1 : NewPage() : PosX = 0 : cyA = 0
            Lz = CalcCellY(List, ListSizeY, iy, LengthY - cyA)

            PageX = 0

            For ix = 0 To List.CountX - 1 Step 0
                If ix <> 0 Then PageX += 1 : NewPage() : PosX = 0

                Ly = 0
                cx = CalcCellX(List, CellX, ListSizeX, ix, LengthX - PosX, Ly)
                DrawList(PosX, cyA, List, CellX, ListSizeY, ix, iy)
                ix += cx
            Next

            ' The cursor moves past the data rows and the title rows drawn with them.
            iy += Lz : Cursor += Lz + List.TitleCountY
        Next

        PageX = 0 : PageY = 0

    End Sub

    ''' <summary>
    ''' Draws every band with all columns from the first one, placing bands side by side with a gap
    ''' of 10 while they fit.
    ''' </summary>
    Public Sub DrawListX(ByVal List As cList)

        Dim PosX As Integer, cyA As Integer, Lz As Integer

        Dim ListSizeX As List(Of Integer), ListSizeY As List(Of Integer), CellX As List(Of Integer), ExistsLine As Boolean
        Dim Lx As Integer, cx As Integer, Sx As Integer, Len2 As Integer
        Dim iy As Integer

        PageY = 0
        PosX = 0
        cyA = Cursor

        ListSizeX = New List(Of Integer)
        Lx = CalcSizeX(List, ListSizeX, False)

        CellX = New List(Of Integer)
        ListSizeY = New List(Of Integer)
        ExistsLine = True
        For iy = 0 To List.CountY - 1 Step 0
            If iy <> 0 And ExistsLine Then
                PageY += 1 : NewPage() : PosX = 0 : cyA = 0 : Sx = 0
            End If
            Lz = CalcCellY(List, ListSizeY, iy, LengthY - cyA)

            PageX = 0

            Len2 = 0
            cx = CalcCellX(List, CellX, ListSizeX, 0, LengthX - PosX, Len2)
            DrawList(PosX, cyA, List, CellX, ListSizeY, 0, iy, Sx)
            Sx += Len2 + 10
            ' Example at width 400 with bands of 150: Sx 160 gives 310, so the next band goes
            ' beside; Sx 320 gives 470, so the one after starts a new page.
            ExistsLine = Sx + Len2 >= CalcScaleX(LengthX)

            iy += Lz : Cursor = Math.Max(Cursor, cyA + Lz + List.TitleCountY)
        Next

        PageX = 0 : PageY = 0

    End Sub

    ''' <summary>
    ''' Draws one row band per page with columns from the first one, meant for tables that fit the
    ''' width.
    ''' </summary>
    Public Sub DrawListY(ByVal List As cList)

        Dim PosX, cyA, Lz As Integer

        PageY = 0
        PosX = 0
        cyA = Cursor

        Dim ListSizeX As List(Of Integer), ListSizeY As List(Of Integer), CellX As List(Of Integer)
        Dim Lx As Integer, cx As Integer, Len2 As Integer
        Dim iy As Integer

        ListSizeX = New List(Of Integer)
        Lx = CalcSizeX(List, ListSizeX, False)

        CellX = New List(Of Integer)
        ListSizeY = New List(Of Integer)
        For iy = 0 To List.CountY - 1 Step 0
            If iy <> 0 Then PageY += 1 : NewPage() : PosX = 0 : cyA = 0
            Lz = CalcCellY(List, ListSizeY, iy, LengthY - cyA)

            cx = CalcCellX(List, CellX, ListSizeX, 0, LengthX - PosX, Len2)
            DrawList(PosX, cyA, List, CellX, ListSizeY, 0, iy)

            iy += Lz : Cursor += Lz + List.TitleCountY
        Next

        PageX = 0 : PageY = 0

    End Sub

    Public Overridable Sub Horizontal()

        ' Swaps the page lengths in layout units.
        Swap(LengthX, LengthY)

    End Sub

    Public Sub FooterPage()

        WriteFooter("(" & Page & "/" & Count & ")", 0)

    End Sub

    ''' <summary>
    ''' List and its variants raise PageX or PageY just before each NewPage, so when this runs from
    ''' the Margin callback the raised counter already refers to the page being started, shown
    ''' 1-based.
    ''' </summary>
    Public Sub FooterListPage()

        WriteFooter("(" & Page & "/" & Count & ")  X:" + CStr(PageX + 1) + " Y:" + CStr(PageY + 1), 0)

    End Sub

    Public Sub FooterDate()

        ' Prints the DateTime field given to the constructor, not the time of drawing.
        WriteFooter(Resource.msg.PrintDateTitle & Format(DateTime, "yyyy/MM/dd HH:mm:ss"), 1)

    End Sub

End Class

''' <summary>
''' A drawing surface backed by an in-memory bitmap; its Graphics is created on first use and
''' released separately.
''' </summary>
Public Class cBitmap

    Inherits cGraphic

    Public Bitmap As Bitmap

    Public Sub New(ByVal SizeX As Integer, ByVal SizeY As Integer)

        MyBase.New(CType(Nothing, Graphics), SizeX, SizeY)
        ' Bitmap rejects zero sizes, so each side is at least 1; the surface then starts white.
        Bitmap = New Bitmap(Math.Max(1, SizeX), Math.Max(1, SizeY))
        Box(0, 0, SizeX - 1, SizeY - 1, ColorWhite)

    End Sub

    ''' <summary>
    ''' Wraps an existing bitmap; with SizeX given, the image is scaled into a new bitmap of that
    ''' size, and SizeY must then be nonzero too.
    ''' </summary>
    Public Sub New(ByVal Bitmap As Bitmap, Optional ByVal SizeX As Integer = 0, Optional ByVal SizeY As Integer = 0)

        MyBase.New(CType(Nothing, Graphics), Bitmap.Width, Bitmap.Height)

        Me.Bitmap = Bitmap

        If SizeX <> 0 Then
            Dim b As Bitmap, g As Graphics

            b = New Bitmap(SizeX, SizeY) : g = Graphics.FromImage(b)
            Try
                g.DrawImage(Me.Bitmap, 0, 0, SizeX, SizeY)
            Finally
                If g IsNot Nothing Then g.Dispose()
            End Try

            ' The passed bitmap is not disposed here, so the caller keeps ownership of it after a
            ' resize; without a resize, Dispose disposes it.
            Me.Bitmap = b
            AreaX2 = SizeX - 1
            AreaY2 = SizeY - 1
        End If

    End Sub

    Public Overrides Sub Dispose()
        ' The Graphics drawing on the bitmap is disposed before the bitmap itself.
        Release()
        If IsObject(Bitmap) Then Bitmap.Dispose() : Bitmap = Nothing
    End Sub

    Public Overrides Function GetGrahics() As Graphics
        ' Created from the bitmap on first use; after Release, the next call creates a new one.
        If IsNothing(Graphics) Then Graphics = Graphics.FromImage(Bitmap)
        Return MyBase.GetGrahics()
    End Function

    Public Overrides Sub Release()
        If IsObject(Graphics) Then Graphics.Dispose() : Graphics = Nothing
    End Sub

    Public Sub Clear()
        FrameFill(ColorWhite)
    End Sub

    Public Sub Save(ByVal path As String)
        Dim bitmapA As System.Drawing.Bitmap
        Dim extention As String

        bitmapA = New System.Drawing.Bitmap(Bitmap)
        Try
            extention = System.IO.Path.GetExtension(path).ToUpper()
            ' The extension is compared case-insensitively; any extension other than these three
            ' writes no file.
            If extention = ".png".ToUpper() Then
                bitmapA.Save(path, System.Drawing.Imaging.ImageFormat.Png)
            ElseIf extention = ".bmp".ToUpper() Then
                bitmapA.Save(path, System.Drawing.Imaging.ImageFormat.Bmp)
            ElseIf extention = ".jpg".ToUpper() Then
                bitmapA.Save(path, System.Drawing.Imaging.ImageFormat.Jpeg)
            End If
        Finally
            If bitmapA IsNot Nothing Then
                bitmapA.Dispose()
            End If
        End Try
    End Sub

End Class

#End Region
