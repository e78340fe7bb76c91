' Stand-in for the desktop's file opener (xdg-open, an outside program): the programs open a
' result file "as the shell does" (Contour.png, Counter_*.csv). It shows a picture in a window,
' any other file as text. The script xdg-open beside it starts it under mono.
Imports System.Windows.Forms

Module Open
    Sub Main(ByVal Args() As String)
        Dim Path As String = String.Join(" ", Args).Trim(""""c)
        Dim Form As New Form With {.Text = IO.Path.GetFileName(Path), .Width = 640, .Height = 480}
        Select Case IO.Path.GetExtension(Path).ToLower
            Case ".png", ".bmp", ".jpg", ".gif"
                Form.Controls.Add(New PictureBox With {.Dock = DockStyle.Fill, .SizeMode = PictureBoxSizeMode.Zoom, .Image = Drawing.Image.FromFile(Path)})
            Case Else
                Form.Controls.Add(New TextBox With {.Multiline = True, .ReadOnly = True, .Dock = DockStyle.Fill, .ScrollBars = ScrollBars.Both, .Text = IO.File.ReadAllText(Path, Text.Encoding.GetEncoding(932))})
        End Select
        Application.Run(Form)
    End Sub
End Module
