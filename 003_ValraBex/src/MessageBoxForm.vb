''' <summary>
''' メッセージ・入力・はい／いいえの箱（Common2.MessageBox, ErrorBox, InputBox, YesNoBox）。
''' 持ち主のフォームを渡すとモードレスで開き、持ち主を止めて、押したボタンの処理（YesAction
''' など）を閉じる時に呼ぶ。渡さなければモーダルで開き、結果を返す。
''' </summary>
Public Class MessageBoxForm
    Inherits Form
    Public Action, YesAction, NoAction, CancelAction As System.Action
    Public InputAction As InputBoxAction
    Public Message As New Label With {.AutoSize = True, .MaximumSize = New Size(480, 0), .Location = New Point(12, 12)}
    Public InputText As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDown, .Visible = False}
    Public Buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .AutoSize = True}
    Private Owner0 As Form

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        Controls.Add(Message)
        Controls.Add(InputText)
        Controls.Add(Buttons)
    End Sub

    Public Sub SetMessage(ByVal Text As String)
        Message.Text = Text
    End Sub

    Public Sub SetInput(ByVal Text As String, Optional ByVal List() As String = Nothing)
        InputText.Visible = True
        If isObject(List) Then InputText.Items.AddRange(List)
        InputText.Text = Text
    End Sub

    Public Sub SetOkOnly()
        AddButton(Resource.msg.OK, DialogResult.OK)
    End Sub

    Public Sub SetOkCancel()
        AddButton(Resource.msg.Cancel, DialogResult.Cancel)
        AddButton(Resource.msg.OK, DialogResult.OK)
    End Sub

    Public Sub SetYesNo(ByVal Cancel As Boolean)
        If Cancel Then AddButton(Resource.msg.Cancel, DialogResult.Cancel)
        AddButton(MsgX("いいえ", "No"), DialogResult.No)
        AddButton(MsgX("はい", "Yes"), DialogResult.Yes)
    End Sub

    Private Sub AddButton(ByVal Text As String, ByVal Result As DialogResult)
        Dim Button As New Button With {.Text = Text, .DialogResult = Result}
        Buttons.Controls.Add(Button)
        ' 持ち主のある箱は Show で開くので、DialogResult だけでは閉じない
        AddHandler Button.Click, Sub() If Not Modal Then Close()
        If Result = DialogResult.OK Or Result = DialogResult.Yes Then AcceptButton = Button
        If Result = DialogResult.Cancel Or Result = DialogResult.No Then CancelButton = Button
    End Sub

    ''' <summary>
    ''' 入力の箱なら入力文字（取り消しは ""）、それ以外は押したボタン。持ち主があれば開くだけで
    ''' Nothing を返す。
    ''' </summary>
    Public Function ShowBox(Optional ByVal Form As Form = Nothing) As Object
        InputText.SetBounds(12, Message.Bottom + 8, 360, 24)
        ClientSize = New Size(Math.Max(Message.Right, If(InputText.Visible, InputText.Right, 0)) + 24, If(InputText.Visible, InputText.Bottom, Message.Bottom) + 12 + Buttons.PreferredSize.Height)
        If isObject(Form) Then
            Owner0 = Form
            Form.Enabled = False
            Show(Form)
            Return Nothing
        End If
        Dim Result As DialogResult = ShowDialog()
        If InputText.Visible Then Return IIf(Result = DialogResult.OK, InputText.Text, "")
        Return Result
    End Function

    Private Sub MessageBoxForm_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        If isObject(Owner0) Then
            Owner0.Enabled = True
            Owner0.Activate()
        End If
        Select Case DialogResult
            Case DialogResult.OK
                If isObject(Action) Then Action()
                If isObject(InputAction) Then InputAction(InputText.Text)
            Case DialogResult.Yes
                If isObject(YesAction) Then YesAction()
            Case DialogResult.No
                If isObject(NoAction) Then NoAction()
            Case Else
                If isObject(CancelAction) Then CancelAction()
        End Select
    End Sub
End Class

''' <summary>
''' 一覧から一つ選ぶ箱（SqueezeForm の絞り込みの値）: 選んだ値は Item。
''' </summary>
Public Class ListBoxForm
    Inherits Form
    Public WithEvents ListBox As New ListBox With {.Dock = DockStyle.Fill}
    Public WithEvents cmdOK As New Button With {.Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}

    Public Sub New()
        cmdOK.Text = Resource.msg.OK
        ClientSize = New Size(240, 320)
        StartPosition = FormStartPosition.CenterParent
        ShowInTaskbar = False
        Controls.Add(ListBox)
        Controls.Add(cmdOK)
        AcceptButton = cmdOK
    End Sub

    Public ReadOnly Property Item As String
        Get
            Return CStr(ListBox.SelectedItem)
        End Get
    End Property

    Private Sub ListBox_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles ListBox.DoubleClick
        DialogResult = DialogResult.OK
    End Sub
End Class
