Option Explicit On

Imports System.IO
''' <summary>
''' Main
''' </summary>
''' <remarks></remarks>
Public Class Main3RD


    ''' <summary>
    ''' Main Form Create
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()
        ' InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub

    ''' <summary>
    ''' Main Form Load Event
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Main3RD_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        DeviceXRD.MaintenanceMode = True
        Master = New cMaster(Me, Nothing)

        ' Position Screen 
        ArrangeGroup(Me, True)
        ' Polling runs only when the device is active.
        Timer.Enabled = DeviceXRD.Active
        Dim LogoPath As String = SystemPath("Company.bmp")
        ' Without the file the logo box stays hidden.
        If File.Exists(LogoPath) Then
            Dim BMP As New Bitmap(LogoPath)
            PictureBox.Image = BMP
            PictureBox.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Form Closing
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Main3RD_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        'During Measure
        If DeviceXRD.UseDevice Then
            ' Closing is refused while the device is in use.
            e.Cancel = True
        End If

    End Sub

    ''' <summary>
    ''' 通常測定
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub NormalMeasure_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NormalMeasure.Click
        Program.ShowDialog(GetType(MonitorXRD), True, True)
    End Sub

    Private Sub PoleFigureButton_Click(sender As Object, e As System.EventArgs) Handles PoleFigureButton.Click
        Program.ShowDialog(GetType(PoleFigure), True, True)
    End Sub

    ''' <summary>
    ''' Monitor_Click
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Monitor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MonitorButton.Click
        ShowMonitor(True)
    End Sub
    ''' <summary>
    ''' Profile analysis
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ProfileAnalysis_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProfileAnalysis.Click
        Program.ShowDialog(GetType(ProfileXRD), True, True)
    End Sub
    ''' <summary>
    ''' ServiceButton_Click
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ServiceButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ServiceButton.Click
        Program.ShowDialog(GetType(Machine3RD), True, True)
    End Sub

    ''' <summary>
    ''' ω測定
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OmegaButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OmegaButton.Click
        Program.ShowDialog(GetType(OmegaScan), True, True)
    End Sub

    ''' <summary>
    ''' Create Form Monitor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ShowMonitor(Optional ByVal TopOrder As Boolean = True)
        ' Assigning the WithEvents field hooks this form's FormClosed handler to the new monitor.
        Monitor = CType(Program.ShowDialog(GetType(Monitor3RD), True, TopOrder), Monitor3RD)
    End Sub

    ''' <summary>
    ''' Form Monitor Closed
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Monitor_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Monitor.FormClosed
        ' Clearing the field stops the timer from writing into a closed form.
        Monitor = Nothing
    End Sub

    ''' <summary>
    ''' Timer
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Timer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer.Tick

        ' The timer stays stopped while the error check runs, so a slow check cannot cause a
        ' second tick to start before this one ends.
        Timer.Stop()
        Using Monitoring As New cProgressXRD(Nothing, Nothing, Nothing)
            Dim M As String = Nothing
            ' An exception from the check is reported through M, so a failed check is shown in the
            ' status text like an error.
            Try
                M = CStr(Monitoring.CheckError())
            Catch ex As Exception
                M = ex.Message
            End Try
            If isObject(M) Then
                ' TopOrder is False here, so an error found by polling shows the monitor without
                ' the top-order option a button click uses.
                Call ShowMonitor(False)
                Monitor.MachineStatus.Text = M
            ElseIf isObject(Monitor) Then
                ' Only runs when a monitor form still exists, since the field is cleared when that
                ' form closes.
                Monitor.MachineStatus.Text = ""
            End If


        End Using
        Timer.Start()

    End Sub

    Public WithEvents Master As cMaster
    Public WithEvents Timer As System.Windows.Forms.Timer = NewTimer(1, False)
    Public WithEvents Monitor As Monitor3RD

End Class
