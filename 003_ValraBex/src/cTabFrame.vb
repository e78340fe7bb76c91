''' <summary>
''' Tab container for its member pages: ControlSetup shows a single member's control directly as
''' Board0, or with several puts each in its TabPage inside a reused TabControl, restoring the
''' previous selection and storing each cTabPage in its TabPage.Tag. Resize stacks the parts
''' top-down with an optional Board control last; with Board 100 high in a 500-high frame, the
''' TabControl gets 400 and Board starts at 400. Notice selects the given member's tab, and picking
''' a tab calls ShowPage on its first member. Block and Panel each call Page(), so every call adds a
''' new page.
''' </summary>
Public Class cTabFrame
    Inherits cTabPage

    '--------------------------------------------------------------------------------
    Public WithEvents TabControl As System.Windows.Forms.TabControl
    '--------------------------------------------------------------------------------
    Public WithEvents Board0 As cControl
    '--------------------------------------------------------------------------------
    Public WithEvents Board As System.Windows.Forms.Control
    '--------------------------------------------------------------------------------
    Public Sub New(Optional ByVal Title As String = "")
        MyBase.New()
        MyBase.Tab = New System.Windows.Forms.TabPage(Title)
    End Sub
    '--------------------------------------------------------------------------------
    Private Sub Control_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Control.Resize
        Dim Top As Integer
        If IsObject(TabControl) Then
            TabControl.Dock = DockStyle.None
            TabControl.Top = Top
            TabControl.Width = Control.Width
            If IsObject(Board) Then
                TabControl.Height = Control.Height - Board.Height
                Top += TabControl.Height
            Else
                TabControl.Height = Control.Height - Top
            End If
        End If
        If IsObject(Board0) Then
            Board0.Control.Dock = DockStyle.None
            Board0.Control.Top = Top
            Board0.Control.Width = Control.Width
            If IsObject(Board) Then
                Top += Board0.Control.Height
            Else
                Board0.Control.Height = Control.Height - Top
            End If
        End If
        If IsObject(Board) Then
            Board.Width = Control.Width
            Board.Top = Top
            Board.Height = Control.Height - Top
        End If
    End Sub
    '--------------------------------------------------------------------------------
    Public Overrides Function ControlSetup() As Integer
        If Member.Count = 0 Then Return Nothing
        Dim TabList As New List(Of cControl)
        For Each Tab As cControl In Member
            TabList.Add(Tab)
        Next
        Control.Controls.Clear()
        If TabList.Count = 1 Then
            '-------------Tab-------------
            With DirectCast(TabList.Item(0), cTabPage)
                .Tab.Controls.Clear()
                Control.Controls.Add(.Control)
                Board0 = TabList.Item(0)
                Board0.Control.Height = Board0.ControlSetup()
            End With
        Else
            '-------------TabControl-------------
            Board0 = Nothing
            If IsNothing(TabControl) Then
                TabControl = New System.Windows.Forms.TabControl
                With TabControl
                    .Dock = DockStyle.Fill
                    .Alignment = TabAlignment.Top
                End With
            End If
            Control.Controls.Add(TabControl)
            TabControl.Size = Control.Size
            Dim SelectedTab = TabControl.SelectedTab
            TabControl.TabPages.Clear()
            '-------------Tab-------------
            For Each Tab As cTabPage In TabList
                Tab.Tab.Controls.Clear()
                Tab.Control.Dock = DockStyle.Fill
                Tab.Tab.Controls.Add(Tab.Control)
                ' The tab-change handler casts this Tag back to cTabPage, so every TabPage added
                ' here must carry it (before Add, which may already select it).
                Tab.Tab.Tag = Tab
                TabControl.TabPages.Add(Tab.Tab)
                If Tab.Tab Is SelectedTab Then TabControl.SelectedTab = SelectedTab
            Next
        End If
        '-------------Board-------------
        If IsObject(Board) Then Control.Controls.Add(Board)
        Control_Resize(Nothing, Nothing)
        Return MyBase.ControlSetup()
    End Function
    '--------------------------------------------------------------------------------
    Public Overrides Sub Notice(ByVal Control As cControl)
        If IsObject(TabControl) Then
            '-------------TabControl-------------
            For Each Tab As cTabPage In Member
                If Tab Is Control Then TabControl.SelectedTab = Tab.Tab
            Next
        End If
        MyBase.Notice(Control)
    End Sub
    '--------------------------------------------------------------------------------
    Private Sub TabControl_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TabControl.SelectedIndexChanged
        ClearWarning()
        If Not TabControl.SelectedIndex = -1 Then
            Dim Tab As System.Windows.Forms.TabPage = TabControl.TabPages.Item(TabControl.SelectedIndex)
            With DirectCast(Tab.Tag, cTabPage)
                If Not .Member.Count = 0 Then
                    Dim Control As cControl = .Member.Item(0)
                    Control.ShowPage()
                End If
            End With
        End If
    End Sub
    '--------------------------------------------------------------------------------
    Public Function Page() As cPage
        Page = New cPage
        Page(New cTabPage(Page))
    End Function
    '--------------------------------------------------------------------------------
    Public Sub Page(ByVal Page As cTabPage)
        AddControl(Page)
    End Sub
    '--------------------------------------------------------------------------------
    Public Function Page(ByVal Name As String, ByVal Title As String) As cPage
        Page = New cPage(New cAction(Title, Nothing, Nothing, Nothing, True, True, Nothing, False, Name))
        Page(New cTabPage(Page))
    End Function
    '--------------------------------------------------------------------------------
    Public Function Block() As cBlock
        Return Page.Block
    End Function
    '--------------------------------------------------------------------------------
    Public Function Panel() As cPanelView
        Return Page.Block.Panel
    End Function
    '--------------------------------------------------------------------------------
    Public Function MenuPage(Optional ByVal Title As String = "") As cMenuPage
        MenuPage = New cMenuPage(Title, New cPage)
        Page(MenuPage)
    End Function
End Class
