''' <summary>
''' PHA測定（Machine3RD から開く）。
''' </summary>
Public Class MeasurePHA
    Inherits Form

    Public Sub New()
        Text = "PHA測定"
        StartPosition = FormStartPosition.CenterScreen
    End Sub
End Class
