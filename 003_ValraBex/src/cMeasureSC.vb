''' <summary>
''' Data record holding a recipe name, with files found by the .MeasureSC extension.
''' </summary>
Public Class cMeasureSC
    Inherits cData

    Public Sub New()
        MyBase.New(RecipePath("*" & Extension))
    End Sub

    Public Recipe$
    Public Const Extension = ".MeasureSC"
End Class
