''' <summary>
''' Exposes an Optimize method whose body is empty, so calling it does nothing.
''' </summary>
Public Class cOptimize
    Public Sub Optimize()
    End Sub
End Class
