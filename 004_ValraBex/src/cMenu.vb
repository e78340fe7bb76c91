' A menu item bound to a cAction that can also serve as the root of a MenuStrip or a
' ContextMenuStrip, depending on the constructor used. Menu and Item append children to whichever
' collection Items resolves to, and each child mirrors its action's title, image, check, enabled
' and visible state through the action's events. A click pushes the check state back to the action
' and raises its click with the owning form.
Imports System.Windows
Imports System.Runtime.InteropServices
Imports ValraBex.cDialog

Public Class cMenu
    Inherits ToolStripMenuItem

    Public WithEvents ContextMenuStrip As ContextMenuStrip
    Public WithEvents MenuStrip As MenuStrip
    Public WithEvents Action As cAction

    Public Sub New(ByVal MenuStrip As MenuStrip)
        Me.MenuStrip = MenuStrip
    End Sub

    Public Sub New()
        ContextMenuStrip = New ContextMenuStrip
    End Sub

    Public Sub New(ByVal Action As cAction, Optional ByVal Tag As Object = Nothing)
        Me.Tag = Tag
        Me.Action = Action
        Action_ChangeVisible()
    End Sub

    ''' <summary>
    ''' Fields are cleared first so the WithEvents handlers detach, and the owned ContextMenuStrip
    ''' is disposed only when this item itself is disposed, not when the strip's own disposal raised
    ''' the event.
    ''' </summary>
    Private Sub cMenu_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed, ContextMenuStrip.Disposed, MenuStrip.Disposed
        Dim Strip As ContextMenuStrip = ContextMenuStrip
        ContextMenuStrip = Nothing
        MenuStrip = Nothing
        Action = Nothing
        If sender Is Me AndAlso Strip IsNot Nothing Then Strip.Dispose()
    End Sub

    Public Function Menu(ByVal Action As cAction) As cMenu
        Menu = New cMenu(Action)
        Items.Add(Menu)
    End Function

    Public Sub Item(Optional ByVal Action As cAction = Nothing, Optional ByVal Tag As Object = Nothing)
        If isObject(Action) Then
            Items.Add(New cMenu(Action, Tag))
        Else
            Items.Add(New ToolStripSeparator)
        End If
    End Sub

    Public Sub Item(ByVal Title As String, ByVal Action As System.EventHandler)
        Items.Add(Title, Nothing, Action)
    End Sub

    ''' <summary>
    ''' ContextMenuStrip takes precedence over MenuStrip, which takes precedence over this item's
    ''' own DropDownItems.
    ''' </summary>
    Public Function Items() As ToolStripItemCollection
        Items = DropDownItems
        If isObject(MenuStrip) Then Items = MenuStrip.Items
        If isObject(ContextMenuStrip) Then Items = ContextMenuStrip.Items
    End Function

    ''' <summary>
    ''' Works only after the parameterless constructor, since only that one creates
    ''' ContextMenuStrip.
    ''' </summary>
    Public Shadows Sub Show(ByVal Control As Control)
        StripSetup(ContextMenuStrip.Items)
        ContextMenuStrip.Show(Control, Control.PointToClient(Cursor.Position))
    End Sub

    Private Sub cMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        ' With CheckOnClick set, Checked has already flipped by the time Click fires, so the
        ' action receives the new state.
        If isObject(Action.Value) Then Action.Value = Checked
        Action.RaiseClick(MouseButtons.Left, Nothing, GetForm(Me), Tag)
    End Sub

    Private Sub Action_Update() Handles Action.Update
        Checked = Action.Value
    End Sub

    Private Sub Action_ChangeActive() Handles Action.ChangeActive
        Enabled = Action.Active
    End Sub

    Private Sub Action_ChangeVisible() Handles Action.ChangeVisible
        Visible = Action.Visible
        With Me
            .Text = Action.Access.Title
            If isObject(Action.Access.Image) Then .Image = Action.Access.Image.Bitmap
            If isObject(Action.Value) Then
                .CheckOnClick = True
                .Checked = Action.Value
            End If
        End With
        Action_Update()
        Action_ChangeActive()
        Dim Form As Form = GetForm(Me)
        If isObject(Form) Then
            Form.Tag = 1
            Form.Invalidate()
        End If
    End Sub
End Class
