' Builds a PDF file in memory and then writes it out. Create first sets up the info dictionary, a
' font descriptor, a CID font, a Type0 font and a resource dictionary, and reserves the page-tree
' item. Each NewPage adds a page object and makes its content stream the current PDFPage, and the
' drawing calls append operators to that stream. Dispose then completes the page tree and the
' catalog, writes every item in Items to Path and ends the file with the xref table and trailer.
' The page size is held in shared fields, so it is common to all instances.
Imports System.IO
Imports System.Text

Public Class cPDF
  Inherits cPaper
  ''' <summary>
  ''' Page width and height in PDF units, portrait while Y is larger than X; Start swaps them for
  ''' landscape, and Dispose writes them as the MediaBox.
  ''' </summary>
  Public Shared PaperSizeX As Integer = 595
  Public Shared PaperSizeY As Integer = 842

  Public Path As String
  Public Info As cPDFItem
  Public PDFParent As cPDFItem
  Public BaseFont As cPDFItem
  Public FontMetric As cPDFItem
  Public DescendentFont As cPDFItem
  Public Resource As cPDFItem
  Public Catalog As cPDFItem
  Public Items As New List(Of cPDFItem)
  Public Pages As New List(Of cPDFItem)
  Public ObjectNumber As Integer = 1
  Public ImageNumber As Integer
  Public Stream As FileStream
  ''' <summary>
  ''' The font size drives both the Tf size in DrawText and the estimates from TextSizeX and
  ''' TextSizeY; LineSize is multiplied by the colour size to give the stroke width.
  ''' </summary>
  Public FontSizeX As Double = 8
  Public FontSizeY As Double = 8
  Public LineSize As Double = 0.5
  Public PDFPage As cPDFItem

  Public Sub New(Path As String, Margin As ActionPaper, DateTime As Date, Count As Integer)
    MyBase.New(Margin, DateTime, Count)
    Create(Path, "Printout", "SelsaVio")
  End Sub
  ''' <summary>
  ''' Each item is built before the next one takes its Ref, so the order here matters: descriptor,
  ''' CID font, Type0 font, resources. PDFParent is created empty so that pages can refer to it now,
  ''' and it is filled in Dispose once the page count is known.
  ''' </summary>
  Public Sub Create(Path As String, Title As String, Author As String)
    Me.Path = Path
    Info = New cPDFItem(Me)
    With Info
      .Item("/CreationDate", Now)
      .Item("/Title", Title)
      .Item("/Author", Author)
    End With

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
      .Item("/FontDescriptor " + FontMetric.Ref)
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
      .Item("/DescendantFonts [ " & DescendentFont.Ref & " ]")
      .Item("/Encoding /90ms-RKSJ-H")
    End With
    Me.Resource = New cPDFItem(Me)
    With Me.Resource
      .Item("/ProcSet [ /PDF /Text ]")
      ' Every page points to this single resource dictionary, so images that DrawBitmap adds later
      ' are listed for all pages.
      .Item("/Font << /F1 " & BaseFont.Ref & " >>")
    End With
    PDFParent = New cPDFItem(Me)
  End Sub
  Public Overrides Sub Dispose()
    ' The page tree lists each page Ref in the order NewPage added them, with their count and the
    ' shared media box.
    With PDFParent
      .Item("/Type /Pages")
      Dim Pages As String = ""
      For Each Item As cPDFItem In Me.Pages
        Pages &= " " & Item.Ref
      Next
      .Item("/Kids [ " & Pages & " ]")
      .Item("/Count " & Me.Pages.Count)
      .Item("/MediaBox [ 0 0 " & PaperSizeX & " " & PaperSizeY & " ]")
    End With
    Catalog = New cPDFItem(Me)
    With Catalog
      .Item("/Type /Catalog")
      .Item("/Pages " & PDFParent.Ref)
    End With

    ' FileMode.Create overwrites any existing file, and nothing is written to disk until this
    ' point.
    Stream = New FileStream(Path, FileMode.Create, FileAccess.Write)
    WriteText("%PDF-1.2")
    WriteText("")
    For Each Item As cPDFItem In Items
      Item.Write(Me)
    Next
    ' The xref table starts at the current end of the stream, and this offset is written after
    ' startxref.
    Dim StartXREF As Integer = CInt(Stream.Length)
    ' One is added for the free entry of object 0, so seven items give "0 8" and a Size of 8.
    Dim ItemCount As Integer = Items.Count + 1
    WriteText("xref")
    WriteText("0 " & ItemCount)
    WriteText("0000000000 65535 f")
    For Each Item As cPDFItem In Items
      ' Each line gives an item's Count as a ten-digit offset, and the lines follow the order of
      ' Items.
      WriteText(Format(Item.Count, "0000000000") & " 00000 n")
    Next
    WriteText("trailer")
    WriteText("<<")
    WriteText("  /Root " & Catalog.Ref)
    WriteText("  /Info " & Info.Ref)
    WriteText("  /Size " & ItemCount)
    WriteText(">>")
    WriteText("startxref")
    WriteText(StartXREF)
    WriteText("%%EOF")
    Stream.Close()
  End Sub
  Private Function CalcDX(px As Double) As Double
    Return px
  End Function
  Private Function CalcDY(py As Double) As Double
    ' Flips the y axis, because the page origin is at the bottom left: py = 100 gives 742 on a
    ' page 842 high.
    Return PaperSizeY - py
  End Function
  ''' <summary>
  ''' Traces the rectangle with its last pixel included, then "W n" makes it the clip without
  ''' painting it. The clip lasts until the enclosing Q, and a zero width adds no clip.
  ''' </summary>
  Private Sub AddClip(Clip As Rectangle)
    If Clip.Width Then
      With PDFPage
        .AddStream(CalcDX(Clip.X) & " " & CalcDY(Clip.Y) & " m")
        .AddStream(CalcDX(Clip.X + Clip.Width - 1) & " " & CalcDY(Clip.Y) & " l")
        .AddStream(CalcDX(Clip.X + Clip.Width - 1) & " " & CalcDY(Clip.Y + Clip.Height - 1) & " l")
        .AddStream(CalcDX(Clip.X) & " " & CalcDY(Clip.Y + Clip.Height - 1) & " l")
        .AddStream("W n")
      End With
    End If
  End Sub
  Public Overrides Sub DrawLine(px() As Double, py() As Double, Color As cColor, Fill As Boolean, Offset As Point, Clip As Rectangle)
    With PDFPage
      ' q and Q save and restore the graphics state, so the translation, clip, width and colours
      ' do not leak into later drawing.
      .AddStream("q")
      ' The y offset is negated because the page y axis points up.
      .AddStream("1 0 0 1 " & Offset.X & " " & -Offset.Y & " cm")
      AddClip(Clip)
      .AddStream(LineSize * Color.Size & " w")
      ' Both fill (rg) and stroke (RG) colours are set, so the same colour applies whether the
      ' path is filled or stroked.
      .AddColor(ConvColor(Color.Color), "rg")
      .AddColor(ConvColor(Color.Color), "RG")
      ' At least one point is needed, because px(0) starts the path.
      .AddStream(CalcDX(px(0)) & " " & CalcDY(py(0)) & " m")
      For I As Integer = 1 To px.Count - 1
        .AddStream(CalcDX(px(I)) & " " & CalcDY(py(I)) & " l")
      Next
      .AddStream(iif(Fill, "f", "S"))
      .AddStream("Q")
    End With
  End Sub
  Public Overrides Sub DrawText(Text As String, px As Integer, py As Integer, Color As cColor, Offset As Point, Clip As Rectangle)
    ' An empty Text adds nothing to the stream.
    py = CInt(py - 1.7)
    If Text <> "" Then
      With PDFPage
        .AddStream("q")
        .AddStream("1 0 0 1 " & CalcDX(px) + Offset.X & " " & CalcDY(py) - Offset.Y & " cm")
        ' Once cm has moved the origin to the anchor, the clip is put into those moved coordinates
        ' so that it stays at the same place on the page.
        Clip.X = CInt(Clip.X - CalcDX(px))
        Clip.Y = CInt(Clip.Y + CalcDY(py))
        AddClip(Clip)
        .AddStream("BT")
        ' The text rise moves the glyphs down in proportion to the font size.
        .AddStream(-FontSizeY * Color.Size * 0.87 & " Ts")
        Dim Size As Double = FontSizeY * Color.Size
        Dim TextX As Integer = TextSizeX(Text, Color)
        Dim TextY As Integer = TextSizeY(Text, Color)
        Dim OffsetX, OffsetY As Integer
        ' The alignment uses the estimated size from TextSizeX and TextSizeY, and the y offset is
        ' negated in Tm to fit the upward axis.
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
        .AddStream("/F1 " & Size & " Tf")
        If Color.Angle = 0 Then
          .AddStream("1 0 0 1 " & OffsetX & " " & -OffsetY & " Tm")
        Else
          Dim Radian As Double = DegToRad(Color.Angle + 180)
          ' Rounding to nine decimals turns values such as the cosine of 90° into exactly 0
          ' instead of a tiny leftover. The matrix [cos sin -sin cos] then rotates the text about
          ' the anchor.
          Dim ta As Double = CDbl(Format(Math.Cos(Radian), "0.000000000"))
          Dim tb As Double = CDbl(Format(Math.Sin(Radian), "0.000000000"))
          Dim tc As Double = CDbl(Format(-Math.Sin(Radian), "0.000000000"))
          Dim td As Double = CDbl(Format(Math.Cos(Radian), "0.000000000"))
          .AddStream(ta & " " & tb & " " & tc & " " & td & " " & OffsetX & " " & -OffsetY & " Tm")
        End If
        .AddColor(ConvColor(Color.Color), "rg")
        .AddColor(ConvColor(Color.Color), "RG")
        .AddStream(.ShiftJis(Text) & " Tj")
        .AddStream("ET")
        .AddStream("Q")
      End With
    End If
  End Sub
  Public Overrides Sub DrawBitmap(Image As cBitmap, px As Integer, py As Integer, sx As Integer, sy As Integer, Offset As Point)
    ' Each image gets a new number, which gives the name /ImN; the resource entry links that name
    ' to the new object's number.
    Dim Number As Integer = ImageNumber
    ImageNumber += 1
    Dim pdf As New cPDFItem(Me)
    Resource.Image.Add("/Im" & Number & " " & pdf.Number & " 0 R")
    With pdf
      .Item("/Type /XObject")
      .Item("/Subtype /Image")
      .Item("/Name /Im" & Number)
      .Item("/Width " & Image.Bitmap.Width & " /Height " & Image.Bitmap.Height)
      .Item("/BitsPerComponent 8")
      .Item("/Filter /DCTDecode")
      .Item("/ColorSpace /DeviceRGB")
      ' The image is saved to a work file and read back as bytes, and the DCTDecode filter
      ' declares them as JPEG data. The same file name is used on every call.
      Dim Path As String = WorkPath("Image.jpg")
      Image.Save(Path)
      .Data = My.Computer.FileSystem.ReadAllBytes(Path)
    End With
    px += Offset.X
    py += Offset.Y
    With PDFPage
      .AddStream("q")
      ' cm scales the unit image square to sx×sy. Its lower-left corner goes to CalcDY(py) - sy
      ' because the image extends upward, so py = 100 with sy = 50 gives y = 692.
      .AddStream(sx & " 0 0 " & sy & " " & CalcDX(px) & " " & CalcDY(py) - sy & " cm")
      .AddStream("/Im" & Number & " Do")
      .AddStream("Q")
    End With
  End Sub
  Public Overrides Function TextSizeX(Optional Text As String = "0", Optional Color As cColor = Nothing) As Integer
    ' The width counts code page 932 bytes, so each single-byte character is half the font size
    ' wide and each double-byte one is a full size wide: "AB" at size 1 gives 8 × 2 × 1 / 2 = 8.
    ' Text & "" makes a Nothing text count as empty.
    Return CInt(FontSizeX * Encoding.GetEncoding(932).GetBytes(Text & "").Length * GetColor(Color).Size / 2)
  End Function
  Public Overrides Function TextSizeY(Optional Text As String = "0", Optional Color As cColor = Nothing) As Integer
    Return CInt(FontSizeY * GetColor(Color).Size)
  End Function
  Public Sub WriteText(Optional Text As String = "")
    ' Each line ends with CRLF, and each character is written as the single byte from Asc.
    Text &= vbCrLf
    For Each Char1 As Char In Text
      Dim Char2 As String = CStr(Char1)
      Stream.WriteByte(CByte(Asc(Char2)))
    Next
  End Sub
  Public Sub WriteByte(Data() As Byte)
    Stream.Write(Data, 0, Data.Length)
  End Sub
  ''' <summary>
  ''' A page must be started here before any drawing call, because every call writes to PDFPage.
  ''' </summary>
  Public Overrides Sub NewPage()
    PDFPage = NewPDFPage()
    MyBase.NewPage()
  End Sub
  Public Function NewPDFPage() As cPDFItem
    Dim StreamItem As New cPDFItem(Me)
    ' The content stream records its page number as one more than the pages listed so far.
    StreamItem.Page = Pages.Count + 1
    Dim Page As New cPDFItem(Me)
    With Page
      .Item("/Type /Page")
      .Item("/Parent " & PDFParent.Ref)
      .Item("/Resources " & Me.Resource.Ref)
      .Item("/Contents " & StreamItem.Ref)
      .PageItem = StreamItem
    End With
    Pages.Add(Page)
    Return StreamItem
  End Function
  Public Overrides Function CalcScaleX(Size As Integer) As Integer
    ' Fixed factors replace measurement here, so Size 10 gives 132 across and 128 down.
    Return CInt(Size * 13.2)
  End Function
  Public Overrides Function CalcScaleY(Size As Integer) As Integer
    Return CInt(Size * 12.8)
  End Function
  Public Overrides Function NewImage(Canvas As cCanvas) As cCanvas
    Return Canvas
  End Function
  Public Overrides Sub DrawImage(Image As cCanvas, Canvas As cCanvas)

  End Sub
  ''' <summary>
  ''' Because the sizes are shared, the orientation chosen here applies to every cPDF and to the
  ''' MediaBox written by Dispose.
  ''' </summary>
  Public Overrides Sub Start(Optional Horizontal As Boolean = False)
    ' The shared sizes are swapped only when their orientation differs from Horizontal.
    If Horizontal Xor (PaperSizeX > PaperSizeY) Then Swap(PaperSizeX, PaperSizeY)
    MyBase.Start(Horizontal)
  End Sub

End Class
