''' <summary>
''' メニュー項目（cBar / cMenu の Menu, Item）。cAction の表題・画像・有効・表示を写し、クリックで
''' Action を起こす。
''' </summary>
Public Class cBarMenu
    Inherits ToolStripMenuItem
    Public WithEvents Action As cAction

    Public Sub New(ByVal Action As cAction, ByVal Tag As Object)
        Me.Action = Action
        Me.Tag = Tag
        Action_ChangeVisible()
    End Sub

    Public Sub Item(ByVal Action As cAction, Optional ByVal Active As Boolean = True, Optional ByVal Visible As Boolean = True)
        ' cBar.Item と同じく、フラグは Action を無効・非表示にするだけ
        Action.Active = Action.Active And Active
        Action.Visible = Action.Visible And Visible
        DropDownItems.Add(New cBarMenu(Action, Nothing))
    End Sub

    Public Sub Item()
        DropDownItems.Add(New ToolStripSeparator)
    End Sub

    Public Function Menu(ByVal Action As cAction) As cBarMenu
        Menu = New cBarMenu(Action, Nothing)
        DropDownItems.Add(Menu)
    End Function

    Private Sub cBarMenu_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Click
        ' 値を持つ Action はチェック項目として切り替える
        If isObject(Action.Value(False)) Then Action(True) = Checked
        Action.RaiseClick(MouseButtons.Left, Nothing, GetCurrentParent()?.FindForm(), Tag)
    End Sub

    Private Sub Action_ChangeActive() Handles Action.ChangeActive
        Enabled = Action.Active
    End Sub

    Private Sub Action_ChangeVisible() Handles Action.ChangeVisible
        Visible = Action.Visible
        Text = Action.Access.Title
        If isObject(Action.Access.Image) Then Image = Action.Access.Image.Bitmap
        If isObject(Action.Value(False)) Then
            CheckOnClick = True
            Checked = Action.Value(False)
        End If
        If Action.Access.Checked Then Checked = True
        Enabled = Action.Active
    End Sub

    Private Sub Action_Update() Handles Action.Update
        If isObject(Action.Value(False)) Then Checked = Action.Value(False)
    End Sub
End Class

''' <summary>
''' ツールバーのボタン（cBar.Item）。
''' </summary>
Public Class cBarButton
    Inherits ToolStripButton
    Public WithEvents Action As cAction

    Public Sub New(ByVal Action As cAction)
        Me.Action = Action
        Text = Action.Access.Title
        If isObject(Action.Access.Image) Then Image = Action.Access.Image.Bitmap
        If isObject(Action.Value(False)) Then CheckOnClick = True : Checked = Action.Value(False)
        Action_ChangeVisible()
    End Sub

    Private Sub cBarButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Click
        If isObject(Action.Value(False)) Then Action(True) = Checked
        Action.RaiseClick(MouseButtons.Left, Nothing, GetCurrentParent()?.FindForm(), Nothing)
    End Sub

    Private Sub Action_ChangeActive() Handles Action.ChangeActive
        Enabled = Action.Active
    End Sub

    Private Sub Action_ChangeVisible() Handles Action.ChangeVisible
        Visible = Action.Visible
        Enabled = Action.Active
    End Sub
End Class

''' <summary>
''' ツールバーのコンボボックス（cBar.ComboBox）: Action の表から選び、選んだ値を Action に入れる。
''' </summary>
Public Class cBarComboBox
    Inherits ToolStripComboBox
    Public WithEvents Action As cAction

    Public Sub New(ByVal Action As cAction)
        Me.Action = Action
        DropDownStyle = ComboBoxStyle.DropDownList
        ToolTipText = Action.Access.Title
        Action_Update()
    End Sub

    Private Sub cBarComboBox_DropDown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.DropDown
        Dim Table As String() = Action.GetTable()
        Items.Clear()
        If isObject(Table) Then Items.AddRange(Table)
    End Sub

    Private Sub cBarComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.SelectedIndexChanged
        Action(True) = Text
        Action.RaiseClick(MouseButtons.Left, Nothing, GetCurrentParent()?.FindForm(), Nothing)
    End Sub

    Private Sub Action_Update() Handles Action.Update
        Text = CStr(Action.Value(False))
    End Sub
End Class
