''' <summary>
''' Displays the PDF that a cPrinter has produced and sends its buttons back to that printer.
''' Preview sets Printer before showing the form, so every button handler can rely on it. Save
''' copies the file to a path picked in a dialog; the default is the printer's Name plus .pdf on the
''' desktop. Print runs only after a Yes answer.
''' </summary>
Public Class PreviewForm
    Public WithEvents Master As cMaster
    Public WithEvents Printer As cPrinter
    Private Sub frmPreview_Load(sender As Object, e As EventArgs) Handles Me.Load
        Master = New cMaster(Me, Nothing)
    End Sub
    Private Sub cmdSave_Click(sender As Object, e As EventArgs) Handles cmdSave.Click
        Dim Path As String = Basic.SaveDialog(
            IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory),
                            Printer.Name + ".pdf"), Nothing)
        If Path <> "" Then Printer.Save(Path)
    End Sub
    Private Sub cmdPrint_Click(sender As Object, e As EventArgs) Handles cmdPrint.Click
        If Basic.MsgBox(Resource.msg.AskPrintout, MsgBoxStyle.YesNo, "Message") = MsgBoxResult.Yes Then
            Printer.Printout()
        End If
    End Sub
    Private Sub cmdWord_Click(sender As Object, e As EventArgs) Handles cmdWord.Click
        Printer.Word()
    End Sub
    Private Sub cmdExcel_Click(sender As Object, e As EventArgs) Handles cmdExcel.Click
        Printer.Excel()
    End Sub
End Class
