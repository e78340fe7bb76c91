''' <summary>
''' Tab page with a MenuStrip on top and a cPage filling the rest. The resize handler undocks the
''' page's control and places it under the menu bar: in a 400-high page with a 24-high menu bar, the
''' page starts at 24 and is 376 high. Menu wraps the existing MenuStrip in a cBar without clearing
''' it, so each call appends to the same bar, and Block returns the hosted page's block.
''' </summary>
Public Class cMenuPage
    Inherits cTabPage
    '-------------------------------------------------------------------------------
    Public WithEvents MenuBar As System.Windows.Forms.MenuStrip
    '-------------------------------------------------------------------------------
    Public Page As cPage
    '-------------------------------------------------------------------------------
    Public Sub New(ByVal Title As String, ByVal Page As cPage)
        MyBase.New
        MenuBar = New MenuStrip
        MyBase.Tab = New System.Windows.Forms.TabPage(Title)
        Me.Page = Page
        '-------------MenuBar-------------
        MenuBar.GripStyle = ToolStripGripStyle.Hidden
        Control.Controls.Add(MenuBar)
        '-------------Page-------------
        AddControl(Page)
    End Sub
    '-------------------------------------------------------------------------------
    Private Sub Control_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Control.Resize
        Page.Control.Dock = DockStyle.None
        Page.Control.Top = MenuBar.Height
        Page.Control.Width = Control.Width
        Page.Control.Height = Control.Height - MenuBar.Height
    End Sub
    '-------------------------------------------------------------------------------
    Public Function Menu() As cBar
        Return New cBar(MenuBar, False)
    End Function
    '-------------------------------------------------------------------------------
    Public Function Block() As cBlock
        Return Page.Block
    End Function
End Class
