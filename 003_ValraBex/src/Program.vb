Option Strict On

Imports System.IO

Public Class cProcess : Implements IDisposable
    Public Path As String
    Sub New(ByVal Name As String)
        ' The companion is expected next to this application's executable.
        Path = IO.Path.Combine(IO.Path.GetDirectoryName(Application.ExecutablePath), Name & ".exe")
        Dim Processes() As Process = Process.GetProcessesByName(Name)
        ' Start it only when no process with that name is running, so an existing instance is
        ' reused.
        If Processes.Count = 0 Then
            Shell(Path, AppWinStyle.MinimizedFocus)
        End If
    End Sub
    Sub Dispose() Implements IDisposable.Dispose
        Dim Processes() As Process = Process.GetProcessesByName(IO.Path.GetFileNameWithoutExtension(Path))
        For Each p As Process In Processes
            ' This only asks each instance to close through its main window; nothing is killed.
            p.CloseMainWindow()
        Next
    End Sub
    Function GetBitmapJPG() As Bitmap
        Dim path2 As String = IO.Path.ChangeExtension(Path, ".jpg")
        If Common2.CheckInterfaceFile(path2) Then
            Dim bm2 As Bitmap
            ' Copy the image so the file-backed bitmap can be disposed, releasing the file before
            ' it is deleted.
            Dim bm As New Bitmap(path2) : bm2 = New Bitmap(bm) : bm.Dispose()
            File.Delete(path2)
            Return bm2
        Else
            Return Nothing
        End If
    End Function
End Class
