''' <summary>
''' XRD recipe kept in the recipe folder and edited through the XRD form of cRecipeFrame3RD.
''' </summary>
Public Class cRecipeXRD : Inherits cDataXRD
  Public Sub New()
    Path = Basic.RecipePath("*" & Extension)
  End Sub
  Public Overrides Function DataFrame() As cFrame
    Return New cRecipeFrame3RD(Me)
  End Function

End Class
