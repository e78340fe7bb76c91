''' <summary>
''' Runs a monitor window around one machine object, polling it every 100 ms through a timer that
''' calls Request and then Tick. A second 100 ms timer fetches camera frames, can mark a target on
''' them, and shows them in CameraPanel. Machine events drive the window: error text sets ErrorLabel
''' and TopMost, status changes repaint StatusPanel, and other events bring the form forward or
''' close it. Load restores the window position and two checkbox settings, opens helper windows,
''' starts both timers and only then calls Machine.Start. Closing can be cancelled by the machine,
''' and the position is saved once the form has closed.
''' </summary>
Public Class MonitorEDF
    Public WithEvents Machine As New cMachineEDF
    Public WithEvents Timer As New Timer
    Public WithEvents CameraTimer As New Timer

    Public Camera As System.Drawing.Bitmap

    '****************************************************************
    '  Load                                       (Last Update 09.12)
    '****************************************************************
    Private Sub MonitorUSR_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = MsgX("装置モニター", "Monitor")

        ' These keys are the same ones written in FormClosed, so the position saved on close comes
        ' back on the next load.
        Me.Left = Machine.GetWorkFile("MonitorXRF.Left", Me.Left)
        Me.Top = Machine.GetWorkFile("MonitorXRF.Top", Me.Top)

        Timer.Interval = 100
        Timer.Start()

        ' GetCommandLineArgs includes the executable path as its first element, so a count of 1
        ' means no arguments were given, and only then does the maintenance window open.
        If Environment.GetCommandLineArgs().Count() = 1 Then
            Dim Form As New MaintenanceEDF
            Form.Machine = Machine
            Form.Show()
        End If

        Dim Form2 As New SimurationXRF
        Form2.Machine = Machine
        Form2.Show()

        CameraTimer.Interval = 100
        CameraTimer.Start()

        Machine.DebugMode = True
        chkTop.Checked = Machine.GetIniFileXRF("TopButton", False)
        chkTarget.Checked = Machine.GetIniFileXRF("TargetButton", False)

        ' Start runs after the timers and windows are set up, and an exception is handed to
        ' Machine.RaiseShowError instead of escaping Load.
        Try
            Machine.Start()
        Catch ex As Exception
            Machine.RaiseShowError(ex.Message)
        End Try
    End Sub

    '****************************************************************
    '  Unload                                     (Last Update 09.12)
    '****************************************************************
    Private Sub Monitor3RD_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Closing is cancelled whenever Machine.Close returns False, so the form stays open.
        e.Cancel = Not Machine.Close
    End Sub
    Private Sub MonitorSIM_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Machine.SetWorkFile("MonitorXRF.Left", Me.Left)
        Machine.SetWorkFile("MonitorXRF.Top", Me.Top)
    End Sub

    '****************************************************************
    '  Timer Tick                                 (Last Update 09.12)
    '****************************************************************
    Private Sub Timer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer.Tick
        ' Stopping the timer during the work means the 100 ms wait is counted from the end of
        ' Request and Tick rather than their start.
        Timer.Stop()
        Machine.Request()
        Machine.Tick()
        Timer.Start()
    End Sub

    '****************************************************************
    '  Machine                                    (Last Update 08.01)
    '****************************************************************
    Private Sub Machine_ShowMonitor() Handles Machine.ShowMonitor
        Me.WindowState = System.Windows.Forms.FormWindowState.Normal
        ' Setting TopMost to True and back to False brings the window to the front without leaving
        ' it pinned above other windows.
        Me.TopMost = True
        Me.TopMost = False
    End Sub
    Private Sub Machine_ShowError(ByVal Text As String) Handles Machine.ShowError
        Me.ErrorLabel.Text = Text
        ' Non-empty error text pins the window on top. Clearing it with "" falls back to the
        ' chkTop setting.
        TopMost = (Text <> "") Or chkTop.Checked
    End Sub
    Private Sub Machine_ShowStatus() Handles Machine.ShowStatus
        ' Invalidate defers drawing to StatusPanel_Paint, which reads the current machine values.
        StatusPanel.Invalidate()
    End Sub
    Private Sub StatusPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles StatusPanel.Paint
        With Machine
            ' The three lists are parallel. Index i holds the label, value and unit of one row;
            ' for example, index 2 is Dead Rate with "%". A new row needs one entry at the same
            ' position in each list.
            Dim Left As New List(Of String)
            Dim Right As New List(Of String)
            Dim Unit As New List(Of String)

            Left.Add(MsgX("Live Time", Nothing))
            Left.Add(MsgX("Real Time", Nothing))
            Left.Add(MsgX("Dead Rate", Nothing))
            Left.Add(MsgX("ICR", Nothing))
            Left.Add(MsgX("OCR", Nothing))
            Left.Add(MsgX("Voltage", Nothing))
            Left.Add(MsgX("Current", Nothing))
            Left.Add(MsgX("Filter1", Nothing))
            Left.Add(MsgX("Filter2", Nothing))

            Right.Add(.LiveTime)
            Right.Add(.RealTime)
            Right.Add(.DeadRate)
            Right.Add(.ICR)
            Right.Add(.OCR)
            Right.Add(.Voltage)
            Right.Add(.Current)
            Right.Add(.Filter1)
            Right.Add(.Filter2)

            Unit.Add("sec")
            Unit.Add("sec")
            Unit.Add("%")
            Unit.Add("cps")
            Unit.Add("cps")
            Unit.Add("kV")
            Unit.Add("mA")
            Unit.Add("")
            Unit.Add("")

            DrawPanel(StatusPanel, e.Graphics, Left, Right, Unit)
        End With
    End Sub
    Private Sub Machine_CloseMonitor() Handles Machine.CloseMonitor
        Me.Close()
    End Sub
    Private Sub CameraTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CameraTimer.Tick

        ' This uses the same stop/start pattern as Timer_Tick, so a slow frame fetch delays the
        ' next one instead of overlapping it.
        CameraTimer.Stop()

        Dim Bitmap As System.Drawing.Bitmap = Machine.GetCamera

        ' When GetCamera returns no bitmap, the previous image stays on screen.
        If isObject(Bitmap) Then

            If chkTarget.Checked Then Machine.DrawTarget(Bitmap)

            ' The old bitmap is disposed only after a new one arrives. Camera keeps a reference to
            ' the displayed image so the next tick can dispose it.
            If isObject(Camera) Then Camera.Dispose()

            Camera = Bitmap

            CameraPanel.Image = Bitmap

        End If

        CameraTimer.Start()


    End Sub

    ''' <summary>
    ''' Draws Title at the bottom-right corner. Black copies at eight one-pixel offsets form an
    ''' outline, and white is drawn on top. For example, a 640x480 bitmap with text measuring 200x46
    ''' gives x=440 and y=434.
    ''' </summary>
    Public Sub DrawTitle(ByVal Bitmap As System.Drawing.Bitmap, ByVal Title As String)
        If isObject(Bitmap) Then
            Using Graphics As Graphics = Graphics.FromImage(Bitmap)

                Dim Font As New Font("", 30)
                Dim Size As SizeF = Graphics.MeasureString(Title, Font)

                Dim x As Integer = Bitmap.Width - Size.Width
                Dim y As Integer = Bitmap.Height - Size.Height

                Graphics.DrawString(Title, Font, Brushes.Black, x - 1, y - 1)
                Graphics.DrawString(Title, Font, Brushes.Black, x + 1, y + 1)
                Graphics.DrawString(Title, Font, Brushes.Black, x - 1, y + 1)
                Graphics.DrawString(Title, Font, Brushes.Black, x + 1, y - 1)


                Graphics.DrawString(Title, Font, Brushes.Black, x - 1, y)
                Graphics.DrawString(Title, Font, Brushes.Black, x, y - 1)
                Graphics.DrawString(Title, Font, Brushes.Black, x + 1, y)
                Graphics.DrawString(Title, Font, Brushes.Black, x, y + 1)


                Graphics.DrawString(Title, Font, Brushes.White, x, y)
                Font.Dispose()

            End Using

        End If

    End Sub

    Private Sub chkTop_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkTop.CheckedChanged
        ' The setting is applied and stored at once, and Load reads it back.
        TopMost = chkTop.Checked
        Machine.SetIniFileXRF("TopButton", chkTop.Checked)
    End Sub

    Private Sub chkTarget_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkTarget.CheckedChanged
        ' Only the stored value changes here. The effect appears on the next camera tick through
        ' the chkTarget check.
        Machine.SetIniFileXRF("TargetButton", chkTarget.Checked)
    End Sub
End Class
