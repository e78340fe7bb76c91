' Builds one object that holds a fixed set of cAccess descriptors for maintenance and measurement
' commands, X-ray fluorescence fields, X-ray diffraction fields and twenty custom fields. All
' state is in public fields, and the single constructor fills every one of them. Each label comes
' from Basic.MsgX, given a Japanese text and either an English text or Nothing. Value fields also
' get positional arguments such as a unit, a display format, a lower and upper number, a
' pipe-separated choice list, a default and a short name. Several XRD descriptors are derived from
' ones built earlier, so creation order matters. The constructor then fills CustomList, attaches
' enum choices and loads the XRD target from a system setting.
Imports System.Collections.Generic

''' <summary>
''' Has no methods besides the constructor, so the fields are ready as soon as New returns and stay
''' Nothing only if the constructor is changed to skip them.
''' </summary>
Public Class cAccessSPC

  ''' <summary>
  ''' Command entries built with the label-only constructor, unlike the value fields, which pass the
  ''' long argument list.
  ''' </summary>
  Public MaintenanceMenu, _
  MaintenanceSCRead, _
  MaintenanceXGSet, _
  MaintenanceXGAging, _
  MaintenanceInitialize, _
  MaintenanceMachine As cAccess
  ''' <summary>
  ''' MeasureStart and MeasureStop are the only entries here that also pass an image from
  ''' Resource.img.
  ''' </summary>
  Public MeasureHV, MeasurePHA, MeasureStart, MeasureStop As cAccess

  ''' <summary>
  ''' Descriptors for the fluorescence side: tube settings, sample identity, count-rate results,
  ''' energy calibration terms, graph cursors, result table columns, smoothing and background
  ''' settings, and Custom01 to Custom20.
  ''' </summary>
  Public XRFVoltage, _
  XRFCurrent, _
  XRFTarget, _
  MinuteTime, _
  Sample, _
  Comment, _
  DateTime, _
  Recipe, _
  Number, _
  Control, _
  Machine, _
  Balance, _
  Curve, _
  Correct, _
  Certify, _
  Element, _
  Fitting, _
  Filter1, _
  Filter2, _
  MeasureTime, _
  LiveTime, _
  RealTime, _
  DeadRate, _
  DeadRate5, _
  ICR, _
  OCR, _
  CalibrateEA, _
  CalibrateEB, _
  CalibrateRA, _
  CalibrateRB, _
  CalibrateDate, _
  XRFGraphX1, _
  XRFGraphY1, _
  XRFGraphX2, _
  XRFGraphY2, _
  ResultName, _
  ResultTitle, _
  ResultValue, _
  ResultUnit, _
  ResultProfile, _
  ResultCertify, _
  ResultDifference, _
  SMPoint, _
  SMNumber, _
  BGType, _
  BGPoint, _
  BGNumber, _
  BGLine, _
  BGParam, _
  Ka2Ratio, _
  Ka2Sub, _
  AutoMarkerLevel, _
  Ka2Width, _
  Group, _
  XRFEnergy, _
  XRFIntensity,
  Custom01, _
  Custom02, _
  Custom03, _
  Custom04, _
  Custom05, _
Custom06, _
  Custom07, _
  Custom08, _
  Custom09, _
  Custom10, _
  Custom11, _
  Custom12, _
  Custom13, _
  Custom14, _
  Custom15, _
  Custom16, _
  Custom17, _
  Custom18, _
  Custom19, _
  Custom20 As cAccess
  ''' <summary>
  ''' Created by its field initializer, which runs before the constructor body, so the Add calls
  ''' near the end of New find a live list. After construction it holds Custom01 at index 0 through
  ''' Custom20 at index 19.
  ''' </summary>
  Public CustomList As New List(Of cAccess)

  ''' <summary>
  ''' Descriptors for the diffraction side: angles, goniometer axes, tube and slit settings,
  ''' detector HV and PHA, scan settings, axis correction terms, cooling water readings, and four
  ''' option entries that take Boolean defaults.
  ''' </summary>
  Public Theta2XRD, _
  AngleXRD, _
  IntensityXRD, _
  RatioXRD, _
  Angle1XRD, _
  Angle2XRD, _
  PoleA, _
  PoleB, _
  PoleG, _
  SpeedB, _
  VoltageXRD, _
  CurrentXRD, _
  TargetXRD, _
  DSlitXRD, _
  SSlitXRD, _
  RSlitXRD, _
  Order, _
  Register, _
  PeakTheta2, _
  BGTheta2, _
  HKL, _
  ValueD, _
  ThetaSAngleXRD, _
  OmegaAngleXRD, _
  StartThetaXRD, _
  StopThetaXRD, _
  StepThetaXRD, _
  MachineXRD, _
  HighVoltage, _
  PHA, _
  PHALower, _
  PHAWindow, _
  FixTimeXRD, _
  FixCountXRD, _
  ScanModeXRD, _
  MoveModeXRD, _
  MoveSpeedXRD, _
  RotateSpeedXRD, _
  CurveAXRD, _
  CurveBXRD, _
  CurveCXRD, _
  WaterTemp, _
  WaterFlow, _
  Threshold, _
  WidthXRD, _
  prtSlitXRD , _
  optPoleFigure , _
  SimpleCounterMode , _
  MeasureBuzzer As cAccess


  ''' <summary>
  ''' Builds every descriptor in one pass. Entries built from another cAccess read that object, so
  ''' the base must already be assigned above them. Null flags, list filling, enum choices and the
  ''' system target value are applied only after all descriptors exist.
  ''' </summary>
  Public Sub New()

    ' Both MaintenanceMenu and the Machine result field use the Japanese label 装置. Only this one
    ' passes an English text as well.
    MaintenanceMenu = New cAccess(Basic.MsgX("装置", "Machine"))
    MaintenanceSCRead = New cAccess(Basic.MsgX("SCリード", "SC Read"))
    MaintenanceXGSet = New cAccess(Basic.MsgX("XGセット", "XG Set"))
    MaintenanceXGAging = New cAccess(Basic.MsgX("XGｴｰｼﾞﾝｸﾞ", "XG Aging"))
    MaintenanceInitialize = New cAccess(Basic.MsgX("装置初期化", "Initialize"))
    MaintenanceMachine = New cAccess(Basic.MsgX("メンテナンス", "Maintenance"))
    MeasureHV = New cAccess(Basic.MsgX("HV測定", "Measure HV"))
    MeasurePHA = New cAccess(Basic.MsgX("PHA測定", "Measure PHA"))
    ' The two-argument form pairs the label with an image. MeasureStop below follows the same
    ' pattern.
    MeasureStart = New cAccess(Basic.MsgX("測定", "Measure"), Resource.img.Arrow)
    MeasureStop = New cAccess(Basic.MsgX("停止", "Stop"), Resource.img.Stop)
    ' Tube voltage uses unit kV, format "0.0", the numbers 10 and 48 and the default "48", so the
    ' default sits at the upper number. Its short name "Voltage" is reused by VoltageXRD on the
    ' diffraction side.
    XRFVoltage = New cAccess(Basic.MsgX("管電圧", Nothing), Nothing, "kV", Nothing, "0.0",10,48, False, Nothing, True, True, True, AccessMode.Measure, AccessType.Number, "48", "Voltage")
    ' Tube current uses format "0.00", the numbers 0 and .2, and the default "0.15", which lies
    ' between them.
    XRFCurrent = New cAccess(Basic.MsgX("管電流", Nothing), Nothing, "mA", Nothing, "0.00",0,.2, False, Nothing, True, True, True, AccessMode.Measure, AccessType.Number, "0.15", "Current")
    ' Leaves most slots empty with bare commas and passes "W|Mo" as the choice list. The default
    ' "W" is the first choice. The tenth argument is False, as it is for the other entries that
    ' carry a choice list.
    XRFTarget = New cAccess(Basic.MsgX("ターゲット", Nothing), , , , , , , , "W|Mo", False, True, True, AccessMode.Measure, AccessType.String, "W", "Target")
    ' Minutes with format "0", the numbers 1 and 1000000, and the default "10". It uses
    ' AccessMode.Normal, not Measure like the tube settings.
    MinuteTime = New cAccess(Basic.MsgX("時間(分)", Nothing), , "min", , "0", 1, 1000000, , , True, True, True, AccessMode.Normal, AccessType.Number, "10", "MinuteTime")
    ' From here on, the identity and result entries fill unused slots with explicit Nothing. They
    ' differ mainly in mode (Result, Data or Normal), type and short name.
    Sample = New cAccess(Basic.MsgX("試料名", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Result, AccessType.String, Nothing, "Sample")
    Comment = New cAccess(Basic.MsgX("コメント", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Data, AccessType.String, Nothing, "Comment")
    DateTime = New cAccess(Basic.MsgX("測定日時", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Result, AccessType.Date, Nothing, "DateTime")
    ' Recipe differs from its neighbours in that its tenth argument is False. Group below also
    ' uses the short name "Recipe".
    Recipe = New cAccess(Basic.MsgX("条件名", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, True, True, AccessMode.Result, AccessType.String, Nothing, "Recipe")
    Number = New cAccess(Basic.MsgX("測定番号", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.String, Nothing, "Number")
    Control = New cAccess(Basic.MsgX("コントロール", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Result, AccessType.String, Nothing, "Control")
    Machine = New cAccess(Basic.MsgX("装置", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Result, AccessType.String, Nothing, "Machine")
    Balance = New cAccess(Basic.MsgX("バランス", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.String, Nothing, "Balance")
    ' The fourth slot, which elsewhere holds notes such as "0:None", carries an example curve
    ' string. Groups are separated by semicolons, and each group is an element symbol followed by
    ' one or two comma-separated numbers.
    Curve = New cAccess(Basic.MsgX("検量線", Nothing), Nothing, Nothing, "Au,1.2,0.2;Cu,0.9;Ag,0.9,-1  <-Example)", Nothing, Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.String, Nothing, "Curve")
    Correct = New cAccess(Basic.MsgX("補正項目", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.String, Nothing, "Correct")
    Certify = New cAccess(Basic.MsgX("認証値", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Result, AccessType.String, Nothing, "Certify")
    ' Element and Fitting pass Basic.InputMultiElement as a delegate in the slot after the short
    ' name. These two are the only entries here that get an input routine.
    Element = New cAccess(Basic.MsgX("解析元素", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, True, True, AccessMode.Normal, AccessType.String, Nothing, "Element", AddressOf Basic.InputMultiElement)
    Fitting = New cAccess(Basic.MsgX("フィッティング元素", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, True, True, AccessMode.Normal, AccessType.String, Nothing, "Fitting", AddressOf Basic.InputMultiElement)
    ' Seven primary filter choices, with the first, "primaryA", as the default. Filter2 below
    ' lists four secondary choices and defaults to "secondaryA".
    Filter1 = New cAccess(Basic.MsgX("１次フィルタ", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, "primaryA|primaryB|primaryC|primaryD|primaryE1|primaryE3|primaryE8", False, True, True, AccessMode.Measure, AccessType.String, "primaryA", "Filter1")
    Filter2 = New cAccess(Basic.MsgX("２次フィルタ", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, "secondaryA|secondaryB|secondaryC|secondaryD", False, True, True, AccessMode.Measure, AccessType.String, "secondaryA", "Filter2")
    ' MeasureTime is a Measure-mode number with the default "50" seconds. LiveTime and RealTime
    ' share the sec unit but are Result-mode entries with no default.
    MeasureTime = New cAccess(Basic.MsgX("測定時間", Nothing), Nothing, "sec", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Measure, AccessType.Number, "50", "MeasureTime")
    LiveTime = New cAccess(Basic.MsgX("Live Time", Nothing), Nothing, "sec", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Result, AccessType.Number, Nothing, "LiveTime")
    RealTime = New cAccess(Basic.MsgX("Real Time", Nothing), Nothing, "sec", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Result, AccessType.Number, Nothing, "RealTime")
    ' DeadRate and DeadRate5 share the label "Dead Rate" and the % unit. They differ only in
    ' format ("0.0" against "0.00000") and short name, so the same rate can be shown with one or
    ' with five decimals.
    DeadRate = New cAccess(Basic.MsgX("Dead Rate", Nothing), Nothing, "%", Nothing, "0.0", Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Result, AccessType.Number, Nothing, "DeadRate")
    DeadRate5 = New cAccess(Basic.MsgX("Dead Rate", Nothing), Nothing, "%", Nothing, "0.00000", Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Result, AccessType.Number, Nothing, "DeadRate5")
    ICR = New cAccess(Basic.MsgX("ICR", Nothing), Nothing, "cps", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Result, AccessType.Number, Nothing, "ICR")
    OCR = New cAccess(Basic.MsgX("OCR", Nothing), Nothing, "cps", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Result, AccessType.Number, Nothing, "OCR")
    ' The four calibration terms EA, EB, RA and RB all use the scientific format "0.000000E+00"
    ' and are Result-mode numbers with no default.
    CalibrateEA = New cAccess(Basic.MsgX("EA", Nothing), Nothing, Nothing, Nothing, "0.000000E+00", Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Result, AccessType.Number, Nothing, "CalibrateEA")
    CalibrateEB = New cAccess(Basic.MsgX("EB", Nothing), Nothing, Nothing, Nothing, "0.000000E+00", Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Result, AccessType.Number, Nothing, "CalibrateEB")
    CalibrateRA = New cAccess(Basic.MsgX("RA", Nothing), Nothing, Nothing, Nothing, "0.000000E+00", Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Result, AccessType.Number, Nothing, "CalibrateRA")
    CalibrateRB = New cAccess(Basic.MsgX("RB", Nothing), Nothing, Nothing, Nothing, "0.000000E+00", Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Result, AccessType.Number, Nothing, "CalibrateRB")
    ' The calibration date is typed AccessType.Date, as is DateTime above.
    CalibrateDate = New cAccess(Basic.MsgX("E校正", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Result, AccessType.Date, Nothing, "CalibrateDate")
    ' The graph cursor pairs use keV for X and cps for Y, all with format "0.000". Their short
    ' names drop the XRF prefix ("GraphX1" and so on).
    XRFGraphX1 = New cAccess(Basic.MsgX("X1", Nothing), Nothing, "keV", Nothing, "0.000", Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Data, AccessType.Number, Nothing, "GraphX1")
    XRFGraphY1 = New cAccess(Basic.MsgX("Y1", Nothing), Nothing, "cps", Nothing, "0.000", Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Data, AccessType.Number, Nothing, "GraphY1")
    XRFGraphX2 = New cAccess(Basic.MsgX("X2", Nothing), Nothing, "keV", Nothing, "0.000", Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Data, AccessType.Number, Nothing, "GraphX2")
    XRFGraphY2 = New cAccess(Basic.MsgX("Y2", Nothing), Nothing, "cps", Nothing, "0.000", Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Data, AccessType.Number, Nothing, "GraphY2")
    ' The result table columns are Normal-mode strings. ResultCertify reuses the short name
    ' "Certify" that the Certify field already uses.
    ResultName = New cAccess(Basic.MsgX("名前", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.String, Nothing, "Name")
    ResultTitle = New cAccess(Basic.MsgX("タイトル", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.String, Nothing, "Title")
    ResultValue = New cAccess(Basic.MsgX("値", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.String, Nothing, "Value")
    ResultUnit = New cAccess(Basic.MsgX("単位", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.String, Nothing, "Unit")
    ResultProfile = New cAccess(Basic.MsgX("XRF", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.String, Nothing, "Profile")
    ResultCertify = New cAccess(Basic.MsgX("認証値", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.String, Nothing, "Certify")
    ResultDifference = New cAccess(Basic.MsgX("差分", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.String, Nothing, "Difference")
    ' Smoothing points default to "7". SMNumber defaults to "1" and carries the note "0:None" for
    ' the zero value.
    SMPoint = New cAccess(Basic.MsgX("スムージングポイント", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.Number, "7", "SMPoint")
    SMNumber = New cAccess(Basic.MsgX("スムージング回数", Nothing), Nothing, Nothing, "0:None", Nothing, Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.Number, "1", "SMNumber")
    BGType = New cAccess(Basic.MsgX("BGType", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.Number, "0", "BGType")
    BGPoint = New cAccess(Basic.MsgX("BGポイント", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.Number, "7", "BGPoint")
    BGNumber = New cAccess(Basic.MsgX("BG回数", Nothing), Nothing, Nothing, "0:None", Nothing, Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.Number, "100", "BGNumber")
    ' BGLine passes the integer 0 as its default where most entries pass a string.
    BGLine = New cAccess(Basic.MsgX("BGLine", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.Number, 0, "BGLine")
    ' The default is a comma-separated list of six numbers, "5,10,15,20,25,30", stored as a
    ' String-typed value.
    BGParam = New cAccess(Basic.MsgX("BGParam", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.String, "5,10,15,20,25,30", "BGParam")
    ' Ka2Ratio defaults to "50" %, with "0:None" noted for zero. Ka2Sub uses unit A, five decimals
    ' and the default "0.002".
    Ka2Ratio = New cAccess(Basic.MsgX("Ka2除去(Ka2の比)", Nothing), Nothing, "%", "0:None", Nothing, Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.Number, "50", "Ka2Ratio")
    Ka2Sub = New cAccess(Basic.MsgX("Ka2除去(Ka2-Ka1)", Nothing), Nothing, "A", Nothing, "0.00000", Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.Number, "0.002", "Ka2Sub")
    ' AutoMarkerLevel and Ka2Width both carry the "0:None" note. Their defaults are "2.5" % and
    ' "0" deg.
    AutoMarkerLevel = New cAccess(Basic.MsgX("自動マーカ レベル", Nothing), Nothing, "%", "0:None", Nothing, Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.Number, "2.5", "AutoMarkerLevel")
    Ka2Width = New cAccess(Basic.MsgX("Ka2までの幅", Nothing), Nothing, "deg", "0:None", Nothing, Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.Number, "0", "Ka2Width")
    ' Group passes a cRecipeExpand built from Basic.RecipePath("*.spc") in the last slot, and it
    ' is the only entry in the file given one. Its short name "Recipe" matches the Recipe field
    ' above.
    Group = New cAccess(Basic.MsgX("グループ", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, True, True, AccessMode.Normal, AccessType.String, Nothing, "Recipe", Nothing, New cRecipeExpand(Basic.RecipePath("*.spc")))
    XRFEnergy = New cAccess(Basic.MsgX("エネルギー", Nothing), Nothing, "keV", Nothing, "0.00", Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.Number, "0", "Energy")
    ' XRFIntensity is typed String while XRFEnergy is Number, even though both give a unit and a
    ' numeric format. Its short name "Intensity" is shared with IntensityXRD.
    XRFIntensity = New cAccess(Basic.MsgX("強度", Nothing), Nothing, "cps", Nothing, "0.000", Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.String, Nothing, "Intensity")


    ' The twenty custom entries are identical apart from their number. Like PoleG, SpeedB,
    ' TargetXRD and RotateSpeedXRD, they pass False as the twelfth argument where most entries
    ' pass True.
    Custom01 = New cAccess(Basic.MsgX("カスタム01", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, False, AccessMode.Normal, AccessType.String, Nothing, "Custom01")
    Custom02 = New cAccess(Basic.MsgX("カスタム02", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, False, AccessMode.Normal, AccessType.String, Nothing, "Custom02")
    Custom03 = New cAccess(Basic.MsgX("カスタム03", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, False, AccessMode.Normal, AccessType.String, Nothing, "Custom03")
    Custom04 = New cAccess(Basic.MsgX("カスタム04", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, False, AccessMode.Normal, AccessType.String, Nothing, "Custom04")
    Custom05 = New cAccess(Basic.MsgX("カスタム05", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, False, AccessMode.Normal, AccessType.String, Nothing, "Custom05")
    Custom06 = New cAccess(Basic.MsgX("カスタム06", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, False, AccessMode.Normal, AccessType.String, Nothing, "Custom06")
    Custom07 = New cAccess(Basic.MsgX("カスタム07", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, False, AccessMode.Normal, AccessType.String, Nothing, "Custom07")
    Custom08 = New cAccess(Basic.MsgX("カスタム08", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, False, AccessMode.Normal, AccessType.String, Nothing, "Custom08")
    Custom09 = New cAccess(Basic.MsgX("カスタム09", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, False, AccessMode.Normal, AccessType.String, Nothing, "Custom09")
    Custom10 = New cAccess(Basic.MsgX("カスタム10", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, False, AccessMode.Normal, AccessType.String, Nothing, "Custom10")
    Custom11 = New cAccess(Basic.MsgX("カスタム11", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, False, AccessMode.Normal, AccessType.String, Nothing, "Custom11")
    Custom12 = New cAccess(Basic.MsgX("カスタム12", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, False, AccessMode.Normal, AccessType.String, Nothing, "Custom12")
    Custom13 = New cAccess(Basic.MsgX("カスタム13", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, False, AccessMode.Normal, AccessType.String, Nothing, "Custom13")
    Custom14 = New cAccess(Basic.MsgX("カスタム14", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, False, AccessMode.Normal, AccessType.String, Nothing, "Custom14")
    Custom15 = New cAccess(Basic.MsgX("カスタム15", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, False, AccessMode.Normal, AccessType.String, Nothing, "Custom15")
    Custom16 = New cAccess(Basic.MsgX("カスタム16", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, False, AccessMode.Normal, AccessType.String, Nothing, "Custom16")
    Custom17 = New cAccess(Basic.MsgX("カスタム17", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, False, AccessMode.Normal, AccessType.String, Nothing, "Custom17")
    Custom18 = New cAccess(Basic.MsgX("カスタム18", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, False, AccessMode.Normal, AccessType.String, Nothing, "Custom18")
    Custom19 = New cAccess(Basic.MsgX("カスタム19", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, False, AccessMode.Normal, AccessType.String, Nothing, "Custom19")
    Custom20 = New cAccess(Basic.MsgX("カスタム20", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, False, AccessMode.Normal, AccessType.String, Nothing, "Custom20")

    ' Base descriptor for 2θ, with unit deg, format "0.000", the numbers 0 and 160 and the default
    ' "0". PeakTheta2, BGTheta2 and the start, stop and step entries below are built from it.
    Theta2XRD = New cAccess(Basic.MsgX("２θ", Nothing), Nothing, "deg", Nothing, "0.000", 0, 160, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.Number, "0", "Theta2")
    ' Base angle descriptor with the numbers -10 and 80. θS, θD, the fixed θS and ω entries are
    ' derived from it.
    AngleXRD = New cAccess(Basic.MsgX("角度", Nothing), Nothing, "deg", Nothing, "0.000", -10, 80, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.Number, "0", "Angle")
    IntensityXRD = New cAccess(Basic.MsgX("強度", Nothing), Nothing, "cps", Nothing, "0.000", Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.Number, Nothing, "Intensity")
    RatioXRD = New cAccess(Basic.MsgX("I/I0", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.Number, Nothing, "Ratio")
    ' The derived form takes an existing cAccess, a new label and a short name. AngleXRD must
    ' already be assigned on the line above, or Nothing would be passed.
    Angle1XRD = New cAccess(AngleXRD, Basic.MsgX("θS", Nothing), "Angle1", , , , )
    Angle2XRD = New cAccess(AngleXRD, Basic.MsgX("θD", Nothing), "Angle2", , , , )
    PoleA = New cAccess(Basic.MsgX("α軸", Nothing), Nothing, "deg", Nothing, "0.00", 0, 75, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.Number, "0", "PoleA")
    PoleB = New cAccess(Basic.MsgX("β軸", Nothing), Nothing, "deg", Nothing, "0.0", 0, 360, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.Number, "0", "PoleB")
    PoleG = New cAccess(Basic.MsgX("γ軸", Nothing), Nothing, "mm", Nothing, "0.0", 0, 100, Nothing, Nothing, True, True, False, AccessMode.Normal, AccessType.Number, "0", "PoleG")
    ' SpeedB has an English label and the numeric default 0.1 rather than a string.
    SpeedB = New cAccess(Basic.MsgX("速度β", "Speed B"), Nothing, "deg/min", Nothing, "0.000", Nothing, Nothing, Nothing, Nothing, True, True, False, AccessMode.Normal, AccessType.Number, 0.1, "SpeedB")
    VoltageXRD = New cAccess(Basic.MsgX("管電圧", Nothing), Nothing, "kV", Nothing, "0", 0, 100, Nothing, Nothing, True, True, True, AccessMode.Measure, AccessType.Number, "10", "Voltage")
    CurrentXRD = New cAccess(Basic.MsgX("管電流", Nothing), Nothing, "mA", Nothing, "0", 0, 100, Nothing, Nothing, True, True, True, AccessMode.Measure, AccessType.Number, "2", "Current")
    ' The XRD target starts with the empty default "". The constructor later overwrites its value
    ' from the system setting.
    TargetXRD = New cAccess(Basic.MsgX("ターゲット", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, True, False, AccessMode.Measure, AccessType.String, "", "Target")
    ' The slit choice lists put the default first: "1.0deg" for DSlit and SSlit, and "0.15mm" for
    ' RSlit.
    DSlitXRD = New cAccess(Basic.MsgX("DSlit", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, "1.0deg|0.5deg|2.0deg", False, True, True, AccessMode.Measure, AccessType.String, "1.0deg", "DSlit")
    SSlitXRD = New cAccess(Basic.MsgX("SSlit", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, "1.0deg|0.5deg|2.0deg", False, True, True, AccessMode.Measure, AccessType.String, "1.0deg", "SSlit")
    RSlitXRD = New cAccess(Basic.MsgX("RSlit", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, "0.15mm|0.3mm", False, True, True, AccessMode.Measure, AccessType.String, "0.15mm", "RSlit")
    ' Order and Register pass plain strings as labels instead of going through Basic.MsgX. Order's
    ' choices "0|1|2" get display texts near the end of the constructor.
    Order = New cAccess("次数", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, "0|1|2", False, True, True, AccessMode.Normal, AccessType.String, "0", "Order")
    ' Register is the only entry typed AccessType.Boolean, and it has no default.
    Register = New cAccess("登録", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.Boolean, Nothing, "Register")
    ' PeakTheta2 and BGTheta2 are both derived from Theta2XRD. Only BGTheta2 has Null set
    ' afterwards.
    PeakTheta2 = New cAccess(Theta2XRD, Basic.MsgX("ピーク", Nothing), "Peak", , , , )
    BGTheta2 = New cAccess(Theta2XRD, Basic.MsgX("B.G.", Nothing), "BG", , , , )
    HKL = New cAccess(Basic.MsgX("HKL", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.String, Nothing, "HKL")
    ValueD = New cAccess(Basic.MsgX("d値", Nothing), Nothing, "Å", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.String, Nothing, "ValueD")
    ' ThetaSAngleXRD passes 0 after its short name and the note "0:None" through Basic.MsgX in a
    ' later slot.
    ThetaSAngleXRD = New cAccess(AngleXRD, Basic.MsgX("θS固定", Nothing), "ThetaS", 0, , , , Basic.MsgX("0:None", Nothing))
    OmegaAngleXRD = New cAccess(AngleXRD, Basic.MsgX("ω角度", Nothing), "Omega", , , , , )
    ' The start, stop and step entries pass 10, 50 and 1 after their short names. All three
    ' inherit the settings of Theta2XRD.
    StartThetaXRD = New cAccess(Theta2XRD, Basic.MsgX("開始角度", Nothing), "Start", 10, , , , )
    StopThetaXRD = New cAccess(Theta2XRD, Basic.MsgX("終了角度", Nothing), "Stop", 50, , , , )
    StepThetaXRD = New cAccess(Theta2XRD, Basic.MsgX("測定幅", Nothing), "Step", 1, , , , )
    MachineXRD = New cAccess(Basic.MsgX("装置構成", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.String, "Cu,NF", "Machine")
    ' HighVoltage runs between the numbers 0 and 1250 with a default of 1250, so it starts at the
    ' upper number.
    HighVoltage = New cAccess(Basic.MsgX("HV", Nothing), Nothing, "V", Nothing, "0", 0, 1250, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.Number, 1250, "HighVoltage")
    PHA = New cAccess(Basic.MsgX("PHA", Nothing), Nothing, "V", Nothing, "0.000", 0, 5, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.Number, 0.5, "PHA")
    PHALower = New cAccess(Basic.MsgX("LL", Nothing), Nothing, "V", Nothing, "0.000", 0, 5, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.Number, 0.5, "PHALower")
    ' The three PHA entries share the unit V, the numbers 0 and 5 and the default 0.5. Only the
    ' window entry carries the note "0:Open".
    PHAWindow = New cAccess(Basic.MsgX("WW", Nothing), Nothing, "V", Basic.MsgX("0:Open", Nothing), "0.000", 0, 5, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.Number, 0.5, "PHAWindow")
    FixTimeXRD = New cAccess(Basic.MsgX("FT", Nothing), Nothing, "sec", Nothing, "0.00", 0, Nothing, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.Number, 1, "FixTime")
    ' FixCount defaults to 0, with "0:Free" noted for that value. FixTime gives only a lower
    ' number of 0 and defaults to 1 second.
    FixCountXRD = New cAccess(Basic.MsgX("FC", Nothing), Nothing, "count", Basic.MsgX("0:Free", Nothing), "0", 0, Nothing, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.Number, 0, "FixCount")
    ' ScanModeXRD and MoveModeXRD take their defaults from enum names via ToString, which gives
    ' "Theta" and "Scan". Their choices are attached after all fields exist.
    ScanModeXRD = New cAccess(Basic.MsgX("スキャン", "Scan Mode"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, True, True, AccessMode.Normal, AccessType.String, ScanXRDEnum.Theta.ToString, "Scan", Nothing, Nothing)
    MoveModeXRD = New cAccess(Basic.MsgX("移動モード", "Move Mode"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, True, True, AccessMode.Normal, AccessType.String, MoveModeXRDEnum.Scan.ToString, "Move", Nothing, Nothing)
    ' Both speeds give a lower number of 0.001 and no upper one, with a default of 0.1.
    ' MoveSpeedXRD is in deg/min and RotateSpeedXRD in deg/sec.
    MoveSpeedXRD = New cAccess(Basic.MsgX("移動速度", "Scan Speed"), Nothing, "deg/min", Nothing, "0.000", 0.001, Nothing, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.Number, 0.1, "Speed")
    RotateSpeedXRD = New cAccess(Basic.MsgX("回転速度", "Rotate Speed"), Nothing, "deg/sec", Nothing, "0.000", 0.001, Nothing, Nothing, Nothing, True, True, False, AccessMode.Normal, AccessType.Number, 0.1, "Rotate")
    ' The correction terms a, b and c use scientific format and default to "0". Their labels match
    ' the coefficients named in Order's display texts.
    CurveAXRD = New cAccess(Basic.MsgX("軸補正a", Nothing), Nothing, Nothing, Nothing, "0.000000E+00", Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.Number, "0", "CurveA")
    CurveBXRD = New cAccess(Basic.MsgX("軸補正b", Nothing), Nothing, Nothing, Nothing, "0.000000E+00", Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.Number, "0", "CurveB")
    CurveCXRD = New cAccess(Basic.MsgX("軸補正c", Nothing), Nothing, Nothing, Nothing, "0.000000E+00", Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.Number, "0", "CurveC")
    ' The water readings have no default and no range, only a unit and format. Threshold defaults
    ' to 50 %.
    WaterTemp = New cAccess(Basic.MsgX("水温", Nothing), Nothing, "°", Nothing, "0", Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.Number, Nothing, "Temp")
    WaterFlow = New cAccess(Basic.MsgX("流量", Nothing), Nothing, "l/min", Nothing, "0.0", Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.Number, Nothing, "Flow")
    Threshold = New cAccess(Basic.MsgX("しきい値", "Threshold"), Nothing, "%", Nothing, "0", Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.Number, 50, "Threshold")
    ' WidthXRD is derived from IntensityXRD, so that field must be built first.
    WidthXRD = New cAccess(IntensityXRD, Basic.MsgX("FWHM", Nothing), "Width", , , , , )
    ' The four option entries are typed String but pass Boolean defaults, and Nothing where other
    ' entries give a short name. Only MeasureBuzzer defaults to True.
    prtSlitXRD = New cAccess(Basic.MsgX("スリットを印刷する。", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.String, False, Nothing, Nothing, Nothing)
    optPoleFigure = New cAccess(Basic.MsgX("ポールフィギュアの測定を行う。", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.String, False, Nothing, Nothing, Nothing)
    SimpleCounterMode = New cAccess(Basic.MsgX("シンプルカウンターモード。", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.String, False, Nothing, Nothing, Nothing)
    MeasureBuzzer = New cAccess(Basic.MsgX("測定終了後ブザーを鳴らす。", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, True, AccessMode.Normal, AccessType.String, True, Nothing, Nothing, Nothing)

    ' Set after construction, since the derived constructor call above takes no such argument.
    ' PeakTheta2 keeps its default.
    BGTheta2.Null = True

    ' The add order fixes the list index: Custom01 is at 0 and Custom20 at 19. Reordering these
    ' lines changes which entry an index reaches.
    CustomList.Add(Custom01)
    CustomList.Add(Custom02)
    CustomList.Add(Custom03)
    CustomList.Add(Custom04)
    CustomList.Add(Custom05)
    CustomList.Add(Custom06)
    CustomList.Add(Custom07)
    CustomList.Add(Custom08)
    CustomList.Add(Custom09)
    CustomList.Add(Custom10)
    CustomList.Add(Custom11)
    CustomList.Add(Custom12)
    CustomList.Add(Custom13)
    CustomList.Add(Custom14)
    CustomList.Add(Custom15)
    CustomList.Add(Custom16)
    CustomList.Add(Custom17)
    CustomList.Add(Custom18)
    CustomList.Add(Custom19)
    CustomList.Add(Custom20)

    ' EnumType is assigned before the Enum calls, with Scan added before Step.
    With MoveModeXRD
      .EnumType = GetType(MoveModeXRDEnum)
      .Enum(MoveModeXRDEnum.Scan)
      .Enum(MoveModeXRDEnum.Step)
    End With

    ' All three scan modes are registered. θ-2θ omits the fourth argument, while 2θScan and ωScan
    ' pass False there. Theta is the default given at construction.
    With ScanModeXRD
      .EnumType = GetType(ScanXRDEnum)
      .Enum(ScanXRDEnum.Theta, , "θ-2θ")
      .Enum(ScanXRDEnum.ThetaD, , "2θScan", False)
      .Enum(ScanXRDEnum.Omega, , "ωScan", False)
    End With

    ' Replaces the empty default with the stored setting "Machine.XRD.Target". Because it runs
    ' inside New, every new instance reads the setting again.
    TargetXRD.Value = Basic.GetSystemValue("Machine.XRD.Target", "")

    ' Gives display texts to the string keys "0", "1" and "2", which match Order's pipe choice
    ' list and its default "0". They name the zeroth-order X+c, first-order bX+c and second-order
    ' aX2+bX+c forms.
    With Order
      .Enum("0",  , Basic.MsgX("0次式(X+c)", Nothing))
      .Enum("1",  , Basic.MsgX("1次式(bX+c)", Nothing))
      .Enum("2",  , Basic.MsgX("2次式(aX2+bX+c)", Nothing))
    End With

  End Sub

End Class
