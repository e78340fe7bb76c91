' A ToolStrip whose RaiseResize fires OnResize, and so its Resize event, without a size change.
Imports System.Windows.Forms

Public Class cToolStrip
    Inherits ToolStrip

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub RaiseResize()
        Dim Argument = New EventArgs
        MyBase.OnResize(Argument)
    End Sub

End Class
