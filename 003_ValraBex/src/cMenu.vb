''' <summary>
''' Builds a context menu from cAction objects and shows it at the mouse. Entries are appended in
''' call order: action items become cBarMenu entries, and one passed with Visible False is left out
''' entirely rather than hidden, while separators and plain title-plus-handler items are added as
''' given. Menu returns the new cBarMenu so a submenu can be filled, and Self returns the instance
''' for use inside expressions. Show converts the screen cursor position into the control's client
''' coordinates, which ContextMenuStrip.Show expects alongside a control.
''' </summary>
Public Class cMenu
    '-------------------------------------------------------------------------------
    Public WithEvents ContextMenu As ContextMenuStrip
    '-------------------------------------------------------------------------------
    Public Sub New()
        MyBase.New
        ContextMenu = New ContextMenuStrip
    End Sub
    '-------------------------------------------------------------------------------
    Public Sub Item(ByVal Action As cAction, Optional ByVal Tag As Object = Nothing, Optional ByVal Visible As Boolean = True)
        If Visible Then ContextMenu.Items.Add(New cBarMenu(Action, Tag))
    End Sub
    '-------------------------------------------------------------------------------
    Public Sub Item()
        ContextMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
    End Sub
    '-------------------------------------------------------------------------------
    Public Sub Item(ByVal Title As String, ByVal Action As System.EventHandler)
        ContextMenu.Items.Add(Title, Nothing, Action)
    End Sub
    '-------------------------------------------------------------------------------
    Public Function Menu(ByVal Action As cAction) As cBarMenu
        Menu = New cBarMenu(Action, Nothing)
        ContextMenu.Items.Add(Menu)
    End Function
    '-------------------------------------------------------------------------------
    Public Function Self() As cMenu
        Return Me
    End Function
    '-------------------------------------------------------------------------------
    Public Sub Show(ByVal Control As System.Windows.Forms.Control)
        ContextMenu.Show(Control, Control.PointToClient(Cursor.Position))
    End Sub
End Class
