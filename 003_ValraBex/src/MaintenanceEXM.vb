' Provides a maintenance form for driving an instrument held in XZaldefenRF: cover, light, lamp,
' buzzer, X-ray generator, MCA acquisition, two filter wheels and a camera view. Button handlers
' send single commands. Three timers poll in the background: StatusTimer refreshes the cover/ready
' label, MCATimer reads and plots the spectrum, and CameraTimer swaps in a fresh camera frame.
' XZaldefenRF must be assigned before Load. MCA and Camera are the state shared between handlers
' and the paint and close code.
Imports Ralvinor

Partial Public Class MaintenanceEXM

#Region "Variables"
  ''' <summary>
  ''' Spectrum object that the MCA handlers, the MCA timer and the panel paint all use. MCAStart
  ''' replaces it, and the MCA tick creates one with cMCA(10) when it is still Nothing.
  ''' </summary>
  Public MCA As cMCA
  Public XZaldefenRF As cDeviceXEM
  ''' <summary>
  ''' The bitmap currently shown in CameraPanel. The form owns it: it is disposed when a newer frame
  ''' replaces it and when the form closes.
  ''' </summary>
  Public Camera As Bitmap

  ''' <summary>
  ''' MCATimer is switched on and off only through UpdateCheck's CheckedChanged handler.
  ''' </summary>
  Public WithEvents MCATimer As Timer = NewTimer(1, False)
  Public WithEvents StatusTimer As Timer = NewTimer(1, True)
  Public WithEvents CameraTimer As Timer = NewTimer(0.1, True)
#End Region

  Private Sub frmMachineXEM_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    ' XZaldefenRF is never assigned in this class, so it must be set before the form loads; every
    ' handler uses it.
    XZaldefenRF.InitMachine()
    XZaldefenRF.MCAParameter()
  End Sub

  Private Sub frmMaintenance_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
    ' The timers are stopped before Camera is disposed, so no tick can install a new frame or
    ' touch the device after cleanup starts.
    MCATimer.Stop()
    StatusTimer.Stop()
    CameraTimer.Stop()
    If isObject(Camera) Then
      ' The panel reference is cleared before the bitmap is disposed, so the panel never holds a
      ' disposed image.
      CameraPanel.Image = Nothing
      Camera.Dispose()
      Camera = Nothing
    End If

    Me.Enabled = False
    XZaldefenRF.Idle(False)
    Me.Enabled = True
  End Sub

#Region "Initialize"

  Private Sub cmdCoverOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CoverLockButton.Click
    ' Disabling the form for the duration of a device call blocks further clicks until the call
    ' returns. The same pattern wraps most commands below.
    Me.Enabled = False
    XZaldefenRF.Cover(True)
    Me.Enabled = True
  End Sub
  Private Sub cmdCoverClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CoverUnlockButton.Click
    Me.Enabled = False
    XZaldefenRF.Cover(False)
    Me.Enabled = True
  End Sub
  Private Sub cmdBuzzer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BuzzerButton.Click
    Me.Enabled = False
    XZaldefenRF.PlayBuzzer()
    Me.Enabled = True
  End Sub
  Private Sub cmdLightON_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LightONButton.Click
    Me.Enabled = False
    XZaldefenRF.Light(True)
    Me.Enabled = True
  End Sub
  Private Sub cmdLightOFF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LightOFFButton.Click
    Me.Enabled = False
    XZaldefenRF.Light(False)
    Me.Enabled = True
  End Sub


  ''' <summary>
  ''' SetFlag(False) is sent before Initialize, and both calls run outside the SyncLock that the
  ''' X-ray and MCA handlers use.
  ''' </summary>
  Private Sub cmdInitialize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InitializeButton.Click
    XZaldefenRF.SetFlag(False)
    XZaldefenRF.Initialize()
  End Sub

  Private Sub cmdLampON_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LampONButton.Click
    XZaldefenRF.Lamp(True)
  End Sub

  Private Sub cmdLampOFF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LampOFFButton.Click
    XZaldefenRF.Lamp(False)
  End Sub

  Private Sub cmdXRayON_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XRayONButton.Click
    ' Every device call that can overlap a timer tick takes the lock on XZaldefenRF, so status polling
    ' and MCA reads never interleave with a command.
    SyncLock XZaldefenRF
      Dim Voltage, Current As Double

      Me.Enabled = False
      Voltage = Val(VoltageValue.Text)
      Current = Val(CurrentValue.Text)
      ' Voltage is clamped to 10.5–48 and current to 0–0.15 before sending. For example, "60"
      ' becomes 48, "5" becomes 10.5 and "0.2" becomes 0.15. Non-numeric text gives Val = 0, which
      ' becomes 10.5 and 0.
      Voltage = Math.Max(10.5, Math.Min(Voltage, 48))
      Current = Math.Max(0, Math.Min(Current, 0.15))
      ' The clamped values are written back so the boxes show what was actually sent.
      VoltageValue.Text = Voltage
      CurrentValue.Text = Current

      XZaldefenRF.SetXG(Voltage, Current)
      Me.Enabled = True
    End SyncLock
    ' The ready wait runs after the lock is released, so the status and MCA ticks can still take
    ' the lock while the generator ramps. The loop has no timeout.
    Do Until XZaldefenRF.isXGReady()
      DoSleep(0.1)
    Loop
  End Sub

  Private Sub cmdXRayOFF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XRayOFFButton.Click
    SyncLock XZaldefenRF
      Me.Enabled = False
      XZaldefenRF.SetXG(0, 0)
      Me.Enabled = True
    End SyncLock
  End Sub

  Private Sub chkXG_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XGCheck.CheckedChanged
    ' The ON button is usable only while XGCheck is ticked; OFF is always available.
    XRayONButton.Enabled = XGCheck.Checked
  End Sub


  Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StatusTimer.Tick
    SyncLock XZaldefenRF
      Dim Status As String

      ' The timer is stopped for the body and restarted at the end, so a slow device query cannot
      ' overlap the next tick. Polling continues even while StatusCheck is unticked; the label
      ' just is not updated.
      StatusTimer.Stop()
      If StatusCheck.Checked Then
        Status = ""
        ' The label reads, for example, "Open Ready " when the cover is open and the generator
        ' reports ready.
        If XZaldefenRF.isCover() Then Status = "Open " Else Status = "Close "
        If XZaldefenRF.isXGReady() Then Status &= "Ready " Else Status &= "Wait "
        StatusLabel.Text = Status
      End If
      StatusTimer.Start()
    End SyncLock
  End Sub
#End Region


#Region "MCA"
  Private Sub cmdStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MCAStartButton.Click
    SyncLock XZaldefenRF
      Me.Enabled = False
      MCA = XZaldefenRF.MCAStart(MeasureTime.Text, True)
      Me.Enabled = True
      ' Ticking UpdateCheck enables MCATimer through chkUpdate_CheckedChanged, which starts
      ' periodic reads of the new acquisition.
      UpdateCheck.Checked = True
    End SyncLock
  End Sub

  Private Sub cmdStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MCAStopButton.Click
    SyncLock XZaldefenRF
      Me.Enabled = False
      XZaldefenRF.MCAStop(MCA)
      Me.Enabled = True
    End SyncLock
  End Sub



  Private Sub Panel_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MCAPanel.Paint
    ' Nothing is drawn until a spectrum exists with data.
    If IsNothing(MCA) Then Exit Sub
    If IsNothing(MCA.Data) Then Exit Sub

    ' Each repaint rewrites MCA.csv in the work path with every channel value before plotting.
    Dim File As New cFile(WorkPath("MCA.csv"), OpenMode.Output, False)
    Dim N, Max As Integer

    N = MCA.Data.Length
    ' Max starts at 1, so an all-zero spectrum does not divide by zero and simply draws along the
    ' bottom edge.
    Max = 1
    For I As Integer = 0 To N - 1
      File.Write(MCA.Data(I))
      Max = Math.Max(Max, MCA.Data(I))
    Next
    File.Close()

    Dim P(N - 1) As Point

    For I As Integer = 0 To N - 1
      ' Channels are spread across the width: with a width of 400 and N = 2048, channel 1024 lands
      ' at X = 200.
      P(I).X = Math.Floor((MCAPanel.Width * I) / N)
      ' Y is inverted so that the largest count sits at the top (Y = 0) and zero counts sit at
      ' Height - 1.
      P(I).Y = Math.Floor((1 - MCA.Data(I) / Max) * (MCAPanel.Height - 1))
    Next
    e.Graphics.DrawLines(Pens.Red, P)
  End Sub

  Private Sub chkUpdate_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpdateCheck.CheckedChanged
    MCATimer.Enabled = UpdateCheck.Checked
  End Sub

  Private Sub Timer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MCATimer.Tick
    SyncLock XZaldefenRF
      Dim XG As String

      If IsNothing(MCA) Then
        MCA = New cMCA(10)
      End If

      ' The timer is restarted only after a successful read. A failed MCARead unticks UpdateCheck
      ' instead, which disables the timer and ends the polling.
      MCATimer.Stop()

      Dim Current, Volatage As Double
      XZaldefenRF.GetXG(Volatage, Current)
      XG = Format(Volatage, "0.00") & "kV," & Format(Current, "0.0000") & "mA," & IIf(XZaldefenRF.isCover(), "CoverOpen", "CoverClose")
      With MCA
        If XZaldefenRF.MCARead(MCA, Nothing, True) Then
          ' Refresh forces Panel_Paint to run immediately, which plots the data just read.
          MCAPanel.Refresh()
          MCATimer.Start()
        Else
          UpdateCheck.Checked = False
        End If

        XG &= "," & Format(.LiveTime, "0") & "," & Format(.RealTime, "0") & "," & _
                    Format(.DeadRate, "0.00") & "," & Format(.ICR, "0") & "," & Format(.OCR, "0")
      End With
    End SyncLock

  End Sub
#End Region

#Region "Filter"
  Private Sub cmdFilter10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Filter10Button.Click
    Me.Enabled = False
    XZaldefenRF.MoveFilter1(0)
    XZaldefenRF.WaitFilter()
    Me.Enabled = True
  End Sub

  Private Sub cmdFilter11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Filter11Button.Click
    Me.Enabled = False
    XZaldefenRF.MoveFilter1(1)
    XZaldefenRF.WaitFilter()
    Me.Enabled = True
  End Sub

  Private Sub cmdFiltter12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Filtter12Button.Click
    Me.Enabled = False
    XZaldefenRF.MoveFilter1(2)
    XZaldefenRF.WaitFilter()
    Me.Enabled = True
  End Sub

  Private Sub cmdFilter13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Filter13Button.Click
    Me.Enabled = False
    XZaldefenRF.MoveFilter1(3)
    XZaldefenRF.WaitFilter()
    Me.Enabled = True
  End Sub

  Private Sub cmdFilter14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Filter14Button.Click
    Me.Enabled = False
    XZaldefenRF.MoveFilter1(4)
    XZaldefenRF.WaitFilter()
    Me.Enabled = True
  End Sub


  Private Sub cmdFitter21_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Fitter21Button.Click
    Me.Enabled = False
    XZaldefenRF.MoveFilter2(1)
    XZaldefenRF.WaitFilter()
    Me.Enabled = True
  End Sub

  Private Sub cmdFitter22_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Fitter22Button.Click
    Me.Enabled = False
    XZaldefenRF.MoveFilter2(2)
    XZaldefenRF.WaitFilter()
    Me.Enabled = True
  End Sub

  Private Sub cmdFiltter23_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Filtter23Button.Click
    Me.Enabled = False
    XZaldefenRF.MoveFilter2(3)
    XZaldefenRF.WaitFilter()
    Me.Enabled = True
  End Sub

  Private Sub cmdFiltter24_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Filtter24Button.Click
    Me.Enabled = False
    XZaldefenRF.MoveFilter2(4)
    XZaldefenRF.WaitFilter()
    Me.Enabled = True
  End Sub

  Private Sub cmdMoveFilter1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MoveFilter1Button.Click
    Me.Enabled = False
    ' CheckFilter runs first, so the pulse sent is the clamped value now shown in Filter1Value.
    CheckFilter()
    XZaldefenRF.PulseFilter1(Val(Filter1Value.Text))
    XZaldefenRF.WaitFilter()
    Me.Enabled = True
  End Sub


  Private Sub MoveFilter2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MoveFilter2Button.Click
    Me.Enabled = False
    CheckFilter()
    XZaldefenRF.PulseFilter2(Val(Filter2Value.Text))
    XZaldefenRF.WaitFilter()
    Me.Enabled = True
  End Sub

  Private Sub cmdInitFilter1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InitFilter1Button.Click
    Me.Enabled = False
    ' The init buttons pass -1 to MoveFilter1/MoveFilter2; the preset buttons pass 0–4 for filter
    ' 1 and 1–4 for filter 2.
    XZaldefenRF.MoveFilter1(-1)
    XZaldefenRF.WaitFilter()
    Me.Enabled = True
  End Sub
  Private Sub cmdInitFilter2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InitFilter2Button.Click
    Me.Enabled = False
    XZaldefenRF.MoveFilter2(-1)
    XZaldefenRF.WaitFilter()
    Me.Enabled = True
  End Sub

  Public Sub CheckFilter()
    ' FilterLimit is read via Store as a comma-separated list. Fields 0 and 1 bound the three
    ' filter-1 boxes and fields 2 and 3 bound the filter-2 boxes.
    Dim R() As String = Split(XZaldefenRF.Store("FilterLimit", "", False), ",")

    ' Each box is clamped to [min, max]. With limits "0,100,0,200", a filter-1 entry of 150
    ' becomes 100 and −5 becomes 0.
    Filter1Value.Text = Math.Max(Val(R(0)), Math.Min(Val(R(1)), Val(Filter1Value.Text)))
    Filter11Value.Text = Math.Max(Val(R(0)), Math.Min(Val(R(1)), Val(Filter11Value.Text)))
    Filter12Value.Text = Math.Max(Val(R(0)), Math.Min(Val(R(1)), Val(Filter12Value.Text)))

    Filter2Value.Text = Math.Max(Val(R(2)), Math.Min(Val(R(3)), Val(Filter2Value.Text)))
    Filter21Value.Text = Math.Max(Val(R(2)), Math.Min(Val(R(3)), Val(Filter21Value.Text)))
    Filter22Value.Text = Math.Max(Val(R(2)), Math.Min(Val(R(3)), Val(Filter22Value.Text)))
  End Sub

  Private Sub cmdFilterStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FilterStartButton.Click
    CheckFilter()
    Using Wait As New cWait("Filter Move", False)
      ' Each repeat moves the ticked filters to their first pulse targets, waits, then moves to
      ' the second targets and waits again. A repeat count of 0 or blank text runs no cycles.
      For I As Integer = 0 To Val(RepeatValue.Text) - 1
        ' A True result from Wait.Status ends the cycling early.
        If Wait.Status(I, -1) Then Exit For
        If Filter1Check.Checked Then XZaldefenRF.PulseFilter1(Val(Filter11Value.Text))
        If Filter2Check.Checked Then XZaldefenRF.PulseFilter2(Val(Filter21Value.Text))
        XZaldefenRF.WaitFilter()

        If Filter1Check.Checked Then XZaldefenRF.PulseFilter1(Val(Filter12Value.Text))
        If Filter2Check.Checked Then XZaldefenRF.PulseFilter2(Val(Filter22Value.Text))
        XZaldefenRF.WaitFilter()
      Next
    End Using
  End Sub

  Private Sub cmdRandom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RandomButton.Click
    Using Wait As New cWait("Filter Random Move", False)
      For I As Integer = 0 To Val(RepeatValue.Text) - 1
        If Wait.Status(I, -1) Then Exit For
        ' Rnd is in [0, 1), so filter 1 gets 0 to 4 and filter 2 gets 1 to 4.
        If Filter1Check.Checked Then XZaldefenRF.MoveFilter1(Math.Floor(Rnd() * 5))
        If Filter2Check.Checked Then XZaldefenRF.MoveFilter2(1 + Math.Floor(Rnd() * 4))
        XZaldefenRF.WaitFilter()
      Next
    End Using
  End Sub
#End Region

#Region "Camera"
  Private Sub CameraTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CameraTimer.Tick
    Dim Image As Bitmap

    ' The timer is stopped while a frame is fetched and restarted afterwards, so ticks do not
    ' stack when GetCamera is slow.
    CameraTimer.Stop()
    Image = XZaldefenRF.GetCamera()
    ' When GetCamera returns no object, the previous frame stays on screen.
    If isObject(Image) Then
      ' The target overlay is drawn onto the new frame before it is shown.
      DeviceXRF.DrawTarget(Image)
      If isObject(Camera) Then
        ' The previous frame is disposed once the new one is ready to take its place, so only one
        ' camera bitmap is kept alive.
        Camera.Dispose()
      End If
      Camera = Image
      CameraPanel.Image = Image
    End If
    CameraTimer.Start()
  End Sub


  Private Sub cmdProgramStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProgramStopButton.Click

  End Sub


#End Region

End Class
