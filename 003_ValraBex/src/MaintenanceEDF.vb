' Maintenance form that drives the device held in XZaldefenRF by hand: cover lock, buzzer, light,
' the two filter positions, X-ray voltage and current, and MCA acquisition. Each button handler
' disables the form, makes one blocking device call and then re-enables the form, so no second
' command can start while one is running. Starting the MCA stores the returned cMCA in the MCA
' field and ticks UpdateCheck. That check turns Timer on, and each tick reads the spectrum into
' MCA and repaints MCAPanel. WatchDog polls the X-ray setting on its own.
Option Explicit On 
Public Class MaintenanceEDF
    Public XZaldefenRF As cDeviceEDF
    Public MCA As cMCA

    Public WithEvents Timer As System.Windows.Forms.Timer = NewTimer(1, False)
    Public WithEvents WatchDog As System.Windows.Forms.Timer = NewTimer(10, True)

    ''' <summary>
    ''' Both timers are stopped before Idle so that no tick calls into the device while it is being
    ''' idled.
    ''' </summary>
    Private Sub frmMaintenance_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        Timer.Stop()
        WatchDog.Stop()

        Enabled = False
        XZaldefenRF.Idle(False)
        Enabled = True
    End Sub

    Private Sub cmdCoverOpen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CoverLockButton.Click
        Enabled = False
        XZaldefenRF.Cover(True)
        Enabled = True
    End Sub

    Private Sub cmdCoverClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CoverUnlockButton.Click
        Enabled = False
        XZaldefenRF.Cover(False)
        Enabled = True
    End Sub

    Private Sub cmdBuzzer_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BuzzerButton.Click
        Enabled = False
        XZaldefenRF.PlayBuzzer()
        Enabled = True
    End Sub

    Private Sub cmdLightON_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LightONButton.Click
        Enabled = False
        XZaldefenRF.Light(True)
        Enabled = True
    End Sub

    Private Sub cmdLightOFF_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LightOFFButton.Click
        Enabled = False
        XZaldefenRF.Light(False)
        Enabled = True
    End Sub

    ''' <summary>
    ''' Filter handlers call WaitFilter after the move, so the form stays disabled until the filter
    ''' has settled.
    ''' </summary>
    Private Sub cmdFilter10_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Filter10Button.Click
        Enabled = False
        XZaldefenRF.MoveFilter1(0)
        XZaldefenRF.WaitFilter()
        Enabled = True
    End Sub

    Private Sub cmdFilter11_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Filter11Button.Click
        Enabled = False
        XZaldefenRF.MoveFilter1(1)
        XZaldefenRF.WaitFilter()
        Enabled = True
    End Sub

    Private Sub cmdFiltter12_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Filtter12Button.Click
        Enabled = False
        XZaldefenRF.MoveFilter1(2)
        XZaldefenRF.WaitFilter()
        Enabled = True
    End Sub

    Private Sub cmdFilter13_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Filter13Button.Click
        Enabled = False
        XZaldefenRF.MoveFilter1(3)
        XZaldefenRF.WaitFilter()
        Enabled = True
    End Sub

    Private Sub cmdFilter14_Click(ByVal sender As Object, ByVal e As EventArgs)
        Enabled = False
        XZaldefenRF.MoveFilter1(4)
        XZaldefenRF.WaitFilter()
        Enabled = True
    End Sub

    Private Sub cmdFitter21_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Fitter21Button.Click
        Enabled = False
        XZaldefenRF.MoveFilter2(1)
        XZaldefenRF.WaitFilter()
        Enabled = True
    End Sub

    Private Sub cmdFitter22_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Fitter22Button.Click
        Enabled = False
        XZaldefenRF.MoveFilter2(2)
        XZaldefenRF.WaitFilter()
        Enabled = True
    End Sub

    Private Sub cmdFiltter23_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Filtter23Button.Click
        Enabled = False
        XZaldefenRF.MoveFilter2(3)
        XZaldefenRF.WaitFilter()
        Enabled = True
    End Sub

    Private Sub cmdFiltter24_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Filtter24Button.Click
        Enabled = False
        XZaldefenRF.MoveFilter2(4)
        XZaldefenRF.WaitFilter()
        Enabled = True
    End Sub

    ''' <summary>
    ''' Val yields 0 for text that is not numeric, so empty input becomes 10.5 kV and 0 mA after
    ''' clamping.
    ''' </summary>
    Private Sub cmdXRayON_Click(ByVal sender As Object, ByVal e As EventArgs) Handles XRayONButton.Click
        Dim kV, mA As Double
        Enabled = False
        kV = Val(VoltageValue.Text)
        mA = Val(CurrentValue.Text)
        ' kV is clamped to 10.5..48 and mA to 0..0.15; for example, 60 becomes 48 and 0.2 becomes
        ' 0.15. The clamped values are written back to the text boxes so the user sees what was
        ' actually sent.
        kV = Math.Max(10.5, Math.Min(kV, 48))
        mA = Math.Max(0, Math.Min(mA, 0.15))
        VoltageValue.Text = kV
        CurrentValue.Text = mA
        XZaldefenRF.SetXG(kV, mA)
        Enabled = True
    End Sub

    Private Sub cmdXRayOFF_Click(ByVal sender As Object, ByVal e As EventArgs) Handles XRayOFFButton.Click
        Enabled = False
        ' Setting both kV and mA to zero is how the X-rays are switched off.
        XZaldefenRF.SetXG(0.0, 0.0)
        Enabled = True
    End Sub

    ''' <summary>
    ''' CDbl throws on non-numeric text, and it runs before the form is disabled.
    ''' </summary>
    Private Sub cmdStart_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MCAStartButton.Click
        Dim measure As Double = CDbl(MeasureTime.Text)
        Enabled = False
        MCA = XZaldefenRF.MCAStart(measure, True)
        Enabled = True
        ' Ticking this box enables Timer through chkUpdate_CheckedChanged, which starts the
        ' periodic reads of the new MCA.
        UpdateCheck.Checked = True
    End Sub

    Private Sub cmdStop_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MCAStopButton.Click
        Enabled = False
        XZaldefenRF.MCAStop(MCA)
        Enabled = True
    End Sub

    Private Sub Panel_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles MCAPanel.Paint
        ' Nothing is drawn until an MCA run has been started, or while its Data is still Nothing.
        If IsNothing(MCA) Then
        Else
            If IsNothing(MCA.Data) Then Exit Sub
            ' Every repaint rewrites MCA.csv in the work folder with the current spectrum.
            Dim file As New cFile(WorkPath("MCA.csv"), OpenMode.Output, False)
            Dim n As Integer = MCA.Data.Length
            ' max starts at 1 so the division below cannot be by zero when every channel is 0.
            Dim max As Integer = 1
            For i As Integer = 0 To n - 1
                file.Write(MCA.Data(i))
                max = Math.Max(max, MCA.Data(i))
            Next i
            file.Close()
            Dim list(n - 1) As Point
            For i As Integer = 0 To n - 1
                ' Channels are spread across the panel width; with a width of 400 and n = 1024,
                ' channel 512 lands at X = 200.
                list(i).X = Math.Floor((MCAPanel.Width * i) / n)
                ' Counts are scaled so that the largest channel sits at the top (Y = 0) and a zero
                ' count sits on the bottom row (Height - 1).
                list(i).Y = Math.Floor(((1.0 - (MCA.Data(i) / max)) * (MCAPanel.Height - 1)))
            Next
            e.Graphics.DrawLines(Pens.Red, list)
        End If
    End Sub

    Private Sub chkUpdate_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles UpdateCheck.CheckedChanged
        Timer.Enabled = UpdateCheck.Checked
    End Sub

    Private Sub Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer.Tick
        Dim text As String
        Dim ret As Integer
        Dim kVset, mAset As Double
        ' Without an MCA there is nothing to read, so unticking the box turns the timer off.
        If IsNothing(MCA) Then
            UpdateCheck.Checked = False
            Exit Sub
        End If
        Enabled = False
        ' The timer stays stopped during the read so that ticks cannot overlap. It is restarted
        ' only after a successful read.
        Timer.Stop()
        XZaldefenRF.GetXG(kVset, mAset)
        text = Format$(kVset, "0") & "kV," & Format$(mAset, "0.0000") & "mA," & _
            IIf(XZaldefenRF.isCover, "CoverOpen", "CoverClose")
        With MCA
            ret = XZaldefenRF.MCARead(MCA, Nothing, True)
            ' A nonzero return counts as success. On failure the box is unticked, which disables
            ' Timer and ends polling.
            If ret Then
                MCAPanel.Refresh()
                Timer.Start()
            Else
                UpdateCheck.Checked = False
            End If
            text = text & "," & Format$(.LiveTime, "0") & "," & Format$(.RealTime, "0") & "," & _
                Format$(.DeadRate, "0.00") & "," & Format$(.ICR, "0") & "," & Format$(.OCR, "0")
        End With
        Enabled = True
    End Sub

    ''' <summary>
    ''' Reads the current X-ray setting every time WatchDog ticks; the values it gets back are not
    ''' used.
    ''' </summary>
    Private Sub WatchDog_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles WatchDog.Tick
        Dim kVset, mAset As Double
        XZaldefenRF.GetXG(kVset, mAset)
    End Sub

End Class
