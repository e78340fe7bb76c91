''' <summary>
''' Interpolation recipes: cInterpolate keeps a list of pages, each with a Z position, point lists
''' and data lists, and cInterpolatePoleA passes a wildcard on its extension as the recipe path.
''' </summary>
Public Class cInterpolate
    Inherits cRecipe

    Public Page As New List(Of cInterpolatePage)

    Public Sub New(ByVal Path As String)
        MyBase.New(Path)
    End Sub

End Class
Public Class cInterpolatePage

    Public Name As String
    Public PointZ As Double
    Public PointX, PointY As List(Of Double)

    Public DataX, DataY As List(Of Double)
End Class
Public Class cInterpolatePoleA
    Inherits cInterpolate

    Public Shared Extension As String = ".InterpolatePoleA"
    Sub New()
        MyBase.New("*" & Extension)

    End Sub
End Class
