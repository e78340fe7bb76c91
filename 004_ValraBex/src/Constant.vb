''' <summary>
''' Describes one editable value: its caption, unit, display format (Style), numeric limits, kind
''' (Type), current value and the choices offered for it. Text typed by a user goes through
''' CheckText for validation and TextToValue for conversion, while ValueToText turns a stored value
''' back into display text; Boolean items use the pair "ON"/"OFF" in both directions. Choices come
''' from GetTable in a fixed order of precedence: the cEnum entries that AddEnum appends, then a
''' cExpand object that supplies its own list, then a "|"-separated Table string. The copy
''' constructor and Clone build new items from an existing one and give each copy its own cloned
''' entries.
''' </summary>
Public Class cAccess
#Region "Variable"
    Public Title As String
    Public Image As cImage
    Public Unit As String
    Public Comment As String
    Public Style As String
    ''' <summary>
    ''' Min and Max are only read by CheckText, which compares them against Val of the entered text;
    ''' a limit that IsObject does not report is skipped.
    ''' </summary>
    Public Min As Object
    Public Max As Object
    Public [Null] As Boolean
    ''' <summary>
    ''' Choice list as one string split on "|"; it is consulted only when Type is not Enum and no
    ''' Expand is set.
    ''' </summary>
    Public Table As String
    Public Edit As Boolean
    Public Active As Boolean = True
    Public Visible As Boolean = True
    Public Type As AccessType
    Public Value As Object
    Public Name As String
    Public Input As InputAction
    Public Expand As cExpand
    Public EnumType As Type
    ''' <summary>
    ''' Choice entries, filled by AddEnum; both constructors that copy an item clone each entry into
    ''' the new item's own list.
    ''' </summary>
    Public EnumTable As New List(Of cEnum)
    Public Work As Boolean
    Public [Step] As Object
#End Region

#Region "New"
    Public Sub New()
    End Sub

    Public Sub New(ByVal Title As String,
                   Optional ByVal Image As cImage = Nothing,
                   Optional ByVal Unit As String = Nothing,
                   Optional ByVal Comment As String = Nothing,
                   Optional ByVal Style As String = Nothing,
                   Optional ByVal Min As Object = Nothing,
                   Optional ByVal Max As Object = Nothing,
                   Optional ByVal [Null] As Boolean = False,
                   Optional ByVal Table As String = Nothing,
                   Optional ByVal Edit As Boolean = True,
                   Optional ByVal Active As Boolean = True,
                   Optional ByVal Visible As Boolean = True,
                   Optional ByVal Type As AccessType = AccessType.String,
                   Optional ByVal Value As Object = Nothing,
                   Optional ByVal Name As String = Nothing,
                   Optional ByVal Input As InputAction = Nothing,
                   Optional ByVal Expand As cExpand = Nothing,
                   Optional ByVal Work As Boolean = False)

        ' The value is stored already formatted, so with Style "0.00" a Value of 3 is kept as the
        ' string "3.00".
        If IsObject(Style) And IsObject(Value) Then Value = Format(Val(Value), Style)
        With Me
            .Title = Title
            .Image = Image
            .Unit = Unit
            .Comment = Comment
            .Style = Style
            .Min = Min
            .Max = Max
            .Null = [Null]
            .Table = Table
            .Edit = Edit
            .Active = Active
            .Visible = Visible
            .Type = Type
            .Value = Value
            .Name = Name
            .Input = Input
            .Expand = Expand
            .Work = Work
        End With
    End Sub

    Public Sub New(ByVal Access As cAccess,
                   Optional ByVal Title As String = Nothing,
                   Optional ByVal Image As cImage = Nothing,
                   Optional ByVal Unit As String = Nothing,
                   Optional ByVal Comment As String = Nothing,
                   Optional ByVal Style As String = Nothing,
                   Optional ByVal Min As Object = Nothing,
                   Optional ByVal Max As Object = Nothing,
                   Optional ByVal [Null] As Object = Nothing,
                   Optional ByVal Table As String = Nothing,
                   Optional ByVal Edit As Object = Nothing,
                   Optional ByVal Active As Object = Nothing,
                   Optional ByVal Visible As Object = Nothing,
                   Optional ByVal Type As Object = Nothing,
                   Optional ByVal Value As Object = Nothing,
                   Optional ByVal Name As String = Nothing,
                   Optional ByVal Input As InputAction = Nothing,
                   Optional ByVal Expand As cExpand = Nothing,
                   Optional ByVal Work As Object = Nothing,
                   Optional ByVal [Step] As Object = Nothing,
                   Optional ByVal Code As String = Nothing,
                   Optional ByVal [Default] As Object = Nothing)

        ' The formatting happens before the fallback below, so a formatted override replaces the
        ' source item's Value; when no override is given, the source Value is copied as it stands.
        If IsObject(Style) And IsObject(Value) Then Value = Format(Val(Value), Style)
        With Access
            ' Each field takes the argument when IsObject reports it, otherwise the source item's
            ' field; the Object-typed optional parameters let the caller override even a Boolean
            ' with False.
            Me.Title = iif(IsObject(Title), Title, .Title)
            Me.Image = CType(iif(IsObject(Image), Image, .Image), cImage)
            Me.Unit = iif(IsObject(Unit), Unit, .Unit)
            Me.Comment = iif(IsObject(Comment), Comment, .Comment)
            Me.Style = iif(IsObject(Style), Style, .Style)
            Me.Min = iif(IsObject(Min), Min, .Min)
            Me.Max = iif(IsObject(Max), Max, .Max)
            Me.Null = CType(iif(IsObject([Null]), [Null], .Null), Boolean)
            Me.Table = iif(IsObject(Table), Table, .Table)
            Me.Edit = CType(iif(IsObject(Edit), Edit, .Edit), Boolean)
            Me.Active = CType(iif(IsObject(Active), Active, .Active), Boolean)
            Me.Visible = CType(iif(IsObject(Visible), Visible, .Visible), Boolean)
            ' The override comes in as Object and is converted to Integer before it is stored in
            ' the AccessType field.
            Me.Type = CType(iif(IsObject(Type), Type, .Type), Integer)
            Me.Value = iif(IsObject(Value), Value, .Value)
            Me.Name = iif(IsObject(Name), Name, .Name)
            Me.Input = CType(iif(IsObject(Input), Input, .Input), InputAction)
            Me.Expand = CType(iif(IsObject(Expand), Expand, .Expand), cExpand)
            Me.EnumType = .EnumType
            For Each _EnumTable In .EnumTable
                Me.EnumTable.Add(_EnumTable.Clone)
            Next
            Me.Work = CType(iif(IsObject(Work), Work, .Work), Boolean)
            ' Code は結び付けるメンバー名、Default は既定値になる
            Me.Name = iif(IsObject(Code), Code, Me.Name)
            ' Code and Default act after the ordinary overrides, so they win over both Name and
            ' Value; Default is stored without the Style formatting.
            Me.Value = iif(IsObject([Default]), [Default], Me.Value)
            Me.Step = iif(IsObject([Step]), [Step], .Step)
        End With
    End Sub
    Public Function Clone() As cAccess
        With Me
            ' Building the copy with the first constructor re-applies Style to Value, so a value
            ' that is already formatted is parsed with Val and formatted again.
            Dim _Access = New cAccess(.Title,
                                  .Image,
                                  .Unit,
                                  .Comment,
                                  .Style,
                                  .Min,
                                  .Max,
                                  .Null,
                                  .Table,
                                  .Edit,
                                  .Active,
                                  .Visible,
                                  .Type,
                                  .Value,
                                  .Name,
                                  .Input,
                                  .Expand,
                                  False)
            With _Access
                .EnumType = Me.EnumType
                For Each _EnumTable In Me.EnumTable
                    .EnumTable.Add(_EnumTable.Clone)
                Next
            End With
            Return _Access
        End With
    End Function
#End Region

#Region "Property"
    ''' <summary>
    ''' Turns the item into an Enum item and appends one choice; without Text, the label is
    ''' Value.ToString, so AddEnum(2) shows "2".
    ''' </summary>
    Public Sub AddEnum(ByVal Value As Object, Optional ByVal Text As String = Nothing, Optional ByVal Visible As Boolean = True)
        Me.Type = AccessType.Enum
        If isNothing(Text) Then Text = Value.ToString
        Dim _cEnum As New cEnum
        With _cEnum
            .Value = Value
            .Text = Text
            .Visible = Visible
        End With
        EnumTable.Add(_cEnum)
    End Sub
    'Tableで記号されているValueをTextに変換する
    Public Function ValueToText(ByVal Value As Object) As String
        If Type = AccessType.Boolean Then
            ' Checked before the blank test, so Nothing or False gives "OFF", matching
            ' TextToValue, which yields True only for "ON".
            Return iif(Value, "ON", "OFF")
        End If
        If IsObject(Value) Then
            Select Case Type
                Case AccessType.Boolean
                    Return iif(Value, "True", "False")
                Case AccessType.Number
                    Return Format(Val(Value), Style)
                Case AccessType.String
                    Return Value.ToString
                Case AccessType.Time
                    If Value <> "" Then Return Format(CDate(Value), "")
                Case AccessType.Enum
                    ' A string value is matched against the labels and any other value against the
                    ' stored values; with entries (1,"Low") and (2,"High"), both 2 and "High" give
                    ' "High".
                    For Each c In EnumTable
                        If VarType(Value) = VariantType.String Then
                            If c.Text = Value Then Return c.Text
                        Else
                            If c.Value = Value Then Return c.Text
                        End If
                    Next
                    ' A value with no matching entry is returned unchanged and shown as its own
                    ' text.
                    Return Value
            End Select
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Reverses ValueToText, but the Number and Time branches return formatted strings rather than
    ''' numbers or dates.
    ''' </summary>
    Public Function TextToValue(ByVal Text As String) As Object
        If Type = AccessType.Boolean Then
            Return Text = "ON"
        End If
        ' Blank or whitespace-only text gives Nothing for every type except Boolean.
        If Trim(Text) = "" Then Return Nothing
        If Not (Me.Null And Trim(Text) = "") Then
            Select Case Type
                Case AccessType.Boolean
                    Return iif(Text = "ON", "True", "False")
                Case AccessType.Number
                    ' The result is a formatted string. With Style "0.00", "1.5" gives "1.50"; text
                    ' that is not numeric goes through Val, which reads the leading number, so
                    ' "12abc" gives "12.00".
                    If IsNumeric(Text) Then Return Format(CDbl(Text), Style)
                    Return Format(Val(Text), Style)
                Case AccessType.String
                    Return Text
                Case AccessType.Time
                    ' Any text that CDate accepts is normalised to this fixed pattern; text that
                    ' CDate cannot read makes the call fail.
                    If Not Text = "" Then Return Format(CDate(Text), "yyyy/MM/dd HH:mm:ss")
                Case AccessType.Enum
                    ' Matching is on the exact label, so text that matches no entry falls through
                    ' to Nothing.
                    For Each c In EnumTable
                        If c.Text = Text Then Return c.Value
                    Next
            End Select
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns Nothing when the text is acceptable, otherwise a message from Resource.msg; callers
    ''' can treat any non-Nothing result as a rejection.
    ''' </summary>
    Public Function CheckText(ByVal Text As String) As String
        ' Blank text is accepted without checks only when Null is set; otherwise blank Number text
        ' fails IsNumeric and is rejected.
        If Not (Me.Null And Trim(Text) = "") Then
            Select Case Me.Type
                Case AccessType.Boolean
                    Select Case Text
                        Case "ON", "OFF", ""
                        Case Else
                            Return Resource.msg.NotBooleanValue
                    End Select
                Case AccessType.Number
                    If IsNumeric(Text) Then
                        If IsObject(Max) Then
                            ' With Max 100, "150" gives BigValue; a value equal to a limit passes,
                            ' because both comparisons are strict.
                            If Val(Text) > Max Then
                                Return Resource.msg.BigValue
                            End If
                        End If
                        If IsObject(Min) Then
                            If Val(Text) < Min Then
                                Return Resource.msg.SmallValue
                            End If
                        End If
                    Else
                        Return Resource.msg.NotNumericalValue
                    End If
                Case AccessType.String
                Case AccessType.Time
            End Select
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Applies the item's Style to a number, giving the same text as the Number branch of
    ''' ValueToText.
    ''' </summary>
    Public Function TextFormat(ByVal Value As Double) As String
        Return Format(Value, Style)
    End Function
    ''' <summary>
    ''' Numbers align right and Booleans align left; the other three types return -1.
    ''' </summary>
    Public Function Alignment() As Integer
        Select Case Type
            Case AccessType.Boolean
                Return HorizontalAlignment.Left
            Case AccessType.Number
                Return HorizontalAlignment.Right
            Case AccessType.String
                Return -1
            Case AccessType.Time
                Return -1
            Case AccessType.Enum
                Return -1
        End Select
    End Function
    Public Function GetTable() As List(Of String)
        If Type = AccessType.Enum Then
            Dim _Table As New List(Of String)
            For Each c In EnumTable
                ' Hidden entries are left out of the offered list, yet TextToValue and ValueToText
                ' still convert them.
                If c.Visible Then _Table.Add(c.Text)
            Next
            Return _Table
        ElseIf IsObject(Expand) Then
            Return Expand.GetTable
        ElseIf IsObject(Table) Then
            Dim _Table As New List(Of String)
            ' "A|B|C" gives three entries; an empty segment, as in "A||B", stays as an empty
            ' entry.
            Dim _TableArr() As String = Table.Split("|"c)
            For Each t As String In _TableArr
                _Table.Add(t)
            Next
            Return _Table
        Else
            Return Nothing
        End If
    End Function
#End Region
End Class
''' <summary>
''' A single choice of an Enum item: the value that is stored and the label that is shown.
''' </summary>
Public Class cEnum
    Public Value As Object
    Public Text As String
    Public Visible As Boolean = True
    Public Function Clone() As cEnum
        ' Copies go through CloneXML, so the constructors that clone the entries depend on it.
        Return CType(CloneXML(Me), cEnum)
    End Function
End Class

''' <summary>
''' Extension point for items whose choice list comes from elsewhere; these base members return
''' Nothing and do nothing, so a subclass must override them.
''' </summary>
Public Class cExpand
    Public isExpand As Boolean
    ''' <summary>
    ''' cAccess.GetTable returns this result directly whenever an Expand is set and Type is not
    ''' Enum.
    ''' </summary>
    Public Overridable Function GetTable() As List(Of String)
        Return Nothing
    End Function
    Public Overridable Sub ExpandAction(ByVal Action As cAction)

    End Sub
End Class
