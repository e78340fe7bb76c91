' Starts a companion executable from this application's folder unless a process of that name is
' already running, and asks every process of that name to close on Dispose. GetBitmapJPG collects
' a JPG with the same base name, once Basic.CheckInterfaceFile accepts it.
Imports System.IO

Public Class cProcess
    Implements IDisposable

    Public Path As String
    Public Sub New(ByVal Name As String)
        Path = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(Application.ExecutablePath), Name & ".exe")
        Dim pp As Process()
        pp = Process.GetProcessesByName(Name)
        If pp.Count = 0 Then
            Shell(Path, AppWinStyle.MinimizedFocus)
        End If
    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose
        Dim pp As Process()
        pp = Process.GetProcessesByName(System.IO.Path.GetFileNameWithoutExtension(Path))
        For Each p In pp
            p.CloseMainWindow()
        Next
    End Sub
    Public Function GetBitmapJPG() As Drawing.Bitmap
        Dim bmp, temp As Drawing.Bitmap
        Dim p As String = System.IO.Path.ChangeExtension(Me.Path, ".jpg")
        If Basic.CheckInterfaceFile(p) Then
            bmp = New Drawing.Bitmap(p)
            ' Copying releases the file lock held by the first bitmap, so the file can then be
            ' deleted.
            temp = New Drawing.Bitmap(bmp)
            bmp.Dispose()
            IO.File.Delete(p)
            Return temp
        End If
        Return Nothing
    End Function
End Class
