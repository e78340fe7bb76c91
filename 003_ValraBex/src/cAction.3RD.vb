''' <summary>
''' ValraBex.exe と共に使う画面部品（cProfile など）が呼ぶ cAction の名前。
''' </summary>
Partial Public Class cAction
    ''' <summary>
    ''' 自分で有効・無効を決める（パネルの有効・無効に従わない）。
    ''' </summary>
    Public UseActive As Boolean

    ''' <summary>
    ''' 表示の文字（TRD の基準・比較データの名前）: 値の文字。
    ''' </summary>
    Public Property Name As String
        Get
            Return CStr(Value_)
        End Get
        Set(ByVal Value As String)
            Me(True) = Value
        End Set
    End Property

    Public Sub New(ByVal Access As cAccess, ByVal Value As Object, ByVal Active As Boolean, ByVal Visible As Boolean, ByVal Tag As String)
        Me.New(Access, Value, Active, Visible)
        Me.Tag = Tag
    End Sub
End Class
