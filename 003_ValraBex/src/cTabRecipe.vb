''' <summary>
''' Tab page with a toolbar to pick, edit, link and save a recipe of Type, shown in a frame below
''' the toolbar.
''' </summary>
Public Class cTabRecipe : Inherits cTabPage
   '   ====================================================================================================
   '   ツールバー定義
   '   ----------------------------------------------------------------------------------------------------

   Public WithEvents ToolBar As ToolStrip

   Public WithEvents RecipeName As cAction
   Public WithEvents RecipeEdit As cAction
   Public WithEvents RecipeLink As cAction
   Public WithEvents RecipeSave As cAction

   '   ====================================================================================================
   '   レシピタブ定義
   '   ----------------------------------------------------------------------------------------------------
   Public Data As cData
   Public Name As String
   Public Type As Type
   Public Recipe As cRecipe
   Public Frame As cFrame

   Public Extension As String
   Public Sub New(ByVal Data As cData, ByVal Name As String, ByVal Type As Type, Optional ByVal Link As Boolean = False)
      MyBase.New(Nothing)
      Me.ToolBar = New ToolStrip
      Me.RecipeName = New cAction(Resource.acs.TabRecipeName, Nothing, True, True)
      Me.RecipeEdit = New cAction(Resource.acs.TabRecipeEdit, Nothing, True, True)
      Me.RecipeLink = New cAction(Resource.acs.TabRecipeLink, Nothing, True, True)
      Me.RecipeSave = New cAction(Resource.acs.TabRecipeSave, Nothing, True, True)

      Me.Data = Data
      Me.Name = Name
      Me.Type = Type
      ' A throwaway instance gives the file extension and tab title. Type must derive from
      ' cRecipe.
      Dim NewRecipe As cRecipe = NewObject(Type, "")
      Dim NewFrame As cFrame = NewRecipe.DataFrame()
      Me.Extension = IO.Path.GetExtension(NewRecipe.Path)
      Tab = New TabPage(NewFrame.Tab.Text)

      ToolBar.GripStyle = ToolStripGripStyle.Hidden
      Control.Controls.Add(ToolBar)
      Me.RecipeLink.Visible = Link
      Using Bar As New cBar(ToolBar, True)
         With Bar
            .ComboBox(RecipeName)
            .Item(RecipeEdit, True, True, ToolStripItemAlignment.Left)
            .Item(RecipeLink, True, True, ToolStripItemAlignment.Left)
            .Item(RecipeSave, True, True, ToolStripItemAlignment.Left)
         End With
      End Using
      ' Called once by hand so the combo width is set before any Resize event fires.
      ToolBar_Resize(Nothing, Nothing)
      ' Starts with the recipe held in member Name of Data.
      SetRecipe(GetMember(Data, Name))
   End Sub
   Private Sub RecipeName_GetTableEvent(ByRef Table() As String) Handles RecipeName.GetTableEvent
      Dim Lists As String() = mTool.GetFiles(RecipePath("*" & Extension))
      ' Table(0) is left empty and stands for "no recipe". Files start at index 1.
      ReDim Table(Lists.Count + 1 - 1)
      For i As Integer = 0 To Lists.Count - 1
         Table(i + 1) = IO.Path.GetFileNameWithoutExtension(Lists(i))
      Next
   End Sub
   Private Sub RecipeName_Update() Handles RecipeName.Click
      With RecipeName
         If (.Text(True) = "") Then
            SetRecipe(Nothing)
         Else
            Dim Path As String = RecipePath(RecipeName.Text(True) & Extension)
            ' A freshly loaded recipe starts as not edited and not linked.
            Dim Recipe As cRecipe = LoadXML(Path, Type)
            Recipe.Path = Path
            Recipe.RecipeName = RecipeName.Text(True)
            Recipe.RecipeEdit = cFalse(False)
            Recipe.RecipeLink = cFalse(False)
            SetRecipe(Recipe)
         End If
      End With
      RecipeSetup()
   End Sub
   Private Sub RecipeEdit_Click() Handles RecipeEdit.Click
      If (IsNothing(Recipe)) Then
         ' With no recipe, editing starts from a blank instance.
         SetRecipe(NewObject(Type, ""))
         ControlTouch()
      End If
      With Recipe
         ' Clearing the name shows that the edits are not in a saved file yet.
         .RecipeName = Nothing
         .RecipeEdit = cFalse(True)
         .RecipeLink = cFalse(False)
      End With
      RecipeSetup()
   End Sub
   Private Sub RecipeSave_Click() Handles RecipeSave.Click
      If (ControlValidate()) Then
         ' An empty path means the dialog was cancelled, and nothing is saved.
         Dim Path As String = SaveDialog(RecipePath("*" & Extension), "Frame.RecipeSave")
         If (Path <> "") Then
            ' The state fields are written empty or false into the file. The name is then restored
            ' from the chosen file.
            Recipe.RecipeName = Nothing
            Recipe.RecipeEdit = cFalse(False)
            Recipe.RecipeLink = cFalse(False)
            Recipe.Save(Path)
            Recipe.RecipeName = IO.Path.GetFileNameWithoutExtension(Path)
            RecipeSetup()
         End If
      End If
   End Sub
   '   ====================================================================================================
   '   タブページ制御定義
   '   ----------------------------------------------------------------------------------------------------
   Public Function ControlValidate() As Boolean
      ' Gives False when Request or Check fails. A message from Recipe.Check blocks the save and
      ' is shown.
      If (Request()) Then
         If (Check()) Then
            Dim Message As String = Recipe.Check()
            If (IsNothing(Message)) Then
               Return True
            Else
               MsgBox(Message, MsgBoxStyle.OkOnly, "Message")
               Return False
            End If
         End If
      End If
   End Function
   Public Sub SetRecipe(ByVal Recipe As cRecipe)
      ControlTouch()
      ' Data's member is updated before the frame is swapped. The old frame is removed and
      ' disposed before the new one is added.
      SetMember(Data, Name, Recipe)
      Me.Recipe = Recipe
      If (isObject(Frame)) Then RemoveControl(Frame) : Frame.Dispose()
      If (isObject(Recipe)) Then Me.Frame = Recipe.DataFrame() : AddControl(Frame) : Frame.ControlSetup() : Control_Resize(Nothing, Nothing)
      RecipeSetup()
   End Sub
   Public Sub RecipeSetup()
      If (isObject(Recipe)) Then
         With Recipe
            RecipeEdit(True) = cFalse(.RecipeEdit)
            ' Once editing is on, the toggle is disabled and stays on until a recipe is loaded or
            ' saved.
            RecipeEdit.Active = Not cFalse(.RecipeEdit)
            If (isObject(.RecipeName)) Then
               RecipeName.Text(True) = .RecipeName
               RecipeLink(True) = cFalse(.RecipeLink)
               RecipeLink.Active = True
            Else
               RecipeName.Tag = 1 : RecipeName.Text(True) = "" : RecipeName.Tag = Nothing
               RecipeLink(True) = CBool(False)
               RecipeLink.Active = False
            End If
            ' Save is enabled only while editing.
            RecipeSave.Active = cFalse(.RecipeEdit)
         End With
         ' Frame controls are editable only in edit state.
         Frame.SetActive(CBool(RecipeEdit(True)))
         Data.Build()
      Else
         RecipeEdit(True) = CBool(False)
         RecipeEdit.Active = True
         RecipeLink(True) = CBool(False)
         RecipeLink.Active = False
         RecipeSave.Active = False
      End If
   End Sub
   Public Overrides Function Request() As Boolean
      If (isObject(Recipe)) Then
         ' Copies the toolbar state back into the recipe before the base request runs.
         Recipe.RecipeName = RecipeName.Text(True)
         Recipe.RecipeLink = cFalse(RecipeLink(True))
         Recipe.RecipeEdit = cFalse(RecipeEdit(True))
      End If
      Return MyBase.Request()
   End Function
   Private Sub Control_Resize(sender As Object, e As EventArgs) Handles Control.Resize
      If (isObject(Frame)) Then
         With Frame.Control
            ' Docking is off, so the frame can be placed below the toolbar by hand.
            .Dock = DockStyle.None
            .Top = ToolBar.Height
            .Width = Control.Width
            .Height = Control.Height - ToolBar.Height
         End With
      End If
   End Sub
   Private Sub ToolBar_Resize(sender As Object, e As EventArgs) Handles ToolBar.Resize
      If (ToolBar.Items.Count <> 0) Then
         Dim Width As Integer = ToolBar.Width
         For Each Tool As ToolStripItem In ToolBar.Items
            Dim Button As cBarButton = TryCast(Tool, cBarButton)
            If (isObject(Button) AndAlso Button.Available) Then Width = Width - (Button.Width + 2)
         Next
         ' The combo gets the width left after the visible buttons, with 2 px each. A 400 px
         ' toolbar with three 60 px buttons leaves 214.
         ToolBar.Items(0).Width = Width
      End If
   End Sub
End Class
