''' <summary>
''' A WinForms monitor window that polls a cMachine3RD every 100 ms and shows its interlock states,
''' X-ray readings and goniometer angles as text panels and as a small angle diagram. The timer
''' drives the machine through Request and Tick. The machine reports back through events that update
''' the checkboxes, the error text, the window state and the initialize button. The window layout is
''' restored and saved under the "Monitor" key, and closing is vetoed when Machine.Close returns
''' False. The initialize button runs a cSequence3RD while polling is paused.
''' </summary>
Public Class Monitor3RD
    ''' <summary>
    ''' This same instance is handed to the Maintenance3RD form opened in Load, so both forms act on
    ''' one machine.
    ''' </summary>
    Public WithEvents Machine As cMachine3RD = New cMachine3RD
    Public WithEvents Timer As Timer = New Timer

    Private Sub MachineXRD_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Create runs first because the Active3RD, ActiveTRY and ActivePHA checks below read its
        ' state.
        Machine.Create()
        With Machine
            Me.Text = MsgX("装置モニター", "Monitor")

            InitializeButton.Text = MsgX("装置初期化", "Initialize")
            Interlock01.Text = MsgX("左扉", "Door(L)")
            Interlock02.Text = MsgX("右扉", "Door(R)")
            Interlock03.Text = MsgX("XG", "XG")
            Interlock04.Text = MsgX("非常停止", "Button")
            Interlock05.Visible = False
            Interlock06.Visible = False
            Interlock07.Text = MsgX("水温", "Temp")
            Interlock08.Text = MsgX("流量", "Flow")
            Interlock09.Text = MsgX("試料台", "Door(C)")
            Interlock10.Visible = False
            Interlock11.Visible = False
            Interlock12.Visible = False

            XRayGroup.Text = MsgX("X線", "XG")
            GonioGroup.Text = MsgX("ゴニオ", "Gonio")
        End With
        Machine.LoadForm(Me, "Monitor")

        Timer.Interval = 100
        Timer.Start()

        ' With neither the 3RD nor the TRY mode active, initialization is not offered, so the
        ' button is hidden and the form is shrunk to a height of 74.
        If Machine.Active3RD = False And Machine.ActiveTRY = False Then
            InitializeButton.Visible = False
            Me.Height = 74
        End If

        ' GetCommandLineArgs includes the executable path, so a count of 1 means no arguments were
        ' given; only then is the maintenance form opened.
        If Environment.GetCommandLineArgs.Count = 1 Then
            If Machine.Active3RD = True Or Machine.ActiveTRY = True Then
                Dim Form As New Maintenance3RD()
                Form.Machine = Machine
                Form.Show()
            End If
        End If

        With Machine
            ' When PHA is the only active mode, the monitor starts minimized; the ShowMonitor
            ' event can restore it later.
            If .Active3RD = False And .ActiveTRY = False And .ActivePHA = True Then
                Me.WindowState = FormWindowState.Minimized
            End If
        End With
    End Sub

    Private Sub Monitor3RD_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' A False result from Close keeps the form open, so the FormClosed handler and its
        ' SaveForm run only after a close the machine accepted.
        e.Cancel = Not Machine.Close()
    End Sub

    Private Sub MachineXRD_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Machine.SaveForm(Me, "Monitor")
    End Sub

    Private Sub Timer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer.Tick
        ' The timer is stopped during each pass so ticks cannot pile up when Request or Tick takes
        ' longer than 100 ms; the next tick comes 100 ms after the pass ends.
        Timer.Stop()
        Machine.Request()
        Machine.Tick()
        Timer.Start()
    End Sub

    Private Sub Machine_ActiveMonitor(ByVal Active As Boolean) Handles Machine.ActiveMonitor
        InitializeButton.Enabled = Active
    End Sub

    Private Sub Machine_ShowMonitor() Handles Machine.ShowMonitor
        Me.WindowState = FormWindowState.Normal
        ' Setting TopMost on and then off brings the window to the front without leaving it pinned
        ' above other windows.
        Me.TopMost = True
        Me.TopMost = False
    End Sub

    Private Sub Machine_ShowError(ByVal Text As String) Handles Machine.ShowError
        ' An unchanged message returns early; a non-empty message keeps the form on top until an
        ' empty one releases it.
        If MachineStatus.Text = Text Then Exit Sub

        MachineStatus.Text = Text
        If Text <> "" Then
            Me.TopMost = True
        Else
            Me.TopMost = False
        End If
    End Sub

    Private Sub Machine_ShowStatus() Handles Machine.ShowStatus
        With Machine
            ' Following the labels set in Load, stPanel3 is the left door and stPanel2 the right
            ' door.
            Interlock01.Checked = .stPanel3
            Interlock02.Checked = .stPanel2
            Interlock03.Checked = .stXGError
            Interlock04.Checked = .stEMButton
            Interlock07.Checked = .stWaterTemp
            Interlock08.Checked = .stWaterFlow
            Interlock09.Checked = .stSampleLock

            ' Invalidating makes the three Paint handlers redraw from the current machine values.
            XRayPanel.Invalidate()
            GonioPanel.Invalidate()
            GonioPicture.Invalidate()
        End With
    End Sub

    Private Sub XRayPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles XRayPanel.Paint
        With Machine
            Dim Names As List(Of String) = New List(Of String)
            Dim Values As List(Of String) = New List(Of String)
            Dim Units As List(Of String) = New List(Of String)

            Names.Add(MsgX("管電圧", "Volt."))
            Names.Add(MsgX("管電流", "Curr."))
            Names.Add(MsgX("水温", "Temp."))
            Names.Add(MsgX("流量", "Flow"))

            Values.Add(.Voltage)
            Values.Add(.Current)
            Values.Add(.stTempValue)
            Values.Add(.stFlowValue)

            Units.Add("kV")
            Units.Add("mA")
            Units.Add("°")
            Units.Add("l/min")

            DrawPanel(XRayPanel, e.Graphics, Names, Values, Units)
        End With
    End Sub

    Private Sub GonioPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles GonioPanel.Paint
        With Machine
            Dim Names As List(Of String) = New List(Of String)
            Dim Values As List(Of String) = New List(Of String)
            Dim Units As List(Of String) = New List(Of String)

            Names.Add("2θ")
            Names.Add("θS")
            Names.Add("θD")
            Names.Add("α")
            Names.Add("β")

            ' 2θ is derived as ThetaS + ThetaD, for example "10.5" and "20" give 30.5 before
            ' ThetaFormat is applied; Val turns text that does not start with a number into 0.
            Values.Add(Format(Val(.ThetaS) + Val(.ThetaD), Machine.ThetaFormat))
            Values.Add(Format(Val(.ThetaS), Machine.ThetaFormat))
            Values.Add(Format(Val(.ThetaD), Machine.ThetaFormat))
            Values.Add(Format(Val(.PoleA), Machine.PoleAFormat))
            Values.Add(Format(Val(.PoleB), Machine.PoleBFormat))

            Units.Add("deg")
            Units.Add("deg")
            Units.Add("deg")
            Units.Add("deg")
            Units.Add("deg")

            DrawPanel(GonioPanel, e.Graphics, Names, Values, Units)
        End With
    End Sub

    Private Sub GonioPicture_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles GonioPicture.Paint
        Dim px As Double
        Dim py As Double

        With e.Graphics
            Dim len As Double = 90
            Dim pen = System.Drawing.SystemPens.ControlDark
            ' A tick one pixel tall is drawn at each whole degree from -5 to 80, at radius 90 on
            ' both the left and the right side, and then a horizontal baseline is drawn through
            ' the origin.
            For i As Integer = -5 To 80
                CalcAngle(px, py, i, -len)
                .DrawLine(pen, CalcX(px), CalcY(py), CalcX(px), CalcY(py) + 1)
                CalcAngle(px, py, i, len)
                .DrawLine(pen, CalcX(px), CalcY(py), CalcX(px), CalcY(py) + 1)
            Next
            .DrawLine(pen, CalcX(-len), CalcY(0), CalcX(len), CalcY(0))

            pen = New Pen(Color.Red, 2)
            ' A negative length puts the ThetaS arm on the left side, and the positive length puts
            ' the ThetaD arm on the right side.
            CalcAngle(px, py, Machine.ThetaS, -len)
            .DrawLine(pen, CalcX(0), CalcY(0), CalcX(px), CalcY(py))
            CalcAngle(px, py, Machine.ThetaD, len)
            .DrawLine(pen, CalcX(0), CalcY(0), CalcX(px), CalcY(py))
            ' Only the red pen is disposed, because it was created here; the system pen assigned
            ' earlier is not owned by this code.
            pen.Dispose()
        End With
    End Sub

    ''' <summary>
    ''' With a positive length, the point is measured counterclockwise from the +x axis. With a
    ''' negative length, it is mirrored onto the left side using 180 - Angle. For example, Angle 30
    ''' with Length -90 gives about (-77.9, 45), so both arms rise as their angles grow.
    ''' </summary>
    Public Sub CalcAngle(ByRef px As Double, ByRef py As Double, ByVal Angle As Double, ByVal Length As Double)
        If Length > 0 Then
            px = Math.Cos(DegToRad(Angle)) * Length
            py = Math.Sin(DegToRad(Angle)) * Length
        Else
            px = Math.Cos(DegToRad(-Angle + 180)) * -Length
            py = Math.Sin(DegToRad(-Angle + 180)) * -Length
        End If
    End Sub

    Public Function CalcX(ByVal px As Double) As Integer
        px = CalcLine(0, 0, 100, GonioPicture.Width / 2, px)
        ' The scaled value is shifted by half the width, so model x = 0 sits at the horizontal
        ' centre of the picture.
        Return px + GonioPicture.Width / 2
    End Function

    Public Function CalcY(ByVal py As Double) As Integer
        ' The origin lies 4/5 of the way down; a height of 100 gives y0 = 80. Subtracting in the
        ' return makes positive model y draw upward on screen.
        Dim y0 As Integer = GonioPicture.Height * 4 / 5

        py = CalcLine(0, 0, 100, y0, py)
        Return y0 - py
    End Function

    Private Sub Machine_CloseMonitor() Handles Machine.CloseMonitor
        ' Close goes through FormClosing, so Machine.Close can still cancel it.
        Me.Close()
    End Sub

    Private Sub Machine_TopForm() Handles Machine.TopForm
        Me.TopMost = True
        Me.TopMost = False
    End Sub

    Private Sub InitializeButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles InitializeButton.Click
        ' The button is disabled and polling is stopped, so no Request or Tick pass runs while the
        ' sequence is active.
        InitializeButton.Enabled = False
        Timer.Stop()
        Using Seq As New cSequence3RD(Machine)
            Try
                With Seq
                    Machine.InitialzeFlag = True
                    Machine.CancelWaterError = True

                    .Start()
                    .Active = True
                End With
            Catch ex As Exception
                ' An exception with an empty message ends the sequence silently; any other message
                ' is shown in a message box.
                If ex.Message <> "" Then
                    MsgBox(ex.Message)
                End If
            End Try
            ' This line runs whether the sequence finished or threw, and then Using disposes the
            ' sequence before polling resumes.
            Machine.CancelWaterError = True
        End Using
        Timer.Start()
        InitializeButton.Enabled = True
    End Sub

End Class
