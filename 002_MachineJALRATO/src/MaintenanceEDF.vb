''' <summary>
''' Lets an operator drive the machine by hand: each button handler disables the form, makes one
''' call on Machine, and re-enables the form, so no second command starts while one is in progress.
''' Starting an MCA acquisition stores the returned cMCA in MCA and checks UpdateCheck, which
''' enables Timer. Each tick then reads the X-ray status and the spectrum, repaints MCAPanel, and
''' restarts itself until MCARead returns Boolean3.False. The Paint handler writes the current
''' spectrum to MCA.csv and plots it scaled to its largest count. The form layout is loaded and
''' saved through Machine under the key "Maintenance".
''' </summary>
Public Class MaintenanceEDF
    Public Machine As cMachineEDF	' マシン項目
    Public MCA As cMCA	' MCA項目
    ''' <summary>
    ''' Drives the status and spectrum poll; its Enabled state follows UpdateCheck, and Timer_Tick
    ''' stops and restarts it around each read.
    ''' </summary>
    Public WithEvents Timer As System.Windows.Forms.Timer = NewTimer(1, False)	' タイマ
    Public WithEvents WatchDog As System.Windows.Forms.Timer = NewTimer(10, True)	' MCAリトリガ用ウオッチドッグタイマ

    Private Sub MaintenanceEDF_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Machine.LoadForm(Me, "Maintenance")
    End Sub

    Private Sub frmMaintenance_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' Both timers stop first so that no tick calls Machine while it is being set idle and the
        ' layout is being saved.
        Timer.Stop()
        WatchDog.Stop()
        Me.Enabled = False
        Machine.Idle(False)
        Me.Enabled = True

        Machine.SaveForm(Me, "Maintenance")
    End Sub

    Private Sub cmdCoverOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CoverLockButton.Click
        ' Disabling the whole form blocks further clicks until the Machine call returns; every
        ' button handler below uses the same pattern.
        Me.Enabled = False
        Machine.SetLock()
        Me.Enabled = True
    End Sub

    Private Sub cmdCoverClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CoverUnlockButton.Click
        Me.Enabled = False
        Machine.SetUnlock()
        Me.Enabled = True
    End Sub

    Private Sub cmdBuzzer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BuzzerButton.Click
        Me.Enabled = False
        Machine.Buzzer()
        Me.Enabled = True
    End Sub

    Private Sub cmdLightON_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LightONButton.Click
        Me.Enabled = False
        Machine.Light(True)
        Me.Enabled = True
    End Sub

    Private Sub cmdLightOFF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LightOFFButton.Click
        Me.Enabled = False
        Machine.Light(False)
        Me.Enabled = True
    End Sub

    Private Sub cmdFilter10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Filter10Button.Click
        Me.Enabled = False
        ' Filter 1 positions are passed from 0 upward here, while the filter 2 handlers below pass
        ' 1 to 4.
        Machine.MoveFilter1(0)
        Me.Enabled = True
    End Sub

    Private Sub cmdFilter11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Filter11Button.Click
        Me.Enabled = False
        Machine.MoveFilter1(1)
        Me.Enabled = True
    End Sub

    Private Sub cmdFiltter12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Filtter12Button.Click
        Me.Enabled = False
        Machine.MoveFilter1(2)
        Me.Enabled = True
    End Sub

    Private Sub cmdFilter13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Filter13Button.Click
        Me.Enabled = False
        Machine.MoveFilter1(3)
        Me.Enabled = True
    End Sub

    Private Sub cmdFilter14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Enabled = False
        Machine.MoveFilter1(4)
        Me.Enabled = True
    End Sub

    Private Sub cmdFitter21_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Fitter21Button.Click
        Me.Enabled = False
        Machine.MoveFilter2(1)
        Me.Enabled = True
    End Sub

    Private Sub cmdFitter22_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Fitter22Button.Click
        Me.Enabled = False
        Machine.MoveFilter2(2)
        Me.Enabled = True
    End Sub

    Private Sub cmdFiltter23_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Filtter23Button.Click
        Me.Enabled = False
        Machine.MoveFilter2(3)
        Me.Enabled = True
    End Sub

    Private Sub cmdFiltter24_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Filtter24Button.Click
        Me.Enabled = False
        Machine.MoveFilter2(4)
        Me.Enabled = True
    End Sub

    Private Sub cmdXRayON_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XRayONButton.Click
        Dim xV As Double, xI As Double

        Me.Enabled = False

        'キーボード入力された値を退避．
        xV = Val(VoltageValue.Text)
        xI = Val(CurrentValue.Text)

        '電流電圧の範囲指定．
        xV = Math.Max(10.5, Math.Min(xV, 48))
        xI = Math.Max(0, Math.Min(xI, 0.15))

        'フォーム上の値を書き換え．
        VoltageValue.Text = xV
        CurrentValue.Text = xI

        'X線管球を点灯．
        Machine.SetXG(xV, xI, "")

        Me.Enabled = True
    End Sub

    Private Sub cmdXRayOFF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XRayOFFButton.Click
        Me.Enabled = False
        ' Zero voltage and zero current go through the same call as switching on.
        Machine.SetXG(0, 0, "")
        Me.Enabled = True
    End Sub

    Private Sub cmdStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MCAStartButton.Click
        Me.Enabled = False
        ' The measure time text is passed as typed, and the result replaces MCA. Setting
        ' UpdateCheck below fires its CheckedChanged handler, which enables Timer and starts
        ' polling.
        MCA = Machine.MCAStart(MeasureTime.Text, True)
        Me.Enabled = True

        UpdateCheck.Checked = True
    End Sub

    Private Sub cmdStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MCAStopButton.Click
        Me.Enabled = False
        ' Polling is not stopped here; it ends when a tick's MCARead returns Boolean3.False or
        ' when UpdateCheck is cleared.
        Machine.MCAStop(MCA)
        Me.Enabled = True
    End Sub

    Private Sub Panel_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MCAPanel.Paint
        Dim file As cFile
        Dim n As Integer
        Dim ymax As Integer
        Dim p() As System.Drawing.Point
        Dim i, j, jmax As Integer

        ' There is nothing to draw before an acquisition has started or returned data.
        If isNothing(MCA) Then Exit Sub
        If isNothing(MCA.Data) Then Exit Sub

        'データ収録
        file = New cFile(WorkPath("MCA.csv"), OpenMode.Output, False)
        n = MCA.Data.Length
        ' Starting ymax at 1 keeps an all-zero spectrum from dividing by zero.
        ymax = 1
        For j = 0 To n - 1
            file.Write(MCA.Data(j))
            ymax = Math.Max(ymax, MCA.Data(j))
        Next j
        file.Close()

        ReDim p(n - 1)
        For j = 0 To n - 1
            ' Spreads the channels across the width; with width 512 and n = 1024, channel 1023
            ' lands at X = 511.
            p(j).X = Math.Floor(MCAPanel.Width * j / n)
            ' The peak maps to the top and zero to the bottom row; a count of 50 with ymax 200 and
            ' height 101 gives Y = 0.75 × 100 = 75.
            p(j).Y = Math.Floor((1 - MCA.Data(j) / ymax) * (MCAPanel.Height - 1))
        Next j
        e.Graphics.DrawLines(Pens.Red, p)

    End Sub

    Private Sub chkUpdate_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpdateCheck.CheckedChanged
        Timer.Enabled = UpdateCheck.Checked
    End Sub


    Private Sub Timer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer.Tick
        Dim msg As String
        Dim xME As cMCA

        Dim xV, xI As Double
        Me.Enabled = False
        ' Stopping the timer keeps a slow read from overlapping the next tick; only the Else
        ' branch restarts it.
        Timer.Stop()

        Machine.GetXG(xV, xI)
        ' For example, 30 kV and 0.1 mA with the cover open gives "30kV,0.1000mA,CoverOpen".
        msg = Format(xV, "0") + "kV," + Format(xI, "0.0000") + "mA," & IIf(Machine.isCover(), "CoverOpen", "CoverClose")

        ' The timing figures appended below come from the cMCA that MCA referred to before the
        ' read, held in xME.
        xME = MCA
        Select Case Machine.MCARead(MCA, True)
            Case Boolean3.False
                UpdateCheck.Checked = False

            Case Else
                ' Refresh forces an immediate Paint, which rewrites MCA.csv and redraws the
                ' spectrum.
                MCAPanel.Refresh()
                Timer.Start()
        End Select

        If Not IsNothing(xME) Then
            ' Appended in this order: live time, real time, dead rate, ICR, OCR.
            msg = msg + "," + _
                Format(xME.LiveTime, "0") + "," + _
                Format(xME.RealTime, "0") + "," + _
                Format(xME.DeadRate, "0.00") + "," + _
                Format(xME.ICR, "0") + "," + _
                Format(xME.OCR, "0")
        End If
        xME = Nothing

        StatusLabel.Text = msg
        Me.Enabled = True
    End Sub

    Private Sub WatchDog_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WatchDog.Tick
        Dim I As Double
        Dim V As Double

        ' On each WatchDog tick, the generator is queried and the returned values are not used.
        Machine.GetXG(V, I)
    End Sub


End Class
