''' <summary>
''' Keeps string fields: XGAgingDate from Now when created, and three axis values starting at "0".
''' </summary>
Public Class StoreSPC
    Public XGAgingDate As String = Now
    Public AxisThetaS As String = "0"
    Public AxisThetaD As String = "0"
    Public AxisTheta2 As String = "0"
End Class
