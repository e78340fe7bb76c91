''' <summary>
''' Shows the Sample text on load and clears Flag to False only when the OK button closes the form,
''' so a caller can tell an OK close from any other.
''' </summary>
Public Class MeasureEndEXM

    Public Sample As String
    Public Flag As Boolean = True

    Public WithEvents Master As cMaster

    Private Sub MeasureEnd_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Master = New cMaster(Me, Nothing)
        SampleMessage.Text = Sample
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Flag = False
        Me.Close()
    End Sub

End Class
