''' <summary>
''' Shows measurement progress: on load it creates the master object with this form, and each timer
''' tick reads the ZaldefenTo device's elapsed and total seconds into the title, message label and
''' progress bar.
''' </summary>
Public Class MeasuringEXM
    '----------------------------------------------------------------------------------------------------
    Public ZaldefenTo As cMachine                             '装置クラス
    Public WithEvents Master As cMaster                    '主クラス
    Public WithEvents Timer As System.Windows.Forms.Timer = NewTimer(1, True)
    Private Sub frmMeasure_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Master = New cMaster(Me, Nothing)
    End Sub
    Private Sub Timer_Tick(sender As System.Object, e As System.EventArgs) Handles Timer.Tick
        ' Elapsed time is MeasureTime plus MeasureLive, and it is shown as whole seconds over the
        ' total.
        Text = Resource.msg.Measure & " (" & Format(ZaldefenTo.MeasureTime + ZaldefenTo.MeasureLive, "0") & "/" & Format(ZaldefenTo.MeasureTotal, "0") & "sec)"
        MeasureMessage.Text = ZaldefenTo.MeasureGroup
        ' Math.Max keeps the divisor at least 1. For example, 30 of 120 seconds gives 25, which is
        ' passed through RangeLimit with bounds 0 and 100.
        ProgressBar.Value = CInt(RangeLimit(0, (ZaldefenTo.MeasureTime + ZaldefenTo.MeasureLive) / Math.Max(ZaldefenTo.MeasureTotal, 1) * 100, 100))
    End Sub
End Class
