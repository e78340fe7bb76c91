' Modal text prompt: OK re-enables the owner Form, passes the typed text to Action and closes with
' OK, while Cancel re-enables Form and closes without calling Action.
Imports System.Windows.Forms

Public Class InputBoxForm
    Public Form As Form
    Public Action As InputBoxAction3

    Private Sub InputBoxForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If isObject(Form) Then Form.Enabled = True
        ' Action runs only on OK, after Form is already re-enabled.
        If isObject(Action) Then Action.Invoke(txtText.Text)
        DialogResult = MsgBoxResult.Ok
        Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        If isObject(Form) Then Form.Enabled = True
        DialogResult = MsgBoxResult.Cancel
        Close()
    End Sub
End Class
