' Main monitor window around one cMachineUserXRD: load creates it, restores the layout, opens
' companion windows and drives Machine.Tick every 100 ms. The simulation window gets this same
' Machine instance. Machine events restore, raise, enable or close this window.
Option Strict On

Public Class MonitorXRD
    Public WithEvents Machine As New cMachineUserXRD
    Public WithEvents Timer As New Timer

    Private Sub MonitorUSR_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Machine.Create()
        Me.Text = Basic.MsgX("装置モニター", "Monitor")
        Machine.LoadForm(Me, "Monitor")
        Timer.Interval = 100
        Timer.Start()
        ' A count of 1 means only the executable path was passed, so the maintenance window opens
        ' only on a plain launch.
        If Environment.GetCommandLineArgs().Count() = 1 Then
            Dim cMaintenance As New MaintenanceXRD
            cMaintenance.Show()
        End If
        Dim cSimuration As New SimurationXRD
        cSimuration.Machine = Machine
        cSimuration.Show()
    End Sub

    Private Sub Monitor3RD_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        e.Cancel = Not Machine.Close
    End Sub

    Private Sub MonitorSIM_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Same "Monitor" key as LoadForm, so this layout is restored next load.
        Machine.SaveForm(Me, "Monitor")
    End Sub

    Private Sub Timer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer.Tick
        ' Stopping first makes the next interval count from the end of Tick, so a slow Tick never
        ' fires back-to-back.
        Timer.Stop()
        Machine.Tick()
        Timer.Start()
    End Sub

    Private Sub Machine_ShowMonitor() Handles Machine.ShowMonitor
        Me.WindowState = System.Windows.Forms.FormWindowState.Normal
        ' Toggling TopMost brings the window forward without leaving it pinned on top.
        TopMost = True : TopMost = False
    End Sub

    Private Sub Machine_ShowError(ByVal Text As String) Handles Machine.ShowError

    End Sub

    Private Sub Machine_ShowStatus() Handles Machine.ShowStatus

    End Sub

    Private Sub Machine_CloseMonitor() Handles Machine.CloseMonitor
        Me.Close()
    End Sub

    Private Sub Machine_ActiveMonitor(ByVal Active As Boolean) Handles Machine.ActiveMonitor
        cmdInitialize.Enabled = Active
    End Sub

    Private Sub Machine_TopForm() Handles Machine.TopForm
        TopMost = True : TopMost = False
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Machine.RaiseShowError("AAAA")
    End Sub
End Class
