''' <summary>
''' ValraBex.exe と共に使う画面部品（cProfile など）が呼ぶ cAction の名前。
''' </summary>
Partial Public Class cAction
    ''' <summary>
    ''' 自分で有効・無効を決める（パネルの有効・無効に従わない）。
    ''' </summary>
    Public UseActive As Boolean

    Public Sub New(ByVal Access As cAccess, ByVal Value As Object, ByVal Active As Boolean, ByVal Visible As Boolean, ByVal Tag As String)
        Me.New(Access, Value, Active, Visible)
        Me.Tag = Tag
    End Sub
End Class
