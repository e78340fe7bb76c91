' Stand-in for Windows' NotePad.exe (an outside program): ValraBex opens it on a text file
' (Work\License.txt). It shows the file read-only in a window.
Imports System.Windows.Forms

Module NotePad
    Sub Main(ByVal Args() As String)
        Dim Path As String = String.Join(" ", Args).Trim(""""c)
        Dim Form As New Form With {.Text = IO.Path.GetFileName(Path) & " - NotePad", .Width = 640, .Height = 480}
        Dim Box As New TextBox With {.Multiline = True, .ReadOnly = True, .Dock = DockStyle.Fill, .ScrollBars = ScrollBars.Both}
        If IO.File.Exists(Path) Then Box.Text = IO.File.ReadAllText(Path, Text.Encoding.GetEncoding(932))
        Form.Controls.Add(Box)
        Application.Run(Form)
    End Sub
End Module
