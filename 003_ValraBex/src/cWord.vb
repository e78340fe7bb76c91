' Renders cPaper drawing calls into a visible Word document through late-bound COM automation. The
' constructor starts Word and opens a document with zero margins. NewPage pads the page with empty
' paragraphs and stores the last paragraph's range in PageRange, which DrawLine, DrawText and
' DrawBitmap use as the anchor for the shapes they add. DrawList adds more paragraphs up to its
' target line and inserts a Word table there. ListLine is the shared count of paragraphs on the
' current page, so NewPage and DrawList must keep it in step; the size and scale functions turn
' layout units into points.
Option Explicit On

Imports System.Drawing
Imports System.IO
Imports System.Text


Public Class cWord
    Inherits cPaper
    ''-------------------------------------------------------------------------------------------------------
    ''Word初期化
    Public Word As Object
    Public Document As Object

    ''-------------------------------------------------------------------------------------------------------
    ''Wordデータ
    Public ListLine As Integer = -1
    ''' <summary>
    ''' Anchor for every shape added later; NewPage updates it, DrawList does not.
    ''' </summary>
    Public PageRange As Object
    ''' <summary>
    ''' Base point size; the font size and text size estimates multiply it by the colour's Size.
    ''' </summary>
    Public FontSize As Double = 8

    ''-------------------------------------------------------------------------------------------------------
    ''初期化
    Public Sub New(ByVal Margin As ActionPaper, ByVal DateTime As Date, ByVal Count As Integer)
        MyBase.New(Margin, DateTime, Count)
        ''-------------------------------------------------------------------------------------------------------
        ''Wordファイル生成
        Word = CreateObject("Word.Application")
        Word.Visible = True
        Document = Word.Documents.Add
        ''-------------------------------------------------------------------------------------------------------
        ''余白設定
        With Word.ActiveDocument
            ' ActiveDocument is the document just created by Documents.Add, so these margins apply
            ' to it.
            .PageSetup.LeftMargin = 0
            .PageSetup.TopMargin = 0
            .PageSetup.RightMargin = 0
            .PageSetup.BottomMargin = 0
        End With
    End Sub
    ''-------------------------------------------------------------------------------------------------------
    ''座標計算
    Public Function CalcDX(ByVal Pos As Integer) As Integer
        ' Positions pass through unchanged and are used directly as points.
        Return Pos
    End Function
    Public Function CalcDY(ByVal Pos As Integer) As Integer
        Return Pos
    End Function
    Public Function CalcRGB(ByVal Color As cColor) As Integer
    End Function

    ''-------------------------------------------------------------------------------------------------------
    ''直線生成
    Public Overrides Sub DrawLine(ByVal px() As Double, ByVal py() As Double, ByVal Color As cColor, ByVal Fill As Boolean, ByVal Offset As Point, ByVal Clip As Rectangle)
        ''-------------------------------------------------------------------------------------------------------
        ''直線生成
        Dim px0 As Double = px(0)
        ' px and py need at least one point; n points give n-1 segments, and a single point draws
        ' nothing.
        Dim py0 As Double = py(0)
        Dim Shape As Object
        For i As Integer = 1 To px.Count - 1
            ' Both ends are moved up by the scaled MarginY, e.g. MarginY 3 gives CInt(38.4) = 38
            ' points.
            Shape = Document.Shapes.AddLine(CalcDX(CInt(px0 + Offset.X)), CalcDY(CInt(py0 + Offset.Y)) - CalcScaleY(MarginY), CalcDX(CInt(px(i) + Offset.X)), CalcDY((CInt(py(i) + Offset.Y - CalcScaleY(MarginY)))), Anchor:=PageRange)
            ''-------------------------------------------------------------------------------------------------------
            ''色設定
            If isObject(Color) Then
                Dim ConvColor As Color = ValraBex.basColor.ConvColor(Color.Color)
                Shape.Line.ForeColor = RGB(ConvColor.R, ConvColor.G, ConvColor.B)
            End If
            ' The end of this segment becomes the start of the next, so the segments join.
            px0 = px(i)
            py0 = py(i)
        Next
    End Sub

    ''' <summary>
    ''' Turns an anchor point into the box's top-left corner; e.g. MiddleRight with px=100, py=50,
    ''' sx=40, sy=10 gives px=60, py=45, while Left and Top leave values unchanged.
    ''' </summary>
    Public Sub CalcAlign(ByRef px As Integer, ByRef py As Integer, ByVal sx As Integer, ByVal sy As Integer, ByVal Align As ContentAlignment)
        ''-------------------------------------------------------------------------------------------------------
        ''位置計算設定
        If New ContentAlignment() {ContentAlignment.TopCenter, ContentAlignment.BottomCenter, ContentAlignment.MiddleCenter}.Contains(Align) Then
            ' CInt rounds halves to even: px=100, sx=7 gives 96.5, which becomes 96.
            px = CInt(px - sx / 2)
        ElseIf New ContentAlignment() {ContentAlignment.TopRight, ContentAlignment.MiddleRight, ContentAlignment.BottomRight}.Contains(Align) Then
            px -= sx
        End If
        If New ContentAlignment() {ContentAlignment.MiddleLeft, ContentAlignment.MiddleCenter, ContentAlignment.MiddleRight}.Contains(Align) Then
            py = CInt(py - sy / 2)
        ElseIf New ContentAlignment() {ContentAlignment.BottomLeft, ContentAlignment.BottomCenter, ContentAlignment.BottomRight}.Contains(Align) Then
            py -= sy
        End If
    End Sub

    ''-------------------------------------------------------------------------------------------------------
    ''文字描画
    Public Overrides Sub DrawText(ByVal Text As String, ByVal px As Integer, ByVal py As Integer, ByVal Color As cColor, ByVal Offset As Point, ByVal Clip As Rectangle)
        ''-------------------------------------------------------------------------------------------------------
        ''テキスト描画
        px = CalcDX(px + Offset.X)
        Dim Shapes As Object
        ' Color must not be Nothing here, because Color.Align and Color.Size are read directly
        ' below; size is taken before alignment, which needs it.
        Dim sx As Integer = TextSizeX(Text, Color)
        py = CalcDY(py + Offset.Y)
        Dim sy As Integer = TextSizeY(Text, Color)
        CalcAlign(px, py, sx, sy, Color.Align)
        ' The margin shift comes after alignment, so alignment works in unshifted coordinates.
        py -= CalcScaleY(MarginY)

        ' The box is raised 8 points and made 1.5 times wider and twice as tall as the estimate,
        ' so text that runs past the estimate is not cut off; e.g. sx=8, sy=8 gives a 12 by 16
        ' box.
        Shapes = Document.Shapes.AddTextBox(1, px, py - 8, sx * 1.5, sy * 2, Anchor:=PageRange)
        With Shapes
            ' Zero inner margins and no fill or border leave only the text visible, starting at
            ' the box edge.
            .TextFrame.MarginLeft = 0
            .TextFrame.MarginRight = 0
            .TextFrame.MarginTop = 0
            .TextFrame.MarginBottom = 0
            .Fill.Visible = False
            .Line.Visible = False
            .TextFrame.textRange.text = Text
            .TextFrame.textRange.Font.Size = FontSize * Color.Size
        End With
    End Sub
    ''-------------------------------------------------------------------------------------------------------
    ''画像
    Public Overrides Sub DrawBitmap(ByVal Bitmap As cBitmap, ByVal px As Integer, ByVal py As Integer, ByVal sx As Integer, ByVal sy As Integer, ByVal Offset As Point)
        ''-------------------------------------------------------------------------------------------------------
        ''画像生成
        Dim File As String = WorkPath("Office.image")
        ' Every call writes the same work file, overwriting the previous image.
        Bitmap.Save(File)
        ' Unlike lines and text, the top is not shifted by the scaled MarginY.
        Dim Bmp As Object = Document.Shapes.Addpicture(File, True, True, Left:=CalcDX(px + Offset.X), top:=CalcDY(py + Offset.Y), width:=sx, height:=sy, Anchor:=PageRange)
        With Bmp
            .WrapFormat.Type = 3
        End With
    End Sub

    ''-------------------------------------------------------------------------------------------------------
    ''改ページ処理
    Public Overrides Sub NewPage()
        ' Without a document only the base page handling runs.
        If isObject(Document) Then
            Dim Line As Object
            Dim Para As Object
            If ListLine <> -1 Then
                ''-------------------------------------------------------------------------------------------------------
                ''印字済み改行
                For j As Integer = ListLine To 65
                    Line = Document.Paragraphs.Add
                    Line.DisableLineHeightGrid = True
                    PageRange = Line.Range
                    ListLine += 1
                Next
            End If
            ''-------------------------------------------------------------------------------------------------------
            ''印字改行
            ListLine = 0
            ' Adds MarginY+1 paragraphs for the top margin and moves PageRange to the last one,
            ' e.g. MarginY 3 leaves ListLine at 4.
            For j As Integer = ListLine To MarginY
                Para = Document.Paragraphs.Add
                Para.DisableLineHeightGrid = True
                PageRange = Para.Range
                ListLine += 1
            Next
        End If
        MyBase.NewPage()
    End Sub

    ''-------------------------------------------------------------------------------------------------------
    ''一覧印字
    Public Overrides Sub DrawList(ByVal PosX As Integer, ByVal PosY As Integer, ByVal List As cList, ByVal CellX As List(Of Integer), ByVal CellY As List(Of Integer), ByVal px As Integer, ByVal py As Integer, Optional ByVal WorkX As Integer = 0)
        ''-------------------------------------------------------------------------------------------------------
        ''一覧印字
        With Document
            Dim Para As Object = Nothing
            ' This loop must run at least once so that Para is set, so its upper bound is never
            ' less than ListLine.
            For i As Integer = ListLine To System.Math.Max(ListLine, CInt(PosY + MarginY))
                Para = Document.Paragraphs.Add
                Para.DisableLineHeightGrid = True
                ListLine += 1
            Next
            ListLine -= 1
            ' This local hides the PageRange field, so shapes drawn later still anchor to the
            ' range set by NewPage.
            Dim PageRange As Object = Para.Range
            ' Title rows and columns come first, followed by the data grid.
            Dim Tab As Object = .Tables.Add(PageRange, NumRows:=List.CountY + List.TitleCountY, NumColumns:=List.CountX + List.TitleCountX)
            With Tab
                ''-------------------------------------------------------------------------------------------------------
                ''テーブル作成
                .Rows.HorizontalPosition = CalcDX(CalcScaleX(PosX + MarginX))
                .Rows.HeightRule = 2
                .Rows.Height = 12.4
                For Line As Integer = 1 To .Rows.count
                    With .rows(Line)
                        .Range.ParagraphFormat.DisableLineHeightGrid = True
                    End With
                Next
                Dim Cell As Object
                ' CellX holds column edges; {0, 30, 80} makes column 1 30 wide and column 2 50
                ' wide. It may hold at most one entry more than the column count.
                For Position As Integer = 1 To CellX.Count - 1
                    Cell = .columns(Position)
                    Cell.width = CellX(Position) - CellX(Position - 1)
                Next
                Dim Range As Object
                ''-------------------------------------------------------------------------------------------------------
                ''項目印字
                For Position As Integer = 0 To List.CountY - 1
                    ' Word cells are 1-based; only the first title column is filled, placed below
                    ' the title rows.
                    Range = .cell(Position + List.TitleCountY + 1, 1)
                    Range.range.text = List.TitleY(0, Position)
                    Range.range.ParagraphFormat.Alignment = 1
                Next
                For Position As Integer = 0 To List.CountX - 1
                    For Line As Integer = 0 To List.TitleCountY - 1
                        ' Title text is centred here, while data cells keep the table's default
                        ' alignment.
                        Range = .cell(Line + 1, Position + List.TitleCountX + 1)
                        Range.range.text = List.TitleX(Position, Line)
                        Range.range.ParagraphFormat.Alignment = 1
                    Next
                    For Ln As Integer = 0 To List.CountY - 1
                        Range = .cell(Ln + List.TitleCountY + 1, Position + List.TitleCountX + 1)
                        ' The list is indexed column first, then row.
                        Range.range.text = List(Position, Ln)
                    Next
                Next
            End With
        End With
    End Sub
    ''-------------------------------------------------------------------------------------------------------
    ''テキストサイズ取得
    Public Overrides Function TextSizeX(Optional ByVal Text As String = "0", Optional ByVal Color As cColor = Nothing) As Integer
        ' Width estimate: each byte in code page 932 counts half the font size, so a double-byte
        ' character counts a full one; e.g. two single-byte characters at Size 1 give 8. Nothing
        ' becomes an empty string and gives 0.
        Return CInt(FontSize * Encoding.GetEncoding(932).GetBytes(Text & "").Length * GetColor(Color).Size / 2)
    End Function

    Public Overrides Function TextSizeY(Optional ByVal Text As String = "0", Optional ByVal Color As cColor = Nothing) As Integer
        ' Height depends only on font size, not on the text.
        Return CInt(FontSize * GetColor(Color).Size)
    End Function
    Public Overrides Function CalcScaleX(ByVal Size As Integer) As Integer
        ' One horizontal layout unit is 13.2 points.
        Return CInt(Size * 13.2)
    End Function

    Public Overrides Function CalcScaleY(ByVal Size As Integer) As Integer
        ' One vertical layout unit is 12.8 points, used for the margin shift in DrawLine and
        ' DrawText.
        Return CInt(Size * 12.8)
    End Function

End Class
