''' <summary>
''' 項目の一行（cPanelView.Item）: 表題、値の欄（cCellBox、真偽はチェックボックス）、単位。
''' 値はデータ（Data）のメンバー Access.Name と ItemAction の値をつなぐ。Action だけの行は
''' ボタンになる。
''' </summary>
Public Class cItemBox
    Inherits cControl
    Public WithEvents ItemAction As cAction
    Public WithEvents Data As cCore
    Public WithEvents CellBox As cCellBox
    Public WithEvents CheckBox As CheckBox
    Public WithEvents Button As Button
    Public TitleLabel As New Label With {.TextAlign = ContentAlignment.MiddleLeft, .AutoSize = False}
    Public UnitLabel As New Label With {.TextAlign = ContentAlignment.MiddleLeft, .AutoSize = False}
    Public BuildFlag As Boolean
    Public TitleSize, UnitSize As Integer
    Public Const RowHeight As Integer = 22

    ''' <summary>
    ''' データのメンバーの行。空のメンバーは、有効で Null を許さない時、Access の既定値で埋める。
    ''' </summary>
    Public Sub New(ByVal Data As cCore, ByVal Access As cAccess, ByVal Active As Boolean, ByVal Style As ItemBoxStyle)
        Me.Data = Data
        If Style = ItemBoxStyle.Title Then Access.Name = Nothing
        If Style = ItemBoxStyle.Cell Then Access.Title = Nothing
        Dim Value As Object = Nothing
        If Access.Name <> "" Then
            Value = GetMember(Data, Access.Name)
            If IsNothing(Value) And Active And Not Access.Null Then
                Value = Access.Value
                SetMember(Data, Access.Name, Value)
            End If
        End If
        ItemAction = New cAction(Access, Access.ValueToText(Value), Active And Style <> ItemBoxStyle.Title, True)
        Me.Action = ItemAction
        If Access.Type = AccessType.Boolean Then
            CheckBox = New CheckBox With {.Text = Access.Title, .Checked = CBool(Access.TextToValue(ItemAction(False)))}
            Control.Controls.Add(CheckBox)
        Else
            CellBox = New cCellBox
            Control.Controls.AddRange(New Control() {TitleLabel, CellBox, UnitLabel})
            TitleLabel.Text = Access.Title
            UnitLabel.Text = Access.Unit
        End If
        Action_ChangeActive()
    End Sub

    ''' <summary>
    ''' 操作の行: Action の表題のボタン。
    ''' </summary>
    Public Sub New(ByVal Action As cAction)
        ItemAction = Action
        Me.Action = Action
        Button = New Button With {.Text = Action.Access.Title, .Dock = DockStyle.Fill}
        If isObject(Action.Access.Image) Then Button.Image = Action.Access.Image.Bitmap : Button.TextImageRelation = TextImageRelation.ImageBeforeText
        Control.Controls.Add(Button)
        Action_ChangeActive()
    End Sub

    Public Overrides Function ControlSetup() As Integer
        If isObject(CellBox) Then
            Dim Expand As Boolean
            If isObject(ItemAction.Access.Expand) Then Expand = ItemAction.Access.Expand.isExpand
            CellBox.Setup(ItemAction(False), ItemAction.Access.Edit, ItemAction.Access.Alignment, Expand, ItemAction.Access.Comment)
        End If
        SetupSize = IIf(ItemAction.Visible, RowHeight, 0)
        Return SetupSize
    End Function

    ''' <summary>
    ''' 表題と単位の幅（cPanelView が全行の最大に揃える）。
    ''' </summary>
    Public Sub CalcSize()
        TitleSize = IIf(TitleLabel.Text = "", 0, TextRenderer.MeasureText(TitleLabel.Text, TitleLabel.Font).Width + 4)
        UnitSize = IIf(UnitLabel.Text = "", 0, TextRenderer.MeasureText(UnitLabel.Text, UnitLabel.Font).Width + 4)
    End Sub

    Public Sub SetSize(ByVal TitleSize As Integer, ByVal UnitSize As Integer)
        Dim H As Integer = Control.Height
        TitleLabel.SetBounds(0, 0, TitleSize, H)
        CellBox.SetBounds(TitleSize, 0, Math.Max(Control.Width - TitleSize - UnitSize, 0), H)
        UnitLabel.SetBounds(Control.Width - UnitSize, 0, UnitSize, H)
    End Sub

    Public Overrides Sub ControlResize()
        If isObject(CheckBox) Then CheckBox.SetBounds(0, 0, Control.Width, Control.Height)
    End Sub

    ''' <summary>
    ''' データから値を読み直す。
    ''' </summary>
    Public Overrides Sub ControlUpdate()
        If isObject(Data) AndAlso ItemAction.Access.Name <> "" Then
            ItemAction(False) = ItemAction.Access.ValueToText(GetMember(Data, ItemAction.Access.Name))
            Action_Update()
        End If
    End Sub

    ''' <summary>
    ''' データが変わったと知らせた時（モニターの値など）、読み直す。
    ''' </summary>
    Private Sub Data_UpdateEvent() Handles Data.UpdateEvent
        ControlUpdate()
    End Sub

    ''' <summary>
    ''' 値の検査: 不正なら入力欄の下に警告を出して False。
    ''' </summary>
    Public Overrides Function Check() As Boolean
        If isObject(CellBox) And ItemAction.Active Then
            Dim Text As String = ItemAction.Access.CheckText(ItemAction(False))
            If isObject(Text) Then
                ShowWarning(Text, CellBox)
                Return False
            End If
        End If
        Return True
    End Function

    Public Overrides Sub SetActive(ByVal Flag As Boolean)
        ItemAction.Active = Flag
    End Sub

    Private Sub Action_ChangeActive() Handles ItemAction.ChangeActive, ItemAction.ChangeVisible
        Control.Enabled = ItemAction.Active
        Control.Visible = ItemAction.Visible
    End Sub

    Private Sub Action_Update() Handles ItemAction.Update
        If isObject(CellBox) Then CellBox.Value = ItemAction(False)
        If isObject(CheckBox) Then CheckBox.Checked = CBool(ItemAction.Access.TextToValue(ItemAction(False)))
    End Sub

    ''' <summary>
    ''' 行の外で変えられた値（cRecipeExpand の編集・複製・名前の変更）もデータに書く。
    ''' </summary>
    Private Sub Action_Touch() Handles ItemAction.Touch
        If isObject(Data) AndAlso ItemAction.Access.Name <> "" Then SetMember(Data, ItemAction.Access.Name, ItemAction.Access.TextToValue(ItemAction(False)))
    End Sub

    ''' <summary>
    ''' 入力を確定した値をデータに書き、変更を知らせる（BuildFlag の行はデータを作り直す）。
    ''' </summary>
    Private Sub Store(ByVal Text As String)
        ItemAction(True) = Text
        If isObject(Data) AndAlso ItemAction.Access.Name <> "" Then
            SetMember(Data, ItemAction.Access.Name, ItemAction.Access.TextToValue(Text))
            If BuildFlag Then Data.Build() Else Data.Update()
        End If
        ControlTouch()
        ItemAction.RaiseAction()
    End Sub

    Private Sub CellBox_Change() Handles CellBox.Change
        ClearWarning()
        Store(CellBox.Value)
    End Sub

    Private Sub CellBox_GetTable(ByRef List As List(Of String)) Handles CellBox.GetTable
        ' A table makes the cell a combo box; without one it stays a text box.
        Dim Table As String() = ItemAction.GetTable()
        If isObject(Table) Then List = New List(Of String)(Table)
    End Sub

    Private Sub CellBox_Expand() Handles CellBox.Expand
        If isObject(ItemAction.Access.Expand) Then ItemAction.Access.Expand.ExpandAction(ItemAction, CellBox, CellBox.FindForm)
        ItemAction.RaiseClick(MouseButtons.Left, CellBox, CellBox.FindForm, Data)
    End Sub

    Private Sub CheckBox_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CheckBox.CheckedChanged
        Store(ItemAction.Access.ValueToText(CheckBox.Checked))
    End Sub

    Private Sub Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button.Click
        ItemAction.RaiseClick(MouseButtons.Left, Button, Button.FindForm, Nothing)
    End Sub
End Class
