' Holds one user-facing setting or command as a value with active and visible flags layered over a
' cAccess, and reports changes, clicks and refreshes through events. A value written through the
' default Value property is first formatted by Access.Style. It is stored only when it differs
' from the current one, then saved to the cMaster under ItemName if Keep is set, and announced
' through Update and Touch when the caller asks. SetMaster must run before a kept value is
' written, because both loading and saving go through Master.
Imports Microsoft.Win32
Imports ValraBex.Basic
''' <summary>
''' 動作管理クラス
''' </summary>
''' <remarks></remarks>
Public Class cAction
    ''' <summary>
    ''' Actionが条件に一致するのか否かを調べる
    ''' </summary>
    ''' <remarks>比較はMaster.cHashと行う</remarks>
    Public Event Check()
    Public Sub RaiseCheck()
        RaiseEvent Check()
    End Sub
    ''' <summary>
    ''' Value取り出し時要求項目(Action内にてCheck応答)
    ''' </summary>
    Public WithEvents Master As cMaster
    ''' <summary>
    ''' Actionの登録
    ''' </summary>
    Public Sub SetMaster(ByVal Master As cMaster, ByVal Name As String)
        ' Master and ItemName are set before loading so later saves use the same key. The loaded
        ' value goes through the setter with Update true, so it is formatted, fires Update and
        ' Touch if it differs, and, since Keep is set, is written straight back through SaveValue.
        Me.Master = Master
        ItemName = Name
        'MasterからValueの値を読み出し
        If Keep Then Me(True) = Master.LoadValue(ItemName, Me(True))
    End Sub
    Public AccessName As String
    ''' <summary>
    ''' 無名の出現時の名称呼び出し
    ''' </summary>
    Public ItemName As String

    ''' <summary>
    ''' ユーザーデータの更新（Action内にてData更新）
    ''' </summary>
    ''' <param name="Data"></param>
    ''' <remarks></remarks>
    Public Event UpdateDataEvent(ByVal Data As cCore)
    Public Sub UpdateData(ByVal Data As cCore)
        RaiseEvent UpdateDataEvent(Data)
    End Sub
    Function EnumValue() As Integer
        ' An empty value maps to 0. Otherwise the text is converted by Access.TextToValue and
        ' parsed as a member of Access.EnumType, so a result naming no member makes Enum.Parse
        ' throw.
        If Me(True) = "" Then
            Return 0
        Else
            Return System.Enum.Parse(Access.EnumType, Access.TextToValue(Me(True)))
        End If
    End Function
    ''' <summary>
    ''' Accessクラスの指定
    ''' </summary>
    Public WithEvents Access As cAccess
    Public Tag As Object
    ''' <summary>
    ''' 初期化
    ''' </summary>
    ''' <param name="Access">Actionに対応するAccessクラス</param>
    ''' <param name="Value">Accessがまだ値を持っていない場合の初期値、未定義の場合は、Accessの初期値を使用</param>
    ''' <param name="Active"></param>
    ''' <param name="Visible"></param>
    Sub New(ByVal Access As cAccess, Optional ByVal Value As Object = Nothing, Optional ByVal Active As Boolean = True, Optional ByVal Visible As Boolean = True)
        Me.Access = Access
        ' The given Value is used when isObject accepts it, otherwise the initial value comes from
        ' Access.Value. Value_ is assigned directly, so no formatting, saving or events happen
        ' here.
        If isObject(Value) Then
            Value_ = Value
        Else
            Value_ = Access.Value
        End If
        Active_ = Active
        Visible_ = Visible
    End Sub
    Sub New(Optional ByVal Title As String = "", Optional ByVal Image As cImage = Nothing, Optional ByVal Comment As String = Nothing, Optional ByVal Value As Object = Nothing, Optional ByVal Active As Boolean = True, Optional ByVal Visible As Boolean = True, Optional ByVal Tag As Object = Nothing, Optional ByVal Keep As Boolean = False, Optional ByVal Name As String = Nothing)
        ' Keep is only recorded here; the kept value is read later, in SetMaster.
        Me.Keep = Keep
        AccessName = Name
        ' Each action built this way gets a fresh cAccess made from Title, Image and Comment.
        Access = New cAccess(Title, Image, , Comment)
        If isObject(Value) Then
            Value_ = Value
        Else
            Value_ = Access.Value
        End If
        Active_ = Active
        Visible_ = Visible
        Me.Tag = Tag
    End Sub
    ''' <summary>
    ''' 更新のタイミング、通常は更新されたタイミング、Visible同様動作選択に使用
    ''' </summary>
    Public Event Touch()
    Public Sub RaiseTouch()
        RaiseEvent Touch()
    End Sub
    ''' <summary>
    ''' 動作の停止
    ''' </summary>
    Public Active0 As Boolean = True
    ''' <summary>
    ''' 動作有効の状態を表す変数
    ''' </summary>
    Public Active_ As Boolean = True
    ''' <summary>
    ''' 動作の有効無効を切り替える
    ''' </summary>
    Public Event ChangeActive()
    Public Property Active() As Boolean
        Get
            ' The effective state is the AND of three switches. The setter changes only Active_,
            ' so setting True still reads False while Access.Active or Active0 is False, and
            ' ChangeActive fires only when Active_ itself flips.
            Return Active_ And Access.Active And Active0
        End Get
        Set(ByVal value As Boolean)
            If Active_ <> value Then
                Active_ = value
                RaiseEvent ChangeActive()
            End If
        End Set
    End Property
    ''' <summary>
    ''' 表示のコントロール
    ''' </summary>
    Public Event ChangeVisible()
    ''' <summary>
    ''' Visibleの状態を表す変数
    ''' </summary>
    Public Visible_ As Boolean = True
    Public Property Visible() As Boolean
        Get
            ' Reads True only when both Visible_ and Access.Visible are True; ChangeVisible fires
            ' only when Visible_ changes.
            Return Visible_ And Access.Visible
        End Get
        Set(ByVal value As Boolean)
            If Visible_ <> value Then
                Visible_ = value
                RaiseEvent ChangeVisible()
            End If
        End Set
    End Property


    ''' <summary>
    ''' 内容の更新(手動)
    ''' </summary>
    Public Event Update()
    Public Sub RaiseUpdate()
        RaiseEvent Update()
    End Sub
    ''' <summary>
    ''' 値を格納する変数
    ''' </summary>
    Public Value_ As Object
    Public Keep As Boolean
    ''' <summary>
    ''' 値の設定及び取り出し
    ''' </summary>
    ''' <param name="Update">引数を使用しない設定の場合、Actionを連鎖させたい場合実行</param>
    Default Public Property Value(ByVal Update As Boolean) As Object
        Get
            Return Value_
        End Get
        Set(ByVal value As Object)
            'VBのFormatはなんか例外ばっか起こす
            If Access.Style <> "" Then
                ' An empty value stays empty when Access.Null allows it, otherwise Val turns it
                ' into 0. With Style "0.00", "12.5abc" gives Val 12.5 and is stored as "12.50",
                ' and "" without Null becomes "0.00".
                If Not (value = "" And Access.Null) Then
                    value = Format(Val(value), Access.Style)
                End If
            End If
            ' Writing an equal value does nothing: no store, save or event. A changed value is
            ' saved under ItemName when Keep is set, which needs Master from SetMaster.
            If value <> Value_ Then
                Value_ = value
                If Keep Then
                    Master.SaveValue(ItemName, value)
                End If
                ' With Update false the value changes silently; with true, Update fires and then
                ' Touch.
                If Update Then
                    RaiseEvent Update()
                    RaiseEvent Touch()
                End If
            End If
        End Set
    End Property
    Public Event Action()
    Sub RaiseAction()
        If isObject(Access.Input) Then
            ' Access.Input receives the current value and its result is written back with Update
            ' true, so a changed result fires Update and Touch before Action.
            Dim Result As String = Access.Input.Invoke(Me(True))
            If isObject(Result) Then Me(True) = Result
        End If
        RaiseEvent Action()
    End Sub

    ''' <summary>
    ''' Actionに対するユーザー入力
    ''' </summary>
    Public Event Click(ByVal button As System.Windows.Forms.MouseButtons, ByVal Control As System.Windows.Forms.Control, ByVal Form As System.Windows.Forms.Form, ByVal Tag As Object)
    Overridable Sub RaiseClick(ByVal button As System.Windows.Forms.MouseButtons, ByVal Control As System.Windows.Forms.Control, ByVal Form As System.Windows.Forms.Form, ByVal Tag As Object)
        ' A Nothing Tag falls back to the action's own Tag, and the value-changing action step
        ' runs before Click handlers see the event.
        If IsNothing(Tag) Then Tag = Me.Tag
        RaiseAction()
        RaiseEvent Click(button, Control, Form, Tag)
    End Sub
    ''' <summary>
    ''' フォーム上入力用のテーブルの取得時
    ''' </summary>
    Public Event GetTableEvent(ByRef Table As String())
    ''' <summary>
    ''' フォーム上入力用のテーブルの取得
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overridable Function GetTable() As String()
        Dim Table As String() = Access.GetTable
        ' Handlers get the table ByRef, so any of them can change or replace the array from
        ' Access.GetTable before it is returned.
        RaiseEvent GetTableEvent(Table)
        Return Table
    End Function
    ''' <summary>
    ''' 警告
    ''' </summary>
    ''' <param name="Text">テキスト</param>
    ''' <param name="Index">項番号、-1の場合は、すべて変更</param>
    ''' <remarks></remarks>
    Event WarningEvent(ByVal Text As String, ByVal Index As Integer)
    Public Sub Warning(ByVal Text As String, Optional ByVal Index As Integer = -1)
        RaiseEvent WarningEvent(Text, Index)
    End Sub
    ''' <summary>
    ''' The getter ignores Update and returns the stored value. The setter passes Update on, so
    ''' assigning Text notifies unless False is given.
    ''' </summary>
    Property Text(Optional ByVal Update As Boolean = True) As String
        Get
            Return Me(True)
        End Get
        Set(ByVal value As String)
            Me(Update) = value
        End Set
    End Property

    Public Event Refresh()
    Public Sub RaiseRefresh()
        RaiseEvent Refresh()
    End Sub
End Class
Public Class cExpand
    Public isExpand As Boolean
    ''' <summary>
    ''' The defaults return no table and expand nothing; subclasses override both to add behaviour.
    ''' </summary>
    Overridable Function GetTable() As String()
        Return Nothing
    End Function
    Overridable Sub ExpandAction(ByVal Action As cAction, ByVal Control As System.Windows.Forms.Control, ByVal Form As System.Windows.Forms.Form)
    End Sub
End Class
