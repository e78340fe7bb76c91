' Stand-in for the PDF reader AcroRd32.exe (an outside program): the 3RD edition prints its
' Work\Paper.pdf with "AcroRd32.exe /n /t <file>". /t sends the file to the default printer (here
' CUPS's lp); like the reader, it then stays open until the caller ends it.
Module AcroRd32
    Sub Main(ByVal Args() As String)
        Dim Print As Boolean = Args.Contains("/t")
        Dim Path As String = Args.LastOrDefault()
        If Print AndAlso IO.File.Exists(Path) Then
            Process.Start(New ProcessStartInfo("lp", """" & Path & """") With {.UseShellExecute = False}).WaitForExit()
        End If
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
