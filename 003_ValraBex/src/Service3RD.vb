''' <summary>
''' 装置駆動（Machine3RD から開く）。
''' </summary>
Public Class Service3RD
    Inherits Form

    Public Sub New()
        Text = "装置駆動"
        StartPosition = FormStartPosition.CenterScreen
    End Sub
End Class
