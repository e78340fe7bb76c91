''' <summary>
''' Holds one integer setting, XGAgingDay, which starts at 7.
''' </summary>
Public Class ParameterSPC

    Public XGAgingDay As Integer = 7

End Class
