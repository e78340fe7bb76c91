''' <summary>
''' Picks elements from a clickable Table: in SingleMode one click marks that cell alone and closes
''' the dialog with OK, otherwise clicks toggle cells and keep an ordered List of element names in
''' step. Clearing leaves one blank List entry selected, so new names are inserted ahead of it.
''' </summary>
Public Class InputElementForm
    Public SingleMode As Boolean
    Private Sub Table_ClickButton(ByVal Index As Integer) Handles Table.ClickButton
        If SingleMode Then
            Table.Clear
            Table(Index) = True
            DialogResult = Windows.Forms.DialogResult.OK
        Else
            If Table(Index) Then
                List.Items.Remove(mAtom.AtomBase(Index).Name)
                ' Selecting the last entry, normally the blank one, makes the next insert land at
                ' the end of the names.
                List.SelectedIndex = List.Items.Count - 1
            Else
                If List.SelectedIndex <> -1 Then List.Items.Insert(List.SelectedIndex,mAtom.AtomBase(Index).Name)
            End If
            Table(Index) = Not Table(Index)
        End If
    End Sub

    Private Sub cmdClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClear.Click
        Table.Clear()
        List.Items.Clear()
        List.Items.Add("")
        List.SelectedIndex = 0
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
End Class
