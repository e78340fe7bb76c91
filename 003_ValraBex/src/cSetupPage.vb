''' <summary>
''' Creates one page of a cSetup window. Each page owns an inner tab control that holds its views
''' and text lists. A named page becomes a tab in the window's outer tab control, which the first
''' named page creates. An unnamed page's inner tab control is docked straight into the window
''' panel. Panel, List and Multi pass this page to cSetupView and cSetupMulti, and Notice selects
''' this page's tab.
''' </summary>
Public Class cSetupPage
    Public WithEvents Setup As cSetup
    Public WithEvents TabPage As TabPage
    Public WithEvents TabControl As New TabControl

    Public Sub New(ByVal Setup As cSetup, ByVal Name As String, ByVal Title As String)

        Me.Setup = Setup

        If isObject(Name) Then
            ' All named pages share one outer tab control, which is created only once.
            If IsNothing(Setup.TabControl) Then
                Setup.TabControl = New TabControl
                Setup.TabControl.Dock = DockStyle.Fill
                Setup.Panel.Controls.Add(Setup.TabControl)
            End If
            ' The tab title comes from Program.GetLanguage, using a key built as "Grid_" plus the
            ' outer tab control's name, a dot and the page name, with the given Title also passed
            ' in.
            Title = Program.GetLanguage("Grid_" & Setup.TabControl.Name & "." & Name, Title, True)
            TabPage = New TabPage(Title)
            TabPage.Name = Name
            Setup.TabControl.TabPages.Add(TabPage)
            TabPage.Controls.Add(TabControl)
            TabControl.Dock = DockStyle.Fill
        Else
            Setup.Panel.Controls.Add(TabControl)
            TabControl.Dock = DockStyle.Fill
        End If
    End Sub

    Public Function Panel(ByVal Name As String, ByVal Title As String, ByVal Data As Object) As cSetupView
        ' Panel passes an empty TitleY, no item type and a Number of 0, whereas List defaults
        ' Number to 1000.
        Return New cSetupView(Me, Name, Title, "", Data, Nothing, 0)
    End Function

    Public Function List(ByVal Name As String, ByVal Title As String, ByVal TitleY As String, ByVal Data As Object, ByVal Type As Type, Optional ByVal Number As Integer = 1000) As cSetupView
        Return New cSetupView(Me, Name, Title, TitleY, Data, Type, Number)
    End Function

    Public Function Multi(ByVal Name As String, ByVal Title As String, ByVal Data As List(Of String)) As cSetupMulti
        Return New cSetupMulti(Me, Name, Title, Data)
    End Function

    ''' <summary>
    ''' Without a named page there is no outer tab control and nothing changes. An unnamed page
    ''' matches no tab and changes nothing.
    ''' </summary>
    Public Sub Notice()
        Dim i As Integer

        If IsNothing(Setup.TabControl) Then Exit Sub
        For i = 0 To Setup.TabControl.TabPages.Count - 1
            ' The page is matched by reference, so only this page's own TabPage is selected.
            If Setup.TabControl.TabPages(i) Is TabPage Then
                Setup.TabControl.SelectedIndex = i
            End If
        Next
    End Sub

End Class
