''' <summary>
''' Renders report drawing calls into a PDF file that is held in memory until disposal. Create
''' builds the shared font, resource and page-tree objects as cPDFItem instances. Each NewPage adds
''' a page dictionary plus a content object, and DrawLine, DrawText and DrawBitmap append operators
''' to the current content object through PDFPage. Callers give y measured downward from the top,
''' and CalcDY flips it into PDF's upward axis. Dispose fills the page tree, adds the catalog, and
''' only then opens Path and writes every object, the cross-reference table and the trailer, so all
''' drawing must be finished before it runs.
''' </summary>
Public Class cPDF
    Inherits cPaper
    Implements IDisposable

    Public Path As String
    Public Info As cPDFItem
    Public PDFParent As cPDFItem
    Public BaseFont As cPDFItem
    Public FontMetric As cPDFItem
    Public DescendentFont As cPDFItem
    Public Resource As cPDFItem
    Public Catalog As cPDFItem

    ''' <summary>
    ''' Every object in creation order; because object numbers are also handed out in creation
    ''' order, position k holds object k+1, which the xref table in Dispose depends on.
    ''' </summary>
    Public Items As New List(Of cPDFItem)
    ''' <summary>
    ''' Page dictionaries in page order; Dispose lists them as the page tree's /Kids.
    ''' </summary>
    Public Pages As New List(Of cPDFItem)
    ''' <summary>
    ''' Next object number to hand out; it starts at 1 because entry 0 of the xref table is the
    ''' reserved free entry.
    ''' </summary>
    Public ObjectNumber As Integer = 1
    ''' <summary>
    ''' Suffix for the next /ImN image name, so each DrawBitmap call gets a distinct resource name.
    ''' </summary>
    Public ImageNumber As Integer
    Public Stream As IO.FileStream
    ''' <summary>
    ''' Base glyph sizes and line width, each multiplied by Color.Size at draw time.
    ''' </summary>
    Public FontSizeX As Double = 8
    Public FontSizeY As Double = 8
    Public LineSize As Double = 0.5
    ''' <summary>
    ''' Holds the content-stream object returned by NewPDFPage, not the page dictionary, so NewPage
    ''' must run before any Draw call or the With blocks act on Nothing.
    ''' </summary>
    Public PDFPage As cPDFItem
    ''' <summary>
    ''' Page size in PDF units, used for /MediaBox and for the y flip in CalcDY.
    ''' </summary>
    Public PaperSizeX As Integer = 595
    Public PaperSizeY As Integer = 842

    Sub New(ByVal Path As String, ByVal Margin As ActionPaper, ByVal DateTime As DateTime, ByVal Count As Integer)
        MyBase.New(Margin, DateTime, Count)
        Create(Path, "Printout", "ReportWriter")
    End Sub

    Sub Create(ByVal Path As String, ByVal Title As String, ByVal Author As String)
        Me.Path = Path
        Info = New cPDFItem(Me)
        With Info
            ' Goes through the DateTime overload, which keeps only the date part.
            .Item("/CreationDate", Now)
            .Item("/Title", Title)
            .Item("/Author", Author)
        End With
        ' Construction order fixes the object numbers: Info 1, FontMetric 2, DescendentFont 3,
        ' BaseFont 4, Resource 5, PDFParent 6.
        FontMetric = New cPDFItem(Me)
        With FontMetric
            .Item("/Type /FontDescriptor")
            .Item("/FontName /#82l#82r#83S#83V#83b#83N")
            .Item("/Flags 39")
            .Item("/FontBBox [ -150 -147 1100 853 ]")
            .Item("/MissingWidth 507")
            .Item("/StemV 92")
            .Item("/StemH 92")
            .Item("/ItalicAngle 0")
            .Item("/CapHeight 853")
            .Item("/XHeight 597")
            .Item("/Ascent 853")
            .Item("/Descent -147")
            .Item("/Leading 0")
            .Item("/MaxWidth 1000")
            .Item("/AvgWidth 507")
            .Item("/Style << /Panose <0805020B0609000000000000> >>")
        End With
        DescendentFont = New cPDFItem(Me)
        With DescendentFont
            .Item("/Type /Font")
            .Item("/Subtype /CIDFontType2")
            .Item("/BaseFont /#82l#82r#83S#83V#83b#83N")
            .Item("/WinCharSet 128")
            .Item("/FontDescriptor " & FontMetric.Ref)
            .Item("/CIDSystemInfo")
            .Item("<<")
            .Item("  /Registry(Adobe)")
            .Item("  /Ordering(Japan1)")
            .Item("  /Supplement 2")
            .Item(">>")
            .Item("/DW 1000")
            .Item("/W [")
            .Item("  231 389 500")
            .Item("  631 631 500")
            .Item("]")
        End With
        BaseFont = New cPDFItem(Me)
        With BaseFont
            .Item("/Type /Font")
            .Item("/Subtype /Type0")
            .Item("/BaseFont /#82l#82r#83S#83V#83b#83N")
            .Item("/DescendantFonts [ " & DescendentFont.Ref() & " ]")
            ' Text is later written as Shift-JIS bytes (code page 932), and this encoding tells
            ' the reader how to map those bytes to glyphs.
            .Item("/Encoding /90ms-RKSJ-H")
        End With
        Resource = New cPDFItem(Me)
        With Resource
            .Item("/ProcSet [ /PDF /Text ]")
            ' Every page points to this one resource dictionary, so font F1 and every image added
            ' by DrawBitmap are available on all pages.
            .Item("/Font << /F1 " & BaseFont.Ref & " >>")
        End With
        ' Created empty so that each page can embed its reference; Dispose fills in its keys once
        ' all pages are known.
        PDFParent = New cPDFItem(Me)
    End Sub

    Sub Dispose() Implements System.IDisposable.Dispose
        With PDFParent
            .Item("/Type /Pages")
            Dim Text As String = ""
            Dim Item As cPDFItem
            ' Builds a space-separated reference list, e.g. two pages numbered 8 and 10 give " 8 0
            ' R 10 0 R".
            For Each Item In Pages
                Text &= " " & Item.Ref()
            Next Item
            .Item("/Kids [ " & Text & " ]")
            .Item("/Count " & Pages.Count)
            .Item("/MediaBox [ 0 0 " & PaperSizeX & " " & PaperSizeY & " ]")
        End With
        ' The catalog has to be created before the write loop so that it is in Items and receives
        ' an xref entry.
        Catalog = New cPDFItem(Me)
        With Catalog
            .Item("/Type /Catalog")
            .Item("/Pages " & PDFParent.Ref)
        End With
        Stream = New IO.FileStream(Path, IO.FileMode.Create, IO.FileAccess.Write)
        WriteText("%PDF-1.2")
        WriteText("")
        'è∆çáÉåÉRÅ[Éhä‹Çﬁ
        For Each Item As cPDFItem In Items
            Item.Write(Me)
        Next Item
        ' Byte offset where the xref section starts, which is written after startxref.
        Dim Pos As Integer = Stream.Length
        ' One entry per object plus the free entry 0; with six objects Size is 7.
        Dim Size As Integer = Items.Count + 1
        WriteText("xref")
        WriteText("0 " & Size)
        WriteText("0000000000 65535 f")
        For Each Item As cPDFItem In Items
            ' Each offset was recorded by cPDFItem.Write and is zero-padded to ten digits, with
            ' generation 0 and status n.
            WriteText(Format(Item.Count, "0000000000") & " 00000 n")
        Next
        WriteText("trailer")
        WriteText("<<")
        WriteText("  /Root " & Catalog.Ref)
        WriteText("  /Info " & Info.Ref)
        WriteText("  /Size " & Size)
        WriteText(">>")
        WriteText("startxref")
        WriteText(Pos)
        WriteText("%%EOF")
        Stream.Close()
    End Sub

    Private Function CalcDX(ByVal px As Double) As Double
        Return px
    End Function

    Private Function CalcDY(ByVal py As Double) As Double
        ' Flips top-down coordinates to PDF's bottom-up ones, e.g. py 100 becomes 742 when
        ' PaperSizeY is 842.
        Return PaperSizeY - py
    End Function

    Private Sub AddClip(ByVal Clip As Rectangle)
        ' A zero-width rectangle means no clipping; otherwise the path traces the rectangle's four
        ' corners and "W n" makes it the clip without painting it.
        If Clip.Width <> 0 Then
            With PDFPage
                .AddStream(CalcDX(Clip.X) & " " & CalcDY(Clip.Y) & " m")
                .AddStream(CalcDX(Clip.X + Clip.Width - 1) & " " & CalcDY(Clip.Y) & " l")
                .AddStream(CalcDX(Clip.X + Clip.Width - 1) & " " & CalcDY(Clip.Y + Clip.Height - 1) & " l")
                .AddStream(CalcDX(Clip.X) & " " & CalcDY(Clip.Y + Clip.Height - 1) & " l")
                .AddStream("W n")
            End With
        End If
    End Sub

    Public Overrides Sub DrawLine(ByVal px() As Double, ByVal py() As Double, ByVal Color As cColor, _
            ByVal Fill As Boolean, ByVal Offset As Point, ByVal Clip As Rectangle)
        With PDFPage
            ' The q/Q pair keeps the translation, clip, width and colour from leaking into later
            ' drawing.
            .AddStream("q")
            ' Offset.Y is negated because page y runs upward after the flip.
            .AddStream("1 0 0 1 " & Offset.X & " " & 0 - Offset.Y & " cm")
            AddClip(Clip)
            ' For example, LineSize 0.5 with Color.Size 2 gives a 1-unit stroke.
            .AddStream((LineSize * Color.Size) & " w")
            ' Sets both the fill and the stroke colour, so the same colour is used whether Fill is
            ' true or false.
            .AddColor(ConvColor(Color.Color), "rg")
            .AddColor(ConvColor(Color.Color), "RG")
            ' px and py must be parallel arrays with at least one point; the first point starts
            ' the path and each later one adds a segment.
            .AddStream(CalcDX(px(0)) & " " & CalcDY(py(0)) & " m")
            For i As Integer = 1 To px.Count - 1
                .AddStream(CalcDX(px(i)) & " " & CalcDY(py(i)) & " l")
            Next
            .AddStream(IIf(Fill, "f", "S"))
            .AddStream("Q")
        End With
    End Sub

    Public Overrides Sub DrawText(ByVal Text As String, ByVal px As Integer, ByVal py As Integer, ByVal Color As cColor, _
            ByVal Offset As Point, ByVal Clip As Rectangle)
        ' py is Integer, so the result is rounded back, e.g. 100 becomes 98.
        py -= 1.7
        If Text <> "" Then
            With PDFPage
                Dim sx As Integer
                Dim sy As Integer
                .AddStream("q")
                ' Translates the origin to the text point, so the glyph matrix below uses small
                ' offsets relative to it.
                .AddStream("1 0 0 1 " & (CalcDX(px) + Offset.X) & " " & (CalcDY(py) - Offset.Y) & " cm")
                ' Moves the clip rectangle by the same translation, so that after CalcDX and
                ' CalcDY inside AddClip it still lands on the same page area.
                Clip.X -= CalcDX(px)
                Clip.Y += CalcDY(py)
                AddClip(Clip)
                .AddStream("BT")
                ' A negative rise of 0.87 times the font size lowers the baseline, so py marks
                ' roughly the top of the text; with size 8 the rise is -6.96.
                .AddStream(-FontSizeY * Color.Size * 0.87 & " Ts")
                Dim Size As Double = FontSizeY * Color.Size
                Dim SizeX As Integer = TextSizeX(Text, Color)
                Dim SizeY As Integer = TextSizeY(Text, Color)
                ' sx and sy start at 0 and are shifted back by the measured width or height, e.g.
                ' TopRight with a width of 24 moves the text 24 units left.
                Select Case Color.Align
                    Case ContentAlignment.TopLeft
                    Case ContentAlignment.TopCenter
                        sx -= SizeX / 2
                    Case ContentAlignment.TopRight
                        sx -= SizeX
                    Case ContentAlignment.MiddleLeft
                        sy -= SizeY / 2
                    Case ContentAlignment.MiddleCenter
                        sx -= SizeX / 2
                        sy -= SizeY / 2
                    Case ContentAlignment.MiddleRight
                        sx -= SizeX
                        sy -= SizeY / 2
                    Case ContentAlignment.BottomLeft
                        sy -= SizeY
                    Case ContentAlignment.BottomCenter
                        sx -= SizeX / 2
                        sy -= SizeY
                    Case ContentAlignment.BottomRight
                        sx -= SizeX
                        sy -= SizeY
                End Select
                .AddStream("/F1 " & Size & " Tf")
                ' Upright text uses an identity matrix; otherwise the matrix rotates by Angle plus
                ' 180 degrees, with cos and sin rounded to nine decimals through a string; sy is
                ' negated in both cases because y is flipped.
                If Color.Angle = 0 Then
                    'êÇíºï∂éö
                    .AddStream("1 0 0 1 " & sx & " " & 0 - sy & " Tm")
                Else
                    'âÒì]ï∂éö
                    Dim Radian As Double = DegToRad(Color.Angle + 180)
                    Dim dx1 As Double = Format(Math.Cos(Radian), "0.000000000")
                    Dim dy1 As Double = Format(Math.Sin(Radian), "0.000000000")
                    Dim dx2 As Double = Format(-Math.Sin(Radian), "0.000000000")
                    Dim dy2 As Double = Format(Math.Cos(Radian), "0.000000000")
                    .AddStream(dx1 & " " & dy1 & " " & dx2 & " " & dy2 & " " & sx & " " & 0 - sy & " Tm")
                End If
                .AddColor(ConvColor(Color.Color), "rg")
                .AddColor(ConvColor(Color.Color), "RG")
                ' Text is written as a hex string, which keeps the content stream ASCII-only for
                ' WriteText.
                .AddStream(.ShiftJis(Text) & " Tj")
                .AddStream("ET")
                .AddStream("Q")
            End With
        End If
    End Sub

    Public Overrides Sub DrawBitmap(ByVal Image As cBitmap, ByVal px As Integer, ByVal py As Integer, _
            ByVal sx As Integer, ByVal sy As Integer, ByVal Offset As Point)
        'â¡éZèàóù
        Dim Number As Integer = ImageNumber
        ImageNumber += 1
        'âÊëúê∂ê¨
        Dim PDFImage As New cPDFItem(Me)
        ' Registers the image under the shared resource dictionary's /XObject names so that any
        ' page can refer to it by /ImN.
        Resource.Image.Add("/Im" & Number & " " & PDFImage.Number & " 0 R")
        With PDFImage
            .Item("/Type /XObject")
            .Item("/Subtype /Image")
            .Item("/Name /Im" & Number)
            .Item("/Width " & Image.Bitmap.Width & " /Height " & Image.Bitmap.Height)
            .Item("/BitsPerComponent 8")
            ' DCTDecode expects JPEG bytes, which is why the image is saved to a JPEG work file
            ' and read back at once; the same file is overwritten on each call.
            .Item("/Filter /DCTDecode")
            .Item("/ColorSpace /DeviceRGB")
            Dim Path As String = WorkPath("Image.jpg")
            Image.Save(Path)
            .Data = My.Computer.FileSystem.ReadAllBytes(Path)
        End With
        'ï∂èëê∂ê¨
        px += Offset.X
        py += Offset.Y
        With PDFPage
            .AddStream("q")
            ' Scales the unit image square to sx by sy; an image is placed by its lower-left
            ' corner, so sy is subtracted, e.g. py 100 and sy 50 give y 692 on an 842-high page.
            .AddStream(sx & " 0 0 " & sy & " " & CalcDX(px) & " " & CalcDY(py) - sy & " cm")
            .AddStream("/Im" & Number & " Do")
            .AddStream("Q")
        End With
    End Sub

    Public Overrides Function TextSizeX(Optional ByVal Text As String = "0", _
            Optional ByVal Color As cColor = Nothing) As Integer
        ' Width counts code-page-932 bytes at half the font size each, so "AB" at size 1 is 2 * 8
        ' / 2 = 8; appending "" turns a Nothing text into an empty one.
        Return FontSizeX * System.Text.Encoding.GetEncoding(932).GetBytes(Text & "").Length * GetColor(Color).Size / 2
    End Function

    Public Overrides Function TextSizeY(Optional ByVal Text As String = "0", _
            Optional ByVal Color As cColor = Nothing) As Integer
        Return FontSizeY * GetColor(Color).Size
    End Function

    Public Sub WriteText(Optional ByVal Text As String = "")
        ' Each character is written as the single byte returned by Asc, so the text passed in is
        ' expected to be ASCII.
        Text &= vbCrLf
        Dim Chr As String
        For i As Integer = 0 To Text.Length - 1
            Chr = Text(i)
            Stream.WriteByte(Asc(Chr))
        Next i
    End Sub

    Public Sub WriteByte(ByVal Data() As Byte)
        Stream.Write(Data, 0, Data.Length)
    End Sub

    Public Overrides Sub NewPage()
        PDFPage = NewPDFPage()
        MyBase.NewPage()
    End Sub

    Public Function NewPDFPage() As cPDFItem
        Dim Contents As New cPDFItem(Me)
        ' Page numbers start at 1, from the number of pages before this one.
        Contents.Page = Pages.Count + 1
        Dim PDFPage As New cPDFItem(Me)
        With PDFPage
            .Item("/Type /Page")
            .Item("/Parent " & PDFParent.Ref())
            .Item("/Resources " & Resource.Ref())
            .Item("/Contents " & Contents.Ref())
            .PageItem = Contents
        End With
        Pages.Add(PDFPage)
        Return Contents
    End Function

    Overrides Function CalcScaleX(ByVal Size As Integer) As Integer
        ' The result is rounded to Integer, e.g. Size 10 gives 132 here and 128 in CalcScaleY.
        Return Size * 13.2
    End Function

    Overrides Function CalcScaleY(ByVal Size As Integer) As Integer
        Return Size * 12.8
    End Function

    Overrides Function NewImage(ByVal Canvas As cCanvas) As cCanvas
        Return Canvas
    End Function

    Overrides Sub DrawImage(ByVal Image As cCanvas, ByVal Canvas As cCanvas)
    End Sub

    Public Overrides Sub Start(Optional ByVal Horizontal As Boolean = False)
        ' When Horizontal is set, the two paper sizes are passed to Swap before the base Start
        ' runs, so MediaBox and CalcDY use whatever values it leaves.
        If Horizontal Then
            Swap(PaperSizeX, PaperSizeY)
        End If
        MyBase.Start(Horizontal)
    End Sub

End Class
