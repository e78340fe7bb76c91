''' <summary>
''' Recipe data for a pole figure measurement: sample, angle ranges and X-ray settings as strings,
''' plus one cPoleItem per reflection. The constructor hands cData the recipe path pattern that
''' matches Extension.
''' </summary>
Public Class cPoleFigureRecipe
    Inherits cData

    Public Sample As String
    Public HKL As String
    Public DateTime As String
    Public Theta2 As String
    Public StartA As String
    Public StopA As String
    Public StepA As String
    Public StartB As String
    Public StopB As String
    Public StepB As String
    Public SpeedB As String
    Public Voltage As String
    Public Current As String
    Public Machine As String
    Public Item As New List(Of cPoleItem)

    Public Const Extension As String = ".PoleFigure"

    Public Sub New()
        MyBase.New(Basic.RecipePath("*.PoleFigure"))
    End Sub
End Class

Public Class cPoleItem
    Inherits cCore

    Public HKL As String
    Public Peak As String
    Public BG As String
End Class

''' <summary>
''' One measured series: a PoleA value with paired X and Y lists.
''' </summary>
Public Class cPoleData
    Public PoleA As String
    Public DataX As New List(Of Double)
    Public DataY As New List(Of Double)
End Class
