''' <summary>
''' Describes one editable setting or data item: cAccess holds its title, unit, display format,
''' limits, mode flags and current value, and converts between stored values and the text a user
''' sees or types. For enumerated items, each cEnum pairs a value with a command keyword, a display
''' text and its own visibility flag; cAccess keeps these in EnumTable, which is filled by calls to
''' Enum after construction. ValueToText and TextToValue convert in each direction according to
''' Type, CheckText validates typed text beforehand, and GetTable supplies the choice list.
''' GetAccessActive and GetVisible decide, per requested mode, whether an item takes part.
''' </summary>
Public Class cEnum
    ''' <summary> 値 </summary>
    Public Value As Object
    ''' <summary> コマンド </summary>
    Public Ascii As String
    ''' <summary> 表示文字 </summary>
    Public Text As String
    ''' <summary> ユーザー許可 </summary>
    Public Visible As Boolean = True

    ''' <summary>
    ''' Returns a separate entry, so changing Visible on the copy leaves the source entry untouched;
    ''' the New(Access) constructor relies on this when it clones a template's table.
    ''' </summary>
    Public Function Clone() As cEnum
        Dim Result As New cEnum
        Result.Value = Value
        Result.Ascii = Ascii
        Result.Text = Text
        Result.Visible = Visible
        Return Result
    End Function
End Class

Public Class cAccess

    ''' <summary> 列挙体のリスト </summary>
    Public EnumTable As New List(Of cEnum) ' Enum型の場合のデータテーブル
    ''' <summary> 列挙対の型 </summary>
    Public EnumType As System.Type ' Enumの型
    ''' <summary> イベントに送るスタティックな値 </summary>
    Public Name As String
    ''' <summary> コマンドの実行詳細 </summary>
    Public Input As InputAction
    ''' <summary> データタイプ </summary>
    Public Type As AccessType
    ''' <summary> アクセス稼働タイミング </summary>
    Public Mode As AccessMode
    ''' <summary> 表示タイトル </summary>
    Public Title As String
    ''' <summary> 単位 </summary>
    Public Unit As String
    ''' <summary> コメント </summary>
    Public Comment As String
    ''' <summary> 表示書式 </summary>
    Public Style As String
    ''' <summary> 最小値 </summary>
    Public Min As Object
    ''' <summary> 最大値 </summary>
    Public Max As Object
    ''' <summary> ヌル 設定可否</summary>
    Public Null As Boolean
    ''' <summary> データテーブル </summary>
    Public Table As String
    ''' <summary> 編集 可否 </summary>
    Public Edit As Boolean
    ''' <summary> アクセス可能 可否 </summary>
    Public Active As Boolean = True
    ''' <summary> 表示  可否 </summary>
    Public Visible As Boolean = True
    ''' <summary> グリッドイメージ </summary>
    Public Image As cImage
    ''' <summary> データ </summary>
    Public Value As Object
    ''' <summary> 文字列展開処理 </summary>
    Public Expand As cExpand
    ''' <summary> メニューのチェック </summary>
    Public Checked As Boolean


    ''' <summary>
    ''' Get returns the Visible flag of the first entry whose Value equals Data, or False when none
    ''' matches. Set updates every matching entry, so duplicate values all change together.
    ''' </summary>
    Default Public Property enumVisible(Data As Integer) As Boolean
        Get
            For Each item As cEnum In EnumTable
                If item.Value = Data Then Return item.Visible
            Next
        End Get
        Set(value As Boolean)
            For Each item As cEnum In EnumTable
                If item.Value = Data Then item.Visible = value
            Next
        End Set
    End Property
    '' <summary> コマンドで何番目に処理されるかを返す </summary>
    Function GetValue(Ascii As String) As Integer
        ' Returns the Value of the first entry whose Ascii matches, converted to Integer, or 0
        ' when no entry matches.
        For Each item As cEnum In EnumTable
            If item.Ascii = Ascii Then Return item.Value
        Next
    End Function

    Public Property BooleanAccess(Data As String) As Boolean
        Get

        End Get
        Set(value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' Appends one choice and switches the item to the Enum type. Ascii defaults to the value's
    ''' text and Text defaults to Ascii, so Enum(2) gives an entry with Ascii "2" and Text "2".
    ''' Duplicates are not checked; lookups stop at the first match.
    ''' </summary>
    Public Sub [Enum](Value As Object, Optional Ascii As String = Nothing, Optional Text As String = Nothing, Optional Visible As Boolean = True)
        Type = AccessType.Enum
        If IsNothing(Ascii) Then Ascii = Value.ToString()
        If IsNothing(Text) Then Text = Ascii
        Dim Keyword As String = Name + "Table." + Ascii
        Dim item As New cEnum
        item.Value = Value
        item.Ascii = Ascii
        item.Text = Text
        item.Visible = Visible
        EnumTable.Add(item)
    End Sub
    Function TextFormat(Value As Double) As String
        Return Format(Value, Style)
    End Function
    ''' <summary>
    ''' The constructor may format Value with Style, so the raw Value is written back afterwards.
    ''' EnumTable is shared, not cloned, so visibility changes on the copy also affect the source.
    ''' </summary>
    Function Copy() As cAccess
        Dim Result As New cAccess(Title, Image, Unit, Comment, Style, Min, Max, Null, Table, Edit, Active, Visible, Mode, Type, Value, Name, Input, Expand)
        Result.Value = Value
        Result.EnumTable = EnumTable
        Result.EnumType = EnumType
        Return Result
    End Function
    Sub New(Title As String, Optional Image As cImage = Nothing, Optional Unit As String = Nothing, Optional Comment As String = Nothing, Optional Style As String = Nothing, Optional Min As Object = Nothing, Optional Max As Object = Nothing, Optional Null As Boolean = Nothing, Optional Table As String = Nothing, Optional Edit As Boolean = True, Optional Active As Boolean = True, Optional Visible As Boolean = True, Optional Mode As AccessMode = AccessMode.Normal, Optional Type As AccessType = AccessType.String, Optional Value As Object = Nothing, Optional Name As String = Nothing, Optional Input As InputAction = Nothing, Optional Expand As cExpand = Nothing)
        ' When a Style is given, the initial value is passed through Val and stored as formatted
        ' text: with Value 5 and Style "0.0", Value becomes "5.0".
        If isObject(Style) And isObject(Value) Then Value = Format(Val(Value), Style)
        Me.Expand = Expand
        Me.Input = Input
        Me.Name = Name
        Me.Title = Title
        Me.Value = Value
        Me.Image = Image
        Me.Type = Type
        Me.Mode = Mode
        Me.Unit = Unit
        Me.Comment = Comment
        Me.Style = Style
        Me.Min = Min
        Me.Max = Max
        Me.Null = Null
        Me.Table = Table
        Me.Edit = Edit
        Me.Active = Active
        Me.Visible = Visible
    End Sub
    ''' <summary>
    ''' Builds an item from a template. Title, Name, Value, Expand, Min, Max and Comment replace the
    ''' template's values only when isObject holds for them; everything else comes from the
    ''' template.
    ''' </summary>
    Sub New(Access As cAccess, Optional Title As String = Nothing, Optional Name As String = Nothing, Optional Value As Object = Nothing, Optional Expand As cExpand = Nothing, Optional Min As Object = Nothing, Optional Max As Object = Nothing, Optional Comment As String = Nothing)
        With Access
            EnumType = .EnumType
            If isObject(Value) Then
                ' A supplied value is formatted with the template's Style directly, without Val.
                If isObject(.Style) And isObject(Value) Then Value = Format(Value, .Style)
            Else
                Value = .Value
            End If
            Me.Expand = IIf(isObject(Expand), Expand, .Expand)
            Me.Input = .Input
            Me.Name = IIf(isObject(Name), Name, .Name)
            Me.Title = IIf(isObject(Title), Title, .Title)
            Me.Value = Value
            Me.Image = .Image
            Me.Type = .Type
            Me.Mode = .Mode
            Me.Unit = .Unit
            Me.Comment = IIf(isObject(Comment), Comment, .Comment)
            Me.Style = .Style
            Me.Min = IIf(isObject(Min), Min, .Min)
            Me.Max = IIf(isObject(Max), Max, .Max)
            Me.Null = .Null
            Me.Table = .Table
            Me.Edit = .Edit
            Me.Active = .Active
            Me.Visible = .Visible
            ' Each entry is cloned, so hiding a choice on this item does not hide it on the
            ' template.
            If isObject(Access.EnumTable) Then
                For Each item As cEnum In Access.EnumTable
                    Me.EnumTable.Add(item.Clone)
                Next
            End If
        End With
    End Sub

    Function ValueToText(Value As Object) As String
        ' Boolean items are handled before the isObject check, so they always yield "ON" or "OFF".
        If Type = AccessType.Boolean Then Return IIf(Value, "ON", "OFF")
        If isObject(Value) Then
            Select Case Type
                Case AccessType.Boolean : Return IIf(Value, "True", "False")
                Case AccessType.Numerical : Return Format(Val(Value), Style)
                Case AccessType.String : Return Value.ToString()
                Case AccessType.Date : If Value <> "" Then Return Format(CDate(Value), "")
                Case AccessType.Enum
                    ' Shows the Text of the first entry whose Value matches; if there is none, the
                    ' raw value is shown as text.
                    For Each item As cEnum In EnumTable
                        If item.Value = Value Then Return item.Text
                    Next
                    Dim Expand() As String = Split(Table, "|")
                    Return CStr(Value)
            End Select
        End If
        Return ""
    End Function
    Function TextToValue(Text As String) As Object
        ' Any text other than "ON", including a blank, gives False.
        If Type = AccessType.Boolean Then Return Text = "ON"
        ' Blank text gives Nothing for every other type, before the type-specific conversion runs.
        If Trim(Text) = "" Then Return Nothing
        If Not (Null And Trim(Text) = "") Then
            Select Case Type
                Case AccessType.Boolean : Return IIf(Text = "ON", "True", "False")
                ' The result is formatted text, not a number: Val("12abc") reads 12, which Style
                ' "0.00" turns into "12.00".
                Case AccessType.Numerical : Return Format(Val(Text), Style)
                Case AccessType.String : Return Text
                ' Dates are normalised to one fixed text layout rather than returned as Date
                ' values.
                Case AccessType.Date : If Text <> "" Then Return Format(CDate(Text), "yyyy/MM/dd HH:mm:ss")
                Case AccessType.Enum
                    ' Reverse lookup by display text; text that matches no entry falls through to
                    ' Nothing.
                    For Each item As cEnum In EnumTable
                        If item.Text = Text Then Return item.Value
                    Next
            End Select
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns Nothing when the text is acceptable, otherwise a message from Resource.msg. When
    ''' Null is set, blank text skips every check.
    ''' </summary>
    Function CheckText(Text As String) As String
        If Not (Null And Trim(Text) = "") Then
            Select Case Type
                Case AccessType.Boolean
                    Select Case Text
                        Case "ON", "OFF", ""
                        Case Else : Return Resource.msg.NotBooleanValue
                    End Select

                Case AccessType.Numerical
                    If IsNumeric(Text) Then
                        ' Limits apply only when set: with Max 100, "150" returns BigValue, while
                        ' "100" passes.
                        If isObject(Max) Then If Val(Text) > Max Then Return Resource.msg.BigValue
                        If isObject(Min) Then If Val(Text) < Min Then Return Resource.msg.SmallValue
                    Else
                        Return Resource.msg.NotNumericalValue
                    End If

                Case AccessType.String
                Case AccessType.Date
            End Select
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Boolean gives 0, Numerical 1, and String, Date and Enum give -1; any other Type yields the
    ''' Integer default of 0.
    ''' </summary>
    Function Alignment() As Integer
        Select Case Type
            Case AccessType.Boolean : Return 0
            Case AccessType.Numerical : Return 1
            Case AccessType.String : Return -1
            Case AccessType.Date : Return -1
            Case AccessType.Enum : Return -1
        End Select
    End Function


    Function GetTable() As String()
        If Type = AccessType.Enum Then
            Dim Sum As Integer, Size As Integer
            ' The first pass counts visible entries so the array is sized exactly. With three
            ' entries and the middle one hidden, Sum is 2 and the result holds the first and third
            ' texts in order. With none visible, Sum - 1 is -1 and an empty array is returned.
            For index As Integer = 0 To EnumTable.Count - 1
                If EnumTable(index).Visible = True Then Sum += 1
            Next index
            Dim Table(Sum - 1) As String
            For index As Integer = 0 To EnumTable.Count - 1
                If EnumTable(index).Visible = True Then
                    Table(Size) = EnumTable(index).Text
                    Size += 1
                End If
            Next index
            Return Table
        Else
            ' Non-Enum items take their list from Expand first, then from Table split at "|"
            ' ("A|B|C" gives three choices), and otherwise return Nothing.
            If isObject(Expand) Then
                Return Expand.GetTable
            ElseIf isObject(Table) Then
                Return Split(Table, "|")
            Else
                Return Nothing
            End If
        End If
    End Function
    ''' <summary>
    ''' Only a request for Data mode excludes anything: Measure and Result items are then inactive.
    ''' Every item is active for any other requested mode.
    ''' </summary>
    Function GetAccessActive(Mode As AccessMode) As Boolean
        If Mode = AccessMode.Data Then
            Select Case Me.Mode
                Case AccessMode.Measure : Return False
                Case AccessMode.Result : Return False
            End Select
        End If
        Return True
    End Function
    ''' <summary>
    ''' In Data mode only Measure items are hidden; in any other mode only Result items are hidden.
    ''' </summary>
    Function GetVisible(Mode As AccessMode) As Boolean
        If Mode = AccessMode.Data Then
            Select Case Me.Mode
                Case AccessMode.Measure : Return False
            End Select
        Else '設定参照
            Select Case Me.Mode
                Case AccessMode.Result : Return False
            End Select
        End If
        Return True
    End Function



End Class
