' Binds one setting, identified by Name, to a member of any data object and shows it in a
' DataGridView cell. Text converts between the member's value and its display text, using a lookup
' table, ON/OFF for Booleans, or enum names and numbers. Optional behaviour comes from methods the
' data object may define, found by reflection as Visible, Active, Table, Check or Action followed
' by Name, with fixed defaults when they are absent. Click and the menu handlers change the value
' through Text and then call Setup.RaiseUpdate, while Build prepares a cell and Update redraws it.
Imports System.Reflection
Imports System.Windows.Forms

Public Class cSetupCell

  Public WithEvents Setup As cSetup

  Public Title, Name As String
  Public Action As InputAction

  Public Type As VariantType
  Public Style As String


  ''' <summary>
  ''' Holds the member value from the most recent Text read; the Text setter chooses its conversion
  ''' from this value's type, so a read must come before a write.
  ''' </summary>
  Public Value As Object
  Public Mode As CellMode

  Public WithEvents CutButton As New cAction(Resource.acs.Cut, Nothing, True, True)
  Public WithEvents CopyButton As New cAction(Resource.acs.Copy, Nothing, True, True)
  Public WithEvents PasteButton As New cAction(Resource.acs.Paste, Nothing, True, True)

  Public Property [Text](ByVal Data As Object) As String
    Get '結果の取得

      Value = Basic.GetMember(Data, Name)

      Dim Table As Dictionary(Of String, String) = Me.Table(Data)
      ' With a table, the stored value is the key and the table's value is what is shown; without
      ' one, a Boolean becomes ON or OFF, anything else its ToString, and a missing value shows as
      ' empty.
      If Basic.isObject(Table) Then
        If IsNothing(Value) Then Return ""
        Return Table(Value.ToString)
      ElseIf Basic.isObject(Value) Then
        If VarType(Value) = VariantType.Boolean Then
          Return IIf(CBool(Value), "ON", "OFF")
        Else
          Return Value.ToString
        End If
      Else
        Return ""
      End If

    End Get
    Set(ByVal Value As String) '結果の設定

      If Mode = CellMode.ColorBox Then
        ' None is the first entry of the ColorBox menu; it becomes empty text, which the last
        ' branch below stores as Nothing.
        If Value = "None" Then Value = ""
      End If

      Dim Table As Dictionary(Of String, String) = Me.Table(Data)
      If Basic.isObject(Table) Then
        ' This is a reverse lookup: keys and values are walked in step, and the display text is
        ' replaced by the first key whose value matches; text found nowhere in the table passes
        ' through unchanged.
        For index As Integer = 0 To Table.Values.Count - 1
          If Table.Values(index) = Value Then
            Value = Table.Keys(index)
            Exit For
          End If
        Next
      End If

      ' VarType reports an Integer-based enum as Integer, so enums take that branch; a value that
      ' was read as Nothing falls to the last branch.
      Select Case VarType(Me.Value)
        Case VariantType.Boolean
          ' Only the exact text ON stores True; OFF, empty or any other text stores False.
          Basic.SetMember(Data, Name, Value = "ON")
        Case VariantType.Integer
          ' An enum stores the value of the field whose name matches, skipping the first of the
          ' type's public fields (value__); a plain Integer stores the number. A name or text that
          ' matches nothing leaves the member unchanged.
          If Not Me.Value.GetType.IsEnum Then
            ' Non-numeric text leaves the member unchanged; CInt rounds to even, so "2.5" stores
            ' 2.
            If IsNumeric(Value) Then Basic.SetMember(Data, Name, CInt(Value))
          Else
            Dim Fields() As FieldInfo = Me.Value.GetType.GetFields
            For i As Integer = 1 To Fields.Count - 1
              If Fields(i).Name = Value Then
                Basic.SetMember(Data, Name, Fields(i).GetValue(Nothing))
                Exit For
              End If
            Next
          End If
        Case Else
          If Value = "" Then
            Basic.SetMember(Data, Name, Nothing)
          Else
            Basic.SetMember(Data, Name, Value)
          End If
      End Select

    End Set
  End Property

  Public Function isClick(ByVal Data As Object) As Boolean
    Select Case Mode
      ' These modes change their value by clicking rather than typing; every other mode falls
      ' through and returns False.
      Case CellMode.OnOff, CellMode.Table, CellMode.ColorBox, CellMode.Action
        Return True
    End Select
  End Function

  '右クリックメニューの表示
  '---------------------------------------------------------------------------------------------------
  Public Sub ClickR(ByVal Data As Object)

    If Active(Data) And Visible(Data) Then

      Dim ContextMenu1 As New cMenu

      'コンテキストメニューの作成
      With ContextMenu1

        .Item(CutButton, Data, True)
        .Item(CopyButton, Data, True)
        ' Paste is enabled only when the clipboard currently holds non-empty text.
        .Item(PasteButton, Data, My.Computer.Clipboard.GetText <> "")

        'コンテキストメニューの表示
        .Show(Setup.Form)

      End With

    End If

  End Sub

  'Cutボタンのクリック
  '---------------------------------------------------------------------------------------------------
  Public Sub CutButton_Action() Handles CutButton.Action
    ' The button's Tag is used as the data object; the text is copied before the member is
    ' cleared, and the clear goes through the setter like typed input.
    My.Computer.Clipboard.SetText(Text(Me.CutButton.Tag))
    Text(Me.CutButton.Tag) = ""
    Setup.RaiseUpdate()
  End Sub

  'Copyボタンのクリック
  '---------------------------------------------------------------------------------------------------
  Public Sub CopyButton_Action() Handles CopyButton.Action
    My.Computer.Clipboard.SetText(Text(Me.CopyButton.Tag))
  End Sub

  'Pasteボタンのクリック
  '---------------------------------------------------------------------------------------------------
  Public Sub PasteButton_Action() Handles PasteButton.Action
    Text(Me.PasteButton.Tag) = My.Computer.Clipboard.GetText
    Setup.RaiseUpdate()
  End Sub

  '1回クリック
  '---------------------------------------------------------------------------------------------------
  Public Sub Click(ByVal Data As Object)

    If Active(Data) And Visible(Data) Then '表示設定されていれば

      Select Case Mode
        Case CellMode.Action

          ' A method named Action plus Name on the data object takes precedence: it receives the
          ' Action delegate, and its return value becomes the new text. Otherwise the delegate is
          ' called with the current text, and the result is written back only if Basic.isObject
          ' accepts it.
          Dim Method() As MemberInfo = Data.GetType.GetMember("Action" & Name)
          If Method.Count > 0 Then  '入力関数があれば

            'Form.Action実行
            Me.Text(Data) = Data.GetType.InvokeMember("Action" & Name, BindingFlags.InvokeMethod, Nothing, Data, New Object() {Action})

          Else

            'Form.Actionイベント実行
            Dim ret As String = Action(Me.Text(Data))
            If Basic.isObject(ret) Then Me.Text(Data) = ret
          End If

          '更新通知
          Setup.RaiseUpdate()

        Case CellMode.OnOff '正負の反転

          ' The toggle works through the text form: ON becomes OFF, and any other text becomes ON,
          ' which the setter's Boolean branch stores as True.
          Text(Data) = IIf(Text(Data) = "ON", "OFF", "ON")

          '更新通知
          Setup.RaiseUpdate()

        Case CellMode.ColorBox

          'ContextMenuStrip1の生成
          Dim ContextMenuStrip1 As New ContextMenuStrip

          'ContextMenuStrip1の設定
          ContextMenuStrip1.Items.Add("None", Nothing, New EventHandler(AddressOf MenuClick))
          ' Each item carries the data object in Tag, so MenuClick can write the chosen name back
          ' to the right object; the colour items use the same colour for text and background, so
          ' they show as swatches.
          ContextMenuStrip1.Items.Item(ContextMenuStrip1.Items.Count - 1).Tag = Data

          For Each Name As String In Program.ColorTable
            ContextMenuStrip1.Items.Add(Name, Nothing, New EventHandler(AddressOf MenuClick))
            ContextMenuStrip1.Items.Item(ContextMenuStrip1.Items.Count - 1).ForeColor = ConvColor(Name)
            ContextMenuStrip1.Items.Item(ContextMenuStrip1.Items.Count - 1).BackColor = ConvColor(Name)
            ContextMenuStrip1.Items.Item(ContextMenuStrip1.Items.Count - 1).Tag = Data
          Next

          'ContextMenuStrip1の表示
          ContextMenuStrip1.Show(Setup.Form, Setup.Form.PointToClient(Cursor.Position))

        Case CellMode.Table

          ' The menu lists the table's display values; the setter maps the chosen text back to its
          ' key.
          Dim Table As Dictionary(Of String, String) = Me.Table(Data)

          'ContextMenuStrip1の生成
          Dim ContextMenuStrip1 As New ContextMenuStrip

          'ContextMenuStrip1の設定
          For Each Name As String In Table.Values
            ContextMenuStrip1.Items.Add(Name, Nothing, New EventHandler(AddressOf MenuClick))
            ContextMenuStrip1.Items.Item(ContextMenuStrip1.Items.Count - 1).Tag = Data
          Next

          'ContextMenuStrip1の表示
          ContextMenuStrip1.Show(Setup.Form, Setup.Form.PointToClient(Cursor.Position))

      End Select

    End If

  End Sub

  'TableのMenuのClick
  '---------------------------------------------------------------------------------------------------
  Public Sub MenuClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

    Dim menu1 As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
    ' The item text is display text, so it takes the setter path of typed input, including the
    ' None mapping and the table reverse lookup.
    Text(menu1.Tag) = menu1.Text
    Setup.RaiseUpdate()
  End Sub

  Public Function Visible(ByVal Data As Object) As Boolean

    ' GetMember matches a public member with this name; when one is found it is invoked as a
    ' method with no arguments, and its result is returned as Boolean. Without such a member, the
    ' setting counts as visible, and Active follows the same rule.
    Dim Method() As MemberInfo = Data.GetType.GetMember("Visible" & Name)
    If Method.Count > 0 Then  '制御関数があれば

      Return Data.GetType.InvokeMember("Visible" & Name, BindingFlags.InvokeMethod, Nothing, Data, Nothing)

    Else
      Return True

    End If

  End Function

  Public Function Active(ByVal Data As Object) As Boolean

    Dim Method() As MemberInfo = Data.GetType.GetMember("Active" & Name)
    If Method.Count > 0 Then  '制御関数があれば

      Return Data.GetType.InvokeMember("Active" & Name, BindingFlags.InvokeMethod, Nothing, Data, Nothing)

    Else
      Return True

    End If

  End Function

  Public Function Table(ByVal Data As Object) As Dictionary(Of String, String)

    Dim Method() As MemberInfo = Data.GetType.GetMember("Table" & Name)
    If Method.Count > 0 Then  '制御関数があれば
      ' When no table method exists, the result is Nothing, and Text then treats the member as a
      ' plain value.
      Return Data.GetType.InvokeMember("Table" & Name, BindingFlags.InvokeMethod, Nothing, Data, Nothing)
    Else
      Return Nothing
    End If

  End Function

  Public Function Check(ByVal Data As Object) As String

    Dim Method() As MemberInfo = Data.GetType.GetMember("Check" & Name)
    If Method.Count > 0 Then  '制御関数があれば
      Return Data.GetType.InvokeMember("Check" & Name, BindingFlags.InvokeMethod, Nothing, Data, Nothing)
    Else
      Return Nothing
    End If

  End Function

  'セルの生成
  '---------------------------------------------------------------------------------------------------
  Public Sub Build(ByVal Cell As DataGridViewCell, ByVal Data As Object)

    With Cell

      ' Clickable modes are read-only, so the grid opens no editor for them; their value changes
      ' through Click instead.
      .ReadOnly = isClick(Data)
      .Style.Alignment = DataGridViewContentAlignment.MiddleLeft

    End With

    '更新
    Update(Cell, Data)

  End Sub

  Public Sub Update(ByVal Cell As DataGridViewCell, ByVal Data As Object)

    With Cell

      If Not Visible(Data) Then
        ' A hidden setting shows blank text on the grey control colour, whatever its Mode.
        .Value = ""
        .Style.BackColor = System.Drawing.SystemColors.Control
      Else
        Select Case Mode
          Case CellMode.ColorBox
            .Value = ""
            .Style.BackColor = ConvColor(Text(Data))
            ' The colour is shown as the cell background with no text; deselecting keeps the
            ' selection highlight from covering it.
            .Selected = False
          Case Else
            .Value = Text(Data)
            .Style.BackColor = IIf(Active(Data), System.Drawing.Color.White, System.Drawing.SystemColors.Control)
        End Select
      End If

    End With
  End Sub
End Class

Public Module mSetup

  Public Function CheckNumber(ByRef Value As String, Optional ByVal Style As String = "", Optional ByVal Min As Double = Double.NaN, Optional ByVal Max As Double = Double.NaN, Optional ByVal Null As Boolean = False) As String

    ' The value is trimmed and wide characters are made narrow, and the result, formatted if Style
    ' is given, goes back to the caller through ByRef. The function returns Nothing when the value
    ' is valid and a message otherwise; NaN for Min or Max means no bound, and Null allows empty
    ' text.
    Value = StrConv(Trim(Value), vbNarrow)
    If Null And Value = "" Then
      Return Nothing
    ElseIf Not IsNumeric(Value) Then
      Return Resource.msg.NotNumericalValue
    Else
      ' Formatting comes before the range test, so the rounded value is the one compared: with
      ' Style "0" and Max 9, "9.6" becomes "10" and fails as too big.
      If Style <> "" Then Value = Format(Val(Value), Style)
      If Not Double.IsNaN(Min) Then
        If Min > Val(Value) Then Return Resource.msg.SmallValue
      End If
      If Not Double.IsNaN(Max) Then
        If Max < Val(Value) Then Return Resource.msg.BigValue
      End If
      Return Nothing
    End If
  End Function

  Public Function CheckString(ByRef Value As String, Optional ByVal Null As Boolean = True) As String
    If Value = "" Then
      If Null Then
        Return Nothing
      Else
        Return Resource.msg.errNullItem
      End If
    Else
      Return Nothing
    End If
  End Function

  Public Function RemoveDataPath(ByVal Path As String) As String

    Dim Root As String = DataPath("")
    ' The root and one more character, the separator, are stripped: root "C:\d" and path
    ' "C:\d\a.txt" give "a.txt". A path outside the root is returned unchanged.
    If Root = Microsoft.VisualBasic.Left(Path, Len(Root)) Then
      Path = Microsoft.VisualBasic.Mid(Path, Len(Root) + 2)
    End If

    Return Path

  End Function

End Module
