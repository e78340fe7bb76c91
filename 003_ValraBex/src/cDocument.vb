''' <summary>
''' Builds a Word document describing a program's classes from the XML documentation file next to
''' the executable. The constructor reads that XML once, groups each member entry under its class in
''' Data, fills in summaries, remarks, parameters and return text, and then calls WriteDoc. WriteDoc
''' drives a late-bound Word application held in Doc. It writes a title, then uses WriteData,
''' WriteProperty and WriteMember for each class. All output goes through WriteLine, LineFeed and
''' PageFeed, which type at the shared Word selection, so the order of calls is the order of the
''' document.
''' </summary>
Public Class cDocument
  ''' <summary>
  ''' データ
  ''' </summary>
  ''' <remarks></remarks>
  Public Data As New Dictionary(Of String, cDocumentObject)
  ''' <summary>
  ''' Document
  ''' </summary>
  ''' <remarks></remarks>
  Public Doc
  ''' <summary>
  ''' タイトル
  ''' </summary>
  ''' <remarks></remarks>
  Public Title As String = "XRFプログラム説明書"
  ''' <summary>
  ''' 実行ファイルと同名の.xmlから読み込み
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub New()
    ' For example, Prog.exe gives Prog.xml in the same folder; creating this class reads that file
    ' and ends by writing the .doc file.
    Dim Path As String = System.IO.Path.ChangeExtension(Application.ExecutablePath, ".xml")
    Using Reader As New Xml.XmlTextReader(Path)
      Dim Document As cDocumentObject = Nothing
      Dim Member As cDocumentMember = Nothing

      Dim nodeName As String = Nothing
      Dim nodeKey As String = Nothing
      Dim nodeAttr As String = Nothing
      Dim nodeValue As String = Nothing
      Dim temps() As String
      Dim ClassName As String
      Dim Name As String
      Dim sname As String
      Dim nodeType1 As String
      Dim nodeText As String
      Dim i As Integer
      Dim nodeParam As String = Nothing
      Dim nodeParamValue As String
      Do While Reader.Read
        Select Case Reader.NodeType
          Case Xml.XmlNodeType.Element
            nodeName = Reader.Name
            Select Case nodeName
              Case "member"
                If Reader.MoveToFirstAttribute Then
                  Do
                    nodeAttr = Reader.Name
                    nodeValue = Reader.Value
                    If nodeAttr = "name" Then
                      ClassName = Strings.Split(nodeValue, ":")(1)
                      ' For example "M:ValraBex.cDocument.WriteDoc(System.String)" gives type "M",
                      ' class "cDocument" and member "WriteDoc".
                      temps = Strings.Split(nodeValue, "(")
                      temps = Strings.Split(temps(0), ":")
                      nodeType1 = temps(0)
                      temps = Strings.Split(temps(1), ".")
                      ' Only names with two or three dot segments are used: two, as in
                      ' T:ValraBex.cDocument, is a type entry and sets Member to Nothing so its
                      ' text goes to the class; three is a member; deeper names are skipped
                      ' entirely.
                      If temps.Count = 2 Or temps.Count = 3 Then
                        sname = temps(1)
                        ' Classes are keyed by the short name alone, so entries sharing that
                        ' segment share one cDocumentObject, and a member listed before its type
                        ' still creates the class.
                        If Data.ContainsKey(sname) Then
                          Document = Data.Item(sname)
                        Else
                          Document = New cDocumentObject(sname)
                          Data.Add(sname, Document)
                        End If
                        If temps.Count = 3 Then
                          Name = temps(2)
                          ' Constructors appear as #ctor in the XML and are renamed to the VB
                          ' keyword New.
                          If Name = "#ctor" Then
                            Name = "New"
                          End If
                          If Document.Name = "cBitmap" Then
                            i = 0
                          End If
                          Member = New cDocumentMember(Name, nodeType1)
                          Document.Member.Add(Member)
                        Else
                          Member = Nothing
                        End If
                      End If
                    End If
                  Loop While Reader.MoveToNextAttribute
                End If
              Case "param"
                If Reader.MoveToFirstAttribute Then
                  Do
                    nodeParam = Reader.Name
                    nodeParamValue = Reader.Value
                    If nodeParam = "name" Then
                      nodeKey = nodeParamValue
                    End If
                  Loop While Reader.MoveToNextAttribute
                End If
              ' Clearing nodeKey makes the following text count as summary, remarks or returns
              ' instead of a parameter.
              Case "summary", "remarks", "returns"
                nodeKey = Nothing
            End Select
          Case Xml.XmlNodeType.Text
            nodeText = Reader.Value
            If Basic.isObject(Member) Then
              ' In VB a Nothing string compares equal to "", so this branch runs whenever no param
              ' name is pending.
              If nodeKey = "" Then
                Select Case nodeName
                  Case "summary"
                    Member.Summary = ConvText(nodeText)
                  ' Remarks keep their line breaks so WriteLine2 can later split them into lines,
                  ' while summary and returns are flattened by ConvText.
                  Case "remarks"
                    Member.Remark = nodeText
                  Case "returns"
                    Member.Output = ConvText(nodeText)
                End Select
              Else
                ' Each param text becomes one Input entry keyed by its name; Dictionary.Add throws
                ' if one member repeats a param name.
                Member.Input.Add(nodeKey, nodeText)
                nodeKey = Nothing
              End If
            End If
            If Basic.isObject(Document) AndAlso Not Basic.isObject(Member) Then
              If nodeKey = "" Then
                Select Case nodeName
                  Case "summary"
                    Document.Summary = ConvText(nodeText)
                  Case "remarks"
                    Document.Remark = nodeText
                End Select
              End If
            End If
          Case Xml.XmlNodeType.EndElement
            ' Resetting at the end of each member keeps text outside member elements from being
            ' attached to the last entry.
            If Reader.Name = "member" Then
              Document = Nothing
              Member = Nothing
              nodeKey = Nothing
            End If
        End Select
      Loop

    End Using
    WriteDoc(System.IO.Path.ChangeExtension(Application.ExecutablePath, ".doc"))
  End Sub
  ''' <summary>
  ''' 改行コード以外を返す
  ''' </summary>
  ''' <param name="Text"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function ConvText(ByVal Text As String) As String

    Dim result As String = ""
    Dim Line As String
    Dim cnt As Integer
    With Text
      ' Each CR or LF character is dropped and everything else is kept, so "ab" & vbCrLf & "c"
      ' becomes "abc" with no space, and an empty string returns "".
      For cnt = 0 To .Length - 1
        Line = .Chars(cnt)
        Select Case Line
          Case vbCr, vbLf
          Case Else
            result &= Line
        End Select
      Next
    End With
    Return result
  End Function
  ''' <summary>
  ''' 文書の書き出し
  ''' </summary>
  ''' <param name="Path">保存ファイル名</param>
  ''' <remarks></remarks>
  Public Sub WriteDoc(ByVal Path As String)
    ' CreateObject comes before the Try, so no Quit is attempted if Word cannot start; once it
    ' exists, Finally quits it even if writing or saving fails.
    Doc = CreateObject("Word.Application")
    Try
    Doc.Documents.Add()

    Doc.Application.Visible = True
    'タイトル開始
    ChangeHeader(Boolean3.True)
    WriteLine(Title, True, 1.2, 1)
    LineFeed()
    'タイトル開始終端
    ChangeHeader(Boolean3.False)
    For Each key As String In Data.Keys
      Dim dt = Data(key)
      WriteData(dt)
    Next
    Doc.ActiveDocument.SaveAs(FileName:=Path, FileFormat:=0)
    ' The message box blocks until it is dismissed, so the document stays open in the visible Word
    ' window until then.
    Basic.MsgBox("End", MsgBoxStyle.OkOnly, "Message")
    Doc.ActiveDocument.Close()
    Finally
      Doc.Quit(SaveChanges:=0)
    End Try
  End Sub
  ''' <summary>
  ''' メソッドの書き出し
  ''' </summary>
  ''' <param name="Data"></param>
  ''' <remarks></remarks>
  Public Sub WriteData(ByVal Data As cDocumentObject)
    ' Each class gets a centred heading, its name in bold at twice the current size, its summary,
    ' content and remarks sections, and a page break, followed by its fields and methods.
    WriteLine("クラス定義", , , 1)
    WriteLine(Data.Name, True, 2, -1)
    WriteLine(" " & Data.Summary, , , -1)
    LineFeed()
    WriteLine("内容", True, 1.2, -1)
    WriteLine("・クラス名:" & Data.Name, , , -1)
    LineFeed()
    WriteLine("説明", True, 1.2, -1)
    WriteLine2(Data.Remark)
    LineFeed()
    PageFeed()
    WriteProperty(Data)

    ' Only entries with mode M reach WriteMember, and WriteProperty handles F; entries with any
    ' other mode are not written.
    For Each member In Data.Member
      If member.Mode = "M" Then
        WriteMember(Data, member)
      End If
    Next
  End Sub
  ''' <summary>
  ''' プロパティの書き出し
  ''' </summary>
  ''' <param name="Data"></param>
  ''' <remarks></remarks>
  Public Sub WriteProperty(ByVal Data As cDocumentObject)
    ' The first pass only checks for a field entry, so the heading and the page break appear only
    ' when the class has at least one field.
    Dim flag As Boolean
    For Each member In Data.Member
      If member.Mode = "F" Then
        flag = True
      End If
    Next
    If flag Then
      WriteLine("変数定義", False, , 1)
      For Each member In Data.Member
        If member.Mode = "F" Then
          WriteLine(member.Name, True, 1.2, -1)
          WriteLine(" " & member.Summary, , , -1)
          LineFeed()
        End If
      Next
      PageFeed()
    End If
  End Sub
  ''' <summary>
  ''' メソッド項目の記載
  ''' </summary>
  ''' <param name="Member"></param>
  ''' <remarks></remarks>
  Public Sub WriteMember(ByVal data As cDocumentObject, ByVal Member As cDocumentMember)
  End Sub
  ''' <summary>
  ''' タイトル移動コマンド
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub ChangeHeader(ByVal Flag As Boolean3)
    With Doc
      Select Case Flag
        Case Boolean3.True
          .ActiveWindow.ActivePane.View.SeekView = 9
        Case Boolean3.Null
          .ActiveWindow.ActivePane.View.SeekView = 4
        Case Boolean3.False
          .ActiveWindow.ActivePane.View.SeekView = 0
      End Select
    End With
  End Sub
  ''' <summary>
  ''' 改行コードが含まれる場合に複数行に出力する
  ''' </summary>
  ''' <param name="Text">出力する文字列</param>
  ''' <remarks></remarks>
  Public Sub WriteLine2(ByVal Text As String)
    ' Only CR LF pairs split lines; ConvText removes any lone CR or LF, and blank pieces are
    ' skipped, so an empty remark writes nothing.
    Dim temp = Strings.Split(Text, vbCrLf)
    For Each line In temp
      If Strings.Trim(line) <> "" Then
        WriteLine(Strings.Trim(ConvText(line)))
      End If
    Next
  End Sub
  ''' <summary>
  ''' １行の出力
  ''' </summary>
  ''' <param name="Bold">Trueの場合は太文字で書き込む</param>
  ''' <param name="Size">サイズ</param>
  ''' <param name="Align">-1:書式指定なし　0:左寄り　1:中寄り　2:右寄り</param>
  ''' <remarks></remarks>
  Public Sub WriteLine(ByVal Text As String, Optional ByVal Bold As Boolean = False, Optional ByVal Size As Double = 1, Optional ByVal Align As Integer = -1)
    Dim FontSize As Double
    With Doc.Selection
      If Bold Then .Font.Bold = True
      FontSize = 1
      ' Size scales the current font size instead of setting it, so 1.2 on 10 pt gives 12 pt; the
      ' old size is saved here and restored after the line.
      If Size <> 1 Then
        FontSize = .Font.Size
        .Font.Size *= Size
      End If
      If Align <> -1 Then
        Select Case Align
          Case 0
            .ParagraphFormat.Alignment = 0
          Case 1
            .ParagraphFormat.Alignment = 1
          Case 2
            .ParagraphFormat.Alignment = 2
        End Select

      End If
      .TypeText(Text:=Text)
      ' Because formatting is reset only after LineFeed, the paragraph mark is typed with the same
      ' bold, size and alignment as the text.
      LineFeed()
      If Bold Then .Font.Bold = False
      If Size <> 1 Then .Font.Size = FontSize
      ' Alignment goes back to 0, left, and not to the value it had before the call.
      If Align <> -1 Then .ParagraphFormat.Alignment = 0

    End With
  End Sub
  ''' <summary>
  ''' 改ページ
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub PageFeed()
    With Doc.Selection
      .InsertBreak(Type:=7)
    End With
  End Sub
  ''' <summary>
  ''' 改行
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub LineFeed()
    With Doc.Selection
      ' TypeParagraph ends the paragraph at the selection, so each WriteLine makes its own
      ' paragraph and a bare LineFeed adds an empty one.
      .TypeParagraph()
    End With
  End Sub
End Class
