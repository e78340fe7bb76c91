''' <summary>
''' Data object whose files match the .MonitorXRD pattern in the recipe folder.
''' </summary>
Public Class cMonitorXRD : Inherits cData

  Public Shared Extension As String = ".MonitorXRD"
  Public WithEvents Sample As New cSample

  Public Sub New()
    MyBase.New(Basic.RecipePath("*" & Extension))
  End Sub

End Class
