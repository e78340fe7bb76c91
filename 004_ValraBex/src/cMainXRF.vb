''' <summary>
''' Passes cData the recipe file pattern built from Extension, then creates its cSample.
''' </summary>
Public Class cMainXRF
    Inherits cData

    Public WithEvents Sample As cSample
    Public Shared Extension As String = ".MainXRF"

    Public Sub New()
        MyBase.New(RecipePath("*" & Extension))

        Sample = New cSample
    End Sub

End Class
