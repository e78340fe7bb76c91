Imports System.Drawing
Imports System.Windows.Forms

Public Class cProcess : Implements IDisposable
  Public Path As String
  Public Sub New(ByVal Name As String)
    Path = IO.Path.Combine(IO.Path.GetDirectoryName(Application.ExecutablePath), Name & ".exe")
    ' Starts <Name>.exe from the program folder only if no process of that name is running.
    Dim List As Process() = Process.GetProcessesByName(Name)
    If List.Count = 0 Then
      Shell(Path, 2)
    End If
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    ' Asks every process of that name to close, whether or not it was started here.
    Dim List As Process() = Process.GetProcessesByName(IO.Path.GetFileNameWithoutExtension(Path))
    Dim Item As Process
    For Each Item In List
      Item.CloseMainWindow()
    Next
  End Sub

  Public Function GetBitmapJPG() As Bitmap
    Dim p As String = IO.Path.ChangeExtension(Path, ".jpg")
    If CheckInterfaceFile(p) Then
      Dim bmp As Bitmap
      Dim _bmp As New Bitmap(p)
      ' The copy frees the file lock, so the JPG can be deleted and each image is returned once.
      bmp = New Bitmap(_bmp)
      _bmp.Dispose()
      IO.File.Delete(p)
      Return bmp
    Else
      Return Nothing
    End If
  End Function
End Class
