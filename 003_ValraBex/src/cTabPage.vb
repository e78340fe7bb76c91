''' <summary>
''' タブページ（cTabFrame, cMenuPage, cTabRecipe の基底）: cTabFrame がタブコントロールに並べる
''' TabPage と、その中に置く内容の cControl。
''' </summary>
Public Class cTabPage
    Inherits cControl
    Public Tab As TabPage

    Public Sub New()
    End Sub

    ''' <summary>
    ''' 内容 Page をタブに包む。タブの表題は Page の Action の表題。
    ''' </summary>
    Public Sub New(ByVal Page As cControl)
        Tab = New TabPage
        If isObject(Page) Then
            Tab.Text = Page.Action.Access.Title
            AddControl(Page)
        End If
    End Sub
End Class
