''' <summary>
''' Builds, for each instance, the catalogue of cAccess entries that an X-ray fluorescence and X-ray
''' diffraction program uses. It covers menu and toolbar commands, tube, filter and timing settings,
''' calibration, graph and smoothing parameters, diffraction angles, detector settings and twenty
''' custom slots. Each entry comes from a field initializer that takes a bilingual label from
''' Basic.MsgX plus positional values such as a unit ("kV"), a number format ("0.0"), a low/high
''' pair, a pipe-separated choice list, an AccessType, a default and a short key string. Entries
''' built from another entry (AngleXRD, Theta2XRD, IntensityXRD) rely on that entry appearing
''' earlier, because field initializers run in textual order before the constructor body. The
''' constructor then gathers the custom slots into CustomList, registers the enum values for
''' MoveModeXRD and Order, and loads the diffraction target from the system settings.
''' </summary>
Public Class cAccessSPC
	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	'   Exec.
	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	Public ShowHKL As New cAccess(Basic.MsgX("HKLを表示する。", "Show HKL"), Resource.img.HKL, , , , , , , , , , , , True, , , , True)
	''' <summary>
	''' Passes False in the slot where ShowHKL passes True, the same slot in which VoltageXRF passes
	''' its "48". Of the four Show entries, only ShowHKL starts out True, and it alone leaves the
	''' AccessType slot empty.
	''' </summary>
	Public ShowTheta2 As New cAccess(Basic.MsgX("２Θを表示する。", "Show 2Θ"), Resource.img.Theta2, , , , , , , , , , , AccessType.String, False, , , , True)
	Public ShowValueD As New cAccess(Basic.MsgX("d値を表示する。", "Show d"), Resource.img.ValueD, , , , , , , , , , , AccessType.String, False, , , , True)
	Public ShowDetail As New cAccess(Basic.MsgX("詳細データ表示", "Show Detail"), Resource.img.DetailProfile, , , , , , , , , , , AccessType.String, False, , , , True)

	''' <summary>
	''' The machine and measurement command entries carry only a label, plus an image for
	''' MeasureStart and MeasureStop, with no type, default or key.
	''' </summary>
	Public MaintenanceMenu As New cAccess(Basic.MsgX("装置", "Machine"))
	Public MaintenanceSCRead As New cAccess(Basic.MsgX("SCリード", "SC Read"))
	Public MaintenanceXGSet As New cAccess(Basic.MsgX("XGセット", "XG Set"))
	Public MaintenanceXGAging As New cAccess(Basic.MsgX("XGｴｰｼﾞﾝｸﾞ", "XG Aging"))
	Public MaintenanceInitialize As New cAccess(Basic.MsgX("装置初期化", "Initialize"))
	Public MaintenanceMachine As New cAccess(Basic.MsgX("メンテナンス", "Maintenance"))

	Public MeasureHV As New cAccess(Basic.MsgX("HV測定", "Measure HV"))
	Public MeasurePHA As New cAccess(Basic.MsgX("PHA測定", "Measure PHA"))
	Public MeasureStart As New cAccess(Basic.MsgX("測定", "Measure"), Resource.img.Arrow)
	Public MeasureStop As New cAccess(Basic.MsgX("停止", "Stop"), Resource.img.Stop)

	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	'   XRF
	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	' Peak.
	Public VoltageXRF As New cAccess(Basic.MsgX("管電圧", Nothing), , "kV", , "0.0", 10, 48, , , , , , AccessType.Number, "48", "Voltage")
	''' <summary>
	''' Format "0.00" shows two decimals, so 0.1234 displays as "0.12". The 0 and 0.2 pair brackets
	''' the "0.15" default, just as 10 and 48 bracket VoltageXRF's "48".
	''' </summary>
	Public CurrentXRF As New cAccess(Basic.MsgX("管電流", Nothing), , "mA", , "0.00", 0, 0.2, , , , , , AccessType.Number, "0.15", "Current")
	''' <summary>
	''' The choice list "W|Mo" offers two items, and the default "W" is the first of them.
	''' </summary>
	Public TargetXRF As New cAccess(Basic.MsgX("ターゲット", Nothing), , , , , , , , "W|Mo", False, , , AccessType.String, "W", "Target")
	''' <summary>
	''' Format "0" shows whole minutes, so 12.6 displays as "13". The pair 1 and 1000000 surrounds
	''' the "10" default.
	''' </summary>
	Public MinuteTime As New cAccess(Basic.MsgX("時間(分)", Nothing), , "min", , "0", 1, 1000000, , , , , , AccessType.Number, "10", "MinuteTime")
	''' <summary>
	''' The keys "Name", "Title", "Value", "Unit", "Profile", "Certify" and "Difference" are
	''' repeated by the Result entries below, so the key string alone cannot tell a Peak entry from
	''' its Result twin.
	''' </summary>
	Public PeakNameXRF As New cAccess(Basic.MsgX("名前", Nothing), , , , , , , , , , , , AccessType.String, , "Name")
	Public PeakTitleXRF As New cAccess(Basic.MsgX("タイトル", Nothing), , , , , , , , , , , , AccessType.String, , "Title")
	Public PeakValueXRF As New cAccess(Basic.MsgX("値", Nothing), , , , , , , , , , , , AccessType.String, , "Value")
	Public PeakUnitXRF As New cAccess(Basic.MsgX("単位", Nothing), , , , , , , , , , , , AccessType.String, , "Unit")
	Public PeakProfileXRF As New cAccess(Basic.MsgX("プロファイル", Nothing), , , , , , , , , , , , AccessType.String, , "Profile")
	''' <summary>
	''' "Certify" is the key of three entries: this one, Certify and ResultCertify.
	''' </summary>
	Public PeakCertifyXRF As New cAccess(Basic.MsgX("認証値", Nothing), , , , , , , , , , , , AccessType.String, , "Certify")
	Public PeakDifferenceXRF As New cAccess(Basic.MsgX("差分", Nothing), , , , , , , , , , , , AccessType.String, , "Difference")

	' Result.
	Public Sample As New cAccess(Basic.MsgX("試料名", Nothing), , , , , , , , , , , , AccessType.String, , "Sample")
	Public Comment As New cAccess(Basic.MsgX("コメント", Nothing), , , , , , , , , , , , AccessType.String, , "Comment")
	''' <summary>
	''' Inside this class the name DateTime refers to this field, so any use of the System.DateTime
	''' type here has to be fully qualified.
	''' </summary>
	Public DateTime As New cAccess(Basic.MsgX("測定日時", Nothing), , , , , , , , , , , , AccessType.Date, , "DateTime")
	''' <summary>
	''' Recipe leaves the AccessType slot empty. Its key "Recipe" is also given to Group further
	''' down.
	''' </summary>
	Public Recipe As New cAccess(Basic.MsgX("条件名", Nothing), , , , , , , , , False, , , , , "Recipe")
	Public Number As New cAccess(Basic.MsgX("測定番号", Nothing), , , , , , , , , , , , AccessType.String, , "Number")
	Public Control As New cAccess(Basic.MsgX("コントロール", Nothing), , , , , , , , , , , , AccessType.String, , "Control")
	Public Machine As New cAccess(Basic.MsgX("装置", Nothing), , , , , , , , , , , , AccessType.String, , "Machine")
	Public Balance As New cAccess(Basic.MsgX("バランス", Nothing), , , , , , , , , , , , AccessType.String, , "Balance")
	''' <summary>
	''' The text in the fourth slot is a sample of the expected layout: element groups separated by
	''' semicolons, each an element symbol followed by one or two comma-separated numbers.
	''' </summary>
	Public Curve As New cAccess(Basic.MsgX("検量線", Nothing), , , "Au,1.2,0.2;Cu,0.9;Ag,0.9,-1  <-Example)", , , , , , , , , AccessType.String, , "Curve")
	Public Correct As New cAccess(Basic.MsgX("補正項目", Nothing), , , , , , , , , , , , AccessType.String, , "Correct")
	Public Certify As New cAccess(Basic.MsgX("認証値", Nothing), , , , , , , , , , , , AccessType.String, , "Certify")

	' Element.
	Public Element As New cAccess(Basic.MsgX("解析元素", Nothing), , , , , , , , , False, , , AccessType.String, , "Element", New InputAction(AddressOf Common.InputMultiElement))
	Public Fitting As New cAccess(Basic.MsgX("フィッティング元素", Nothing), , , , , , , , , False, , , AccessType.String, , "Fitting", New InputAction(AddressOf Common.InputMultiElement))
	''' <summary>
	''' The default "primaryA" is the first of the seven pipe-separated choices. Filter2 follows the
	''' same pattern with "secondaryA".
	''' </summary>
	Public Filter1 As New cAccess(Basic.MsgX("１次F", Nothing), , , , , , , False, "primaryA|primaryB|primaryC|primaryD|primaryE1|primaryE3|primaryE8", False, , , AccessType.String, "primaryA", "Filter1")
	Public Filter2 As New cAccess(Basic.MsgX("２次F", Nothing), , , , , , , False, "secondaryA|secondaryB|secondaryC|secondaryD", False, , , AccessType.String, "secondaryA", "Filter2")
	''' <summary>
	''' Only MeasureTime has a default ("50") among the time and rate entries here; LiveTime,
	''' RealTime, ICR and OCR have no default, format or range.
	''' </summary>
	Public MeasureTime As New cAccess(Basic.MsgX("測定時間", Nothing), , "sec", , , , , , , , , , AccessType.Number, "50", "MeasureTime")
	Public LiveTime As New cAccess(Basic.MsgX("Live Time", Nothing), , "sec", , , , , , , , , , AccessType.Number, , "LiveTime")
	Public RealTime As New cAccess(Basic.MsgX("Real Time", Nothing), , "sec", , , , , , , , , , AccessType.Number, , "RealTime")
	''' <summary>
	''' Format "0.0" turns 3.14159 into "3.1". DeadRate5 shares the same label but uses format
	''' "0.00000", which gives "3.14159", and it has its own key, "DeadRate5".
	''' </summary>
	Public DeadRate As New cAccess(Basic.MsgX("Dead Rate", Nothing), , "%", , "0.0", , , , , , , , AccessType.Number, , "DeadRate")
	Public DeadRate5 As New cAccess(Basic.MsgX("Dead Rate", Nothing), , "%", , "0.00000", , , , , , , , AccessType.Number, , "DeadRate5")
	Public ICR As New cAccess(Basic.MsgX("ICR", Nothing), , "cps", , , , , , , , , , AccessType.Number, , "ICR")
	Public OCR As New cAccess(Basic.MsgX("OCR", Nothing), , "cps", , , , , , , , , , AccessType.Number, , "OCR")

	' Calibraete.
	Public CalibrateEA As New cAccess(Basic.MsgX("EA", Nothing), , , , "0.000000E+00", , , , , , , , AccessType.Number, , "CalibrateEA")
	Public CalibrateEB As New cAccess(Basic.MsgX("EB", Nothing), , , , "0.000000E+00", , , , , , , , AccessType.Number, , "CalibrateEB")
	Public CalibrateRA As New cAccess(Basic.MsgX("RA", Nothing), , , , "0.000000E+00", , , , , , , , AccessType.Number, , "CalibrateRA")
	Public CalibrateRB As New cAccess(Basic.MsgX("RB", Nothing), , , , "0.000000E+00", , , , , , , , AccessType.Number, , "CalibrateRB")
	''' <summary>
	''' CalibrateDate is the only Date-typed entry besides DateTime.
	''' </summary>
	Public CalibrateDate As New cAccess(Basic.MsgX("E校正", Nothing), , , , , , , , , , , , AccessType.Date, , "CalibrateDate")

	' Graph.
	Public XRFGraphX1 As New cAccess(Basic.MsgX("X1", Nothing), , "keV", , "0.000", , , , , , , , AccessType.Number, , "GraphX1")
	Public XRFGraphY1 As New cAccess(Basic.MsgX("Y1", Nothing), , "cps", , "0.000", , , , , , , , AccessType.Number, , "GraphY1")
	Public XRFGraphX2 As New cAccess(Basic.MsgX("X2", Nothing), , "keV", , "0.000", , , , , , , , AccessType.Number, , "GraphX2")
	Public XRFGraphY2 As New cAccess(Basic.MsgX("Y2", Nothing), , "cps", , "0.000", , , , , , , , AccessType.Number, , "GraphY2")

	' Result.
	Public ResultName As New cAccess(Basic.MsgX("名前", Nothing), , , , , , , , , , , , AccessType.String, , "Name")
	Public ResultTitle As New cAccess(Basic.MsgX("タイトル", Nothing), , , , , , , , , , , , AccessType.String, , "Title")
	Public ResultValue As New cAccess(Basic.MsgX("値", Nothing), , , , , , , , , , , , AccessType.String, , "Value")
	Public ResultUnit As New cAccess(Basic.MsgX("単位", Nothing), , , , , , , , , , , , AccessType.String, , "Unit")
	Public ResultProfile As New cAccess(Basic.MsgX("XRF", Nothing), , , , , , , , , , , , AccessType.String, , "Profile")
	Public ResultCertify As New cAccess(Basic.MsgX("認証値", Nothing), , , , , , , , , , , , AccessType.String, , "Certify")
	Public ResultDifference As New cAccess(Basic.MsgX("差分", Nothing), , , , , , , , , , , , AccessType.String, , "Difference")

	' Plot.
	Public SMPoint As New cAccess(Basic.MsgX("スムージングポイント", Nothing), , , , , , , , , , , , AccessType.Number, "7", "SMPoint")
	''' <summary>
	''' The "0:None" text in the fourth slot gives the value 0 the name None. The default here is
	''' "1", not that named value.
	''' </summary>
	Public SMNumber As New cAccess(Basic.MsgX("スムージング回数", Nothing), , , "0:None", , , , , , , , , AccessType.Number, "1", "SMNumber")
	Public BGType As New cAccess(Basic.MsgX("BGType", Nothing), , , , , , , , , , , , AccessType.Number, "0", "BGType")
	Public BGPoint As New cAccess(Basic.MsgX("BGポイント", Nothing), , , , , , , , , , , , AccessType.Number, "15", "BGPoint")
	Public BGNumber As New cAccess(Basic.MsgX("BG回数", Nothing), , , "0:None", , , , , , , , , AccessType.Number, "100", "BGNumber")
	''' <summary>
	''' The default is passed as the integer 0, whereas BGType passes the string "0".
	''' </summary>
	Public BGLine As New cAccess(Basic.MsgX("BGLine", Nothing), , , , , , , , , , , , AccessType.Number, 0, "BGLine")
	''' <summary>
	''' The default is a comma-separated list of six numbers held as one string.
	''' </summary>
	Public BGParam As New cAccess(Basic.MsgX("BGParam", Nothing), , , , , , , , , , , , AccessType.String, "5,10,15,20,25,30", "BGParam")
	Public Ka2Ratio As New cAccess(Basic.MsgX("Ka2除去(Ka2の比)", Nothing), , "%", "0:None", , , , , , , , , AccessType.Number, "50", "Ka2Ratio")
	''' <summary>
	''' Format "0.00000" turns the default 0.002 into "0.00200".
	''' </summary>
	Public Ka2Sub As New cAccess(Basic.MsgX("Ka2除去(Ka2-Ka1)", Nothing), , "A", , "0.00000", , , , , , , , AccessType.Number, "0.002", "Ka2Sub")
	Public AutoMarkerLevel As New cAccess(Basic.MsgX("自動マーカ レベル", Nothing), , "%", "0:None", , , , , , , , , AccessType.Number, "2.5", "AutoMarkerLevel")
	''' <summary>
	''' The default "0" is the value that the "0:None" text names, so this entry starts at None.
	''' Ka2Ratio and AutoMarkerLevel start at 50 and 2.5 instead.
	''' </summary>
	Public Ka2Width As New cAccess(Basic.MsgX("Ka2までの幅", Nothing), , "deg", "0:None", , , , , , , , , AccessType.Number, "0", "Ka2Width")

	' Group.
	Public Group As New cAccess(Basic.MsgX("グループ", Nothing), , , , , , , , , False, , , AccessType.String, , "Recipe", , New cRecipeExpand(Common.RecipePath("*.spc")))

	''' <summary>
	''' XRFIntensity shares the key "Intensity" with IntensityXRD, and XRFEnergy shares "Energy"
	''' with nothing else in this class.
	''' </summary>
	Public XRFEnergy As New cAccess(Basic.MsgX("エネルギー", Nothing), , "keV", , "0.00", , , , , , , , AccessType.Number, "0", "Energy")
	Public XRFIntensity As New cAccess(Basic.MsgX("強度", Nothing), , "cps", , "0.000", , , , , , , , AccessType.String, , "Intensity")

	'''''''''''''''''''''''''''''''
	' Custom
	'''''''''''''''''''''''''''''''
	Public Custom01 As New cAccess(Basic.MsgX("カスタム01", Nothing), , , , , , , , , , , False, AccessType.String, , "Custom01")
	Public Custom02 As New cAccess(Basic.MsgX("カスタム02", Nothing), , , , , , , , , , , False, AccessType.String, , "Custom02")
	Public Custom03 As New cAccess(Basic.MsgX("カスタム03", Nothing), , , , , , , , , , , False, AccessType.String, , "Custom03")
	Public Custom04 As New cAccess(Basic.MsgX("カスタム04", Nothing), , , , , , , , , , , False, AccessType.String, , "Custom04")
	Public Custom05 As New cAccess(Basic.MsgX("カスタム05", Nothing), , , , , , , , , , , False, AccessType.String, , "Custom05")
	Public Custom06 As New cAccess(Basic.MsgX("カスタム06", Nothing), , , , , , , , , , , False, AccessType.String, , "Custom06")
	Public Custom07 As New cAccess(Basic.MsgX("カスタム07", Nothing), , , , , , , , , , , False, AccessType.String, , "Custom07")
	Public Custom08 As New cAccess(Basic.MsgX("カスタム08", Nothing), , , , , , , , , , , False, AccessType.String, , "Custom08")
	Public Custom09 As New cAccess(Basic.MsgX("カスタム09", Nothing), , , , , , , , , , , False, AccessType.String, , "Custom09")
	Public Custom10 As New cAccess(Basic.MsgX("カスタム10", Nothing), , , , , , , , , , , False, AccessType.String, , "Custom10")
	Public Custom11 As New cAccess(Basic.MsgX("カスタム11", Nothing), , , , , , , , , , , False, AccessType.String, , "Custom11")
	Public Custom12 As New cAccess(Basic.MsgX("カスタム12", Nothing), , , , , , , , , , , False, AccessType.String, , "Custom12")
	Public Custom13 As New cAccess(Basic.MsgX("カスタム13", Nothing), , , , , , , , , , , False, AccessType.String, , "Custom13")
	Public Custom14 As New cAccess(Basic.MsgX("カスタム14", Nothing), , , , , , , , , , , False, AccessType.String, , "Custom14")
	Public Custom15 As New cAccess(Basic.MsgX("カスタム15", Nothing), , , , , , , , , , , False, AccessType.String, , "Custom15")
	Public Custom16 As New cAccess(Basic.MsgX("カスタム16", Nothing), , , , , , , , , , , False, AccessType.String, , "Custom16")
	Public Custom17 As New cAccess(Basic.MsgX("カスタム17", Nothing), , , , , , , , , , , False, AccessType.String, , "Custom17")
	Public Custom18 As New cAccess(Basic.MsgX("カスタム18", Nothing), , , , , , , , , , , False, AccessType.String, , "Custom18")
	Public Custom19 As New cAccess(Basic.MsgX("カスタム19", Nothing), , , , , , , , , , , False, AccessType.String, , "Custom19")
	Public Custom20 As New cAccess(Basic.MsgX("カスタム20", Nothing), , , , , , , , , , , False, AccessType.String, , "Custom20")
	''' <summary>
	''' Created empty here and filled in the constructor, so index 0 is Custom01 and index 19 is
	''' Custom20.
	''' </summary>
	Public CustomList As New List(Of cAccess)

	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	'   Ｘ線回折.
	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	' Peak.
	Public Theta2XRD As New cAccess(Basic.MsgX("２θ", Nothing), , "deg", , "0.000", 0, 160, , , , , , AccessType.Number, "0", "Theta2")
	''' <summary>
	''' The pair -10 and 80 is the only range in the class with a negative low end. The derived
	''' angle entries below are built from this entry.
	''' </summary>
	Public AngleXRD As New cAccess(Basic.MsgX("角度", Nothing), , "deg", , "0.000", -10, 80, , , , , , AccessType.Number, "0", "Angle")
	Public IntensityXRD As New cAccess(Basic.MsgX("強度", Nothing), , "cps", , "0.000", , , , , , , , AccessType.Number, , "Intensity")
	''' <summary>
	''' The ratio entry has no unit, format or default.
	''' </summary>
	Public RatioXRD As New cAccess(Basic.MsgX("I/I0", Nothing), , , , , , , , , , , , AccessType.Number, , "Ratio")

	''' <summary>
	''' The first argument is an existing entry, which moves every other argument one slot to the
	''' right, so "ThetaS" sits in the sixteenth slot. AngleXRD must stay declared above this line,
	''' or it would still be Nothing when this initializer runs.
	''' </summary>
	Public ThetaS As New cAccess(AngleXRD, Basic.MsgX("θS", Nothing), , , , , , , , , , , , , , "ThetaS")
	Public ThetaD As New cAccess(AngleXRD, Basic.MsgX("θD", Nothing), , , , , , , , , , , , , , "ThetaD")
	''' <summary>
	''' These reuse the θS and θD labels of ThetaS and ThetaD but have their own keys, "Angle1" and
	''' "Angle2".
	''' </summary>
	Public Angle1XRD As New cAccess(AngleXRD, Basic.MsgX("θS", Nothing), , , , , , , , , , , , , , "Angle1")
	Public Angle2XRD As New cAccess(AngleXRD, Basic.MsgX("θD", Nothing), , , , , , , , , , , , , , "Angle2")

	''' <summary>
	''' The axes differ in range and precision: alpha covers 0 to 75 with two decimals, beta covers
	''' 0 to 360 with one decimal, and gamma is in mm from 0 to 100.
	''' </summary>
	Public PoleA As New cAccess(Basic.MsgX("α軸", Nothing), , "deg", , "0.00", 0, 75, , , , , , AccessType.Number, "0", "PoleA")
	Public PoleB As New cAccess(Basic.MsgX("β軸", Nothing), , "deg", , "0.0", 0, 360, , , , , , AccessType.Number, "0", "PoleB")
	Public PoleG As New cAccess(Basic.MsgX("γ軸", Nothing), , "mm", , "0.0", 0, 100, , , , , False, AccessType.Number, "0", "PoleG")
	''' <summary>
	''' The default is passed as the number 0.1 rather than a string.
	''' </summary>
	Public SpeedB As New cAccess(Basic.MsgX("速度β", "Speed B"), , "deg/min", , "0.000", , , , , , , False, AccessType.Number, 0.1, "SpeedB")

	' Result.
	Public VoltageXRD As New cAccess(Basic.MsgX("管電圧", Nothing), , "kV", , "0", 0, 100, , , , , , AccessType.Number, "20", "Voltage")
	''' <summary>
	''' Format "0" shows whole numbers, so 2.6 mA displays as "3". The keys "Voltage" and "Current"
	''' are the same as those of the XRF tube entries.
	''' </summary>
	Public CurrentXRD As New cAccess(Basic.MsgX("管電流", Nothing), , "mA", , "0", 0, 100, , , , , , AccessType.Number, "2", "Current")
	''' <summary>
	''' The empty default given here is overwritten in the constructor with the system setting
	''' "Machine.XRD.Target", read when the instance is created.
	''' </summary>
	Public TargetXRD As New cAccess(Basic.MsgX("ターゲット", Nothing), , , , , , , , , False, , False, AccessType.String, "", "Target")
	''' <summary>
	''' The leading "|" makes an empty string the first choice of the three slit lists, before
	''' "1.0deg". These lists pass True in the eighth slot, where Filter1 and Filter2 pass False.
	''' </summary>
	Public DSlitXRD As New cAccess(Basic.MsgX("DSlit", Nothing), , , , , , , True, "|1.0deg|0.5deg|2.0deg", False, , , AccessType.String, "1.0deg", "DSlit")
	Public SSlitXRD As New cAccess(Basic.MsgX("SSlit", Nothing), , , , , , , True, "|1.0deg|0.5deg|2.0deg", False, , , AccessType.String, "1.0deg", "SSlit")
	Public RSlitXRD As New cAccess(Basic.MsgX("RSlit", Nothing), , , , , , , True, "|0.15mm|0.3mm", False, , , AccessType.String, "0.15mm", "RSlit")
	''' <summary>
	''' The label is a plain string rather than a MsgX result. The choices "0", "1" and "2" match
	''' the AddEnum calls in the constructor.
	''' </summary>
	Public Order As New cAccess("次数", , , , , , , , "0|1|2", False, , , AccessType.String, "0", "Order")
	Public Register As New cAccess("登録", , , , , , , , , , , , AccessType.Boolean, , "Register")

	''' <summary>
	''' PeakTheta2 and BGTheta2 are built from Theta2XRD, so Theta2XRD must be declared before them.
	''' </summary>
	Public PeakTheta2 As New cAccess(Theta2XRD, Basic.MsgX("ピーク", Nothing), , , , , , , , , , , , , , "Peak")
	Public BGTheta2 As New cAccess(Theta2XRD, Basic.MsgX("B.G.", Nothing), , , , , , , , , , , , , , "BG")
	Public HKL As New cAccess(Basic.MsgX("HKL", Nothing), , , , , , , , , , , , AccessType.String, , "HKL")
	''' <summary>
	''' The d value has the unit Å but is typed as a String.
	''' </summary>
	Public ValueD As New cAccess(Basic.MsgX("d値", Nothing), , "Å", , , , , , , , , , AccessType.String, , "ValueD")

	' 測定条件.
	Public ThetaSAngleXRD As New cAccess(AngleXRD, Basic.MsgX("θS固定", Nothing), , , Basic.MsgX("0:None", Nothing), , , , , , , , , , 0, "ThetaS")
	Public OmegaAngleXRD As New cAccess(AngleXRD, Basic.MsgX("ω角度", Nothing), , , , , , , , , , , , , , "Omega")
	''' <summary>
	''' The defaults 10, 50 and 1 fall inside the 0 to 160 range given to Theta2XRD.
	''' </summary>
	Public StartThetaXRD As New cAccess(Theta2XRD, Basic.MsgX("開始角度", Nothing), , , , , , , , , , , , , 10, "Start")
	Public StopThetaXRD As New cAccess(Theta2XRD, Basic.MsgX("終了角度", Nothing), , , , , , , , , , , , , 50, "Stop")
	Public StepThetaXRD As New cAccess(Theta2XRD, Basic.MsgX("測定幅", Nothing), , , , , , , , , , , , , 1, "Step")
	''' <summary>
	''' The default is a single string with comma-separated parts.
	''' </summary>
	Public MachineXRD As New cAccess(Basic.MsgX("装置構成", Nothing), , , , , , , , , , , , AccessType.String, "Cu,NF", "Machine")
	''' <summary>
	''' The default 1250 equals the upper end of the 0 to 1250 pair.
	''' </summary>
	Public HighVoltage As New cAccess(Basic.MsgX("HV", Nothing), , "V", , "0", 0, 1250, , , , , , AccessType.Number, 1250, "HighVoltage")
	Public PHA As New cAccess(Basic.MsgX("PHA", Nothing), , "V", , "0.000", 0, 5, , , , , , AccessType.Number, 0.5, "PHA")
	Public PHALower As New cAccess(Basic.MsgX("LL", Nothing), , "V", , "0.000", 0, 5, , , , , , AccessType.Number, 0.5, "PHALower")
	''' <summary>
	''' For the window, "0:Open" names 0, while the default is 0.5.
	''' </summary>
	Public PHAWindow As New cAccess(Basic.MsgX("WW", Nothing), , "V", Basic.MsgX("0:Open", Nothing), "0.000", 0, 5, , , , , , AccessType.Number, 0.5, "PHAWindow")
	Public FixTimeXRD As New cAccess(Basic.MsgX("FT", Nothing), , "sec", , "0.00", 0, , , , , , , AccessType.Number, 1, "FixTime")
	''' <summary>
	''' The default 0 is the value that "0:Free" names. FixTimeXRD and FixCountXRD give only a lower
	''' bound of 0.
	''' </summary>
	Public FixCountXRD As New cAccess(Basic.MsgX("FC", Nothing), , "count", Basic.MsgX("0:Free", Nothing), "0", 0, , , , , , , AccessType.Number, 0, "FixCount")
	''' <summary>
	''' MoveModeXRDEnum.Scan.ToString produces the member name "Scan". The enum type and its members
	''' are registered on this entry later, in the constructor.
	''' </summary>
	Public MoveModeXRD As New cAccess(Basic.MsgX("移動モード", "Move Mode"), , , , , , , , , False, , , AccessType.String, MoveModeXRDEnum.Scan.ToString, "Move")
	''' <summary>
	''' The lower bound is 0.001, with no upper bound. RotateSpeedXRD uses the same lower bound.
	''' </summary>
	Public MoveSpeedXRD As New cAccess(Basic.MsgX("移動速度", "Scan Speed"), , "deg/min", , "0.000", 0.001, , , , , , , AccessType.Number, 4, "Speed")
	Public RotateSpeedXRD As New cAccess(Basic.MsgX("回転速度", "Rotate Speed"), , "deg/sec", , "0.000", 0.001, , , , , , False, AccessType.Number, 0.1, "Rotate")
	''' <summary>
	''' The three axis-correction entries are free strings with no format or default.
	''' </summary>
	Public CurveAXRD As New cAccess(Basic.MsgX("軸補正a", Nothing), , , , , , , , , , , , AccessType.String, , "CurveA")
	Public CurveBXRD As New cAccess(Basic.MsgX("軸補正b", Nothing), , , , , , , , , , , , AccessType.String, , "CurveB")
	Public CurveCXRD As New cAccess(Basic.MsgX("軸補正c", Nothing), , , , , , , , , , , , AccessType.String, , "CurveC")

	''' <summary>
	''' The water entries are display-only numbers with a unit and format but no range or default.
	''' </summary>
	Public WaterTemp As New cAccess(Basic.MsgX("水温", Nothing), , "°", , "0", , , , , , , , AccessType.Number, , "Temp")
	Public WaterFlow As New cAccess(Basic.MsgX("流量", Nothing), , "l/min", , "0.0", , , , , , , , AccessType.Number, , "Flow")

	' 検出.
	Public Threshold As New cAccess(Basic.MsgX("しきい値", "Threshold"), , "%", , "0", , , , , , , , AccessType.Number, 50, "Threshold")
	''' <summary>
	''' Built from IntensityXRD, so IntensityXRD must be declared earlier. Threshold above is a
	''' percentage with a default of 50.
	''' </summary>
	Public WidthXRD As New cAccess(IntensityXRD, Basic.MsgX("FWHM", Nothing), , , , , , , , , , , , , , "Width")

	' For view.
	Public prtSlitXRD As New cAccess(Basic.MsgX("スリットを印刷する。", Nothing), , , , , , , , , , , , AccessType.String, False)

	' MakeReport.
	Public MeasureBuzzer As New cAccess(Basic.MsgX("測定終了後ブザーを鳴らす。", Nothing), , , , , , , , , , , , AccessType.String, True)

	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	'   測定条件.
	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	Public VoltageSPC As cAccess
	''' <summary>
	''' VoltageSPC, CurrentSPC and TargetSPC are declared without New, and this class never assigns
	''' them, so they stay Nothing until outside code sets them.
	''' </summary>
	Public CurrentSPC As cAccess
	Public TargetSPC As cAccess

	''' <summary>
	''' Runs after every field initializer, so all the entries referenced here already exist.
	''' </summary>
	Public Sub New()
		' The order of these calls fixes the CustomList indexes, so new slots should be added at
		' the end to keep existing indexes unchanged.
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

		' 移動モード.
		With MoveModeXRD
			' The enum type is set before the values are added. Both AddEnum calls pass Nothing as
			' the second argument, whereas Order passes a MsgX label.
			.EnumType = GetType(MoveModeXRDEnum)
			.AddEnum(MoveModeXRDEnum.Scan, Nothing)
			.AddEnum(MoveModeXRDEnum.Step, Nothing)
		End With

		' デフォルト値.
		TargetXRD.Value = Common.GetSystemValue("Machine.XRD.Target", "")

		' 次数.
		With Order
			' Each key matches one item of the "0|1|2" choice list. The labels spell out the
			' formula for each degree, from X+c up to aX2+bX+c.
			.AddEnum("0", Basic.MsgX("0次式(X+c)", Nothing))
			.AddEnum("1", Basic.MsgX("1次式(bX+c)", Nothing))
			.AddEnum("2", Basic.MsgX("2次式(aX2+bX+c)", Nothing))
		End With
	End Sub
End Class
