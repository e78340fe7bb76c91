''' <summary>
''' Drives one motor axis through the machine's HID port object. The constructor takes the next
''' block of eight port numbers and the next module number from counters on PortHID, builds a cPort
''' for each port in the block, adds itself to Machine.Motor and sends the startup settings read
''' from the ini entry named after the motor. Position converts between a user coordinate and a
''' pulse count, with Pulse0 as the scale and Offset plus ParentOffset as the shift; setting it
''' sends an absolute move. SetToolBar builds a ToolStrip whose buttons run IniSub, a move command
''' and then BusyWait, while a timer polls the limit, origin and pulse inputs. The side-circle
''' methods treat Position as an angle and take it modulo 360.
''' </summary>
Public Class cMotor
    Public WithEvents Machine As cMachine3RD
    Public Active As Boolean
    Public Name As String
    Public Title As String
    Public Port As Integer
    Public [Module] As Integer

    Public WithEvents Pulse As cPort
    Public WithEvents PortM As cPort
    Public WithEvents PortP As cPort
    Public WithEvents OriginW As cPort
    Public WithEvents OriginS As cPort
    Public WithEvents LimitM As cPort
    Public WithEvents LimitP As cPort
    Public WithEvents Power As cPort

    Public PoleA As Boolean
    Public PoleB As Boolean
    Public ParentOffset As Double
    Public Offset As Double
    Public Pulse0 As Double
    Public InitFlag As Boolean
    ''' <summary>
    ''' MoveSideCircle skips the move when the requested angle equals this value; SideCircleOrigin
    ''' puts it back to -1 before its final move to angle 0.
    ''' </summary>
    Public PoleBPos As Double = -1


    Public Auto As Boolean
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
    Public WithEvents Timer As Timer = NewTimer(0.1, False)

    Public Counter As Integer
    Sub New(ByVal Device As cMachine3RD, ByVal Name As String, ByVal Title As String, Optional ByVal Active As Boolean = True, Optional ByVal Auto As Boolean = False)
        Me.Auto = Auto
        Machine = Device
        Me.Active = Active
        Me.Name = Name
        Me.Title = Title
        ' Each motor takes the current WorkPort and moves it on by 8, so motors built in turn get
        ' blocks that do not overlap (Port to Port+7). For example, a first motor at 0 takes 0–7
        ' and the next one starts at 8.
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

        Machine.Motor.Add(Me)

        ' [Module] must be set before IniSub runs, because the INM and IPM commands address it.
        [Module] = Device.PortHID.WorkModule
        Device.PortHID.WorkModule += 1
        IniSub()
        ' The pulse counter is zeroed after initialization, so the position starts at Offset plus
        ' ParentOffset.
        Pulse.SetPort(0)
    End Sub
    Sub IniSub()
        Dim IniTEMP2(), Inistr2, Inistr3 As String
        ' The comma-separated entry needs at least four fields: 0 and 1 go into INM, 2 becomes
        ' Offset, 3 becomes Pulse0, and any from 4 on are joined for IPM. With fewer than four
        ' fields the IniTEMP2(3) lookup throws.
        Inistr2 = Machine.GetIniFileXRD(Name, "")
        IniTEMP2 = Split(Inistr2, ",")
        ' The stored value is negated; a field of "12.5" gives an Offset of -12.5.
        Offset = -Val(IniTEMP2(2))
        Pulse0 = Val(IniTEMP2(3))

        Machine.PortHID.Command("INM", [Module], Port,
                                       CSV(500, 500, 1000, Trim(IniTEMP2(0)), Trim(IniTEMP2(1)), 0))

        Inistr3 = ""
        ' With exactly four fields the loop does not run, and IPM is sent the empty string.
        For ntemp = 4 To IniTEMP2.Length - 1
            Inistr3 = CSV(Inistr3, IniTEMP2(ntemp))
        Next

        Machine.PortHID.Command("IPM", [Module], Inistr3)

    End Sub


    ''' <summary>
    ''' Replaces the port at offset no within this motor's block, and only when the motor is Active.
    ''' A value of no outside 1–7 builds a cPort but assigns it to nothing.
    ''' </summary>
    Sub Item(ByVal no As Integer, ByVal Text As String, Optional ByVal Active As Boolean = True)
        If Me.Active = True Then
            Dim NewItem = New cPort(Machine, Text, Port + no, Active)
            Select Case no
                Case 1
                    PortM = NewItem
                Case 2
                    PortP = NewItem
                Case 3
                    OriginW = NewItem
                Case 4
                    OriginS = NewItem
                Case 5
                    LimitM = NewItem
                Case 6
                    LimitP = NewItem
                Case 7
                    Power = NewItem
            End Select
        End If
    End Sub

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
        ' The order of Items.Add sets the left-to-right layout of the bar.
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

        ' If the port reads 1, this changes Checked from False and raises CheckedChanged, which
        ' writes 1 back to the Power port.
        LinePower.Checked = Power.GetPort() = 1
        ' Polling starts only here, after every label the Tick handler writes has been created.
        Timer.Start()

    End Sub

    ''' <summary>
    ''' Stop is always set to the opposite of the other buttons, so it can be used only while a move
    ''' is running.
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
    ''' Each manual action first runs IniSub again, then sends its command and blocks in BusyWait
    ''' until the module is idle. Only this handler shows exceptions to the user.
    ''' </summary>
    Private Sub LineOrigin_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LineOrigin.Click
        LineEnable(False)
        Try
            IniSub()
            MoveOrigion()
            BusyWait()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, Title)
        End Try
        LineEnable(True)
    End Sub

    Private Sub LineCW_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LineMoveM.Click
        LineEnable(False)
        Try
            IniSub()
            ' Val returns 0 for non-numeric text, so bad input sends a zero-pulse relative move.
            ' The -M button negates the count.
            MovePulse(-Val(Me.LinePulse.Text))
            BusyWait()
        Catch ex As Exception

        End Try
        LineEnable(True)
    End Sub

    Private Sub LineCCW_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LineMoveP.Click
        LineEnable(False)
        Try
            IniSub()
            MovePulse(Val(Me.LinePulse.Text))
            BusyWait()
        Catch ex As Exception

        End Try
        LineEnable(True)
    End Sub

    Private Sub LinePower_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinePower.CheckedChanged
        Power.SetPort(IIf(LinePower.Checked, 1, 0))
    End Sub

    Private Sub LineGo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LineGo.Click
        LineEnable(False)
        IniSub()
        ' The setter turns the position into pulses. With Pulse0 0.01, Offset -12.5 and
        ' ParentOffset 0, a target of 10 gives (10+12.5)/0.01 = 2250 pulses.
        Position = Val(LinePos.Text)
        BusyWait()
        LineEnable(True)
    End Sub
   
    Private Sub Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer.Tick
        ' The timer is stopped while the handler runs, so a slow poll cannot overlap the next
        ' tick; it is started again at the end.
        Timer.Stop()

        ' The GetPort calls between SetComplex and GetComplex come back as one semicolon-separated
        ' reply. Its fields are read here in the same order as the calls: LimitM, LimitP, OriginW,
        ' OriginS, then Pulse.
        Machine.PortHID.SetComplex()
        LimitM.GetPort()
        LimitP.GetPort()
        OriginW.GetPort()
        OriginS.GetPort()
        Pulse.GetPort()
        Dim MInfo() As String = Split(Machine.PortHID.GetComplex(), ";")


        LineLimitM.Text = IIf(MInfo(0) = 1, "-L", "")
        LineLimitP.Text = IIf(MInfo(1) = 1, "+L", "")
        LineOriginWide.Text = IIf(MInfo(2) = 1, "O", "")
        LineOriginSlit.Text = IIf(MInfo(3) = 1, "S", "")
        LineNowPulse.Text = MInfo(4)
        ' Position does its own Pulse.GetPort read outside that bracket.
        LineNow.Text = Position
        Timer.Start()

    End Sub
    Private Sub LineStop_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LineStop.Click
        Machine.PortHID.Command("STP", [Module])
    End Sub

    Private Sub LineAuto_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LineAuto.Click

        ' Each prompt ends the action when it returns Nothing.
        Dim Start As String = InputBox2("0", "Start?", "Device3RD_AutoDrive_Start")
        If isNothing(Start) Then
            Exit Sub
        End If


        Dim Stops As String = InputBox2("1", "Stop?", "Device3RD_AutoDrive_Stop")
        If isNothing(Stops) Then
            Exit Sub
        End If


        Dim Repeat As String = InputBox2("1", "Repeat?", "Device3RD_AutoDrive_Repeat")
        If isNothing(Repeat) Then
            Exit Sub
        End If
        Dim strTEMP As String
        strTEMP = "Start:" & Start & vbCrLf
        strTEMP = strTEMP & "Stop:" & Stops & vbCrLf
        strTEMP = strTEMP & "Repeat:" & Repeat & vbCrLf

        If MsgBox(strTEMP, MsgBoxStyle.YesNo, "Auto Drive") = MsgBoxResult.Yes Then
            LineEnable(False)
            ' Start and stop are divided by Pulse0 to give pulses, with no offset applied. With
            ' Pulse0 0.01, a start of 0 and a stop of 1 become 0 and 100.
            Machine.PortHID.Command("EPM", [Module], Val(Start) / Pulse0, Val(Stops) / Pulse0, Val(Repeat))
            BusyWait()
            LineEnable(True)
        End If

    End Sub


    Sub [Stop]()
        Machine.PortHID.Command("STP", [Module])
    End Sub

    ''' <summary>
    ''' Inverse of the Position setter: 2250 pulses × 0.01 − 12.5 + 0 gives 10.
    ''' </summary>
    Function CalcPos(ByVal Pulse As Integer) As Double
        Return Pulse * Pulse0 + Offset + ParentOffset
    End Function

    ''' <summary>
    ''' IniSub runs first, so a speed given here replaces the IPM settings from the ini entry.
    ''' </summary>
    Sub SetSpeed(Optional ByVal Speed As String = Nothing)
        Dim T As Double
        IniSub()
        If isObject(Speed) Then
            ' Units per minute become units per second, then pulses per second, then a period in
            ' microseconds. A Speed of "60" with Pulse0 0.01 gives 1, then 100, then 10000.
            T = CDbl(Speed) / 60
            T = T / Pulse0
            T = CInt(1 / T * 1000 * 1000)
            Machine.PortHID.Command("IPM", [Module], T, "1")
        End If

    End Sub

    Property Position As Double
        Get
            Return CalcPos(Pulse.GetPort())
        End Get
        Set(ByVal Value As Double)
            AbsMovePulse((Value - Offset - ParentOffset) / Pulse0)
        End Set

    End Property
    Sub MovePulse(ByVal Pulse As Integer)
        Dim Msg As String
        Msg = Machine.PortHID.Command("RPM", [Module], Pulse)
    End Sub
    Sub AbsMovePulse(ByVal Pulse As Integer)
        Dim Msg As String
        Msg = Machine.PortHID.Command("APM", [Module], Pulse)
    End Sub

    Sub MoveOrigion(Optional ByVal Mode As Integer = 1)
        Machine.PortHID.Command("OPM", [Module], Mode)
    End Sub

    Function Busy() As Boolean
        ' Val parses the reply, so any reply other than a numeric 1 counts as idle.
        Return Val(Machine.PortHID.Command("BSY", [Module])) = 1
    End Function

    Sub BusyWait()
        ' Returns only once Busy reports false, checking every 0.01 through Machine.DoSleep.
        Do While Busy()
            Machine.DoSleep(0.01)
        Loop
    End Sub


    Sub SideCircleOrigin()
        ' Clearing PoleBPos makes sure the final MoveSideCircle(0) is not skipped.
        PoleBPos = -1
        LimitP.Fix()
        ' When the positive limit is already active, the axis first backs off by 100 before the
        ' 600 move and the mode-0 origin search.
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
        ' The counter is zeroed after the origin search, so angle 0 becomes the new reference.
        Pulse.SetPort(0)
        MoveSideCircle(0)
        BusyWait()
    End Sub

    Sub MoveSideCircle(ByVal Angle As Double)

        ' BaseAngle is the start of the current turn. With Position 725 it is 720, and
        ' GetSideCircle gives 5.
        Dim BaseAngle As Double = Math.Floor(Position / 360&) * 360&
        Dim NowPOS As Double = Math.Abs(GetSideCircle())

        If PoleBPos <> Angle Then

            PoleBPos = Angle
            Machine.PortHID.SetComplex()
            Machine.SCSync.SetPort(1)
            ' Targets are always at or beyond the current turn's start, so the axis only moves
            ' forward. From 725, angle 90 goes to 810, but angle 3 (below 5) goes to 720+360+3 =
            ' 1083.
            If NowPOS > Angle Then
                Position = BaseAngle + 360& + Angle
            Else
                Position = BaseAngle + Angle
            End If
            Machine.PortHID.GetComplex()
        End If

    End Sub
    Function GetSideCircle() As Double
        ' Format rounds to three decimals as a string, which is then converted back to Double for
        ' the return.
        Return Format(Position Mod 360, "0.000")
    End Function

    Function CheckError() As String

        ' When PoleB is set, no limit is checked at all.
        If PoleB = True Then
            Return Nothing
        End If


        CheckError = Nothing
        If LimitP.GetPort() = 1 Then
            CheckError = msg.ErrLimitU & "(" & Title & ")"
        End If
        ' While InitFlag is set, only the upper limit is reported. Otherwise an active lower limit
        ' replaces the upper-limit message when both are active.
        If InitFlag Then
            Return CheckError
        End If
        If LimitM.GetPort() = 1 Then
            CheckError = msg.ErrLimitL & "(" & Title & ")"
        End If

    End Function


End Class
