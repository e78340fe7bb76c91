Public Class cLog
  Public Name As String
  Public Sub New(ByVal Name As String)
    Me.Name = Name
  End Sub

  Public Sub Write(ByVal Text As String)
    Dim Now As Date = DateAndTime.Now
    Dim Path As String = BackupPath("Log\" & Now.DayOfWeek.ToString & "\" & Name & ".log")
    If IO.File.Exists(Path) Then
      ' Folders are per weekday, so a file last touched a week ago (Days = -7) is cleared, while
      ' same-day entries (Days 0) keep appending.
      If IO.File.GetLastAccessTime(Path).Subtract(Now).Days <> 0 Then
        IO.File.Delete(Path)
      End If
    End If
    IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(Path))
    IO.File.AppendAllText(Path, Format(DateAndTime.Now) & "," & Text & vbNewLine)
  End Sub
End Class
