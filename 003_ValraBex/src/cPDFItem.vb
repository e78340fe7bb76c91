''' <summary>
''' Represents one indirect PDF object. Construction numbers it from the owning cPDF and appends it
''' to that cPDF's Items. Item calls collect dictionary lines, while AddStream and AddColor build a
''' text content stream and Data holds raw binary stream bytes. Write emits the object and records
''' its byte offset for the xref table, and Ref gives the form used to point at it.
''' </summary>
Public Class cPDFItem
    Public Page As Integer
    Public PageItem As cPDFItem

    Public Number As Integer
    Public Text As New List(Of String)
    ''' <summary>
    ''' Byte offset of this object's "N 0 obj" line, set by Write and read by the xref loop.
    ''' </summary>
    Public Count As Integer
    Public Stream As New System.Text.StringBuilder
    Public Data() As Byte
    Public Image As New List(Of String)

    Sub New(ByVal PDF As cPDF)
        ' Numbering and list insertion happen together, which keeps Items in object-number order.
        Number = PDF.ObjectNumber
        PDF.ObjectNumber += 1
        PDF.Items.Add(Me)
    End Sub

    Sub Item(ByVal Name As String, ByVal DateTime As DateTime)
        ' Only the date is kept, e.g. a creation date becomes "(D:20240131)"-style text with no
        ' time part.
        Item(Name & " (D:" & Format(DateTime, "yyyyMMdd") & ")")
    End Sub

    Sub Item(ByVal Name As String, ByVal Text As String)
        ' The value is hex-encoded through ShiftJis, e.g. "AB" becomes "<4142>".
        Item(Name & " " & ShiftJis(Text))
    End Sub
    
    Sub Item(ByVal Text As String)
        Me.Text.Add("  " & Text)
    End Sub

    Sub AddStream(ByVal Text As String)
        Stream.Append(Text & vbCrLf)
    End Sub
    
    Sub AddColor(ByVal Color As System.Drawing.Color, ByVal Command As String)
        Dim Inv As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture
        ' The invariant culture forces "." as the decimal separator whatever the locale; each
        ' channel is scaled to 0..1, e.g. 255 gives 1.
        Stream.Append((Color.R / 255).ToString(Inv) & " " & (Color.G / 255).ToString(Inv) & " " & (Color.B / 255).ToString(Inv) & " " & Command & vbCrLf)
    End Sub

    Function ShiftJis(ByVal Text As String) As String
        Dim bytes As Byte() = System.Text.Encoding.GetEncoding(932).GetBytes(Text)
        ' BitConverter yields text like "41-42", which is uppercased and stripped of dashes.
        Return "<" & System.BitConverter.ToString(bytes).ToUpper().Replace("-", "") & ">"
    End Function

    Public Sub Write(ByVal PDF As cPDF)
        With PDF
            Count = PDF.Stream.Length
            .WriteText(Number & " 0 obj")
            .WriteText("<<")
            For Each Item As String In Text
                .WriteText(Item)
            Next Item
            ' Image names are collected into an /XObject subdictionary; in the shown code only the
            ' resource object receives them.
            If Image.Count <> 0 Then
                Dim Item As String = ""
                For Each Picture As String In Image
                    Item &= Picture & " "
                Next
                .WriteText("/XObject << " & Item & " >>")
            End If
            If Stream.Length <> 0 Then
                .WriteText("  /Length " & Stream.Length)
            End If
            If isObject(Data) Then
                .WriteText("  /Length " & Data.Length)
            End If
            .WriteText(">>")
            ' /Length counts the characters of the content stream, which match its bytes because
            ' the stream holds only ASCII.
            If Stream.Length <> 0 Then
                .WriteText("stream")
                .WriteText(Stream.ToString)
                .WriteText("endstream")
            End If
            If isObject(Data) Then
                .WriteText("stream")
                .WriteByte(Data)
                .WriteText("endstream")
            End If
            .WriteText("endobj")
            .WriteText()
        End With
    End Sub
    
    Function Ref() As String
        Return Number & " 0 R"
    End Function
End Class
