Option Explicit On

''' <summary>
''' Runs edit, duplicate, rename and delete on recipe files in the folder of Path.
''' </summary>
Public Class cRecipeExpand : Inherits cExpand
   '   ====================================================================================================
   '   レシピ定義
   '   ----------------------------------------------------------------------------------------------------
   Public Sub New(ByVal Type As Type)
      ' A blank instance of Type gives the default Path, whose folder and file pattern are used
      ' for all file work here.
      Me.Type = Type : With CType(NewObject(Type, ""), cData)
         Path = .Path
      End With
      isExpand = True
   End Sub
   Public Sub New(ByVal Path As String)
      Me.Path = Path
   End Sub

   '   ----------------------------------------------------------------------------------------------------
   Public Path As String
   Public Type As Type
   Public WithEvents WorkAction As cAction
   Public WithEvents WorkForm As Form
   Public WithEvents WorkDialog As cDialog
   Public WithEvents WorkData As cData
   Public WithEvents WorkName As String

   '   ====================================================================================================
   '   マネージメント定義
   '   ----------------------------------------------------------------------------------------------------
   Public Overrides Sub ExpandAction(Action As ValraBex.cAction, Control As System.Windows.Forms.Control, Form As System.Windows.Forms.Form)
      WorkAction = Action
      WorkForm = Form
      ' Captured when the menu opens, so duplicate, rename and delete act on this name even if the
      ' selection changes later.
      WorkName = WorkAction(True)

      ' Edit is always enabled. The file actions need a selected recipe.
      Dim Flag As Boolean = Action(True) <> ""
      Dim Menu As New ContextMenuStrip
      With Menu
         SetContextMenuItem(Menu, Resource.acs.RecipeEdit.Title, AddressOf Me.EditClick, Nothing, True, True)
         SetContextMenuItem(Menu, Nothing, Nothing, Nothing, True, True)
         SetContextMenuItem(Menu, Resource.acs.RecipeDuplicate.Title, AddressOf Me.DuplicateClick, Nothing, Flag, True)
         SetContextMenuItem(Menu, Resource.acs.RecipeRename.Title, AddressOf Me.RenameClick, Nothing, Flag, True)
         SetContextMenuItem(Menu, Nothing, Nothing, Nothing, True, True)
         SetContextMenuItem(Menu, Resource.acs.RecipeDelete.Title, AddressOf Me.DeleteClick, Nothing, Flag, True)
         .Show(Control, Control.PointToClient(Cursor.Position))
      End With
   End Sub
   ''' <summary>
   ''' An empty Title or a hidden item only marks a pending separator in Menu.Tag. A "-" is added
   ''' just before the next shown item, so separators never lead, never trail and never double.
   ''' </summary>
   Public Sub SetContextMenuItem(Menu As ContextMenuStrip, _
                                 Optional ByVal Title As String = Nothing, Optional ByVal Click As EventHandler = Nothing, Optional ByVal Tag As Object = Nothing, _
                                 Optional Active As Boolean = True, Optional Visible As Boolean = True)
      If (Title <> "" And Visible) Then
         If (isObject(Menu.Tag)) Then Menu.Items.Add("-") : Menu.Tag = Nothing
         Menu.Items.Add(Title, Nothing, Click)
         Menu.Items(Menu.Items.Count - 1).Enabled = Active
         Menu.Items(Menu.Items.Count - 1).Tag = Tag
      Else
         Menu.Tag = ""
      End If
   End Sub

   ''' <summary>
   ''' If the file cannot be loaded, a blank instance of Type is edited instead. The dialog is
   ''' modeless, so the form stays disabled until EditAction runs.
   ''' </summary>
   Private Sub EditClick(sender As Object, e As EventArgs)
      Dim Path As String = IO.Path.Combine(IO.Path.GetDirectoryName(Me.Path), WorkAction(True) & IO.Path.GetExtension(Me.Path))
      WorkData = NewObject(Type, "")
      Dim Data As cData = WorkData.Load(Path)
      If (isObject(Data)) Then WorkData = Data
      WorkDialog = WorkData.DataDialog()
      WorkDialog.ParentForm = WorkForm
      WorkDialog.DialogAction = AddressOf EditAction
      WorkForm.Enabled = False
      WorkDialog.Show(WorkForm)
   End Sub
   Public Sub EditAction(Result As DialogResult)
      If (Result = DialogResult.OK) Then
         ' On OK the selection moves to the saved name, unless it is still the unnamed "*".
         If (IO.Path.GetFileNameWithoutExtension(WorkData.Path) <> "*") Then WorkAction(True) = IO.Path.GetFileNameWithoutExtension(WorkData.Path)
      End If

      ' Runs for every result, so the form is always re-enabled.
      WorkForm.Enabled = True
      WorkDialog = Nothing
      WorkData = Nothing
   End Sub
   Private Sub DuplicateClick(sender As Object, e As EventArgs)
      InputBox(WorkName, Resource.msg.InputDulicateName, WorkForm, AddressOf DuplicateAction, Nothing)
   End Sub
   Public Sub DuplicateAction(Text As String)
      Dim PathA As String = IO.Path.Combine(IO.Path.GetDirectoryName(Me.Path), WorkName & IO.Path.GetExtension(Me.Path))
      Try
         Dim PathB As String = IO.Path.Combine(IO.Path.GetDirectoryName(Me.Path), Text & IO.Path.GetExtension(Me.Path))
         ' File names compare without case, as on Windows, so duplicating onto the same name does
         ' nothing.
         If (PathA.ToUpper() <> PathB.ToUpper()) Then
            ' Copy does not overwrite, so an existing target raises an error, which goes to the
            ' error box.
            IO.File.Copy(PathA, PathB)
            WorkAction(True) = IO.Path.GetFileNameWithoutExtension(PathB)
         End If
      Catch ex As Exception
         ErrorBox(ex.Message, WorkForm)
      End Try
   End Sub
   Private Sub RenameClick(sender As Object, e As EventArgs)
      InputBox(WorkName, Resource.msg.InputRenameName, WorkForm, AddressOf RenameAction, Nothing)
   End Sub
   Public Sub RenameAction(Text As String)
      Dim PathA As String = IO.Path.Combine(IO.Path.GetDirectoryName(Me.Path), WorkName & IO.Path.GetExtension(Me.Path))
      Try
         Dim PathB As String = IO.Path.Combine(IO.Path.GetDirectoryName(Me.Path), Text & IO.Path.GetExtension(Me.Path))
         ' Move fails if the target already exists, and the message is shown instead.
         IO.File.Move(PathA, PathB)
         WorkAction(True) = IO.Path.GetFileNameWithoutExtension(PathB)
      Catch ex As Exception
         ErrorBox(ex.Message, WorkForm)
      End Try
   End Sub
   Private Sub DeleteClick(sender As Object, e As EventArgs)
      YesNoBox(Resource.msg.askFileDelete & "[" & WorkName & "]", Resource.msg.processDelete, WorkForm, AddressOf DeleteAction, Nothing, Nothing)
   End Sub
   Public Sub DeleteAction()
      Try
         IO.File.Delete(IO.Path.Combine(IO.Path.GetDirectoryName(Me.Path), WorkName & IO.Path.GetExtension(Me.Path)))
         ' Clears the selection after the delete.
         WorkAction(True) = ""
      Catch ex As Exception
         ErrorBox(ex.Message, WorkForm)
      End Try
   End Sub
   Public Overrides Function GetTable() As String()
      If (IO.Directory.Exists(IO.Path.GetDirectoryName(Me.Path))) Then
         ' The file name of Path is the search pattern, such as "*.rcp".
         Dim Lists As String() = IO.Directory.GetFiles(IO.Path.GetDirectoryName(Me.Path), IO.Path.GetFileName(Me.Path))
         ' Gives Count + 1 slots. Slot 0 is the blank "no recipe" entry, so A.rcp and B.rcp give
         ' {"", "A", "B"}.
         ' A local table: GetTable(n) here would call the function again, not index its result.
         Dim Table As String() = New String(Lists.Count + 1 - 1) {}
         Table(0) = ""
         For i As Integer = 0 To Lists.Count - 1
            Table(i + 1) = IO.Path.GetFileNameWithoutExtension(Lists(i))
         Next
         GetTable = Table
      Else
         ' A missing folder gives an empty list with no blank entry.
         GetTable = New String() {}
      End If
   End Function
End Class
