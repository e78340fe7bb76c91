''' <summary>
''' A cDataSPC whose path starts as a wildcard under RecipePath; frames come from cFrameXRD, and
''' Save delegates to SaveSub.
''' </summary>
Public Class cRecipeSPC
    Inherits cDataSPC
    Public UseMeasure As Boolean = True
    Public Sub New()
        Path = RecipePath("*" & Extension)
    End Sub
    Public Overrides Function DataFrame() As cFrame
        Return New cFrameXRD(Me)
    End Function

    Public Overloads Overrides Sub Save(Path As String)
        SaveSub(Path)
    End Sub
End Class
