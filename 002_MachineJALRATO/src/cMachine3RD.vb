''' <summary>
''' Controls a two-axis goniometer, two pole motors and a generator (XG) through a HID port object,
''' and builds all of its ports and motors only when CheckHID finds that device. Setup3RD creates
''' the ports and then the motors, may pin inputs for simulation, reads a four-bit code that chooses
''' the XG limits in the ini file, and sends the board its monitoring commands. Request reads every
''' status input in one batched exchange, and CheckError turns those flags into exceptions, cutting
''' motor power on a fault. SetXG ramps voltage and current one unit at a time and then checks the
''' monitored values. The move methods often wrap several port writes or reads between SetComplex
''' and GetComplex so that they go out together.
''' </summary>
Public Class cMachine3RD
    Inherits cMachinePHA
    'Flag
    Public InitialzeFlag As Boolean = True
    Public InitGonioFlag As Boolean = True
    Public InitPoleFlag As Boolean = True
    ''' <summary>
    ''' Set to True at creation and cleared on the first MovePole, so the first pole move always
    ''' homes PoleA. RaiseShowError does not set it again.
    ''' </summary>
    Public InitPoleAFlag As Boolean = True
    'Status
    Public stInterlock As Boolean
    Public stPanel1 As Boolean
    Public stPanel2 As Boolean
    Public stPanel3 As Boolean
    Public stPanel4 As Boolean
    Public stXGError As Boolean
    Public stEMButton As Boolean
    Public stWaterTemp As Boolean
    Public stWaterFlow As Boolean
    Public stSampleLock As Boolean
    Public stTempValue As String
    Public stFlowValue As String
    ''' <summary>
    ''' Flow amount per counted unit, set in SetSystem3RD. MakeWaterFlow multiplies valFlowCount by
    ''' it.
    ''' </summary>
    Public FlowChange As Double
    Public FlowTime As Integer
    'XG Value
    Public XGFlag As Boolean
    Public XGCode As String
    ''' <summary>
    ''' Full-scale values used to scale between the 0..1023 port range and kV/mA. Index 1 holds the
    ''' minimums and index 2 the maximums that CheckXG enforces.
    ''' </summary>
    Public XGVoltage0 As Double
    Public XGVoltage1 As Double
    Public XGVoltage2 As Double
    Public XGCurrent0 As Double
    Public XGCurrent1 As Double
    Public XGCurrent2 As Double
    Public XGPower As Double
    ''' <summary>
    ''' Raw counts taken from the last batched Request read. GetXG and MakeWaterTemp convert them.
    ''' </summary>
    Public valVoltage As Integer
    Public valCurrent As Integer
    Public valTempCount As Integer
    Public valFlowCount As Integer
    Public valTempError As Integer
    Public valFlowError As Integer
    Public valXGMonitor As Boolean
    Public valXGSwitch As Boolean
    'Format
    Public TempFormat As String = "0"
    Public FlowFormat As String = "0.0"
    '====================================================================================================
    'Initialze
    '====================================================================================================
    'Port
    Public Port As New List(Of cPort)
    'Motor
    Public Motor As New List(Of cMotor)
    'Active
    Public ActivePHA As Boolean = PortPHA.Active
    ''' <summary>
    ''' Field initializers run before the body of Sub New, so both flags are known when the
    ''' constructor decides whether to call Setup3RD.
    ''' </summary>
    Public Active3RD As Boolean = cPortHID.CheckHID(10011, &HD002)
    Public ActiveTRY As Boolean = cPortHID.CheckHID(10011, &HD003)
    ''' <summary>
    ''' When True, CheckInterlock skips the XG error, water temperature and water flow checks.
    ''' </summary>
    Public CancelWaterError As Boolean
    '====================================================================================================
    'Constructor
    '====================================================================================================
    Sub New()
        ' Without the HID device, no ports or motors are created, and Request then reports fixed
        ' values instead.
        If Active3RD Then
            Setup3RD()
        End If
    End Sub

    '====================================================================================================
    'Port
    '====================================================================================================
    'HID3RD
    Public WithEvents PortHID As cPortZALDEFEN
    Sub Setup3RD()
        'Port
        PortHID = New cPortHID(10011, &HD002)
        If isObject(PortHID) Then
            PortHID.Status = -1
        End If
        ' The order matters. SetMotor3RD and SetDebug3RD use objects built earlier, and
        ' SetSystem3RD sends the port numbers of ports created in SetPort3RD.
        SetPort3RD()
        SetMotor3RD()
        SetDebug3RD()
        SetSystem3RD()
        If PortHID.Status = 0 Then
            PortHID.Reset()
        Else
            ' Reads back the present XG and goniometer values into the machine's fields.
            Call GetXG(Voltage, Current)
            ThetaS = Format(ThetaSMotor.Position, "0.000")
            ThetaD = Format(ThetaDMotor.Position, "0.000")
        End If
        Dim XGCode, Data() As String
        Dim bo0, bo1, bo2, bo3 As Integer
        ' The four PB inputs are joined as digits. The simulated values 1,0,1,0 from SetDebug3RD
        ' give XGCode "1010" and the ini key "XG1010".
        bo0 = PB0.GetPort
        XGCode = bo0.ToString
        bo1 = PB1.GetPort
        XGCode = XGCode & bo1.ToString
        bo2 = PB2.GetPort
        XGCode = XGCode & bo2.ToString
        bo3 = PB3.GetPort
        XGCode = XGCode & bo3.ToString
        PoleDoor.SetPort(0)

        PortHID.Status = 0
        'Update
        Data = Split(GetIniFileXRD("XG" & XGCode, ""), ",")
        Me.XGCode = XGCode
        XGVoltage1 = Data(0)
        XGCurrent1 = Data(1)
        XGVoltage2 = Data(2)
        XGCurrent2 = Data(3)
        XGPower = Data(4)
        XGVoltage0 = Data(5)
        XGCurrent0 = Val(Data(6))
    End Sub
    '3RD
    Public WithEvents ErrorCount As cPort
    Public WithEvents ErrorPort1 As cPort
    Public WithEvents ErrorTime1 As cPort
    Public WithEvents ErrorPort2 As cPort
    Public WithEvents ErrorTime2 As cPort
    Public WithEvents StopButton As cPort
    Public WithEvents Interlock As cPort
    Public WithEvents Door0 As cPort
    Public WithEvents DoorL As cPort
    Public WithEvents DoorR As cPort
    Public WithEvents Door1 As cPort
    Public WithEvents XGError As cPort
    Public WithEvents TempValue As cPort
    Public WithEvents TempCheck As cPort
    Public WithEvents TempError As cPort
    Public WithEvents FlowStatus As cPort
    Public WithEvents FlowCounter As cPort
    Public WithEvents FlowValue0 As cPort
    Public WithEvents FlowValue As cPort
    Public WithEvents FlowCheck As cPort
    Public WithEvents FlowError As cPort
    Public WithEvents PB0 As cPort
    Public WithEvents PB1 As cPort
    Public WithEvents PB2 As cPort
    Public WithEvents PB3 As cPort
    Public WithEvents XGSwitch As cPort
    Public WithEvents XGStatus As cPort
    Public WithEvents VMon As cPort
    Public WithEvents CMon As cPort
    Public WithEvents VOut As cPort
    Public WithEvents COut As cPort
    Public WithEvents Alarm As cPort
    Public WithEvents XGReset As cPort
    Public WithEvents BuzzerPort As cPort
    Public WithEvents SCSync As cPort
    Public WithEvents PoleSample As cPort
    Public WithEvents PoleCounter As cPort
    Public WithEvents PoleDoor As cPort
    'Enter Setup3RD
    Public Sub SetPort3RD()
        'Goniometer
        ErrorCount = New cPort(Me, "", -1, True)
        ErrorPort1 = New cPort(Me, "", -1, True)
        ErrorTime1 = New cPort(Me, "", -1, True)
        ErrorPort2 = New cPort(Me, "", -1, True)
        ErrorTime2 = New cPort(Me, "", -1, True)
        'Output Port
        StopButton = New cPort(Me, "0,1,0xFFFF41,0x04", -1, True)
        Interlock = New cPort(Me, "1,2,0xFFFBA4,0x40,0xFFFBA8,1", -1, True)
        '3rd
        Door0 = New cPort(Me, "0,1,0xFFFF4E,0x01", -1, False)
        DoorL = New cPort(Me, "0,1,0xFFFF4E,0x02", -1, True)
        DoorR = New cPort(Me, "0,1,0xFFFF4E,0x04", -1, True)
        Door1 = New cPort(Me, "0,1,0xFFFF4E,0x08", -1, False)
        XGError = New cPort(Me, "0,1,0xFFFF41,0x02", -1, True)
        TempValue = New cPort(Me, "0,3,0xFFFF96,0xFFFFA0,3", -1, True)
        TempCheck = New cPort(Me, "", -1, True)
        TempError = New cPort(Me, "", -1, True)
        FlowStatus = New cPort(Me, "0,1,0xFFFF41,0x08", -1, True)
        FlowCounter = New cPort(Me, "", -1, True)
        FlowValue0 = New cPort(Me, "", -1, True)
        FlowValue = New cPort(Me, "", -1, True)
        FlowCheck = New cPort(Me, "", -1, True)
        FlowError = New cPort(Me, "", -1, True)
        PB0 = New cPort(Me, "0,1,0xFFFF4A,0x01,1", -1, True)
        PB1 = New cPort(Me, "0,1,0xFFFF4A,0x02,1", -1, True)
        PB2 = New cPort(Me, "0,1,0xFFFF4A,0x04,1", -1, True)
        PB3 = New cPort(Me, "0,1,0xFFFF4A,0x08,1", -1, True)
        '3rd XG
        XGSwitch = New cPort(Me, "0,2,0xFFFBA4,0x80,0xFFFBA8", -1, True)
        XGStatus = New cPort(Me, "0,1,0xFFFF41,0x01", -1, True)
        VMon = New cPort(Me, "0,3,0xFFFF90,0xFFFFA0,0", -1, True)
        CMon = New cPort(Me, "0,3,0xFFFF92,0xFFFFA0,1", -1, True)
        VOut = New cPort(Me, "0,4,0xFFFF68,0xFFFF6A,0x40", -1, True)
        COut = New cPort(Me, "0,4,0xFFFF69,0xFFFF6A,0x80", -1, True)
        Alarm = New cPort(Me, "0,2,0xFFFF5D,0x10,0xFFFB8D", -1, True)
        XGReset = New cPort(Me, "0,2,0xFFFF5D,0x20,0xFFFB8D", -1, True)
        BuzzerPort = New cPort(Me, "0,2,0xFFFF5D,0x40,0xFFFB8D", -1, True)
        SCSync = New cPort(Me, "0,2,0xFFFF5D,0x80,0xFFFB8D", -1, True)
        'Sample
        PoleSample = New cPort(Me, "0,1,0xFFFBA1,0x02", -1, True)
        PoleCounter = New cPort(Me, "", -1, True)
        PoleDoor = New cPort(Me, "0,2,0xFFFBA5,0x04,0xFFFBA9", -1, True)
    End Sub
    'Motor
    Public WithEvents ThetaSMotor As cMotor
    Public WithEvents ThetaDMotor As cMotor
    Public WithEvents PoleAMotor As cMotor
    Public WithEvents PoleBMotor As cMotor
    'Enter3RD
    Public Sub SetMotor3RD()
        'Goniometer
        ThetaSMotor = New cMotor(Me, "ThetaS", "θS", True, True)
        With ThetaSMotor
            .Item(1, "0,2,0xFFFF5C,0x02,0xFFFB8C", True)
            .Item(2, "0,2,0xFFFF5C,0x01,0xFFFB8C", True)
            .Item(3, "0,1,0xFFFF41,0x10,1", True)
            .Item(4, "0,1,0xFFFF41,0x20", True)
            .Item(5, "0,1,0xFFFF41,0x40,1", True)
            .Item(6, "0,1,0xFFFF41,0x80,1", True)
            .Item(7, "1,2,0xFFFBA4,0x01,0xFFFBA8,1", True)
        End With
        ThetaDMotor = New cMotor(Me, "ThetaD", "θD", True, True)
        With ThetaDMotor
            .Item(1, "0,2,0xFFFF5C,0x04,0xFFFB8C", True)
            .Item(2, "0,2,0xFFFF5C,0x08,0xFFFB8C", True)
            .Item(3, "0,1,0xFFFF49,0x01,1", True)
            .Item(4, "0,1,0xFFFF49,0x02", True)
            .Item(5, "0,1,0xFFFF49,0x04,1", True)
            .Item(6, "0,1,0xFFFF49,0x08,1", True)
            .Item(7, "1,2,0xFFFBA4,0x02,0xFFFBA8,1", True)
        End With
        'Sample
        PoleAMotor = New cMotor(Me, "PoleA", "α", True, False)
        With PoleAMotor
            .PoleA = True
            .Item(1, "0,2,0xFFFF5C,0x40,0xFFFB8C", True)
            .Item(2, "0,2,0xFFFF5C,0x80,0xFFFB8C", True)
            .Item(3, "0,1,0xFFFF49,0x10", True)
            .Item(5, "0,1,0xFFFF49,0x10", True)
            .Item(6, "0,1,0xFFFF49,0x20", True)
            .Item(7, "1,2,0xFFFBA4,0x08,0xFFFBA8,1", True)
        End With
        PoleBMotor = New cMotor(Me, "PoleB", "β", True, False)
        With PoleBMotor
            .PoleB = True
            .Item(1, "0,2,0xFFFF5D,0x02,0xFFFB8D", True)
            .Item(2, "0,2,0xFFFF5D,0x01,0xFFFB8D", True)
            .Item(6, "0,1,0xFFFF49,0x40", True)
            .Item(7, "1,2,0xFFFBA4,0x10,0xFFFBA8,1", True)
        End With
        ' PoleB's plus limit is pinned to 0 whether or not simulation is on.
        PoleBMotor.LimitP.Fix(0)
    End Sub
    'Check
    Public Sub SetDebug3RD()
        ' Simulation applies only when the device answers "SIM" with "OK". It pins limits, doors,
        ' buttons and code bits to fixed values and sets DebugMode, which SetXG and MovePole read
        ' to skip hardware checks.
        If PortHID.Command("SIM") = "OK" Then
            TempCheck.Fix(0)
            FlowCheck.Fix(0)
            ThetaSMotor.LimitM.Fix(0)
            ThetaSMotor.LimitP.Fix(0)
            ThetaDMotor.LimitM.Fix(0)
            ThetaDMotor.LimitP.Fix(0)
            PoleAMotor.LimitM.Fix(0)
            PoleAMotor.LimitP.Fix(0)
            PoleBMotor.LimitM.Fix(0)
            PoleBMotor.LimitP.Fix(0)
            PB0.Fix(1)
            PB1.Fix(0)
            PB2.Fix(1)
            PB3.Fix(0)
            StopButton.Fix(0)
            Door0.Fix(0)
            DoorL.Fix(0)
            DoorR.Fix(0)
            Door1.Fix(0)
            PoleSample.Fix(0)
            XGError.Fix(0)
            DebugMode = True
        End If
    End Sub
    Public Sub SetSystem3RD()
        ' WaterLimit is read as three numbers. Item 0 is a temperature, item 1 a flow threshold
        ' and item 2 is used to derive FlowChange.
        Dim Data() As String = Split(GetIniFileXRD("WaterLimit", ""), ",")
        'Set Software Flow Switch
        Dim Repeat, Count As Integer
        FlowTime = 1000
        Repeat = 10
        ' With FlowTime 1000 and Repeat 10, this reduces to Data(2)*0.006. For example,
        ' Data(2)=1000 gives FlowChange 6.
        FlowChange = Data(2) * 60 / (FlowTime / 1000) / 1000 / Repeat
        ' This gives the threshold in flow counts. Data(1)=12 with FlowChange 6 gives Count 2, and
        ' MakeWaterFlow turns 2 counts back into "12.0".
        Count = Data(1) / FlowChange
        Dim ValueTemp As Double = Data(0)
        ' ValueTemp is passed ByRef, so MakeWaterTemp replaces the temperature with a CalcLine
        ' value before it is negated and sent with LCC below.
        MakeWaterTemp(ValueTemp)
        'Set Flow Flag
        PortHID.Command("PWR")
        PortHID.Command("PCC", FlowStatus.Port)
        PortHID.Command("PCC", PoleSample.Port, 1)
        ' FlowTime and Repeat are sent to the board and are also the values used in the FlowChange
        ' formula above. Changing one without the other breaks the flow reading.
        PortHID.Command("TCC", FlowCounter.Port, FlowTime)
        PortHID.Command("SMC", FlowValue.Port, FlowValue0.Port, FlowTime, Repeat)
        PortHID.Command("LCC", FlowValue.Port, -Count)
        PortHID.Command("LCC", TempValue.Port, -ValueTemp)
        PortHID.Command("ILC", Interlock.Port, XGSwitch.Port, FlowCheck.Port, TempCheck.Port, StopButton.Port, XGError.Port, Door0.Port, DoorL.Port, DoorR.Port, Door1.Port, PoleSample.Port)
        PortHID.Command("ELC", ErrorCount.Port, StopButton.Port)
        PortHID.Command("ARC", 0, Alarm.Port, BuzzerPort.Port, StopButton.Port, XGSwitch.Port, Interlock.Port, StopButton.Port)
    End Sub
    Public Overrides Function NewSequence() As cSequence
        'Sequence
        Return New cSequence3RD(Me)
    End Function

    '====================================================================================================
    'Check
    '====================================================================================================
    Public Overrides Sub Check(Optional ByVal Voltage As String = Nothing, Optional ByVal Current As String = Nothing, Optional ByVal ThetaS As String = Nothing, Optional ByVal ThetaD As String = Nothing, Optional ByVal PoleA As String = Nothing, Optional ByVal PoleB As String = Nothing)
        ' CheckError may throw before any argument is checked, so a fault on the machine blocks
        ' every requested action.
        MyBase.Check(Voltage, Current, ThetaS, ThetaD, PoleA, PoleB)
        'Check Error
        CheckError()
        Dim MinAngle, MaxAngle As Double
        With Me
            'Check XG
            If isObject(Voltage) And isObject(Current) Then
                If Val(Voltage) <> 0 And Val(Current) <> 0 Then .CheckXG(Voltage, Current)
            End If
            'Check Gonio
            MinAngle = GetSystemValue("Machine.XRD.MinAngle", -5)
            MaxAngle = GetSystemValue("Machine.XRD.MaxAngle", 75)
            If isObject(ThetaS) Then
                If RangeCheck(MinAngle, CDbl(ThetaS), MaxAngle) Then
                    Throw New Exception(msg.errRangeOutThetaS & ThetaS)
                End If
            End If
            If isObject(ThetaD) Then
                If RangeCheck(MinAngle, CDbl(ThetaD), MaxAngle) Then
                    Throw New Exception(msg.errRangeOutThetaD & ThetaD)
                End If
            End If
        End With
    End Sub
    Public Overrides Sub Request()
        ' Without the device, every status flag reads healthy and every count is 10, so CheckError
        ' raises nothing beyond the board check.
        If Not Active3RD Then
            'System
            stInterlock = True
            stPanel1 = True
            stPanel2 = True
            stPanel3 = True
            stPanel4 = True
            stXGError = True
            stEMButton = True
            stWaterTemp = True
            stWaterFlow = True
            valXGMonitor = True
            valXGSwitch = True
            stSampleLock = True
            'Voltage
            valVoltage = 10
            valCurrent = 10
            valTempCount = 10
            valFlowCount = 10
            valTempError = 10
            valFlowError = 10
            stTempValue = Format(10, TempFormat)
            stFlowValue = Format(10, FlowFormat)
            'Status
            RaiseShowStatus()
        Else
            'Get Value
            PortHID.SetComplex()
            Interlock.GetPort()
            Door0.GetPort()
            DoorL.GetPort()
            DoorR.GetPort()
            Door1.GetPort()
            XGError.GetPort()
            StopButton.GetPort()
            TempCheck.GetPort()
            FlowCheck.GetPort()
            XGStatus.GetPort()
            XGSwitch.GetPort()
            PoleSample.GetPort()
            VMon.GetPort()
            CMon.GetPort()
            TempValue.GetPort()
            FlowValue.GetPort()
            TempError.GetPort()
            FlowError.GetPort()
            Try
                'Status3RD
                Dim Output() As String
                Output = Split(PortHID.GetComplex(), ";")
                ' A one-field reply leaves the sub at once, which also skips the CheckError call
                ' at the end.
                If Output.Length = 1 Then Exit Sub
                ' Most inputs count as healthy when the raw value is 0. The four door inputs
                ' become stPanel1..4, and StopButton becomes stEMButton.
                stInterlock = CBool(Output(0) = 0)
                stPanel1 = CBool(Output(1) = 0)
                stPanel2 = CBool(Output(2) = 0)
                stPanel3 = CBool(Output(3) = 0)
                stPanel4 = CBool(Output(4) = 0)
                stXGError = CBool(Output(5) = 0)
                stEMButton = CBool(Output(6) = 0)
                stWaterTemp = CBool(Output(7) = 0)
                stWaterFlow = CBool(Output(8) = 0)
                ' These two are the reverse of the others: XGStatus and XGSwitch count as on when
                ' the raw value is 1.
                valXGMonitor = CBool(Output(9) = 1)
                valXGSwitch = CBool(Output(10) = 1)
                stSampleLock = CBool(Output(11) = 0)
                ' Fields 12..17 are the raw VMon, CMon, TempValue, FlowValue, TempError and
                ' FlowError counts, in the read order above.
                valVoltage = Val(Output(12))
                valCurrent = Val(Output(13))
                valTempCount = Val(Output(14))
                valFlowCount = Val(Output(15))
                valTempError = Val(Output(16))
                valFlowError = Val(Output(17))

                ' MakeWaterTemp is called here only for its return value, which it derives from
                ' valTempCount. The argument 0 matches the first table row, so the ByRef
                ' conversion only changes a throwaway value.
                stTempValue = Format(Val(MakeWaterTemp(0)), TempFormat)
                stFlowValue = Format(Val(MakeWaterFlow), FlowFormat)
                RaiseShowStatus()
            Catch ex As Exception
                RaiseShowError(ex.Message)
            End Try
        End If
        ' Errors are reported through RaiseShowError instead of being thrown, so a polling caller
        ' keeps running.
        Try

            'Error
            CheckError()
        Catch ex As Exception
            RaiseShowError(ex.Message)
        End Try
    End Sub
    'Check Error
    Public Sub CheckError()
        'Board
        If Not ActivePHA Then Throw New Exception(msg.errNotMachineBoard)
        If Active3RD Then
            Dim Message As String = Nothing
            'Stop
            If XGFlag Then
                If Not XGMonitor() Then
                    Message = CheckInterlock()
                    If Message <> "" Then GoTo L1
                End If
            End If
            ' The emergency button takes priority over motor errors. Otherwise the first motor
            ' that reports a non-empty error stops the search.
            If Not stEMButton Then
                Message = msg.errEMButton3RD
            Else
                Dim MotorClass As cMotor
                For Each MotorClass In Motor
                    Message = MotorClass.CheckError
                    If Message <> "" Then
                        GoTo L1
                    End If
                Next
            End If
L1:
            ' The status goes to -2 and motor power is cut only while PortHID.Status is above 0,
            ' so a repeated fault does not switch the motors off again.
            If Message <> "" And PortHID.Status > 0 Then
                PortHID.Status = -2
                MotorPower(False)
            End If
            ' Only the stored Voltage and Current fields are zeroed here. VOut and COut are not
            ' written.
            If Message <> "" Then
                Voltage = 0
                Current = 0
            End If
            If isObject(Message) Then Throw New Exception(Message)
        End If
    End Sub
    ''' <summary>
    ''' Each failing check overwrites the message, so the last one wins. Sample lock has the highest
    ''' priority, then flow, temperature, XG error, panel 3 and panel 2. An empty string means no
    ''' fault.
    ''' </summary>
    Public Function CheckInterlock() As String
        Dim Message As String = ""
        With Me
            If Not .stPanel2 Then
                Message = msg.errPanel23RD
            End If
            If Not .stPanel3 Then
                Message = msg.errPanel33RD
            End If
            If Not CancelWaterError Then
                If Not .stXGError Then
                    Message = msg.errXGError3RD
                End If
                If Not .stWaterTemp Then
                    Message = msg.errTempCheck3RD
                End If
                If Not .stWaterFlow Then
                    Message = msg.errFlowCheck3RD
                End If
            End If
            If Not .stSampleLock Then
                Message = msg.errSampleLock3RD
            End If
        End With
        Return Message
    End Function
    'Temp
    Public Function MakeWaterFlow() As String
        ' Converts the raw flow count into flow using the factor from SetSystem3RD. For example, 2
        ' counts × 6 gives "12.0".
        Return Format(valFlowCount * FlowChange, "0.0")
    End Function
    ''' <summary>
    ''' The table's first column rises from 10 to 50 in steps of 1, and its second column falls. The
    ''' first half converts the ByRef Value; the second half derives a temperature from
    ''' valTempCount.
    ''' </summary>
    Public Function MakeWaterTemp(ByRef Value As Double) As String
        'Enter Code
        Static dataWaterTemp As Double(,) = New Double(,) {{10, 1.349}, {11, 1.315}, {12, 1.282}, {13, 1.25}, {14, 1.218}, {15, 1.187}, _
            {16, 1.156}, {17, 1.126}, {18, 1.096}, {19, 1.067}, {20, 1.039}, {21, 1.011}, _
            {22, 0.984}, {23, 0.957}, {24, 0.931}, {25, 0.906}, {26, 0.881}, {27, 0.857}, _
            {28, 0.834}, {29, 0.811}, {30, 0.788}, {31, 0.766}, {32, 0.745}, {33, 0.724}, _
            {34, 0.704}, {35, 0.684}, {36, 0.665}, {37, 0.647}, {38, 0.629}, {39, 0.611}, _
            {40, 0.594}, {41, 0.577}, {42, 0.561}, {43, 0.546}, {44, 0.53}, {45, 0.516}, _
            {46, 0.501}, {47, 0.487}, {48, 0.474}, {49, 0.461}, {50, 0.448}}
        'LCC
        Dim Index As Integer
        For Index = 0 To dataWaterTemp.GetLength(0) - 1
            ' This picks the first row whose first column is at least Value. Value 20 picks {20,
            ' 1.039}. Values above 50 match no row and leave Value unchanged.
            If dataWaterTemp(Index, 0) >= Value Then
                Value = CalcLine(0, 0, 3.3, 1023, dataWaterTemp(Index, 1))
                Exit For
            End If
        Next
        ' The raw count is passed through CalcLine with the 0..1023 and 0..3.3 endpoints, which
        ' are the reverse of those used above.
        Dim VoltageTemp As Double = CalcLine(0, 0, 1023, 3.3, valTempCount)
        ' A result below the last row's 0.448 returns -1. Scanning down from the last row then
        ' returns the highest first-column entry whose second column is still above the result.
        ' For example, 1.0 returns 21, and 1.349 or more returns 1000.
        If VoltageTemp < dataWaterTemp(dataWaterTemp.GetLength(0) - 1, 1) Then Return -1
        For I As Integer = dataWaterTemp.GetLength(0) - 1 To 0 Step -1
            If VoltageTemp < dataWaterTemp(I, 1) Then Return dataWaterTemp(I, 0)
        Next
        Return 1000
    End Function
    '====================================================================================================
    'Power
    '====================================================================================================
    'Check
    Public Sub CheckXG(ByVal Voltage As String, Current As String)
        ' The string arguments are converted to numbers for each comparison. Both must be inside
        ' the minimum and maximum set by the XG ini entry.
        If Voltage < XGVoltage1 Then Throw New Exception(msg.ErrVoltageMin)
        If Voltage > XGVoltage2 Then Throw New Exception(msg.ErrVoltageMax)
        If Current < XGCurrent1 Then Throw New Exception(msg.ErrCurrentMin)
        If Current > XGCurrent2 Then Throw New Exception(msg.ErrCurrentMax)
        ' The product is checked as well. For example, 40 and 30 give 1200, which throws if
        ' XGPower is less than that.
        If Voltage * Current > XGPower Then Throw New Exception(msg.ErrorPower & "(" & XGPower & "W)")
    End Sub
    'Value
    'Output
    Public Overrides Sub SetXG(ByVal Voltage As String, ByVal Current As String, ByVal Target As String)
        MyBase.SetXG(Voltage, Current, Target)
        With Me
            ' Asking for the voltage and current already set does nothing.
            If .Voltage = Voltage And .Current = Current Then
            Else
                If Voltage <> 0 Then
                    XGFlag = True
                    ' When the switch reads off, the outputs start at the minimums, the XG is
                    ' switched on and the code waits 3 seconds before ramping.
                    If XGSwitch.GetPort = 0 Then
                        SetVoltage(XGVoltage1)
                        SetCurrent(XGCurrent1)
                        SwitchXG(True)
                        Status("XG ON")
                        DoSleep(3)
                    End If
                    ' When voltage goes up, it is ramped before the current. When it goes down,
                    ' the current is changed first and the second ChangeVoltage lowers the voltage
                    ' afterwards. Running both calls is harmless because ChangeVoltage does
                    ' nothing at its target.
                    If .Voltage < Voltage Then
                        ChangeVoltage(Voltage)
                    End If
                    ChangeCurrent(Current)
                    ChangeVoltage(Voltage)
                    'XG Stable
                    DoSleep(5)
                    Dim XGMonitorVoltage, XGMonitorCurrent As Double
                    GetXGMonitor(XGMonitorVoltage, XGMonitorCurrent)
                    If Not DebugMode Then
                        ' Outside DebugMode, each monitored value must fall within ±5% after 5
                        ' seconds. A 40 kV request accepts 38..42.
                        If RangeCheck(Voltage * 0.95, XGMonitorVoltage, Voltage * 1.05) Or RangeCheck(Current * 0.95, XGMonitorCurrent, Current * 1.05) Then
                            Throw New Exception(msg.errXrayMonitor3RD & "(" & CSV(XGMonitorVoltage, XGMonitorCurrent) & ")")
                        End If
                    End If
                ' Turning off ramps down to the minimums before switching off, then writes zero
                ' outputs. A zero request while already at zero does nothing.
                ElseIf .Voltage <> 0 Then
                    Status("XG OFF")
                    XGFlag = False
                    ChangeCurrent(XGCurrent1)
                    ChangeVoltage(XGVoltage1)
                    SwitchXG(False)
                    SetCurrent(0)
                    SetVoltage(0)
                End If
                Status("")
            End If
        End With
    End Sub
    'Stable
    Public Sub ChangeVoltage(ByVal Voltage As Double)
        ' The target is rounded, and the ramp moves in steps of 1. Going from 20 to 40 calls
        ' SetVoltage for each of 20..40, waiting 0.5 s per step while the monitor reports on.
        Voltage = CInt(Voltage)
        With Me
            If .Voltage = Voltage Then
                'Nothing
            ElseIf .Voltage < Voltage Then
                Dim VoltageI, VoltageF As Integer
                VoltageI = .Voltage
                VoltageF = Voltage
                For I As Integer = VoltageI To VoltageF
                    SetVoltage(I)
                    Status("XG " & .Voltage & "kV " & .Current & "mA")
                    ' Cancel aborts the ramp with an empty-message exception and leaves the output
                    ' at the step reached.
                    If Cancel() Then Throw New Exception("")
                    If XGMonitor() Then DoSleep(0.5)
                Next
            Else
                Dim VoltageI, VoltageF As Integer
                VoltageI = .Voltage
                VoltageF = Voltage
                For I As Integer = VoltageI To VoltageF Step -1
                    SetVoltage(I)
                    Status("XG " & .Voltage & "kV " & .Current & "mA")
                    If Cancel() Then Throw New Exception("")
                    If XGMonitor() Then DoSleep(0.5)
                Next

            End If
        End With
    End Sub
    Public Sub ChangeCurrent(ByVal Current As Double)
        ' Works the same way as ChangeVoltage, but ramps the current output.
        Current = CInt(Current)
        With Me
            If .Current = Current Then
            ElseIf .Current < Current Then
                Dim CurrentI, CurrentF As Integer
                CurrentI = .Current
                CurrentF = Current
                For I As Integer = CurrentI To CurrentF
                    SetCurrent(I)
                    Status("XG " & .Voltage & "kV " & .Current & "mA")
                    If Cancel() Then Throw New Exception("")
                    If XGMonitor() Then DoSleep(0.5)
                Next
            Else
                Dim CurrentI, CurrentF As Integer
                CurrentI = .Current
                CurrentF = Current
                For I As Integer = CurrentI To CurrentF Step -1
                    SetCurrent(I)
                    Status("XG " & .Voltage & "kV " & .Current & "mA")
                    If Cancel() Then Throw New Exception("")
                    If XGMonitor() Then DoSleep(0.5)
                Next
            End If
        End With
    End Sub
    Public Sub SetVoltage(ByVal Voltage As Double)
        Me.Voltage = Voltage
        ' XGVoltage0 maps to port value 1023. For example, 30 with full scale 60 sends 511.5 to
        ' SetPort.
        Me.VOut.SetPort(1023 * Voltage / XGVoltage0)
        RaiseShowStatus()
    End Sub
    Public Sub SetCurrent(ByVal Current As Double)
        Me.Current = Current
        ' Current is scaled the same way against XGCurrent0.
        Me.COut.SetPort(1023 * Current / XGCurrent0)
        RaiseShowStatus()
    End Sub
    'IO
    Public Sub SwitchXG(ByVal Flag As Boolean)
        ' Both ports are written so that the command and the status output stay in step.
        XGSwitch.SetPort(IIf(Flag, 1, 0))
        XGStatus.SetPort(IIf(Flag, 1, 0))
    End Sub
    'Monitor
    Public Sub GetXGMonitor(ByRef Voltage As Double, ByRef Current As Double)
        ' Reads VMon and CMon now and rounds the result. When the monitor flag is off, this
        ' returns 0 and 0 without reading.
        If XGMonitor() Then
            Voltage = CInt(VMon.GetPort * XGVoltage0 / 1023)
            Current = CInt(CMon.GetPort * XGCurrent0 / 1023)
        Else
            Voltage = 0
            Current = 0
        End If
    End Sub
    Public Sub GetXG(ByRef Voltage As Double, ByRef Current As Double)
        If XGMonitor() Then
            ' Unlike GetXGMonitor, this uses the counts cached by the last Request rather than
            ' reading the ports again.
            Voltage = CInt(valVoltage * XGVoltage0 / 1023)
            Current = CInt(valCurrent * XGCurrent0 / 1023)
        Else
            Voltage = 0
            Current = 0
        End If
    End Sub
    ''' <summary>
    ''' This reflects only the XGStatus value from the last Request, not a fresh read.
    ''' </summary>
    Public Function XGMonitor() As Boolean
        Return valXGMonitor
    End Function
    '====================================================================================================
    'Action
    '====================================================================================================
    'Lock
    Public Overrides Sub SetLock()
        MyBase.SetLock()
        ' CInt(True) is -1 in VB, which matches the value MotorPower writes for on.
        PoleDoor.SetPort(-1)
    End Sub
    Public Overrides Sub SetUnlock()
        MyBase.SetUnlock()
        PoleDoor.SetPort(0)
    End Sub
    'Buzzer
    Public Overrides Sub Buzzer()
        MyBase.Buzzer()
        ' The buzzer pulses for 2 seconds and blocks for that time.
        BuzzerPort.SetPort(1)
        DoSleep(2)
        BuzzerPort.SetPort(0)
    End Sub
    'Sync
    Public Overrides Sub ClearSync()
        MyBase.ClearSync()
        SCSync.SetPort(0)
    End Sub
    Public Overrides Sub SetSync()
        SCSync.SetPort(1)
    End Sub
    'Offset
    Public Overrides Sub SetOffset(ByVal OffsetTS As String, OffsetTD As String, OffsetPA As String, OffsetPB As String)
        ' Val turns empty or non-numeric text into 0 offsets.
        ThetaSMotor.ParentOffset = Val(OffsetTS)
        ThetaDMotor.ParentOffset = Val(OffsetTD)
        PoleAMotor.ParentOffset = Val(OffsetPA)
        PoleBMotor.ParentOffset = Val(OffsetPB)
    End Sub
    'Gonio
    Public Overrides Sub MoveGonio(ByVal ThetaS As String, ByVal ThetaD As String, Optional ByVal SpeedS As String = Nothing, Optional ByVal SpeedD As String = Nothing)
        MyBase.MoveGonio(ThetaS, ThetaD, SpeedS, SpeedD)
        'Value
        ThetaS = IIf(isObject(ThetaS), ThetaS, Me.ThetaS)
        ThetaD = IIf(isObject(ThetaD), ThetaD, Me.ThetaD)
        'Value
        ThetaSMotor.SetSpeed(SpeedS)
        ThetaDMotor.SetSpeed(SpeedD)
        ' Speeds are set before the batch. The sync write and both position writes then go out
        ' together.
        PortHID.SetComplex()
        'Value
        SCSync.SetPort(1)
        ThetaSMotor.Position = Val(ThetaS)
        ThetaDMotor.Position = Val(ThetaD)
        PortHID.GetComplex()
    End Sub
    'Busy
    Public Overrides Function BusyGonio() As Boolean
        MyBase.BusyGonio()
        ReadPole()
        Return ReadGonio()
    End Function
    'Cancel
    Public Overrides Sub StopGonio()
        MyBase.StopGonio()
        PortHID.SetComplex()
        'Value
        ThetaSMotor.Stop()
        ThetaDMotor.Stop()
        PortHID.GetComplex()
    End Sub
    'Read
    Public Function ReadGonio() As Boolean
        ' Two Busy flags and two pulse reads are batched, so reply fields 0..3 are ThetaS busy,
        ' ThetaD busy, ThetaS pulse and ThetaD pulse.
        Dim Flag As Boolean
        PortHID.SetComplex()
        'Value
        ThetaSMotor.Busy()
        ThetaDMotor.Busy()
        ThetaSMotor.Pulse.GetPort()
        ThetaDMotor.Pulse.GetPort()
        Dim Output() As String
        Output = Split(PortHID.GetComplex(), ";")
        ' The result is True while either axis reports 1. The displayed angles are refreshed from
        ' the pulses every time.
        Flag = Val(Output(0)) = 1 Or Val(Output(1)) = 1
        ThetaS = Format(ThetaSMotor.CalcPos(Val(Output(2))), ThetaFormat)
        ThetaD = Format(ThetaDMotor.CalcPos(Val(Output(3))), ThetaFormat)
        RaiseShowStatus()
        Me.Status(IIf(Flag, "Gonio:" & CSV(ThetaS, ThetaD), ""))
        Return Flag
    End Function
    'Pole
    Public Overrides Sub MovePole(ByVal PoleA As String, ByVal PoleB As String, _
                                  Optional ByVal SpeedA As String = Nothing, Optional ByVal SpeedB As String = Nothing)
        MyBase.MovePole(PoleA, PoleB, SpeedA, SpeedB)
        'Value
        PoleA = IIf(isObject(PoleA), PoleA, Me.PoleA)
        PoleB = IIf(isObject(PoleB), PoleB, Me.PoleB)
        ' PoleA is homed on the first call or whenever the target is below the current position.
        ' PoleB goes to 0 first, and both displayed values reset to 0. DebugMode skips homing, but
        ' the flag is still cleared.
        If Val(PoleA) < Val(Me.PoleA) Or InitPoleAFlag Then
            InitPoleAFlag = False
            If Not DebugMode Then
                PoleBMotor.MoveSideCircle(0)
                PoleAMotor.SetSpeed(Nothing)
                PoleAMotor.InitFlag = True
                PoleAMotor.MoveOrigion(1)
                While BusyPole()
                    DoSleep(0.01)
                End While
                PoleAMotor.InitFlag = False
                PoleAMotor.Position = 0
                While BusyPole()
                    DoSleep(0.01)
                End While
                Me.PoleA = 0
                Me.PoleB = 0
            End If
        End If
        ' An unchanged, nonzero PoleB needs only the synchronized PoleA move.
        If Val(Me.PoleB) = Val(PoleB) And Val(PoleB) <> 0 Then
            PortHID.SetComplex()
            PoleAMotor.SetSpeed(SpeedA)
            SCSync.SetPort(1)
            PoleAMotor.Position = PoleA
            PortHID.GetComplex()
        ElseIf PoleB < 370 Then
            PoleAMotor.SetSpeed(Nothing)
            PoleBMotor.SetSpeed(SpeedB)
            PoleAMotor.Position = PoleA
            PoleBMotor.MoveSideCircle(PoleB)
        Else
            Dim PoleAction As Double = PoleBMotor.Position
            PortHID.SetComplex()
            PoleAMotor.SetSpeed(SpeedA)
            PoleBMotor.SetSpeed(SpeedB)
            SCSync.SetPort(1)
            PoleAMotor.Position = PoleA
            PoleBMotor.Position = PoleB + PoleAction
            PortHID.GetComplex()
        End If
    End Sub
    'Busy
    Public Overrides Function BusyPole() As Boolean
        MyBase.BusyPole()
        ReadGonio()
        Return ReadPole()
    End Function
    'Cancel
    Public Overrides Sub StopPole()
        MyBase.StopPole()
        PoleAMotor.Stop()
        PoleBMotor.Stop()
    End Sub
    'Read
    Public Function ReadPole() As Boolean
        Dim Flag As Boolean
        ' The pole motors are queried one at a time, not batched. PoleB is shown by its
        ' side-circle value, not its raw position.
        Flag = PoleAMotor.Busy() Or PoleBMotor.Busy()
        PoleA = Format(PoleAMotor.Position, PoleAFormat)
        PoleB = Format(PoleBMotor.GetSideCircle, PoleBFormat)
        RaiseShowStatus()
        Return Flag
    End Function
    '====================================================================================================
    'Interlock
    '====================================================================================================
    Public Sub MotorPower(ByVal Flag As Boolean)
        For Each MotorClass As cMotor In Motor
            MotorClass.IniSub()
            ' CInt(True) is -1 and CInt(False) is 0. IniSub runs for each motor before its power
            ' port is written.
            MotorClass.Power.SetPort(CInt(Flag))
        Next
    End Sub
    Public Overrides Sub RaiseShowError(Optional ByVal Text As String = Nothing)
        MyBase.RaiseShowError(Text)
        ' Any non-empty error sets the general, goniometer and pole init flags back to True.
        If Text <> "" Then
            InitialzeFlag = True
            InitGonioFlag = True
            InitPoleFlag = True
        End If
    End Sub
End Class
