''' <summary>
''' Polls the XRD device on a timer, shows its interlock flags as check boxes, and copies its
''' readings into a cMonitor3RD object. On load, the master builds the X-ray, goniometer and pole
''' panels, each registering Monitor fields by their spc key. Each tick stops the timer, requests
''' status, copies flags and values, calls Monitor.Update, then restarts the timer, so a slow
''' request never overlaps the next tick. The initialize button runs a progress dialog after setting
''' the device's initialize flag.
''' </summary>
Public Class Monitor3RD
    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub
    Public WithEvents Master As cMaster
    Public WithEvents Timer As Timer = Basic.NewTimer(0.1, True)
    Public Monitor As New cMonitor3RD
    Private Sub Monitor3RD_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Master = mProgram.Program.NewMaster(Me, GetType(Monitor3RD))
        With Master.Frame(XRayPanel).Page().Block(0).Panel(1)
            .Item(Monitor, spc.VoltageXRD, ItemBoxStyle.Normal, False, False)
            .Item(Monitor, spc.CurrentXRD, ItemBoxStyle.Normal, False, False)
            .Item(Monitor, spc.WaterTemp, ItemBoxStyle.Normal, False, False)
            .Item(Monitor, spc.WaterFlow, ItemBoxStyle.Normal, False, False)
        End With
        With Master.Frame(GonioPanel).Page().Block(0).Panel(1)
            .Item(Monitor, spc.Angle1XRD, ItemBoxStyle.Normal, False, False)
            .Item(Monitor, spc.Angle2XRD, ItemBoxStyle.Normal, False, False)
            .Item(Monitor, spc.Theta2XRD, ItemBoxStyle.Normal, False, False)
        End With
        With Master.Frame(PolePanel).Page().Block(0).Panel(1)
            .Item(Monitor, spc.PoleA, ItemBoxStyle.Normal, False, False)
            .Item(Monitor, spc.PoleB, ItemBoxStyle.Normal, False, False)
            .Item(Monitor, spc.PoleG, ItemBoxStyle.Normal, False, False)
        End With
        ' Checked only once at load, so the button stays as it was set even if the device's Active
        ' state later changes.
        InitializeButton.Enabled = Ralvinor.DeviceXRD.Active
    End Sub

    Private Sub Timer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer.Tick
        Timer.Stop()
        With Ralvinor.DeviceXRD
            ' When the status cannot be read, the flags are greyed out and the readings left blank.
            Dim ok As Boolean = True
            Try
                .StatusRequest()
            Catch ex As Exception
                ok = False
            End Try
            ' Every flag control is enabled or disabled together, based only on whether
            ' StatusRequest threw.
            For Each c As Control In New Control() {Door1, Door2, Door3, Door4, WaterFlow, WaterTemp, XGError, EMButton, SampleLock}
                c.Enabled = ok
            Next
            ' The flags are copied even when the request failed, so a greyed box still shows
            ' whatever the device fields hold.
            Door1.Checked = .intPanel1
            Door2.Checked = .intPanel2
            Door3.Checked = .intPanel3
            Door4.Checked = .intPanel4
            WaterFlow.Checked = .intWaterFlow
            WaterTemp.Checked = .intWaterTemp
            XGError.Checked = .intXGError
            EMButton.Checked = .intEMButton
            SampleLock.Checked = .intSampleLock
            ' The ternary If evaluates only the chosen branch, so a failed poll leaves every
            ' reading blank without reading the device's value.
            Monitor.Voltage = If(ok, .Voltage, "")
            Monitor.Current = If(ok, .Current, "")
            Monitor.Angle1 = If(ok, .Angle1, "")
            Monitor.Angle2 = If(ok, .Angle2, "")
            Monitor.Theta2 = If(ok, .Theta2, "")
            Monitor.PoleA = If(ok, .PoleA, "")
            Monitor.PoleB = If(ok, .PoleB, "")
            Monitor.PoleG = If(ok, .PoleG, "")
            Monitor.Temp = If(ok, .Temp, "")
            Monitor.Flow = If(ok, .Flow, "")
            Monitor.Update()
        End With
        Timer.Start()
    End Sub

    Private Sub InitializeButton_Click(sender As System.Object, e As System.EventArgs) Handles InitializeButton.Click
        Using pg As New cProgressXRD(Master, InitializeButton, Nothing)
            With pg
                Try
                    .Ready()
                    ' The flag is set after Ready and before Start. If Ready throws, the flag
                    ' stays unchanged and the error box is shown instead.
                    Ralvinor.DeviceXRD.InitialzeFlag = True
                    .Start()
                Catch ex As Exception
                    .ErrorBox(ex)
                End Try
            End With
        End Using
    End Sub
End Class

''' <summary>
''' Each reading is held as display text, and the timer sets it to an empty string when the status
''' read fails.
''' </summary>
Public Class cMonitor3RD
    Inherits cData

    Public Angle1 As String
    Public Angle2 As String
    Public Theta2 As String
    Public Voltage As String
    Public Current As String
    Public Temp As String
    Public Flow As String
    Public PoleA As String
    Public PoleB As String
    Public PoleG As String
End Class
