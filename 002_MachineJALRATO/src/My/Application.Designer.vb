Namespace My

    'MachineSPC の起動：exe と同じフォルダの Machine.ini [Machine] Monitor= 3RD | EDF | XRD | XRF
    'のモニターを主フォームにする（既定 3RD）
    Partial Friend Class MyApplication

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()>
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = True
            Me.ShutdownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        Protected Overrides Sub OnCreateMainForm()
            Select Case GetIniFileValue("Monitor", "Machine", BinPath("Machine.ini"), "3RD").ToUpper
                Case "EDF" : Me.MainForm = Global.MachineJALRATO.MonitorEDF
                Case "XRD" : Me.MainForm = Global.MachineJALRATO.MonitorXRD
                Case "XRF" : Me.MainForm = Global.MachineJALRATO.MonitorXRF
                Case Else : Me.MainForm = Global.MachineJALRATO.Monitor3RD
            End Select
        End Sub
    End Class
End Namespace
