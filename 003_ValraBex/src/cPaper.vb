' Lays out a paginated document on a canvas. Sizes are kept in layout units and turned into canvas
' units through the overridable CalcScaleX and CalcScaleY. Start must run first: it sizes the
' paper, builds the inner Canvas inside the margins and opens page 1. After that, GetCanvas hands
' out row slices below a shared Cursor and opens a new page when a slice won't fit. List splits a
' table into bands of rows and columns that fit the page and draws each band through DrawList and
' DrawMesh. Page, PageX and PageY feed the footer helpers, which the Margin callback can call on
' each new page.
Imports System.Math

Public Class cPaper : Inherits cCanvas
    ''' <summary>
    ''' Current page number; NewPage raises it by one before the Margin callback runs.
    ''' </summary>
    Public Page As Integer
    ''' <summary>
    ''' Total page count, shown only as the denominator in the footers.
    ''' </summary>
    Public Count As Integer
    ''' <summary>
    ''' Next free row on the current page, in layout units counted from the top of the inner Canvas.
    ''' </summary>
    Public Cursor As Integer
    Public Canvas As cCanvas
    ''' <summary>
    ''' Called with this paper on every NewPage, if one is set.
    ''' </summary>
    Public Margin As ActionPaper
    Public DateTime As DateTime
    ''' <summary>
    ''' Paper size in layout units; Start subtracts both margins, so afterwards these describe the
    ''' inner area.
    ''' </summary>
    Public LengthX As Integer = 45
    Public LengthY As Integer = 66
    Public MarginX As Integer = 3
    Public MarginY As Integer = 3
    ''' <summary>
    ''' Column-band and row-band indices within the current List; FooterListPage shows them 1-based.
    ''' </summary>
    Public PageX As Integer
    Public PageY As Integer
    Public Sub New(ByVal Margin As ActionPaper, ByVal DateTime As DateTime, ByVal Count As Integer)
        Me.Margin = Margin
        Me.DateTime = DateTime
        Me.Count = Count
    End Sub
    Public Overridable Sub Start(Optional ByVal Horizontal As Boolean = False)
        If Horizontal Then
            Swap(LengthX, LengthY)
        End If
        ' The full paper is scaled before the margins are subtracted below, so the order matters;
        ' a second call to Start would take the margins off again. Example: 45 by 66 with margins
        ' of 3 leaves 39 by 60.
        Dim mx As Integer = CalcScaleX(MarginX)
        Dim my As Integer = CalcScaleY(MarginY)
        AreaX2 = CalcScaleX(LengthX) - 1
        AreaY2 = CalcScaleY(LengthY) - 1
        Canvas = NewCanvas(mx, my, AreaX2 - mx, AreaY2 - my)
        LengthX -= (MarginX * 2)
        LengthY -= (MarginY * 2)
        NewPage()
    End Sub
    Public Overridable Sub NewPage()
        Page += 1
        Cursor = 0
        ' The callback sees the new Page number and a Cursor already reset to 0.
        If isObject(Margin) Then Margin.Invoke(Me)
    End Sub
    Public Sub LineFeed(Optional ByVal Line As Integer = 1)
        GetCanvas(Line, , True)
    End Sub
    ''' <summary>
    ''' Pos is a fraction of the inner width, so 0.5 on a width of 800 starts the slice at 400. If
    ''' the page is full, or the Size rows would pass LengthY, a new page is opened first. For
    ''' example, LengthY 60, Cursor 59 and Size 2 gives 60 &lt; 61, so the slice covers rows 0 to 2
    ''' of a new page.
    ''' </summary>
    Public Function GetCanvas(ByVal Size As Integer, Optional ByVal Pos As Double = 0, Optional ByVal Flush As Boolean = True) As cCanvas
        Pos *= Canvas.SizeX
        If LengthY <= Cursor Then
            NewPage()
        End If
        If LengthY < Cursor + Size Then
            NewPage()
        End If
        If Size <> 0 Then
            GetCanvas = Canvas.NewCanvas(CInt(Pos), CalcScaleY(Cursor), Canvas.SizeX - 1, CalcScaleY(Cursor + Size))
        Else
            GetCanvas = Canvas.NewCanvas(CInt(Pos), CalcScaleY(Cursor), Canvas.SizeX - 1, Canvas.SizeY - 1)
        End If
        ' Without Flush, the same rows can be handed out again by the next call.
        If Flush Then
            Cursor += Size
            Size = 0
        End If
    End Function
    Public Overridable Function CalcScaleX(ByVal Size As Integer) As Integer

    End Function
    Public Overridable Function CalcScaleY(ByVal Size As Integer) As Integer

    End Function
    ''' <summary>
    ''' Text sits on the top edge of the inner Canvas and is bottom-aligned, so it lands in the top
    ''' margin. Align -1, 0 and 1 mean left, centre and right; any other value draws nothing.
    ''' </summary>
    Public Overridable Sub WriteHeader(ByVal Text As String, Optional ByVal Align As Integer = 0)
        With Canvas
            Select Case Align
                Case -1
                    Me.Text(Text, .AreaX1, .AreaY1, ColorBlack.NewColor(1, System.Drawing.ContentAlignment.BottomLeft, 0, False, True), 0, 0)
                Case 0
                    Me.Text(Text, CInt((.AreaX1 + .AreaX2) / 2), .AreaY1, ColorBlack.NewColor(1, System.Drawing.ContentAlignment.BottomCenter, 0, False, True), 0, 0)
                Case 1
                    Me.Text(Text, .AreaX2, .AreaY1, ColorBlack.NewColor(1, System.Drawing.ContentAlignment.BottomRight, 0, False, True), 0, 0)
            End Select
        End With
    End Sub
    ''' <summary>
    ''' The mirror of WriteHeader: text is top-aligned on the bottom edge, so it hangs into the
    ''' bottom margin.
    ''' </summary>
    Public Overridable Sub WriteFooter(ByVal Text As String, Optional ByVal Align As Integer = 0)
        With Canvas
            Select Case Align
                Case -1
                    Me.Text(Text, .AreaX1, .AreaY2, ColorBlack.NewColor(1, System.Drawing.ContentAlignment.TopLeft, 0, False, True), 0, 0)
                Case 0
                    Me.Text(Text, CInt((.AreaX1 + .AreaX2) / 2), .AreaY2, ColorBlack.NewColor(1, System.Drawing.ContentAlignment.TopCenter, 0, False, True), 0, 0)
                Case 1
                    Me.Text(Text, .AreaX2, .AreaY2, ColorBlack.NewColor(1, System.Drawing.ContentAlignment.TopRight, 0, False, True), 0, 0)
            End Select
        End With
    End Sub
    Public Overridable Function NewImage(ByVal Canvas As cCanvas) As cCanvas
        ' The bitmap is twice the canvas size on each axis.
        Return New cBitmap(Canvas.SizeX * 2, Canvas.SizeY * 2)
    End Function
    ''' <summary>
    ''' Image must be a cBitmap, such as one from NewImage, or the cast fails. It is disposed after
    ''' framing and can't be reused.
    ''' </summary>
    Public Overridable Sub DrawImage(ByVal Image As cCanvas, ByVal Canvas As cCanvas)
        Dim bmp As cBitmap = CType(Image, cBitmap)
        Canvas.FrameImage(bmp)
        bmp.Dispose()
    End Sub
    Public Sub BlockList(ByVal List As cList, Optional ByVal Title As String = Nothing, Optional ByVal Pos As Double = 0, Optional ByVal Fill As Boolean = True)
        BlockText(Title)
        ' Fill defaults to True here but to False in List, so the last column stretches to the
        ' page width.
        Me.List(List, Pos, Fill)
    End Sub
    Public Overridable Sub BlockText(ByVal Title As String, Optional ByVal Pos As Double = 0, Optional ByVal Feed As Boolean = True)
        ' In VB a Nothing string compares equal to "", so Nothing also skips the title row.
        If Title <> "" Then
            With GetCanvas(1, Pos, Feed)
                .FrameText2(Title, System.Drawing.ContentAlignment.MiddleLeft, Nothing)
            End With
        End If
    End Sub
    Public Sub List(ByVal List As cList, Optional ByVal Pos As Double = 0, Optional ByVal Fill As Boolean = False)
        ' A table with no data columns or no data rows draws nothing and leaves Cursor alone.
        If List.CountX = 0 Or List.CountY = 0 Then Exit Sub

        Dim lx As Integer
        Dim ly As Integer

        Dim yc As Integer

        Dim rx As Integer
        Dim cx As Integer
        Dim cy As Integer

        PageY = 0

        ' lx and ly are the top-left of the current band in layout units. The first band starts at
        ' the cursor, offset by Pos of the width.
        lx = CInt(Pos * LengthX)
        ly = Cursor

        Dim sizex As New List(Of Integer)
        Dim szx As Integer = CalcSizeX(List, sizex)
        If Fill Then
            ' The last column absorbs the gap between the scaled inner width and the natural
            ' total.
            sizex(sizex.Count - 1) += (CalcScaleX(LengthX) - szx)
        End If

        Dim cellx As New List(Of Integer)
        Dim celly As New List(Of Integer)

        Dim nowrow As Boolean = True

        ' Step 0 means yc moves only by the number of rows each band placed, cy.
        For yc = 0 To List.CountY - 1 Step 0
            ' A row band after the first starts a new vertical page only when the previous band
            ' filled the width. Otherwise it continues at the same ly, to the right of the last
            ' band, on the same page.
            If yc <> 0 And nowrow Then
                PageY += 1
                NewPage()

                lx = 0
                ly = 0
            End If

            cy = CalcCellY(List, celly, yc, LengthY - ly)
            ' If no data row fits below a band already on the page, it retries once at the top of
            ' a new page.
            If cy = 0 And ly <> 0 Then
                NewPage()
                ly = 0
                cy = CalcCellY(List, celly, yc, LengthY - ly)
            End If

            PageX = 0

            For rx = 0 To List.CountX - 1 Step 0
                ' Each further column band of the same rows gets its own page at the same ly, and
                ' PageX counts them.
                If rx <> 0 Then
                    PageX += 1
                    NewPage()

                    lx = 0
                End If

                Dim lx2 As Integer = 0
                cx = CalcCellX(List, cellx, sizex, rx, LengthX - lx, lx2)
                DrawList(lx, ly, List, cellx, celly, rx, yc)

                rx += cx
                ' lx is in layout units and lx2 in scaled ones, so the band's width is turned back
                ' into layout units (rounded up) before it moves the next band along.
                lx += CInt(Math.Ceiling((lx2 + 2) * LengthX / CalcScaleX(LengthX)))

                ' nowrow becomes true once the advanced origin plus this band's scaled width
                ' reaches the scaled page width.
                nowrow = CalcScaleX(lx) + lx2 >= CalcScaleX(LengthX)
            Next

            yc += cy

            ' The band used its data rows plus the repeated title rows.
            Cursor += (cy + List.TitleCountY)
        Next

        ' Resetting the band indices makes FooterListPage read X:1 Y:1 outside a table.
        PageX = 0
        PageY = 0
    End Sub
    ''' <summary>
    ''' Fills Size with scaled widths, title columns first and then data columns, and returns their
    ''' sum. The "00" prefix pads each text by two digits. A data column is the widest of its scaled
    ''' declared Size, its column titles and each cell's title, value and unit together.
    ''' </summary>
    Function CalcSizeX(ByVal List As cList, ByVal Size As List(Of Integer), Optional ByVal Fill As Boolean = False) As Integer
        Dim sz As Integer
        Dim x, y As Integer
        Dim tx, ty, tty As Integer

        Size.Clear()

        For ty = 0 To List.TitleCountX - 1
            tty = 0
            For y = 0 To List.CountY - 1
                tty = Max(tty, TextSizeX("00" & List.TitleY(ty, y)))
            Next
            Size.Add(tty)
            sz += tty
        Next

        For x = 0 To List.CountX - 1
            tx = 0
            tx = Max(tx, CalcScaleX(CInt(List.Columns(x).Size)))

            For ty = 0 To List.TitleCountY - 1
                tx = Max(tx, TextSizeX("00" & List.TitleX(x, ty)))
            Next
            For y = 0 To List.CountY - 1
                tx = Max(tx, TextSizeX("00" & List.Cell(x, y).Title & List(x, y) & List.Cell(x, y).Unit))
            Next

            Size.Add(tx)
            sz += tx
        Next

        Return sz
    End Function
    ''' <summary>
    ''' CellX receives cumulative boundaries starting at 0. Title columns come first, then as
    ''' many data columns from px as fit within the scaled limit, and at least one. Example: title width 20, data
    ''' widths 30, 30, 30 and a limit that scales to 70 give 0, 20, 50, and 1 is returned.
    ''' </summary>
    Function CalcCellX(ByVal List As cList, ByVal CellX As List(Of Integer), ByVal SizeX As List(Of Integer), ByVal px As Integer, ByVal LengthX As Integer, ByRef LenX2 As Integer) As Integer
        Dim x As Integer
        Dim i As Integer

        CellX.Clear()
        ' The first boundary is 0, so boundary k+1 minus boundary k is the width of column k.
        CellX.Add(x)

        For i = 0 To List.TitleCountX - 1
            x += SizeX(i)
            CellX.Add(x)
        Next

        For i = px To List.CountX - 1
            ' Data widths are offset by TitleCountX because CalcSizeX stores the title columns
            ' first.
            x += SizeX(i + List.TitleCountX)
            ' The CalcCellX > 0 test lets one data column through even when it alone is wider than
            ' the limit.
            If x > CalcScaleX(LengthX) AndAlso CalcCellX > 0 Then Exit For
            CellX.Add(x)
            CalcCellX += 1
        Next
        LenX2 = x
    End Function
    ''' <summary>
    ''' Each row is one layout unit high. CellY gets scaled boundaries for the title rows and then
    ''' for as many data rows from py as fit within LengthY, and the count of data rows is returned,
    ''' which can be 0. Example: one title row, LengthY 5 and enough rows gives four data rows and
    ''' boundaries at scaled 0 to 5.
    ''' </summary>
    Function CalcCellY(ByVal List As cList, ByVal CellY As List(Of Integer), ByVal py As Integer, ByVal LengthY As Integer) As Integer
        Dim y As Integer
        Dim i As Integer

        CellY.Clear()
        CellY.Add(CalcScaleY(y))

        For i = 0 To List.TitleCountY - 1
            y += 1
            CellY.Add(CalcScaleY(y))
        Next

        For i = py To List.CountY - 1
            y += 1
            If y > LengthY Then Exit For
            CellY.Add(CalcScaleY(y))
            CalcCellY += 1
        Next
    End Function
    Public Overridable Sub DrawList(ByVal PosX As Integer, ByVal PosY As Integer, ByVal List As cList, ByVal CellX As List(Of Integer), ByVal CellY As List(Of Integer), ByVal px As Integer, ByVal py As Integer, Optional ByVal WorkX As Integer = 0)
        ' ct's origin is the band's scaled top-left, so CellX and CellY, which start at 0, are
        ' relative to it.
        Dim ct As cCanvas = Canvas.NewCanvas(CalcScaleX(PosX), CalcScaleY(PosY), Canvas.AreaX2, Canvas.AreaY2)
        DrawMesh(ct, List, CellX, CellY)

        ' CellX holds title plus data columns plus one boundaries, so tx is the exclusive end
        ' column. Example: one title column, two data columns and px 4 give a count of 4 and tx 6,
        ' drawing columns 4 and 5. ty works the same way.
        Dim tx As Integer = CellX.Count - List.TitleCountX + px - 1
        Dim ty As Integer = CellY.Count - List.TitleCountY + py - 1

        For x As Integer = px To tx - 1
            For y As Integer = 0 To List.TitleCountY - 1
                Dim cx As Integer = x - px + List.TitleCountX
                Dim x1 As Integer = CellX(cx)
                Dim x2 As Integer = CellX(cx + 1)
                Dim y1 As Integer = CellY(y)
                Dim y2 As Integer = CellY(y + 1)
                With ct
                    .BoxText2(List.TitleX(x, y), x1, y1, x2, y2, Nothing, 0)
                End With
            Next
        Next
        For x As Integer = 0 To List.TitleCountX - 1
            For y As Integer = py To ty - 1
                Dim x1 As Integer
                Dim x2 As Integer
                Dim y1 As Integer
                Dim y2 As Integer
                Dim cy As Integer = y - py + List.TitleCountY
                x1 = CellX(x)
                x2 = CellX(x + 1)
                y1 = CellY(cy)
                y2 = CellY(cy + 1)
                With ct
                    .BoxText2(List.TitleY(x, y), x1, y1, x2, y2, Nothing, 0)
                End With
            Next
        Next

        For x As Integer = px To tx - 1
            Dim uw As Integer = 0
            Dim uws As Integer = 0
            For y As Integer = py To ty - 1
                uw = Max(uw, TextSizeX(List.Cell(x, y).Title))
                ' uws is the widest unit text in this column on this band, so every cell keeps the
                ' same unit strip.
                uws = Max(uws, TextSizeX(List.Cell(x, y).Unit))
            Next

            For y As Integer = py To ty - 1
                Dim x1 As Integer
                Dim x2 As Integer
                Dim y1 As Integer
                Dim y2 As Integer
                Dim tex As String

                Dim cx As Integer = x - px + List.TitleCountX
                x1 = CellX(cx)
                x2 = CellX(cx + 1)
                Dim cy As Integer = y - py + List.TitleCountY
                y1 = CellY(cy)
                y2 = CellY(cy + 1)

                With ct
                    If isObject(List.Back(x, y)) Then
                        .Box(x1, y1, x2, y2, New cColor(List.Back(x, y)), True)
                    End If
                    tex = List.Cell(x, y).Title & List(x, y)
                    ' With no units the text is inset 2 on each side. Otherwise the unit is drawn
                    ' in the right uws+2 with alignment -1, and the value stops 2 further left.
                    If uws = 0 Then
                        .BoxText2(tex, x1 + 2, y1, x2 - 2, y2, New cColor(List.Color(x, y)), List.Align(x, y))
                    Else
                        .BoxText2(tex, x1, y1, x2 - uws - 2 - 2, y2, New cColor(List.Color(x, y)), List.Align(x, y))
                        .BoxText2(List.Cell(x, y).Unit, x2 - uws - 2, y1, x2, y2, New cColor(List.Color(x, y)), -1)
                    End If
                End With
            Next
        Next
    End Sub
    ''' <summary>
    ''' Draws the outer frame plus one line per cell boundary. For boundaries inside the title
    ''' columns the vertical lines start below the column-title rows. For boundaries inside the
    ''' title rows the horizontal lines start right of the row-title columns. This keeps the
    ''' top-left corner block undivided. With only one title column and one title row, every inner
    ''' line is full length.
    ''' </summary>
    Public Sub DrawMesh(ByVal Canvas As cCanvas, ByVal List As cList, ByVal CellX As List(Of Integer), ByVal CellY As List(Of Integer))
        Dim x, y As Integer
        Dim u, v As Integer
        Dim i, j As Integer
        With Canvas
            x = CellX(CellX.Count - 1)
            y = CellY(CellY.Count - 1)
            u = CellX(List.TitleCountX)
            v = CellY(List.TitleCountY)
            .Line(0, 0, x, 0, Nothing, False)
            .Line(0, 0, 0, y, Nothing, False)
            For j = 1 To CellX.Count - 1
                i = CellX(j)
                v = IIf(j > List.TitleCountX - 1, 0, v)
                .Line(i, v, i, y, Nothing, False)
            Next
            For j = 1 To CellY.Count - 1
                v = IIf(j > List.TitleCountY - 1, 0, u)
                i = CellY(j)
                .Line(v, i, x, i, Nothing, False)
            Next
            .Line(x, 0, x, y, Nothing, False)
            .Line(0, y, x, y, Nothing, False)
        End With
    End Sub
    Public Overridable Sub Horizontal()
        ' Swaps only the layout lengths; the areas and Canvas that Start set up are left as they
        ' are.
        Swap(LengthX, LengthY)
    End Sub
    Public Sub FooterPage()
        WriteFooter("(" & Page & "/" & Count & ")")
    End Sub
    Public Sub FooterListPage()
        WriteFooter("(" & Page & "/" & Count & ")  X:" & (PageX + 1) & " Y:" & (PageY + 1))
    End Sub
    Public Sub FooterDate()
        ' Right-aligned. The "/" in the custom format is the current culture's date separator.
        WriteFooter(Resource.msg.PrintDateTitle & Format(DateTime, "yyyy/MM/dd HH:mm:ss"), 1)
    End Sub
End Class
