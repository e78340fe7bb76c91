' Stand-in for USBCamera.exe, the EDF unit's camera program (an outside program, not the camera).
' Like the real one it leaves the current frame as USBCamera.jpg beside itself; MachineSPC reads
' and deletes it (cProcess.GetBitmapJPG). The frame is a plain grey picture with the time on it.
' It ends when no frame has been taken for a minute.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO

Module USBCamera
    Sub Main()
        Dim Frame As String = Path.ChangeExtension(Reflection.Assembly.GetExecutingAssembly().Location, ".jpg")
        Dim Taken As Date = Now
        Do While (Now - Taken).TotalSeconds < 60
            If Not File.Exists(Frame) Then
                Taken = Now
                Using Bitmap As New Bitmap(640, 480), Graphics As Graphics = Graphics.FromImage(Bitmap)
                    Graphics.Clear(Color.DimGray)
                    Graphics.DrawString(Now.ToString("HH:mm:ss"), SystemFonts.DefaultFont, Brushes.White, 8, 8)
                    Bitmap.Save(Frame & ".tmp", ImageFormat.Jpeg)
                End Using
                File.Move(Frame & ".tmp", Frame)
            End If
            Threading.Thread.Sleep(200)
        Loop
    End Sub
End Module
