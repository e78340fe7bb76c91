' Serves as a menu form in which each button opens another form as a dialog through
' Program.ShowDialog, always passing the form type and True, True. On load, PHAMode can retitle
' the window and hide the XG and machine groups. After that, the form creates its Master through
' Program.NewMaster and calls ArrangeGroup on itself.
Option Strict On

Public Class Machine3RD

    Public WithEvents Master As cMaster

    ''' <summary>
    ''' Read only in the Load handler, so it must be set before the form first loads; a later change
    ''' affects neither the title nor the group visibility.
    ''' </summary>
    Public PHAMode As Boolean

#Region "メンバー"

    '***************************************
    ' モジュール名      　：3RD Form
    '***************************************
#End Region
    Private Sub Machine3RD_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' When false, the designer title and all groups stay as they are.
        If PHAMode Then
            ' ウィンドウ名設定
            Me.Text = "SCシステム"
            XGGroup.Visible = False
            MachineGroup.Visible = False
        End If

        ' Runs after the PHA adjustments, passing this form and Nothing; ArrangeGroup is then
        ' called with this form and True.
        Master = Program.NewMaster(Me, Nothing)
        ArrangeGroup(Me, True)
    End Sub

#Region "装置校正"
    '*****************************************
    ' 名称          : CalibrationButton_Click
    ' 機能          : 装置校正に遷移
    ' ******************************************
#End Region
    Private Sub CalibrationButton_Click(sender As Object, e As EventArgs) Handles CalibrationButton.Click
        Call Program.ShowDialog(GetType(CalibrationXRD), True, True)
    End Sub

#Region "装置使用"
    '*****************************************
    ' 名称          : MachineButton_Click
    ' 機能          : 装置設定制御に遷移
    ' ******************************************
#End Region
    Private Sub MachineButton_Click(sender As Object, e As EventArgs) Handles MachineButton.Click
        ' The monitor is shown with True before the Service3RD dialog opens.
        Main3RD.ShowMonitor(True)
        Call Program.ShowDialog(GetType(Service3RD), True, True)
    End Sub

#Region "カウンター"
    '********************************************
    ' 名称          : Counter_Click
    ' 機能          : SCカウンター設定制御に遷移
    ' ******************************************
#End Region
    Private Sub Counter_Click(sender As Object, e As EventArgs) Handles CounterButton.Click
        Call Program.ShowDialog(GetType(MeasureSC), True, True)
    End Sub


#Region "PHA"
    '********************************************
    ' 名称          : MeasurePHAButton_Click
    ' 機能          : PHA測定に遷移
    ' ******************************************
#End Region
    Private Sub MeasurePHAButton_Click(sender As Object, e As EventArgs) Handles MeasurePHAButton.Click
        Call Program.ShowDialog(GetType(MeasurePHA), True, True)
    End Sub

    Private Sub MeasureHVButton_Click(sender As Object, e As EventArgs) Handles MeasureHVButton.Click
        Call Program.ShowDialog(GetType(MeasureHV), True, True)
    End Sub


#Region "XG 3 RD"
    '*****************************************
    ' 名称          : XGAging_Click
    ' 機能          : XG3設定制御に遷移
    ' ******************************************
#End Region
    Private Sub XGAging_Click(sender As Object, e As EventArgs) Handles XGAgingButton.Click
        Call Program.ShowDialog(GetType(XGAgingXRD), True, True)
    End Sub

End Class
