' A StatusStrip whose RaiseResize lets callers rerun its resize handling on demand.
Imports System.Windows.Forms

Public Class cStatusStrip
	Inherits StatusStrip
    Public Sub RaiseResize()
        Dim Argument = New EventArgs
        MyBase.OnResize(Argument)
    End Sub
End Class
