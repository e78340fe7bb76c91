''' <summary>
''' Drives one pulse motor through the device's shared HID port object and shows it as a toolbar
''' row. The constructor claims a block of eight port numbers and one module number from the
''' device's shared counters. IniSub loads the motor's stored settings and sends them to the
''' controller, and each toolbar action calls it before issuing a move. A 0.1 timer then polls the
''' limit, origin and pulse inputs. Position converts between pulse counts and positions using
''' Pulse0, Offset and the persisted Offset0. Each move blocks in BusyWait until the controller
''' reports it is idle.
''' </summary>
Public Class cMotor
    Public PoleFlagA As Boolean
    Public WithEvents Device As cDevice
    Public Active As Boolean
    Public Name As String
    Public Title As String
    Public Port As Integer
    Public [Module] As Integer
    Public WithEvents Pulse As cPort
    Public WithEvents PortM As cPort
    Public WithEvents PortP As cPort
    Public WithEvents OriginW As cPort
    Public WithEvents OriginS As cPort 'slit
    Public WithEvents LimitM As cPort
    Public WithEvents LimitP As cPort
    Public WithEvents Power As cPort

    ''' <summary>
    ''' Offset and Pulse0 are reloaded from fields 2 and 3 of the stored settings on every IniSub
    ''' call.
    ''' </summary>
    Public Offset As Double
    Public Pulse0 As Double
    ''' <summary>
    ''' Backing value for Offset0; assigning it directly skips the write to the store.
    ''' </summary>
    Public Offset0_ As Double
    Public Auto As Boolean

    ''' <summary>
    ''' The setter persists each value under "of" + Name, while the getter only returns the cached
    ''' copy.
    ''' </summary>
    Public Property Offset0() As Double
        Set(ByVal value As Double)
            Offset0_ = value
            Device.Store("of" + Name, "", False) = value
        End Set
        Get
            Return Offset0_
        End Get
    End Property

    Sub New(ByVal Device As cDevice, ByVal Name As String, ByVal Title As String, Optional ByVal Active As Boolean = True, Optional ByVal Auto As Boolean = False)
        ' Timer is created before anything else but is only started by SetToolBar.
        Timer = NewTimer(0.1, False)
        Me.Auto = Auto
        Me.Device = Device
        Me.Active = Active
        Me.Name = Name
        Me.Title = Title
        ' Port is the base of eight consecutive numbers, and the shared counter moves past them.
        ' For example, WorkPort 16 gives Pulse 16 through Power 23, and the next motor starts at
        ' 24.
        Port = Device.PortHID.WorkPort
        Device.PortHID.WorkPort += 8
        Pulse = New cPort(Device, "", Port + 0, True)
        PortM = New cPort(Device, "", Port + 1, True)
        PortP = New cPort(Device, "", Port + 2, True)
        OriginW = New cPort(Device, "1", Port + 3, True)
        OriginS = New cPort(Device, "1", Port + 4, True)
        LimitM = New cPort(Device, "", Port + 5, True)
        LimitP = New cPort(Device, "", Port + 6, True)
        Power = New cPort(Device, "1", Port + 7, True)
        Me.Device.Motor.Add(Me)
        ' IniSub needs [Module], so the module index is assigned and the counter advanced before
        ' that call.
        [Module] = Device.PortHID.WorkModule
        Device.PortHID.WorkModule += 1
        IniSub()
    End Sub
    ''' <summary>
    ''' Requires the setting stored under Name to hold at least four comma-separated fields, or
    ''' indexing T(2) and T(3) fails. Fields 0 and 1 go into the INM command after 500, 500 and
    ''' 1000, followed by a 0. Every field from index 4 onward is joined with CSV and sent as IPM.
    ''' </summary>
    Sub IniSub()
        Dim S As String = Device.Store(Name, "", False)
        Dim T() As String = Split(S, ",")
        Offset = Val(T(2))
        Pulse0 = Val(T(3))

        Device.PortHID.Command("INM", [Module], Port, CSV(500, 500, 1000, Trim(T(0)), Trim(T(1)), 0))
        Dim X As String = ""
        For I As Integer = 4 To T.Length - 1
            X = CSV(X, T(I))
        Next
        Device.PortHID.Command("IPM", [Module], X)
        ' Reloads Offset0 with a default of "0", and the setter writes it straight back to the
        ' store.
        Offset0 = Device.Store("of" + Name, "0", False)
    End Sub
    ''' <summary>
    ''' Replaces the port object at offset no from the base Port, and only for an active motor. A
    ''' value of no outside 1 to 7 matches no case, so no field changes.
    ''' </summary>
    Sub Item(ByVal no As Integer, ByVal Text As String, Optional ByVal Active As Boolean = True)
        If Me.Active Then
            Dim P = New cPort(Device, Text, Port + no, Active)
            Select Case no
                Case 1 : PortM = P
                Case 2 : PortP = P
                Case 3 : OriginW = P
                Case 4 : OriginS = P
                Case 5 : LimitM = P
                Case 6 : LimitP = P
                Case 7 : Power = P
            End Select
        End If
    End Sub


#Region "Line Build"
    Public WithEvents LineBar As ToolStrip
    Public WithEvents LineName As ToolStripLabel
    Public WithEvents LineLimitM As ToolStripLabel
    Public WithEvents LineOriginWide As ToolStripLabel
    Public WithEvents LineNowPulse As ToolStripLabel
    Public WithEvents LineOriginSlit As ToolStripLabel
    Public WithEvents LineLimitP As ToolStripLabel
    Public WithEvents LinePower As ToolStripButton
    Public WithEvents LineOrigin As ToolStripButton
    Public WithEvents LinePulse As ToolStripTextBox
    Public WithEvents LineMoveM As ToolStripButton
    Public WithEvents LineMoveP As ToolStripButton
    Public WithEvents LinePos As ToolStripTextBox
    Public WithEvents LineNow As ToolStripLabel
    Public WithEvents LineGo As ToolStripButton
    Public WithEvents LineFlag As ToolStripButton
    Public WithEvents LineStop As ToolStripButton
    Public WithEvents LineAuto As ToolStripButton
    Public WithEvents Timer As System.Windows.Forms.Timer

    ''' <summary>
    ''' The items are added in a fixed order, so the strip reads name, limit and origin flags, pulse
    ''' count, power and origin, jog, position and Go, Auto, then Stop.
    ''' </summary>
    Sub SetToolBar(ByVal Panel As Panel)
        LineBar = New ToolStrip
        LineBar.Dock = DockStyle.Top
        Panel.Controls.Add(LineBar)

        LineName = New ToolStripLabel
        LineName.Text = Name
        LineName.AutoSize = False
        LineName.Width = 70

        LineLimitM = New ToolStripLabel
        LineLimitM.AutoSize = False
        LineLimitM.Width = 30
        LineLimitP = New ToolStripLabel
        LineLimitP.AutoSize = False
        LineLimitP.Width = 30

        LineNowPulse = New ToolStripLabel
        LineNowPulse.Text = "0"
        LineNowPulse.TextAlign = ContentAlignment.MiddleRight
        LineNowPulse.AutoSize = False
        LineNowPulse.Width = 70

        LineOriginWide = New ToolStripLabel
        LineOriginWide.AutoSize = False
        LineOriginWide.Width = 15
        LineOriginSlit = New ToolStripLabel
        LineOriginSlit.AutoSize = False
        LineOriginSlit.Width = 15

        LinePower = New ToolStripButton
        LinePower.Text = "PW"
        LinePower.CheckOnClick = True

        LineOrigin = New ToolStripButton
        LineOrigin.Text = "ORG"

        LinePulse = New ToolStripTextBox
        LinePulse.Text = "1000"
        LinePulse.AutoSize = False
        LinePulse.Width = 100
        LinePulse.TextBoxTextAlign = HorizontalAlignment.Right

        LineMoveM = New ToolStripButton
        LineMoveM.Text = "-M"
        LineMoveP = New ToolStripButton
        LineMoveP.Text = "+M"

        LineNow = New ToolStripLabel
        LineNow.Text = "0"
        LineNow.TextAlign = ContentAlignment.MiddleRight
        LineNow.AutoSize = False
        LineNow.Width = 70

        LinePos = New ToolStripTextBox
        LinePos.Text = "0"
        LinePos.AutoSize = False
        LinePos.Width = 70
        LinePos.TextBoxTextAlign = HorizontalAlignment.Right

        LineGo = New ToolStripButton
        LineGo.Text = "Go"

        LineStop = New ToolStripButton
        LineStop.Text = "Stop"
        LineStop.Enabled = False

        LineAuto = New ToolStripButton
        LineAuto.Text = "Auto"

        LineFlag = New ToolStripButton
        LineFlag.Text = "ON"
        LineFlag.Checked = Auto
        LineFlag.CheckOnClick = True

        With LineBar
            .Items.Add(LineName)
            .Items.Add(New ToolStripSeparator)
            .Items.Add(LineLimitM)
            .Items.Add(LineOriginWide)
            .Items.Add(LineOriginSlit)
            .Items.Add(LineLimitP)
            .Items.Add(New ToolStripSeparator)
            .Items.Add(LineNowPulse)
            .Items.Add(New ToolStripSeparator)
            .Items.Add(LinePower)
            .Items.Add(LineOrigin)
            .Items.Add(New ToolStripSeparator)
            .Items.Add(LinePulse)
            .Items.Add(LineMoveM)
            .Items.Add(LineMoveP)
            .Items.Add(New ToolStripSeparator)
            .Items.Add(LineNow)
            .Items.Add(LinePos)
            .Items.Add(LineGo)
            .Items.Add(New ToolStripSeparator)
            .Items.Add(LineAuto)
            .Items.Add(LineFlag)
            .Items.Add(New ToolStripSeparator)
            .Items.Add(LineStop)
        End With
        ' Setting Checked from the hardware state raises CheckedChanged, which writes the same
        ' value back through Power.SetPort.
        LinePower.Checked = (Power.GetPort = 1)

        Timer.Start()
    End Sub
    ''' <summary>
    ''' Stop is enabled exactly when the motion buttons are disabled.
    ''' </summary>
    Sub LineEnable(ByVal Enable As Boolean)
        LineMoveM.Enabled = Enable
        LineMoveP.Enabled = Enable
        LineOrigin.Enabled = Enable
        LineGo.Enabled = Enable
        LineAuto.Enabled = Enable
        LineStop.Enabled = Not Enable
    End Sub
    ''' <summary>
    ''' Each click handler follows the same order: lock the buttons, reload settings, command the
    ''' move, wait on BSY, then unlock.
    ''' </summary>
    Private Sub LineOrigin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LineOrigin.Click
        LineEnable(False)
        IniSub()
        MoveOrigion()
        BusyWait()

        LineEnable(True)
    End Sub
    ''' <summary>
    ''' LinePulse holds a pulse count, and this button sends it negated as a relative move.
    ''' </summary>
    Private Sub LineCW_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LineMoveM.Click
        Debug.WriteLine("A")
        LineEnable(False)
        Debug.WriteLine("B")
        IniSub()
        Debug.WriteLine("C")
        MovePulse(-Val(LinePulse.Text))
        Debug.WriteLine("D")
        BusyWait()
        Debug.WriteLine("E")

        LineEnable(True)
        Debug.WriteLine("F")
    End Sub
    Private Sub LineCCW_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LineMoveP.Click
        Debug.WriteLine("A")
        LineEnable(False)
        Debug.WriteLine("B")

        IniSub()
        Debug.WriteLine("C")

        MovePulse(Val(LinePulse.Text))
        Debug.WriteLine("D")

        BusyWait()
        Debug.WriteLine("E")

        LineEnable(True)
        Debug.WriteLine("F")
    End Sub
    Private Sub LinePower_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinePower.CheckedChanged
        Power.SetPort(IIf(LinePower.Checked, 1, 0))
    End Sub
    Private Sub LineGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LineGo.Click
        LineEnable(False)

        IniSub()
        ' Assigning Position converts the typed position into an absolute pulse target.
        Position = Val(LinePos.Text)
        BusyWait()

        LineEnable(True)
    End Sub

    Public Counter As Integer
    ''' <summary>
    ''' Stopping the timer for the whole tick keeps polls from overlapping while the port reads run.
    ''' The code reads C(0) to C(4) in the same order as the GetPort calls: minus limit, plus limit,
    ''' wide origin, slit origin, pulse count.
    ''' </summary>
    Private Sub Timer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer.Tick
        Timer.Stop()
        Device.PortHID.SetComplex()
        LimitM.GetPort()
        LimitP.GetPort()
        OriginW.GetPort()
        OriginS.GetPort()
        Pulse.GetPort()

        Dim C() As String = Split(Device.PortHID.GetComplex(), ";")

        LineLimitM.Text = IIf(C(0) = 1, "-L", "")
        LineLimitP.Text = IIf(C(1) = 1, "+L", "")
        LineOriginWide.Text = IIf(C(2) = 1, "O", "")
        LineOriginSlit.Text = IIf(C(3) = 1, "S", "")
        LineNowPulse.Text = C(4)

        ' Position performs another Pulse read rather than reusing C(4).
        LineNow.Text = Position
        Timer.Start()
    End Sub
    Private Sub LineStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LineStop.Click
        Device.PortHID.Command("STP", [Module])
    End Sub
    ''' <summary>
    ''' Cancelling any prompt returns Nothing and aborts. Start and stop are divided by Pulse0,
    ''' turning positions into pulse counts before EPM is sent.
    ''' </summary>
    Private Sub LineAuto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LineAuto.Click
        Dim Start As String = InputBox2("0", "Start?", "Device3RD_AutoDrive_Start")
        If IsNothing(Start) Then Exit Sub
        Dim Stop1 As String = InputBox2("1", "Stop?", "Device3RD_AutoDrive_Stop")
        If IsNothing(Stop1) Then Exit Sub
        Dim Replay As String = InputBox2("1", "Repeat?", "Device3RD_AutoDrive_Repeat")
        If IsNothing(Replay) Then Exit Sub
        Dim S As String = "Start:" + Start + vbCrLf
        S += "Stop:" + Stop1 + vbCrLf
        S += "Repeat:" + Replay + vbCrLf
        If MsgBox(S, MsgBoxStyle.YesNo, "Auto Drive") = MsgBoxResult.Yes Then
            LineEnable(False)
            Device.PortHID.Command("EPM", [Module], Val(Start) / Pulse0, Val(Stop1) / Pulse0, Val(Replay))
            BusyWait()
            LineEnable(True)
        End If
    End Sub

    Public Sub [Stop]()
        Device.PortHID.Command("STP", [Module])
    End Sub

    ''' <summary>
    ''' Converts pulses to position. For example, with Pulse0 0.01, Offset 2 and Offset0 0.5, 1000
    ''' pulses gives 10 - 2 - 0.5 = 7.5.
    ''' </summary>
    Function CalcPos(Pulse As Integer) As Double
        Return Pulse * Pulse0 - Offset - Offset0
    End Function
    ''' <summary>
    ''' The conversion runs only when isObject accepts Speed. For example, 60 mm/min with Pulse0
    ''' 0.01 gives 1 mm/s, then 100 pulses/s, then 1/100*1000*1000 = 10000, which is sent as IPM
    ''' with 1.
    ''' </summary>
    Sub SetSpeed(Optional ByVal Speed As String = Nothing)
        IniSub()
        If isObject(Speed) Then
            Dim V As Double = Speed / 60 '(mm/min) -> (mm/sec)
            V = V / Pulse0 '(pulse/mm)
            V = CInt(1 / V * 1000 * 1000)
            Device.PortHID.Command("IPM", [Module], V, 1)
        End If
    End Sub
    ''' <summary>
    ''' The setter inverts CalcPos, so 7.5 with the values above gives (7.5+2+0.5)/0.01 = 1000
    ''' pulses. AbsMovePulse takes an Integer, so a fractional pulse count is rounded on the way in.
    ''' </summary>
    Public Property Position() As Double
        Get
            Return CalcPos(Pulse.GetPort())
        End Get
        Set(ByVal Value As Double)
            '[pulse]=([pos]+[o0]+[o1])/[p0)
            AbsMovePulse((Value + Offset + Offset0) / Pulse0)
        End Set
    End Property
    ''' <summary>
    ''' RPM moves relative to the current count, while APM in AbsMovePulse moves to an absolute
    ''' count.
    ''' </summary>
    Sub MovePulse(Pulse As Integer)
        Dim S As String = Device.PortHID.Command("RPM", [Module], Pulse)
    End Sub
    Sub AbsMovePulse(Pulse As Integer)
        Dim Count As Integer = Me.Pulse.GetPort()
        Dim S As String = Device.PortHID.Command("APM", [Module], Pulse)
    End Sub
    ''' <summary>
    ''' The default mode is 1; SideCircleOrigin uses mode 0.
    ''' </summary>
    Sub MoveOrigion(Optional Mode As Integer = 1)
        Device.PortHID.Command("OPM", [Module], Mode)
    End Sub
    ''' <summary>
    ''' The controller reports busy as a reply whose value is 1; any other reply counts as idle.
    ''' </summary>
    Function Busy() As Boolean
        Return Val(Device.PortHID.Command("BSY", [Module])) = 1
    End Function
    ''' <summary>
    ''' Blocks the caller, polling BSY with Sleep(0.01) between checks.
    ''' </summary>
    Sub BusyWait()
        Do While Busy()
            Sleep(0.01)
        Loop
    End Sub
    ''' <summary>
    ''' If the plus limit is active, the motor first steps +100 before the +600 move. It then runs
    ''' origin search mode 0, zeroes the pulse count, and moves to angle 0. Each step waits for the
    ''' previous move to finish.
    ''' </summary>
    Sub SideCircleOrigin()
        LimitP.Fix()
        If LimitP.GetPort() = 1 Then
            LimitP.Fix(0)
            Position = Position + 100
            BusyWait()
        End If
        LimitP.Fix()
        Position = Position + 600
        BusyWait()
        LimitP.Fix(0)
        MoveOrigion(0)
        BusyWait()
        Pulse.SetPort(0)
        MoveSideCircle(0)
        BusyWait()
    End Sub
    ''' <summary>
    ''' Only ever moves forward within the current or next 360 block. For example, Position 725
    ''' gives Circle 720 and Pos 5, so Angle 0 targets 1080 and Angle 90 targets 810. For Position
    ''' -30, Circle is -360 and Pos becomes 330, so Angle 0 targets 0.
    ''' </summary>
    Sub MoveSideCircle(Angle As Double)
        Dim Circle As Double = Math.Floor(Position / 360) * 360
        Dim Pos As Double = GetSideCircle()
        If Pos < 0 Then Pos += 360
        If Pos = Angle Then Exit Sub
        If Pos > Angle Then
            Position = Circle + 360 + Angle
        Else
            Position = Circle + Angle
        End If
    End Sub
    Function GetSideCircle() As Double
        ' Mod keeps the sign of Position, which MoveSideCircle corrects. Rounding to three
        ' decimals through Format lets the equality test with Angle match.
        Return Format(Position Mod 360, "0.000")
    End Function
    ''' <summary>
    ''' Returns Nothing when no limit is active. When both limits are active, the minus-limit
    ''' message replaces the plus-limit one. With PoleFlagA set, even a plus-limit error is cleared
    ''' and LimitM is not read.
    ''' </summary>
    Public Function CheckError() As String
        Dim ER As String = Nothing
        If LimitP.GetPort() = 1 Then
            ER = Resource.msg.errPulseMotorLimitP + "(" + Title + ")"
        End If
        If PoleFlagA Then
            ER = Nothing
        Else
            If LimitM.GetPort() = 1 Then ER = Resource.msg.errPulseMotorLimitM + "(" + Title + ")"
        End If

        Return ER
    End Function
#End Region
End Class
