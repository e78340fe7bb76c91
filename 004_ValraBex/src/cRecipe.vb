Imports System.Xml.Serialization

Public Class cRecipe
  Inherits cData
  Public Sub New(Optional ByVal Path As String = "")
    MyBase.New(Path)
  End Sub
  Public RecipeName As String
  Public RecipeEdit As String
  Public RecipeLink As String

  ''' <summary>
  ''' Only the string fields go into the XML. These Boolean views are XmlIgnore'd and convert
  ''' through cFalse in both directions.
  ''' </summary>
  <XmlIgnore()> Public Property isRecipeEdit() As Boolean
    Get
      Return cFalse(RecipeEdit)
    End Get
    Set(ByVal value As Boolean)
      RecipeEdit = cFalse(value)
    End Set
  End Property

  <XmlIgnore()> Public Property isRecipeLink() As Boolean
    Get
      Return cFalse(RecipeLink)
    End Get
    Set(ByVal value As Boolean)
      RecipeLink = cFalse(value)
    End Set
  End Property

End Class
