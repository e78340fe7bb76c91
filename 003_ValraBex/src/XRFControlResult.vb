''' <summary>
''' Dialog that attaches a cMaster to itself on load and sets up its OK button; the Retry button
''' ends it with a Retry result.
''' </summary>
Public Class XRFControlResult
    Public WithEvents Master As cMaster

    Private Sub ControlResult_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Master = New cMaster(Me, Nothing)
        Master.SetOKButton()
    End Sub

    Private Sub RetryButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RetryButton.Click
        DialogResult = Windows.Forms.DialogResult.Retry
    End Sub
End Class
