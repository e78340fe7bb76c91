''' <summary>
''' Produces a document by running a caller-supplied ActionPaper against an output target. The
''' constructor runs it twice into a cPdf at a fixed work path, and Word or Excel later run it into
''' targets built from the same margin, time and page count. The first PDF pass only learns the page
''' count, which the second pass receives as Count. The resulting file can then be previewed,
''' printed or copied.
''' </summary>
Public Class cPrinter
    Public Name As String                           'ファイル名
    Public Path As String                           '印刷ファイル
    ''' <summary>
    ''' Set once at construction, so every output of this printer carries the same time.
    ''' </summary>
    Public DateTime As Date = Now                   '印刷時刻
    Public Count As Integer                         '印刷ページ数
    Public Action As ActionPaper                    '印刷アクション
    Public Margin As ActionPaper                    '印刷マージン
    Public Sub New(Name As String, Action As ActionPaper, Margin As ActionPaper)
        Me.Name = Name
        Me.Path = Basic.WorkPath("Paper.pdf")
        Me.Action = Action
        Me.Margin = Margin

        'ページ数取得（二度目で出力）
        Using Pdf As New cPdf(Me.Path, Me.Margin, DateTime, Count)
            Me.Action(Pdf)
            Count = Pdf.Page
        End Using

        '出力
        Using Pdf As New cPdf(Me.Path, Me.Margin, DateTime, Count)
            Me.Action(Pdf)
        End Using
    End Sub
    Public Sub Printout()
        Using p As New Process()
        p.StartInfo.FileName = "AcroRd32.exe"
        p.StartInfo.Verb = "open"
        p.StartInfo.Arguments = " /n /t """ + Path + """"
        p.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
        p.StartInfo.CreateNoWindow = True
        p.Start()
        ' Waits up to 5000 ms for the reader, then kills it.
        If Not p.WaitForExit(5000) Then p.Kill()
        End Using
    End Sub
    Public Sub Preview(Optional Office As Boolean = True)
        Dim PreviewForm As New PreviewForm
        If Not Office Then
            PreviewForm.cmdSave.Visible = False
            PreviewForm.cmdPrint.Visible = False
            PreviewForm.cmdWord.Visible = False
            PreviewForm.cmdExcel.Visible = False
            PreviewForm.Web.Dock = DockStyle.Fill
        End If
        PreviewForm.Web.Url = New Uri(Path)
        PreviewForm.Printer = Me
        PreviewForm.ShowDialog()
        PreviewForm.Dispose()
    End Sub
    Public Sub Save(Path As String)
        ' File.Copy without the overwrite flag throws if the target file already exists.
        IO.File.Copy(Me.Path, Path)
    End Sub
    Public Sub Word()
        Dim WordDoc As New cWord(Margin, DateTime, Count)
        Action(WordDoc)
    End Sub
    Public Sub Excel()
        Dim ExcelBook As New cExcel(Margin, DateTime, Count)
        Action(ExcelBook)
    End Sub
End Class
