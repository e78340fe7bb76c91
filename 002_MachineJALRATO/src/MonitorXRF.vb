''' <summary>
''' Monitor window that owns one cMachineUserXRF, polls it every 100 ms and reacts to the machine's
''' events. On load it creates the machine and restores the saved layout before the timer starts. It
''' then opens a simulation window that shares this machine, and also the maintenance window.
''' Closing goes through Machine.Close, and the layout is saved once the form has closed.
''' </summary>
Public Class MonitorXRF

    Public WithEvents Machine As New cMachineUserXRF 'マシンオブジェクト
    Public WithEvents Timer As New Timer          'タイマーオブジェクト

    Private Sub MonitorUSR_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Machine.Create()                                        'マシンオブジェクトの生成
        Me.Text = MsgX("装置モニター", "Monitor")             'フォームタイトル設定
        Machine.LoadForm(Me, "Monitor")                         'フォームの復元
        Timer.Interval = 100                                    '周期設定
        Timer.Start()                                           'タイマー開始
        Me.TopMost = True
        ' Element 0 of GetCommandLineArgs is the program path, so a count of 1 means no arguments
        ' were given.
        If Environment.GetCommandLineArgs.Count = 1 Then
            Dim f As New MaintenanceXRF
            f.Show()
        End If
        Dim s As New SimurationXRF
        ' The simulation window gets this same instance, so both windows act on one machine state.
        s.Machine = Machine
        s.Show()
    End Sub

    Private Sub Monitor3RD_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        e.Cancel = Not Machine.Close() 'False:なにもしない True:フォームクローズのキャンセル
    End Sub

    Private Sub MonitorSIM_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Machine.SaveForm(Me, "Monitor")                         'フォームの保存
    End Sub

    Private Sub Timer_Tick(sender As Object, e As EventArgs) Handles Timer.Tick
        ' Stopping first makes the next 100 ms interval count from the end of Tick instead of
        ' overlapping it.
        Timer.Stop()
        Machine.Tick()
        Timer.Start()
    End Sub

    Private Sub Machine_ShowMonitor() Handles Machine.ShowMonitor

        '最前面化
        Me.WindowState = FormWindowState.Normal
        Me.TopMost = True           'いきなり最前面化せず「いったん。・・・」
        Me.TopMost = False          'とかじゃないとだめみたい。。。
    End Sub

    Private Sub Machine_ShowError(Text As String) Handles Machine.ShowError
    End Sub

    Private Sub Machine_ShowStatus() Handles Machine.ShowStatus
    End Sub

    Private Sub Machine_CloseMonitor() Handles Machine.CloseMonitor
        Me.Close()
    End Sub

    Private Sub Machine_ActiveMonitor(Active As Boolean) Handles Machine.ActiveMonitor
        cmdInitialize.Enabled = Active
    End Sub

    Private Sub Machine_TopForm() Handles Machine.TopForm
        Me.TopMost = True           'いきなり最前面化せず「いったん。・・・」
        Me.TopMost = False          'とかじゃないとだめみたい。。。
    End Sub

End Class
