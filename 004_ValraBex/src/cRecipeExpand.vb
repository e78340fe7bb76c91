' Lists recipe files in one folder as choices, and offers a menu to edit, duplicate, rename or
' delete the chosen one. Path supplies both the folder and the extension. Each handler rebuilds
' the full file name from Path's directory, the action's Value and Path's extension. ExpandAction
' builds the menu on demand, and the four WithEvents actions pass the triggering action to the
' handlers as Tag. Handlers that change a file write the resulting base name back to Value, or
' clear it.
Imports System.IO

Public Class cRecipeExpand
    Inherits cExpand

    Public Path As String
    Public Type As Type

    Public Sub New(ByVal Type As Type)

        '        Comments: 新規設定の場合にはTypeを設定する
        MyBase.New()

        ' The four actions are built here so that their Action events reach the handlers below
        ' through the WithEvents fields.
        Me.RecipeEdit = New cAction(MsgX("編集", "Edit"), Nothing, Nothing, True, True, Nothing)
        Me.RecipeDuplicate = New cAction(MsgX("複写作成", "Duplicate"), Nothing, Nothing, True, True, Nothing)
        Me.RecipeRename = New cAction(MsgX("名前変更", "Rename"), Nothing, Nothing, True, True, Nothing)
        Me.RecipeDelete = New cAction(MsgX("削除", "Delete"), Nothing, Nothing, True, True, Nothing)

        Me.Type = Type

        ' Only this constructor sets Type, and RecipeEdit_Action also creates its object from
        ' Type.
        Dim Data As cData = NewObject(Type, "")

        Me.Path = Data.Path
        Me.isExpand = True
    End Sub

    Public Sub New(ByVal Path As String)

        '        Comments: 既存設定から展開する場合にはPathを設定する。
        MyBase.New()

        Me.RecipeEdit = New cAction(MsgX("編集", "Edit"), Nothing, Nothing, True, True, Nothing)
        Me.RecipeDuplicate = New cAction(MsgX("複写作成", "Duplicate"), Nothing, Nothing, True, True, Nothing)
        Me.RecipeRename = New cAction(MsgX("名前変更", "Rename"), Nothing, Nothing, True, True, Nothing)
        Me.RecipeDelete = New cAction(MsgX("削除", "Delete"), Nothing, Nothing, True, True, Nothing)

        Me.Path = Path

    End Sub

    ''' <summary>
    ''' Same listing as the plain file expander: a blank entry, then base names. For Path C:\r\*.rcp
    ''' holding a.rcp and b.rcp, the result is "", "a", "b".
    ''' </summary>
    Public Overrides Function GetTable() As List(Of String)

        Dim out As New List(Of String)

        If Directory.Exists(IO.Path.GetDirectoryName(Me.Path)) Then

            Dim Files() As String = Directory.GetFiles(IO.Path.GetDirectoryName(Me.Path), IO.Path.GetFileName(Me.Path))

            out.Add("")
            For Each File As String In Files
                out.Add(IO.Path.GetFileNameWithoutExtension(File))
            Next

        End If

        Return out
    End Function

    Public Overrides Sub ExpandAction(ByVal Action As cAction)

        ' An empty Value means nothing is selected, so only Edit is offered; the other commands
        ' need an existing file name.
        Dim Enabled As Boolean = Action.Value <> ""

        With New cMenu
            .Item(RecipeEdit, Action)
            If Enabled Then
                .Item(Nothing, Nothing)
                .Item(RecipeDuplicate, Action)
                .Item(RecipeRename, Action)
                .Item(Nothing, Nothing)
                .Item(RecipeDelete, Action)
            End If
            ' A new menu is built on every call and shown at the action's control.
            .Show(Action.GetControl)
        End With
    End Sub

    Public WithEvents RecipeEdit As cAction

    Public WithEvents RecipeDuplicate As cAction

    Public WithEvents RecipeRename As cAction

    Public WithEvents RecipeDelete As cAction

    Private Sub RecipeEdit_Action(Tag As Object) Handles RecipeEdit.Action

        Dim Action As cAction = Tag

        Dim NewData As cData
        ' For Value "a" and Path C:\r\*.rcp this gives C:\r\a.rcp, because GetExtension of the
        ' pattern yields ".rcp".
        Dim DefaultFileName As String = IO.Path.Combine(IO.Path.GetDirectoryName(Me.Path), Action.Value & IO.Path.GetExtension(Me.Path))

        NewData = NewObject(Type, "")

        ' The loaded object replaces the fresh one only when isObject accepts it; otherwise the
        ' dialog starts from the fresh object.
        Dim LoadData As cData = NewData.Load(DefaultFileName)
        If isObject(LoadData) Then
            NewData = LoadData
        End If

        Dim Form As Windows.Forms.Form = Action.GetForm()
        ' The owner form stays disabled while the modal dialog is open.
        Form.Enabled = False
        Dim Dialog As New cDialog(NewData)
        Dialog.FlushFlag = True
        Dialog.ShowDialog(Form)
        Form.Enabled = True
        ' A base name of "*" after the dialog clears Value without raising an update; any other
        ' name becomes the selection and raises an update.
        If IO.Path.GetFileNameWithoutExtension(NewData.Path) <> "*" Then
            Action.Value = IO.Path.GetFileNameWithoutExtension(NewData.Path)
            Action.RaiseUpdateData()
        Else
            Action.Value = ""
        End If

    End Sub

    Private Sub RecipeDuplicate_Action(Tag As Object) Handles RecipeDuplicate.Action

        Dim Action As cAction = Tag
        Dim Value As String = InputBox(Action.Value, Resource.msg.InputDulicateName, Nothing)

        If isObject(Value) Then

            Try
                ' An exception from here on, from CheckFileString or the file call, is shown in an
                ' ErrorBox and leaves Value unchanged.
                CheckFileString(Value)

                Dim FilePath As String = IO.Path.Combine(IO.Path.GetDirectoryName(Me.Path), Action.Value & IO.Path.GetExtension(Me.Path))
                Dim DuplicatePath As String = IO.Path.Combine(IO.Path.GetDirectoryName(Me.Path), Value & IO.Path.GetExtension(Me.Path))

                ' The comparison ignores case, so "A" to "a" copies nothing. File.Copy without
                ' overwrite fails when the target already exists.
                If FilePath.ToUpper <> DuplicatePath.ToUpper Then
                    File.Copy(FilePath, DuplicatePath)
                    Action.Value = IO.Path.GetFileNameWithoutExtension(DuplicatePath)
                End If

            Catch ex As Exception
                ErrorBox(ex.Message, Nothing)
            End Try

        End If
    End Sub

    Private Sub RecipeRename_Action(Tag As Object) Handles RecipeRename.Action

        Dim Action As cAction = Tag
        Dim Value As String = InputBox(Action.Value, Resource.msg.InputRenameName, Nothing)

        If isObject(Value) Then

            Try
                CheckFileString(Value)

                Dim FilePath As String = IO.Path.Combine(IO.Path.GetDirectoryName(Me.Path), Action.Value & IO.Path.GetExtension(Me.Path))
                Dim RenamePath As String = IO.Path.Combine(IO.Path.GetDirectoryName(Me.Path), Value & IO.Path.GetExtension(Me.Path))

                ' File.Move fails when the target exists, so a rename onto another recipe is
                ' reported rather than overwriting it.
                File.Move(FilePath, RenamePath)
                Action.Value = IO.Path.GetFileNameWithoutExtension(RenamePath)
            Catch ex As Exception
                ErrorBox(ex.Message, Nothing)
            End Try

        End If
    End Sub

    Private Sub RecipeDelete_Action(Tag As Object) Handles RecipeDelete.Action

        Dim Action As cAction = Tag
        Dim Result As Boolean = YesNoBox(Resource.msg.askFileDelete & "[" & Action.Value & "]", Resource.msg.processDelete)

        If Result Then
            Try
                ' File.Delete does not throw for an absent file, so Value is cleared in that case
                ' too.
                File.Delete(IO.Path.Combine(IO.Path.GetDirectoryName(Me.Path), Action.Value & IO.Path.GetExtension(Me.Path)))
                Action.Value = ""
            Catch ex As Exception
                ErrorBox(ex.Message, Nothing)
            End Try
        End If
    End Sub
End Class
