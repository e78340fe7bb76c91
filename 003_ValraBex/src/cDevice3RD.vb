''' <summary>
''' Controls an X-ray instrument through two connections, PortHID and PortPHA. The constructor sets
''' up four motors and the I/O channels. StatusRequest then reads every status input in one batched
''' request, SetXG ramps the X-ray generator up or down one unit at a time, and other methods move
''' the goniometer and pole axes. Each batch starts with PortHID.SetComplex and ends with
''' GetComplex, and the reply fields are read by position, so the order of the GetPort calls in
''' StatusRequest and BusyGonio decides what each index means. The int* and val* fields that
''' StatusRequest fills feed CheckError, CheckInterlock, GetXG and MakeWaterTemp. Start raises
''' InitialzeFlag until InitSub2 has set PortHID.Status to 1, and raises InitPoleFlag while
''' PoleCounter is not 0.
''' </summary>
Public Class cDevice3RD : Inherits cDeviceXRD
 ''' <summary>
 ''' Sets the buzzer output to 1, waits DoSleep(3), then sets it back to 0.
 ''' </summary>
 Public Overrides Sub Buzzer()
  BuzzerPort.SetPort(1)
  DoSleep(3)
  BuzzerPort.SetPort(0)
 End Sub
 ''' <summary>
 ''' Returns this device's own motor for the four axes it wires up and passes every other axis to
 ''' the base class.
 ''' </summary>
 Public Overrides Function GetMotor(Motor As MotorXRD) As cMotor
  Select Case Motor
   Case MotorXRD.Angle1
    Return Angle1Motor
   Case MotorXRD.Angle2
    Return Angle2Motor
   Case MotorXRD.PoleA
    Return PoleAMotor
   Case MotorXRD.PoleB
    Return PoleBMotor
  End Select
  Return MyBase.GetMotor(Motor)
 End Function
 '通信関連
 Public WithEvents Machine As cProgressXRD
 Public XGFlag As Boolean
 ''' <summary>
 ''' Flow per counter pulse, derived in the constructor from the WaterLimit setting, FlowTime and
 ''' P0. MakeWaterFlow multiplies the raw count by it.
 ''' </summary>
 Public FlowChange As Double '流量/1pulse
 Public FlowTime As Integer 'ミリ秒
 Public XGCode As String
 ''' <summary>
 ''' Loaded from the "XG"+switch-code setting. Index 1 is the lower limit, 2 is the upper limit and
 ''' 0 is the full-scale value behind the 1023-count conversions.
 ''' </summary>
 Public XGVoltage0, XGVoltage1, XGVoltage2 As Double
 Public XGCurrent0, XGCurrent1, XGCurrent2 As Double
 Public XGPower As Double
 Public PortPHA As New cPortPHA
 Public Sub New()
  ' Stores this instance in Ralvinor.Device3RD before any other setup, because MoveGonio,
  ' BusyGonio and the constructor itself reach their ports through Device3RD.
  MyBase.New("3RD", New cPortHID(10011, 53250))
  Machine = Machine
  Ralvinor.Device3RD = Me
  ' Tau is the dead-time constant ReadCounter uses. Its default of 0 leaves the counting rate
  ' uncorrected.
  Tau = Val(Store("Tau", 0, False))

  Angle1Motor = New cMotor(Me, "Angle1", msg.Angle1, True, True) '[Motor.Angle1]=0,Angle1Lock
  With Angle1Motor
   .Item(1, "0,2,0xFFFF5C,0x02,0xFFFB8C", True) 'Angle1Home (L)=Angle1InpH,Angle1IOPort4 
   .Item(2, "0,2,0xFFFF5C,0x01,0xFFFB8C", True) 'Angle1Home (R)=Angle1InpH,Angle1IOPort2
   .Item(3, "0,1,0xFFFF41,0x10,1", True)        'Angle1Pulse+ = MainState,Angle1CW 
   .Item(4, "0,1,0xFFFF41,0x20", True)          'Angle1Pulse- = MainState,Angle1CCW
   .Item(5, "0,1,0xFFFF41,0x40,1", True)        'Angle1Plus   = MainState,Angle1IOPort6
   .Item(6, "0,1,0xFFFF41,0x80,1", True)        'Angle1Minus  = MainState,Angle1IOPort7
   .Item(7, "1,2,0xFFFBA4,0x01,0xFFFBA8,1", True) 'SC1Lock=UnreadIO1,SC1LockIO,IO1Read
  End With

  Angle2Motor = New cMotor(Me, "Angle2", msg.Angle2, True, True) '[Motor.Angle2]=1,Angle2Lock
  With Angle2Motor
   .Item(1, "0,2,0xFFFF5C,0x04,0xFFFB8C", True) 'Angle2Home (L)=Angle1InpH,Angle2Output4 
   .Item(2, "0,2,0xFFFF5C,0x08,0xFFFB8C", True) 'Angle2Home (R)=Angle1InpH,Angle2Output8
   .Item(3, "0,1,0xFFFF49,0x01,1", True)        'Angle2Pulse+ = MainState,Angle2CW 
   .Item(4, "0,1,0xFFFF49,0x02", True)          'Angle2Pulse- = MainState,Angle2CCW
   .Item(5, "0,1,0xFFFF49,0x04,1", True)        'Angle2Plus   = MainState,Angle2IOPort4
   .Item(6, "0,1,0xFFFF49,0x08,1", True)        'Angle2Minus  = MainState,Angle2IOPoret5
   .Item(7, "1,2,0xFFFBA4,0x02,0xFFFBA8,1", True) 'SC2Lock=UnreadIO1,SC2LockIO,IO1Read
  End With

  PoleAMotor = New cMotor(Me, "PoleA", msg.PoleA, True, False) '[Motor.PoleA]=8,PoleAOutput7
  With PoleAMotor
   .Item(1, "0,2,0xFFFF5C,0x40,0xFFFB8C", True) 'PoleAHome (L)=Angle1InpH,PoleAIInput4 
   .Item(2, "0,2,0xFFFF5C,0x80,0xFFFB8C", True) 'PoleAHome (R)=Angle1InpH,PoleAIInput5
   .Item(3, "0,1,0xFFFF49,0x10", True)          'PoleAPulse+ = MainState,PoleACW
   .Item(5, "0,1,0xFFFF49,0x10", True)          'PoleAPlus   = MainState,PoleACW    <=系统中未发现
   .Item(6, "0,1,0xFFFF49,0x20", True)          'PoleAMinus  = MainState,PoleACW
   .Item(7, "1,2,0xFFFBA4,0x08,0xFFFBA8,1", True) 'SC3Lock=UnreadIO1,SC3LockIO,IO1Read
  End With

  PoleBMotor = New cMotor(Me, "PoleB", msg.PoleB, True, False) '[Motor.PoleB]=9
  With PoleBMotor
   .Item(1, "0,2,0xFFFF5D,0x02,0xFFFB8D", True) 'PoleBHome (L)=Angle1InpH,PoleBIInput1
   .Item(2, "0,2,0xFFFF5D,0x01,0xFFFB8D", True) 'PoleBHome (R)=Angle1InpH,PoleBIInput0
   .Item(6, "0,1,0xFFFF49,0x40", True)          'PoleBMinus   = MainState,PoleBCCW
   .Item(7, "1,2,0xFFFBA4,0x10,0xFFFBA8,1", True) 'SC5Lock=UnreadIO1,SC5LockIO,IO1Read
  End With
  ' PoleB's plus limit input is held at 0 whether or not debug mode is on.
  PoleBMotor.LimitP.Fix(0)

  Dim C As cPortZALDEFEN = PortHID
  ' When the controller answers "SIM" with "OK", the inputs are pinned through SetDebugMode. This
  ' happens before valCode is read further down, so the pinned switch values are the ones that go
  ' into it.
  If C.Command("SIM") = "OK" Then SetDebugMode()

  '===== 調整パラメータ =====
  Dim Flow() As String = Split(Store("WaterLimit", "", False), ",")
  ' With FlowTime 1000 and P0 10, FlowChange works out to Flow(2)*0.006. For example, Flow(2)=5
  ' gives 0.03, and then Flow(1)=3 gives L=100. WaterLimit must hold at least three
  ' comma-separated fields, or the indexing fails.
  FlowTime = 1000 'ミリ秒
  Dim P0 As Integer = 10 'Poleに割り当てる数値
  FlowChange = Flow(2) * 60 / (FlowTime / 1000) / 1000 / P0 'L/min→L/s→L/ms →PCS→PCC
  Dim L As Integer = Flow(1) / FlowChange
  Dim HV As Double = Flow(0)
  ' MakeWaterTemp takes its argument ByRef, so HV comes back as the CalcLine value of the matching
  ' table row, and that converted value is what the "LCC" command receives.
  MakeWaterTemp(HV)

  ' These commands pass the limits computed above (L and HV are sent negated) and the channel
  ' numbers of the ports declared at the end of the class, so they must follow the parameter
  ' calculation.
  Call PortHID.Command("PWR")
  Call PortHID.Command("PCC", FlowStatus.Port) 'Off
  Call PortHID.Command("PCC", PoleSample.Port, 1) 'On
  Call PortHID.Command("TCC", FlowCounter.Port, FlowTime)
  Call PortHID.Command("SMC", FlowValue.Port, FlowValue0.Port, FlowTime, P0)
  Call PortHID.Command("LCC", FlowValue.Port, -L)
  Call PortHID.Command("LCC", TempValue.Port, -HV)
  Call PortHID.Command("ILC", Interlock.Port, XGSwitch.Port, FlowCheck.Port, TempCheck.Port,
   StopButton.Port, XGError.Port, _
   Panel1.Port, Panel2.Port, Panel3.Port, Panel4.Port, PoleSample.Port)
  Call PortHID.Command("ELC", ErrorCount.Port, StopButton.Port)
  Call PortHID.Command("ARC", 0, Alarm.Port, BuzzerPort.Port, StopButton.Port, XGSwitch.Port, Interlock.Port, StopButton.Port)

  '装置状態の更新
  If PortHID.Status = HIDResult.NotOpen Then
   PortHID.Reset() '未接続の場合の処理
  Else
   GetXG(Voltage, Current)
   Angle1 = spc.Angle1XRD.ValueToText(Angle1Motor.Position) 'Angle1の読み離し
   Angle2 = spc.Angle2XRD.ValueToText(Angle2Motor.Position) 'Angle2
  End If

  If Active Then Program.StartCamera()
  ' The four switch inputs are joined into a digit string, for example "1010" with the switches
  ' pinned to 1,0,1,0 in debug mode. It is the key suffix for the XG limits loaded below, and
  ' CheckXG compares it with XGCode.
  valCode = Device3RD.HSW1.GetPort.ToString
  valCode &= Device3RD.HSW2.GetPort.ToString
  valCode &= Device3RD.XSW1.GetPort.ToString
  valCode &= Device3RD.XSW2.GetPort.ToString
  If Maintenance Then Device3RD.PoleSample.Fix(0)
  PoleDoor.SetPort(0)
  PortHID.Status = 0 '全モーターを初期化前に戻す
  Dim HID As Integer = PortHID.Status

  Dim V() As String
  ' The "XG"+code setting must have seven comma-separated fields, in this order: min voltage, min
  ' current, max voltage, max current, power limit, voltage full scale, current full scale.
  V = Split(Store("XG" & valCode, "", False), ",")
  XGCode = valCode
  XGVoltage1 = V(0)
  XGCurrent1 = V(1)
  XGVoltage2 = V(2)
  XGCurrent2 = V(3)
  XGPower = V(4)
  XGVoltage0 = V(5)
  XGCurrent0 = Val(V(6))

  Active = PortHID.Active
  ActivePHA = PortPHA.Active
 End Sub

 Public Overrides Sub StatusRequest()
  ' One batch holds 18 reads whose reply fields V(0) to V(17) follow the order of the calls below.
  ' Reordering or inserting a GetPort shifts every index.
  If PortHID.Active = False Then Exit Sub
  PortHID.SetComplex()
  Interlock.GetPort()
  Panel1.GetPort()
  Panel2.GetPort()
  Panel3.GetPort()
  Panel4.GetPort()
  XGError.GetPort()
  StopButton.GetPort()
  TempCheck.GetPort()
  FlowCheck.GetPort()
  XGStatus.GetPort()
  XGSwitch.GetPort()
  Call PoleSample.GetPort()
  VMon.GetPort()
  CMon.GetPort()
  TempValue.GetPort()
  FlowValue.GetPort()
  TempError.GetPort()
  FlowError.GetPort()
  Dim V() As String
  V = Split(PortHID.GetComplex, ";")
  ' A reply without a ";" separator leaves all cached status values as they were.
  If V.Length = 1 Then Exit Sub

  ' Most inputs count as OK when the raw value is 0. XGMonitor and XGSwitch count as on when it is
  ' 1.
  valInterlock = V(0) = 0 'Interlock（緊急停止+終端スイッチを含む）
  intPanel1 = V(1) = 0
  intPanel2 = V(2) = 0
  intPanel3 = V(3) = 0
  intPanel4 = V(4) = 0
  intXGError = V(5) = 0
  intEMButton = V(6) = 0
  intWaterTemp = V(7) = 0 '0=エラー
  intWaterFlow = V(8) = 0
  valXGMonitor = V(9) = 1
  valXGSwitch = V(10) = 1
  intSampleLock = V(11) = 0
  valVoltage = Val(V(12))
  valCurrent = Val(V(13))
  valTempCount = Val(V(14))
  valFlowCount = Val(V(15))
  valTempError = Val(V(16))
  valFlowError = Val(V(17))
  ' Passing 0 converts only a local copy. The temperature itself comes from valTempCount.
  Temp = spc.WaterTemp.ValueToText(MakeWaterTemp(0))
  Flow = spc.WaterFlow.ValueToText(MakeWaterFlow())
 End Sub

 Public valCode As String
 Public valInterlock As Boolean
 Public valVoltage As Integer
 Public valCurrent As Integer
 Public valTempCount As Integer
 Public valFlowCount As Integer
 Public valTempError As Integer
 Public valFlowError As Integer
 Public valXGMonitor As Boolean
 Public valXGSwitch As Boolean
 Function MakeWaterFlow() As String
  ' Converts the cached pulse count to flow with one decimal, e.g. count 100 with FlowChange 0.03
  ' gives "3.0".
  Return Format(valFlowCount * FlowChange, "0.0")
 End Function

 ''' <summary>
 ''' Does two lookups in the Celsius/value table. Forward, the first row whose temperature is at or
 ''' above Value is passed to CalcLine, and the result is written back into Value. Reverse, the
 ''' value from valTempCount is matched from the hottest row down, and the first row whose value
 ''' exceeds it gives the returned temperature.
 ''' </summary>
 Public Function MakeWaterTemp(ByRef Value As Double) As String
  'Value   :摂氏を入力
  'Return  :データの入った数
  '基本データ（ラジコン用サーミスタ）
  Static tblTemp(,) As Double = _
  {{10, 1.349},
   {11, 1.315},
   {12, 1.282},
   {13, 1.25},
   {14, 1.218},
   {15, 1.187},
   {16, 1.156},
   {17, 1.126},
   {18, 1.096},
   {19, 1.067},
   {20, 1.039},
   {21, 1.011},
   {22, 0.984},
   {23, 0.957},
   {24, 0.931},
   {25, 0.906},
   {26, 0.881},
   {27, 0.857},
   {28, 0.834},
   {29, 0.811},
   {30, 0.788},
   {31, 0.766},
   {32, 0.745},
   {33, 0.724},
   {34, 0.704},
   {35, 0.684},
   {36, 0.665},
   {37, 0.647},
   {38, 0.629},
   {39, 0.611},
   {40, 0.594},
   {41, 0.577},
   {42, 0.561},
   {43, 0.546},
   {44, 0.53},
   {45, 0.516},
   {46, 0.501},
   {47, 0.487},
   {48, 0.474},
   {49, 0.461},
   {50, 0.448}}

  For i As Integer = 0 To tblTemp.GetLength(0) - 1
   If tblTemp(i, 0) >= Value Then
    Value = CalcLine(0, 0, 3.3, 1023, tblTemp(i, 1))
    Exit For
   End If
  Next

  Dim T As Double
  T = CalcLine(0, 0, 1023, 3.3, valTempCount)

  ' Below the 50-degree entry, -1 is returned. At or above the 10-degree entry, nothing matches
  ' and 1000 is returned. For example, T=0.9 first exceeds a table value at 0.906, so the result
  ' is 25.
  If T < tblTemp(tblTemp.GetLength(0) - 1, 1) Then Return -1
  For i As Integer = tblTemp.GetLength(0) - 1 To 0 Step -1
   If T < tblTemp(i, 1) Then Return tblTemp(i, 0)
  Next
  Return 1000
 End Function
 ''' <summary>
 ''' Reads the voltage and current monitor inputs live and scales 0..1023 to the full-scale values.
 ''' For example, 512 with XGVoltage0=60 gives CInt(30.03)=30. Both are 0 while the monitor reports
 ''' off.
 ''' </summary>
 Public Sub GetXGMonitor(ByRef Voltage As Double, ByRef Current As Double)
  If XGMonitor() Then
   Voltage = CInt(VMon.GetPort * XGVoltage0 / 1023)
   Current = CInt(CMon.GetPort * XGCurrent0 / 1023)
  Else      '電源OFF又はインターロックオン
   Voltage = 0
   Current = 0
  End If
 End Sub
 ''' <summary>
 ''' Does the same conversion as GetXGMonitor but uses valVoltage and valCurrent cached by
 ''' StatusRequest, with no new read.
 ''' </summary>
 Public Sub GetXG(ByRef Voltage As Double, ByRef Current As Double)
  If XGMonitor() Then
   Voltage = CInt(valVoltage * XGVoltage0 / 1023)
   Current = CInt(valCurrent * XGCurrent0 / 1023)
  Else      '電源OFF又はインターロックオン
   Voltage = 0
   Current = 0
  End If
 End Sub
 Public Function XGMonitor() As Boolean
  Return valXGMonitor
 End Function
 ''' <summary>
 ''' Checks in a fixed order and returns the first message that applies, or Nothing when all pass.
 ''' The power test multiplies the requested values, e.g. 40 x 30 = 1200 against XGPower.
 ''' </summary>
 Public Overrides Function CheckXG(Voltage As String, Current As String) As String
  If valCode <> XGCode Then Return msg.errorXGCode
  If Voltage < XGVoltage1 Then Return msg.ErrorVoltMin
  If Voltage > XGVoltage2 Then Return msg.ErrorVoltMax
  If Current < XGCurrent1 Then Return msg.ErrorCurrMin
  If Current > XGCurrent2 Then Return msg.ErrorCurrMax
  If Voltage * Current > XGPower Then Return msg.ErrorPower & "(" & XGPower & "W)"
  Return Nothing
 End Function

 Public Overrides Sub SetXG(ByVal Voltage As String, ByVal Current As String, Abort As Boolean)
  ' Does nothing when both set values already match.
  If Me.Voltage = Voltage And Me.Current = Current Then Exit Sub

  If Voltage <> 0 Then 'XG_ON
   Using Wait As New cWait(msg.ingXRayOn, Abort)
    XGFlag = True
    '前処理
    If XGSwitch.GetPort = 0 Then '電源OFF→X線発生（フィラメント加熱）
     SetVoltage(XGVoltage1)
     SetCurrent(XGCurrent1)
     SwitchXG(True) '30秒かかる
     DoSleep(3)
    End If

    '設定値に合わせる
    If Me.Voltage < Voltage Then
     ChangeVoltage(Voltage, Wait)
    End If
    ChangeCurrent(Current, Wait)
    ChangeVoltage(Voltage, Wait)
    DoSleep(5)

    '確認処理
    Dim V1, C1 As Double
    GetXGMonitor(V1, C1)
    ' Outside debug mode, the monitor readings must fall within ±5% of the target, e.g. 38 to 42
    ' for 40. A nonzero RangeCheck result throws, and the exception carries the readings.
    If DebugMode = False Then
     If RangeCheck(Voltage * 0.95, V1, Voltage * 1.05) <> 0 Or
      RangeCheck(Current * 0.95, C1, Current * 1.05) <> 0 Then
      Throw New Exception(msg.errXrayMonitor3RD & "(" & Csv(V1, C1) & ")")
     End If
    End If
   End Using
  Else 'XG_OFF
   ' Switching off first ramps down to the minimum setting, then opens the switch and zeroes both
   ' outputs.
   If Me.Voltage <> 0 Then
    Using Wait As New cWait(msg.ingXRayOff, Abort)
     XGFlag = False
     ChangeCurrent(XGCurrent1, Wait)
     ChangeVoltage(XGVoltage1, Wait)
     SwitchXG(False) '停止
     SetCurrent(0)
     SetVoltage(0)
    End Using
   End If
  End If
 End Sub
 ''' <summary>
 ''' Rounds the target and steps one unit at a time, starting by re-setting the present value. For
 ''' example, 20 to 40 makes 21 SetVoltage calls. Each step updates the wait status, throws an
 ''' empty-message exception if the user cancels, and pauses 0.5 only while the monitor reports on.
 ''' </summary>
 Public Sub ChangeVoltage(Voltage As Double, Wait As cWait)
  Voltage = CInt(Voltage)
  If Me.Voltage = Voltage Then Exit Sub
  If Me.Voltage < Voltage Then
   For i As Integer = Me.Voltage To Voltage
    SetVoltage(i)
    Wait.Status(Me.Voltage & "kV " & Current & "mA", -1)
    If Wait.Cancel Then Throw New Exception("")
    If XGMonitor() Then DoSleep(0.5)
   Next
  Else
   For i As Integer = Me.Voltage To Voltage Step -1
    SetVoltage(i)
    Wait.Status(Me.Voltage & "kV " & Current & "mA", -1)
    If Wait.Cancel Then Throw New Exception("")
    If XGMonitor() Then DoSleep(0.5)
   Next
  End If
 End Sub
 ''' <summary>
 ''' Same stepping, cancelling and pausing as ChangeVoltage, applied to the current output.
 ''' </summary>
 Public Sub ChangeCurrent(Current As Double, Wait As cWait)
  Current = CInt(Current)
  If Me.Current = Current Then Exit Sub
  If Me.Current < Current Then
   For i As Integer = Me.Current To Current
    SetCurrent(i)
    Wait.Status(Voltage & "kV " & Me.Current & "mA", -1)
    If Wait.Cancel Then Throw New Exception("")
    If XGMonitor() Then DoSleep(0.5)
   Next
  Else
   For i As Integer = Me.Current To Current Step -1
    SetCurrent(i)
    Wait.Status(Voltage & "kV " & Me.Current & "mA", -1)
    If Wait.Cancel Then Throw New Exception("")
    If XGMonitor() Then DoSleep(0.5)
   Next
  End If
 End Sub

 Public Sub SwitchXG(ByVal Flag As Boolean)
  ' Drives both the switch output and the status output to the same state.
  XGSwitch.SetPort(IIf(Flag, 1, 0))
  XGStatus.SetPort(IIf(Flag, 1, 0))
  Debug.WriteLine("XG:" & Flag)
 End Sub

 Public Sub SetVoltage(Voltage As Double)
  Me.Voltage = Voltage
  'Call Update() VB2008での電圧更新がおかしいので、常に更新する。
  Update()
  ' Scales to output counts against the full-scale value, e.g. 30 with XGVoltage0=60 gives 511.5.
  VOut.SetPort(1023 * Voltage / XGVoltage0)
 End Sub
 Public Sub SetCurrent(Current As Double)
  Me.Current = Current
  'Call Update() VB2008での電流更新がおかしいので、常に更新する。
  Update()
  COut.SetPort(1023 * Current / XGCurrent0)
 End Sub

 Public Overrides Sub SetPHA(HV As Double, Lower As Double, Window As Double)
  PortPHA.HV = HV '電圧
  PortPHA.LLD = Lower '最小
  ' The upper discriminator is Lower+Window, or 5 when Window is 0.
  PortPHA.ULD = If(Window <> 0, Lower + Window, 5) '最大
 End Sub

 Public Overrides Function ReadCounter(SC As cSC) As Boolean
  ' The PHA counter is started only once per request, because the Start flag is cleared straight
  ' after.
  If SC.Start Then
   PortPHA.StartCounter(SC.FixTime, SC.FixCount)
   SC.Start = False
  End If

  Dim bResult As Boolean
  bResult = PortPHA.ReadCounter(SC.Count, SC.Time)
  If SC.Time Then
   ' Applies the dead-time correction, e.g. 10000 counts in 1 with Tau=1e-6 gives
   ' 10000/(1-0.01)≈10101. A zero time gives 0.
   SC.Value = SC.Count / SC.Time
   'Rate         = Intensity/(1-Intensity*tau)
   SC.Value = SC.Value / (1 - SC.Value * Tau)
  Else
   SC.Value = 0
  End If
  Return bResult
 End Function

 Public Overrides Sub StopCounter(SC As cSC)
  PortPHA.StopCounter()
 End Sub

 Public Overrides Sub MoveGonio(ByVal Angle1 As String, ByVal Angle2 As String, ByVal Speed As String)
  Angle1Motor.SetSpeed(Speed)
  Angle2Motor.SetSpeed(Speed)
  ' Speeds, the sync output and both target positions go out in one batch.
  Device3RD.PortHID.SetComplex()
  Device3RD.SCSync.SetPort(1)
  Device3RD.Angle1Motor.Position = Val(Angle1)
  Device3RD.Angle2Motor.Position = Val(Angle2)
  Device3RD.PortHID.GetComplex()
 End Sub

 Public Overrides Function BusyGonio() As Boolean
  Device3RD.PortHID.SetComplex()
  Call Device3RD.Angle1Motor.Busy()
  Call Device3RD.Angle2Motor.Busy()
  Device3RD.Angle1Motor.Pulse.GetPort()
  Device3RD.Angle2Motor.Pulse.GetPort()
  Dim S() As String
  S = Split(Device3RD.PortHID.GetComplex, ";")
  ' Fields 0 and 1 are the busy flags and fields 2 and 3 the pulse counts, in call order. Either
  ' axis busy makes the result True.
  Dim bResult As Boolean = (Val(S(0)) = 1 Or Val(S(1)) = 1)

  Device3RD.Angle1 = spc.Angle1XRD.ValueToText( _
   Device3RD.Angle1Motor.CalcPos(Val(S(2))))
  Device3RD.Angle2 = spc.Angle2XRD.ValueToText( _
   Device3RD.Angle2Motor.CalcPos(Val(S(3))))
  ' Theta2 is the sum of the two displayed angles.
  Device3RD.Theta2 = spc.Theta2XRD.ValueToText( _
   Val(Device3RD.Angle1) + Val(Device3RD.Angle2))
  Update()
  Return bResult
 End Function

 Public Overrides Sub StopGonio()
  Device3RD.PortHID.SetComplex()
  Device3RD.Angle1Motor.Stop()
  Device3RD.Angle2Motor.Stop()
  Device3RD.PortHID.GetComplex()
 End Sub

 Public Overrides Sub Dispose()
  MyBase.Dispose()
 End Sub

 Public WithEvents Monitor As Monitor3RD
 Public Sub ShowMonitor()
  ' Keeps only one monitor window. The FormClosed handler clears the reference so the next call
  ' creates a new one.
  If IsNothing(Monitor) Then
   Monitor = New Monitor3RD
   Monitor.Show()
  End If
  Monitor.TopLevel = True
 End Sub
 Private Sub Monitor_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Monitor.FormClosed
  Monitor = Nothing
 End Sub
 Public Overrides Sub MovePole(PoleA As Double, PoleB As Double, PoleG As Double, SpeedB As String)
  ' PoleA is given a Nothing speed and positioned directly, while PoleB moves by its side-circle
  ' routine at SpeedB.
  Device3RD.PoleAMotor.SetSpeed(Nothing)
  Device3RD.PoleBMotor.SetSpeed(SpeedB)

  Device3RD.PoleAMotor.Position = PoleA
  Device3RD.PoleBMotor.MoveSideCircle(PoleB)
 End Sub
 Public Overrides Function BusyPole() As Boolean
  Dim bResult As Boolean = PoleAMotor.Busy() Or PoleBMotor.Busy()

  PoleA = spc.PoleA.ValueToText(Device3RD.PoleAMotor.Position)
  PoleB = spc.PoleB.ValueToText(Device3RD.PoleBMotor.GetSideCircle)
  Update()

  Return bResult
 End Function
 Public Overrides Sub StopPole()
  PoleAMotor.Stop()
  PoleBMotor.Stop()
 End Sub

 ''' <summary>
 ''' Every failing check overwrites s, so the last one in this order wins. For example, an open
 ''' panel 1 plus an open sample lock reports the sample lock. The result is "" when all inputs are
 ''' OK.
 ''' </summary>
 Public Function CheckInterlock() As String
  Dim s As String = ""
  If intPanel1 = False Then s = msg.errPanel13RD
  If intPanel2 = False Then s = msg.errPanel23RD
  If intPanel3 = False Then s = msg.errPanel33RD
  If intPanel4 = False Then s = msg.errPanel43RD
  If intXGError = False Then s = msg.errXGError3RD
  If intWaterTemp = False Then s = msg.errTempCheck3RD
  If intWaterFlow = False Then s = msg.errFlowCheck3RD
  If intSampleLock = False Then s = msg.errSampleLock3RD
  Return s
 End Function
 Public Overrides Function CheckError() As String
  Dim s As String = Nothing
  StatusRequest()
  ' The interlock is consulted only when the generator was switched on but the monitor now reports
  ' off.
  If XGFlag Then
   If XGMonitor() = False Then
    s = CheckInterlock()
    If s <> "" Then GoTo ErrorCatch
   End If
  End If
  ' An active emergency button takes priority over the per-motor checks.
  If intEMButton = False Then '完全停止
   s = msg.errEMButton3RD
  Else
   For Each M As cMotor In Motor
    s = M.CheckError()
    If s <> "" Then GoTo ErrorCatch
   Next
  End If

ErrorCatch:
  ' On any error the controller status is reset and the motors lose power, provided it was
  ' initialized. The displayed voltage and current are then zeroed.
  If s <> "" And PortHID.Status > 0 Then
   PortHID.Status = HIDResult.Reset
   MotorPower(False)
  End If
  If s <> "" Then
   Voltage = 0
   Current = 0
   Update()
  End If
  Return s
 End Function
 Public Overrides Sub Initialize()
  PortHID.Status = 0 '初期化のため全モーターを中止
  Dim hid As Integer = PortHID.Status
  InitSub2(InitGonioFlag, InitPoleFlag)
 End Sub
 Public Sub InitSub2(Optional ByVal Angle As Boolean = True, _
  Optional ByVal Pole As Boolean = True)
  ' Motors are powered and XGFlag is cleared before homing, so CheckError ignores the interlock
  ' during initialization.
  MotorPower(True)
  XGFlag = False
  '初期化実行
  If DebugMode Then
   Angle1Motor.Pulse.SetPort(0)  'Angle1のパルスの初期化
   Angle2Motor.Pulse.SetPort(0)  'Angle2
   PoleAMotor.Pulse.SetPort(0) 'PoleA
   PoleBMotor.Pulse.SetPort(0) 'PoleB
   PoleBMotor.Position = 0

  Else
   If Angle Then
    Angle1Motor.MoveOrigion(1)
    Angle2Motor.MoveOrigion(1)
   End If
   If Pole Then
    PoleAMotor.MoveOrigion(1)
    PoleBMotor.SideCircleOrigin()
   End If
   If Angle Then WaitGonio()
  End If
  ' After homing, both angles are sent to -5 and PoleA to 0, and the method waits until they stop.
  If Angle Then
   Angle1Motor.Position = -5
   Angle2Motor.Position = -5
  End If
  If Pole Then
   PoleAMotor.Position = 0
  End If

  If Angle Then WaitGonio()
  If Pole Then Do While BusyPole() : DoSleep(0.01) : Loop

  ' Status 1 and a zero pole counter are exactly what Start checks, so the init flags are not
  ' raised again.
  PortHID.Status = 1

  PoleCounter.SetPort(0)
 End Sub
 Public Sub WaitGonio()
  Do While BusyGonio() : DoSleep(0.01) : Loop
 End Sub
 Public Overrides Sub Start()
  If DebugMode = False Then
   ' Checks communication (skipped in debug mode), the sample door and the stop button; in
   ' maintenance mode it returns after these three.
   If PortHID.Active = False Or PortPHA.Active = False Then Throw New Exception(msg.errCommunication)
  End If
  If PoleSample.GetPort <> 0 Then Throw New Exception(msg.errCloseSampleDoor)
  If StopButton.GetPort = 1 Then Throw New Exception(msg.errEMButton3RD)
  If Maintenance = True Then Exit Sub

  If PortHID.Status < 1 Then InitialzeFlag = True
  If PoleCounter.GetPort <> 0 Then InitPoleFlag = True
  ' Pulses the generator reset output for 0.1, then throws the first interlock message if one is
  ' active.
  XGReset.SetPort(1)
  DoSleep(0.1)
  XGReset.SetPort(0)
  Dim s As String
  s = CheckInterlock()
  If s <> "" Then Throw New Exception(s)
 End Sub
 Public Overrides Sub Lock()
  ' -1 locks the door, 0 unlocks it.
  PoleDoor.SetPort(-1)
 End Sub
 Public Overrides Sub Unlock()
  PoleDoor.SetPort(0)
 End Sub

 Public Overrides Sub StartCounter()
  SCSync.SetPort(1)
 End Sub
 Public Overrides Sub StartScanSC([Step] As Double, Speed As Double)
  SCSync.SetPort(0)
  ScanTime = CalcScanTime([Step], Speed)
  PortPHA.SetPort(PortPHA.ScanTimePort, ScanTime * 1000000)
 End Sub
 ''' <summary>
 ''' Step divided by speed per second, e.g. step 0.02 at 2 per minute gives 0.6. StartScanSC sends
 ''' it scaled by 1e6.
 ''' </summary>
 Public Function CalcScanTime([Step] As Double, Speed As Double) As Double
  Return [Step] / (Speed / 60)
 End Function
 Public Overrides Function GetScanSC(Index As Integer, SC As cSC) As Double
  PortPHA.SetPort(PortPHA.ScanIndexPort, Index)
  Dim C As Double = PortPHA.GetPort(PortPHA.ScanValuePort)
  ' Turns the count into a rate. A -1 result is passed through unchanged.
  If C <> -1 Then C = C / ScanTime
  Return C
 End Function

 Public Sub MotorPower(Flag As Boolean)
  For Each M As cMotor In Motor
   M.IniSub()
   ' CInt(True) is -1 in Visual Basic, so powering on sends -1 and powering off sends 0.
   M.Power.SetPort(CInt(Flag))
  Next
 End Sub
 ''' <summary>
 ''' Pins limits, safety inputs and the four switch inputs to fixed values, so status reads and
 ''' CheckInterlock pass without hardware.
 ''' </summary>
 Public Sub SetDebugMode()
  TempCheck.Fix(0)
  FlowCheck.Fix(0)
  DebugMode = True
  Angle1Motor.LimitM.Fix(0)
  Angle1Motor.LimitP.Fix(0)
  Angle2Motor.LimitM.Fix(0)
  Angle2Motor.LimitP.Fix(0)
  PoleAMotor.LimitM.Fix(0)
  PoleAMotor.LimitP.Fix(0)
  PoleBMotor.LimitM.Fix(0)
  PoleBMotor.LimitP.Fix(0)

  HSW1.Fix(1)
  HSW2.Fix(0)
  XSW1.Fix(1)
  XSW2.Fix(0)

  StopButton.Fix(0)
  Panel1.Fix(0)
  Panel2.Fix(0)
  Panel3.Fix(0)
  Panel4.Fix(0)
  PoleSample.Fix(0)
  XGError.Fix(0)
 End Sub
 '=============================
 Public WithEvents ErrorCount As New cPort(Me, "", -1, True) '45
 Public WithEvents ErrorPort1 As New cPort(Me, "", -1, True) '45
 Public WithEvents ErrorTime1 As New cPort(Me, "", -1, True) '46
 Public WithEvents ErrorPort2 As New cPort(Me, "", -1, True) '47
 Public WithEvents ErrorTime2 As New cPort(Me, "", -1, True) '48
 Public WithEvents StopButton As New cPort(Me, "0,1,0xFFFF41,0x04", -1, True) '49 Main,EmButton
 Public WithEvents Interlock As New cPort(Me, "1,2,0xFFFBA4,0x40,0xFFFBA8,1", -1, True) '40 MAIN ユーザー1,Interlock, IO1n

 Public WithEvents Panel1 As New cPort(Me, "0,1,0xFFFF4E,0x01", -1, False) 'MAIN 49.X線発生装置(控室)
 Public WithEvents Panel2 As New cPort(Me, "0,1,0xFFFF4E,0x02", -1, True) 'MAIN 50.サンプル装着室
 Public WithEvents Panel3 As New cPort(Me, "0,1,0xFFFF4E,0x04", -1, True) 'MAIN 51.サンプル取り出し室
 Public WithEvents Panel4 As New cPort(Me, "0,1,0xFFFF4E,0x08", -1, False) 'MAIN 52.X線発生装置

 Public WithEvents XGError As New cPort(Me, "0,1,0xFFFF41,0x02", -1, True) '51 Main,Kikiさくれん
 Public WithEvents TempValue As New cPort(Me, "0,3,0xFFFF96,0xFFFFA0,3", -1, True) '52 AO1~ADCCH3 %ADC, ZALDEFEN,VCH3
 Public WithEvents TempCheck As New cPort(Me, "", -1, True) '53   遮断
 Public WithEvents TempError As New cPort(Me, "", -1, True) '54
 Public WithEvents FlowStatus As New cPort(Me, "0,1,0xFFFF41,0x08", -1, True) '55 Main,watersw2
 Public WithEvents FlowCounter As New cPort(Me, "", -1, True) '56
 Public WithEvents FlowValue0 As New cPort(Me, "", -1, True) '57
 Public WithEvents FlowValue As New cPort(Me, "", -1, True) '58
 Public WithEvents FlowCheck As New cPort(Me, "", -1, True) '59  遮断
 Public WithEvents FlowError As New cPort(Me, "", -1, True) '5A

 Public WithEvents HSW1 As New cPort(Me, "0,1,0xFFFF4A,0x01,1", -1, True) 'In1Man,HSW1I
 Public WithEvents HSW2 As New cPort(Me, "0,1,0xFFFF4A,0x02,1", -1, True) 'In1Man,HSW2I
 Public WithEvents XSW1 As New cPort(Me, "0,1,0xFFFF4A,0x04,1", -1, True) 'In1Man,XSW1I
 Public WithEvents XSW2 As New cPort(Me, "0,1,0xFFFF4A,0x08,1", -1, True) 'In1Man,XSW2I
 Public WithEvents XGSwitch As New cPort(Me, "0,2,0xFFFBA4,0x80,0xFFFBA8", -1, True) 'C ユーザー2,XGESW,IO1
 Public WithEvents XGStatus As New cPort(Me, "0,1,0xFFFF41,0x01", -1, True) '5E Main,XGState,
 Public WithEvents VMon As New cPort(Me, "0,3,0xFFFF90,0xFFFFA0,0", -1, True) '5F AO1~ADCCH0 %ADC, XGV,VCh0
 Public WithEvents CMon As New cPort(Me, "0,3,0xFFFF92,0xFFFFA0,1", -1, True) '60 AO1~ADCCH1 %ADC, XGC,VCh1
 Public WithEvents VOut As New cPort(Me, "0,4,0xFFFF68,0xFFFF6A,0x40", -1, True) '61 AO2~ZR+101, XV,XGVCh
 Public WithEvents COut As New cPort(Me, "0,4,0xFFFF69,0xFFFF6A,0x80", -1, True) '62 AO2~ZR+105, XC,XGVCh

 Public WithEvents Alarm As New cPort(Me, "0,2,0xFFFF5D,0x10,0xFFFB8D", -1, True) '63 Out5,Alarm,IO15
 Public WithEvents XGReset As New cPort(Me, "0,2,0xFFFF5D,0x20,0xFFFB8D", -1, True) '64 Out5,XGRes,IO15
 Public WithEvents BuzzerPort As New cPort(Me, "0,2,0xFFFF5D,0x40,0xFFFB8D", -1, True) '65 Out5,Buzzer,IO15
 Public WithEvents SCSync As New cPort(Me, "0,2,0xFFFF5D,0x80,0xFFFB8D", -1, True) '66 Out5,SCStart,IO15

 Public WithEvents PoleSample As New cPort(Me, "0,1,0xFFFBA1,0x02", -1, True) 'C メイン,SampleLock, IO0
 Public WithEvents PoleCounter As New cPort(Me, "", -1, True) '6A
 Public WithEvents PoleDoor As New cPort(Me, "0,2,0xFFFBA5,0x04,0xFFFBA9", -1, True) 'C メイン,3DoorInLck,IO2n

 Public WithEvents Angle1Motor As cMotor
 Public WithEvents Angle2Motor As cMotor
 Public WithEvents PoleAMotor As cMotor
 Public WithEvents PoleBMotor As cMotor
 Public WithEvents PoleGMotor As cMotor
 Public WithEvents TransMotor As cMotor
 Public WithEvents TrayMotor As cMotor
 Public WithEvents RotateMotor As cMotor

 Public Tau As Double

 Public Maintenance As Boolean = False

 Public ScanTime As Double
End Class
