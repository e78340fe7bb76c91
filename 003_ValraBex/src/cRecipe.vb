Option Explicit On

Public Class cRecipe : Inherits cData
   '   ====================================================================================================
   '   レシピ定義
   '   ----------------------------------------------------------------------------------------------------

   Public Sub New(Optional ByVal Path As String = "")
      MyBase.New(Path)
   End Sub

   ''' <summary>
   ''' These are state for cTabRecipe's toolbar, and it clears them before each save.
   ''' </summary>
   Public RecipeName As String   'レシピ名称
   Public RecipeEdit As String   'レシピ編集状態
   Public RecipeLink As String   'レシピ紐付状態

End Class
