''' <summary>
''' Lets the user pick, edit, link and save a recipe object that lives in a named member of a shared
''' data object, showing a toolbar (file picker plus buttons) above an editing frame for that
''' recipe. Choosing a file loads it with LoadXML and passes it to SetRecipe. SetRecipe writes the
''' member, replaces the frame and calls RecipeSetup. RecipeSetup matches the button states to the
''' recipe's isRecipeEdit, isRecipeLink and RecipeName values and then calls Data.Build. Flag and
''' RecipeName.Tag mute the selection handler while RecipeSetup changes the combo box itself.
''' </summary>
Public Class cRecipeControl
    Inherits cControl

    Public WithEvents ToolStrip As New ToolStrip

    Public WithEvents RecipeName As ToolStripComboBox  'レシピ選択
    Public WithEvents RecipeEdit As ToolStripButton    'レシピ編集ボタン
    Public WithEvents RecipeLink As ToolStripButton    'レシピリンクボタン
    Public WithEvents RecipeSave As ToolStripButton

    Public Data As cData
    Public Name As String
    Public Type As Type
    Public Title As String
    Public RecipeData As cRecipe     'データ
    Public RecipeFrame As cFrame    'フレーム
    Public Extension As String
    ''' <summary>
    ''' Set to True only while RecipeSetup refills the combo box, so the SelectedIndexChanged this
    ''' raises does not reload a recipe.
    ''' </summary>
    Public Flag As Boolean  '処理中フラグ

    Public Sub New(ByVal Data As cData, ByVal Name As String, ByVal Type As Type, Optional ByVal Link As Boolean = False)
        MyBase.New(Nothing)
        With Me
            .Data = Data                 'データ格納領域を取得

            .Name = Name                 'データ名
            .Type = Type                 'データタイプ
            ' A blank recipe of the given type is built only to read the frame title and file
            ' extension; it is not stored.
            Dim R As cRecipe = NewObject(Type, "")
            Dim Frame As cFrame = R.DataFrame() 'フレーム生成

            .Title = Frame.Access.Title
            ' GetExtension keeps the leading dot, so later code can append Extension straight to a
            ' bare file name.
            .Extension = IO.Path.GetExtension(R.Path)

            .ToolStrip.GripStyle = ToolStripGripStyle.Hidden
            .Control.Controls.Add(ToolStrip)
            .RecipeName = New ToolStripComboBox           'レシピコントロール生成
            .RecipeName.AutoSize = False
            .RecipeName.DropDownStyle = ComboBoxStyle.DropDownList 'ドロップダウンリストとして制御

            .RecipeEdit = cDialog.NewToolStripButton(ToolStrip, MsgX("編集", "Edit"), Resource.img.Edit, True)
            .RecipeLink = cDialog.NewToolStripButton(ToolStrip, MsgX("リンク", "Link"), Resource.img.Link, True)
            .RecipeSave = cDialog.NewToolStripButton(ToolStrip, MsgX("セーブ", "Save"), Resource.img.SaveAs, True)

            .RecipeEdit.CheckOnClick = True   '編集ボタンをチェック可能ボタンとする
            .RecipeLink.CheckOnClick = True
            .RecipeLink.Visible = Link        '他レシピリンク対応の場合、リンクボタンを表示

            ' The combo box must stay the first item, because ToolBar_Resize widens item 0 to fill
            ' the space the buttons leave.
            With .ToolStrip.Items    'ツールバーボタン配置
                .Add(RecipeName)
                .Add(RecipeLink)
                .Add(RecipeSave)
                .Add(RecipeEdit)
            End With

            .ToolBar_Resize(Nothing, Nothing)
            ' Shows whatever recipe the member already holds; Nothing leaves the control in its
            ' empty state.
            .SetRecipe(GetMember(Data, Name))
        End With
    End Sub

    Private Sub RecipeName_DropDown(ByVal sender As Object, ByVal e As EventArgs) Handles RecipeName.DropDown
        ' The list is rebuilt each time it opens. The blank first entry lets the user choose no
        ' recipe, which RecipeName_Update turns into SetRecipe(Nothing).
        Dim F() = mTool.GetFiles(Common.RecipePath("*" & Extension))
        With RecipeName.Items
            .Clear()
            .Add("")
            For N = 0 To F.Count - 1
                .Add(IO.Path.GetFileNameWithoutExtension(F(N)))
            Next
        End With
    End Sub

    Private Sub RecipeName_Update() Handles RecipeName.SelectedIndexChanged 'ファイル名リストよりレシピ読み込み
        If Flag = False Then
            With RecipeName
                If isNothing(.Tag) Then
                    If .Text = "" Then
                        SetRecipe(Nothing)
                    Else
                        Dim Path As String = Common.RecipePath(RecipeName.Text & Extension)
                        ' A recipe loaded from a file is kept by its name, with both edit and link
                        ' flags cleared. RecipeSetup therefore enables the Link button, leaves it
                        ' unchecked and keeps Save disabled.
                        Dim L As cRecipe = LoadXML(Path, Type)
                        L.Path = Path
                        L.RecipeName = RecipeName.Text            'ロードしたのでリンクオプションを設定
                        L.isRecipeEdit = False
                        L.isRecipeLink = False
                        SetRecipe(L)                         'レシピを設定
                    End If
                    RecipeSetup()
                End If
            End With
        End If
    End Sub

    Private Sub RecipeEdit_Click() Handles RecipeEdit.Click        'レシピ編集ボタン
        If isNothing(RecipeData) Then
            SetRecipe(NewObject(Type, ""))
            RecipeFrame.ControlTouch() 'レシピを作成した上で対象なしの編集が行われた場合、上位オブジェクトが生成されてないので生成を促す
        End If
        With RecipeData
            ' With RecipeName cleared, RecipeSetup blanks the combo box and disables Link. Setting
            ' isRecipeEdit disables Edit and enables Save.
            .RecipeName = Nothing     '編集の際、リンクを辞める
            .isRecipeEdit = True
            .isRecipeLink = False
        End With
        RecipeSetup()
    End Sub

    Private Sub RecipeSave_Click() Handles RecipeSave.Click        'レシピ保存ボタン
        ' Nothing is saved unless validation passes. A cancelled dialog returns "" and leaves the
        ' recipe unchanged.
        If ControlValidate() Then
            Dim Path As String = Common.SaveDialog(Common.RecipePath("*" & Extension), "Frame.RecipeSave")
            If Path <> "" Then
                ' The name and flags are cleared before Save so they are not written to the file.
                ' The name is then set to the saved file's base name, so saving as "…\abc" plus
                ' the extension shows "abc" as the chosen recipe.
                RecipeData.RecipeName = Nothing 'ロードしたのでリンクオプションを設定
                RecipeData.isRecipeEdit = False
                RecipeData.isRecipeLink = False
                RecipeData.Save(Path)
                RecipeData.RecipeName = IO.Path.GetFileNameWithoutExtension(Path)
                RecipeSetup()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True only if neither check throws. On an exception it shows the message and falls
    ''' through to the default False.
    ''' </summary>
    Public Function ControlValidate() As Boolean
        Try
            RecipeFrame.CheckLoop()
            RecipeData.Check()
            Return True
        Catch ex As Exception
            Common.MsgBox(ex.Message, Nothing)
        End Try
    End Function

    Public Overrides Function ControlSetup(ByRef SizeX As Integer, ByRef SizeY As Integer) As Integer
        If isObject(RecipeFrame) Then
            RecipeFrame.ControlSetup(SizeX, SizeY)
        End If
    End Function

    ''' <summary>
    ''' Accepts Nothing, which clears the member, disposes any old frame and resets the buttons
    ''' through RecipeSetup.
    ''' </summary>
    Public Sub SetRecipe(ByVal Recipe As cRecipe)
        SetMember(Data, Name, Recipe)     'データを設定する
        RecipeData = Recipe               'データをコントロール変数へ保存
        Dim X As Integer
        Dim Y As Integer
        If isObject(RecipeFrame) Then    '古いフレームを破棄
            RemoveControl(RecipeFrame)
            RecipeFrame.Control.Dispose()
            RecipeFrame = Nothing
        End If
        If isObject(Recipe) Then
            RecipeFrame = Recipe.DataFrame()        '新たなフレームを生成する
            RecipeFrame.Control.Dock = DockStyle.None
            AddControl(RecipeFrame)
            RecipeFrame.ControlTouch()       'フレームを生成してないデータ要素があるので、それを行う
            ' X and Y start at 0 and go to the frame by reference; the values they come back with
            ' are not used here.
            RecipeFrame.ControlSetup(X, Y) 'フレームコントロールの幅を合わせる
            Control_Resize(Nothing, Nothing)
        End If
        RecipeSetup()
    End Sub

    Public Sub RecipeSetup()             'レシピを設定する
        If isObject(RecipeData) Then
            With RecipeData
                RecipeEdit.Checked = .isRecipeEdit  '編集中フラグ
                RecipeEdit.Enabled = Not .isRecipeEdit '非編集時編集ボタンイネーブル

                ' A recipe with a name appears as the only combo entry, at index 0, while Flag
                ' keeps the handler from loading it again.
                If isObject(.RecipeName) Then
                    Flag = True
                    RecipeName.Items.Clear()
                    RecipeName.Items.Add(.RecipeName)
                    RecipeName.SelectedIndex = 0
                    Flag = False
                    RecipeLink.Checked = .isRecipeLink
                    RecipeLink.Enabled = True
                Else
                    ' Tag is non-Nothing only while the text is blanked, so RecipeName_Update
                    ' skips the change this causes.
                    RecipeName.Tag = 1
                    RecipeName.Text = ""
                    RecipeName.Tag = Nothing
                    RecipeLink.Checked = False
                    RecipeLink.Enabled = False
                End If
                RecipeSave.Enabled = .isRecipeEdit
            End With

            ' The frame's active state follows the Edit button, which was just set from
            ' isRecipeEdit.
            RecipeFrame.ActiveLoop(RecipeEdit.Checked)
            Data.Build() 'フラグの設定でイベントが生成されるので、再計算をする
        Else
            RecipeEdit.Checked = False
            RecipeEdit.Enabled = True
            RecipeLink.Checked = False
            RecipeLink.Enabled = False
            RecipeSave.Enabled = False
        End If
    End Sub

    Private Sub Control_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Control.Resize
        If isObject(RecipeFrame) Then
            RecipeFrame.Control.Dock = DockStyle.None
            RecipeFrame.Control.Top = ToolStrip.Height
            RecipeFrame.Control.Width = Control.Width
            RecipeFrame.Control.Height = Control.Height - ToolStrip.Height
        End If
    End Sub

    ''' <summary>
    ''' For example, a 300-pixel toolbar with three visible 23-pixel buttons gives the combo box 300
    ''' − 3×25 = 225. A hidden Link button is not Available and is not subtracted.
    ''' </summary>
    Private Sub ToolBar_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStrip.Resize 'ツールバーの0番目のコントロールの幅を修正し右寄せにする
        If ToolStrip.Items.Count <> 0 Then
            Dim W As Integer = ToolStrip.Width
            For Each Item As ToolStripItem In ToolStrip.Items
                Dim B As ToolStripButton = TryCast(Item, ToolStripButton)
                If isObject(B) AndAlso B.Available Then W -= (B.Width + 2)
            Next
            ToolStrip.Items(0).Width = W
        End If
    End Sub

    Private Sub RecipeLink_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RecipeLink.CheckedChanged
        ' The toggle is stored directly in the recipe without calling RecipeSetup or Data.Build.
        If isObject(RecipeData) Then RecipeData.isRecipeLink = RecipeLink.Checked
    End Sub


End Class
