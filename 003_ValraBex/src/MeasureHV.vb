''' <summary>
''' HV測定（Machine3RD から開く）。
''' </summary>
Public Class MeasureHV
    Inherits Form

    Public Sub New()
        Text = "HV測定"
        StartPosition = FormStartPosition.CenterScreen
    End Sub
End Class
