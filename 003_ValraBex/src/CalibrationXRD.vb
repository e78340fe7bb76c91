''' <summary>
''' 装置校正（Machine3RD から開く）。
''' </summary>
Public Class CalibrationXRD
    Inherits Form

    Public Sub New()
        Text = "装置校正"
        StartPosition = FormStartPosition.CenterScreen
    End Sub
End Class
