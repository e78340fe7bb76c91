' Wraps one ActionPaper so the same drawing action can render to the printer, a print preview, or
' cWord and cExcel targets. Start resets the page index and applies the landscape flag, and
' Printout and Preview both call it before rendering.
Imports System.Drawing.Printing
Imports System.IO

Public Class cPrinter
    Public Name As String
    Public Horizontal As Boolean
    Public Action As ActionPaper
    Public Margin As ActionPaper
    Public Path As String
    Public DateTime As Date = Now
    Public Count As Integer
    Public WithEvents Document As New PrintDocument
    Public Index As Integer

    Public Sub New(ByVal Name As String, ByVal Action As ActionPaper, ByVal Margin As ActionPaper, Optional ByVal Horizontal As Boolean = False)
        Me.Name = Name
        Me.Action = Action
        Me.Margin = Margin
        Me.Horizontal = Horizontal
    End Sub

    Public Sub Start()
        Index = 0
        Document.DefaultPageSettings.Landscape = Horizontal
    End Sub

    Private Sub Document_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles Document.PrintPage
        Dim Target As New cGraphic(Margin, CStr(DateTime), Count, e.Graphics, e.PageBounds.Width, e.PageBounds.Height)
        Target.Index = Index
        Action(Target)
        Index += 1
        ' Pages continue while Index stays below Target.Page as it stands after the action. With
        ' Page 3, pages 0, 1 and 2 are drawn, and resetting Index afterwards lets the same
        ' document be printed or previewed again.
        e.HasMorePages = (Index < Target.Page)
        If Not e.HasMorePages Then Index = 0
    End Sub

    Public Sub Printout()
        Index = 0
        Start()
        Document.Print()
    End Sub

    Public Sub Preview(Optional ByVal Office As Boolean = True)
        Start()
        Dim Dialog As New PrintPreviewDialog
        Dialog.Document = Document
        Dialog.ShowDialog()
        Dialog.Dispose()
        Dialog = Nothing
    End Sub

    Public Sub Save(ByVal Path As String)
        File.Copy(Me.Path, Path)
    End Sub

    Public Sub Word()
        Dim Target As New cWord(Margin, DateTime, Count)
        Action(Target)
    End Sub

    Public Sub Excel()
        Dim Target As New cExcel(Margin, DateTime, Count)
        Action(Target)
    End Sub
End Class
