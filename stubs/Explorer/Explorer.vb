' Stand-in for Windows' Explorer.exe (an outside program): ValraBex opens it on the pole-figure
' result folder. It lists the folder's files in a window.
Imports System.Windows.Forms

Module Explorer
    Sub Main(ByVal Args() As String)
        Dim Path As String = String.Join(" ", Args).Trim(""""c)
        Dim Form As New Form With {.Text = Path, .Width = 640, .Height = 480}
        Dim List As New ListBox With {.Dock = DockStyle.Fill}
        If IO.Directory.Exists(Path) Then
            For Each Entry As String In IO.Directory.GetFileSystemEntries(Path)
                List.Items.Add(IO.Path.GetFileName(Entry))
            Next
        End If
        Form.Controls.Add(List)
        Application.Run(Form)
    End Sub
End Module
