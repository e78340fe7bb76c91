' Builds the XRD frames. One constructor serves a recipe: an optional measurement-conditions page
' plus Analysis and Identify recipes. The other serves a single XRD: graph, peak table,
' measurement page and the same recipes. NewMeasure copies the XRD's measure list into Measure and
' keeps the start/stop/step actions. CheckLoop writes that list back into XRD.Measure while
' SpecialScan is on. TouchLoop reports an estimated point count and time whenever StepAngle is
' active.
Imports System.Math

Public Class cFrameXRD
	Inherits cFrame
	'################################################################
	Public WithEvents StartAngle As cAction
	Public WithEvents StopAngle As cAction
	Public WithEvents StepAngle As cAction
	Public WithEvents SpecialMenu As New cAction(New cAccess(MsgX("拡張", "Reference")), Nothing, True, True)
	Public WithEvents SpecialScan As New cAction(New cAccess(MsgX("拡張スキャン")), False, True, True)
	Public WithEvents DataSPC As cDataSPC
	Public WithEvents Spectrum As cSpectrum
	Public WithEvents XRD As cXRD
	Public WithEvents Profile As cProfileXRD
	Public Measure As List(Of cMeasureXRD)
	Public MoveAction As New cMoveModeAction
	'################################################################
	Public Sub New(ByVal Data As cRecipeSPC)
		MyBase.New(Nothing, "RecipeXRD", "XRD設定", 500, 500, True)
		FrameData = Data
		DataSPC = Data
		'----------------------------------------------------------------
		If Data.XRD().Count = 0 Then Data.SingleXRD()
		With TabPanel(0)
			'----------------------------------------------------------------
			If Data.UseMeasure = True Then .Frame(NewMeasure(DataSPC.Spectrum.XRD(0), True, False))
			'----------------------------------------------------------------
			.Recipe(DataSPC.Spectrum.XRD(0), "Analysis", GetType(cAnalysisXRD), False)
			.Recipe(DataSPC.Spectrum.XRD(0), "Identify", GetType(cIdentifyXRD), False)
		End With
	End Sub
	'----------------------------------------------------------------
	Public Sub New(ByVal XRD As cXRD, ByVal Spectrum As cSpectrum, ByVal DataSPC As cDataSPC, ByVal Active As Boolean)
		MyBase.New(XRD, "FrameXRD", XRD.Name)
		Me.XRD = XRD
		Me.Spectrum = Spectrum
		Me.DataSPC = DataSPC
		' A spectrum holding exactly one XRD gets the plain title "XRD" instead of the XRD's name.
		If Spectrum.XRD.Count = 1 Then Access.Title = "XRD"
		Dim Measure As cMeasureXRD = Me.XRD.Measure(0)
		'----------------------------------------------------------------
		With TabPanel(0)
			'----------------------------------------------------------------
			.Frame(NewGraph(XRD))
			.Frame(NewPeakPage(XRD, Active))
			.Frame(NewMeasure(XRD, Active, False))
			'----------------------------------------------------------------
			.Recipe(XRD, "Analysis", GetType(cAnalysisXRD), False)
			.Recipe(XRD, "Identify", GetType(cIdentifyXRD), False)
		End With
	End Sub
	'================================================================
	Shared Function NewPeakPage(ByVal XRD As cXRD, ByVal Active As Boolean) As cFrame
		Dim mFrame As New cFrame(XRD, "PeakPage", MsgX("ピーク", "Peak"))
		With mFrame
			With .List3(XRD.Peak, GetType(cPeakXRD), XRD)
				.Item3(New cAccess(mSpectrum.spc.HKL, MsgX("HKL"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Active, Nothing, Nothing, Nothing, "Memo", Nothing, Nothing, Nothing))
				.Item3(New cAccess(mSpectrum.spc.Theta2XRD, MsgX("2Θ"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Active, Nothing, Nothing, Nothing, "DataX", Nothing, Nothing, Nothing))
				.Item3(New cAccess(mSpectrum.spc.ValueD, MsgX("d値", "d"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Active, Nothing, Nothing, Nothing, "Value", Nothing, Nothing, Nothing))
				.Item3(New cAccess(mSpectrum.spc.IntensityXRD, MsgX("強度", "I"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Active, Nothing, Nothing, Nothing, "DataY", Nothing, Nothing, Nothing))
				.Item3(New cAccess(mSpectrum.spc.RatioXRD, MsgX("I/I0"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Active, Nothing, Nothing, Nothing, "Ratio", Nothing, Nothing, Nothing))
				.Item3(New cAccess(mSpectrum.spc.WidthXRD, MsgX("FWHM"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Active, Nothing, Nothing, Nothing, "Width", Nothing, Nothing, Nothing))
				' HWHM(L) and HWHM(R) reuse the WidthXRD entry as FWHM does and differ only in
				' label and bound property (WidthL, WidthR).
				.Item3(New cAccess(mSpectrum.spc.WidthXRD, MsgX("HWHM(L)"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Active, Nothing, Nothing, Nothing, "WidthL", Nothing, Nothing, Nothing))
				.Item3(New cAccess(mSpectrum.spc.WidthXRD, MsgX("HWHM(R)"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Active, Nothing, Nothing, Nothing, "WidthR", Nothing, Nothing, Nothing))
				.Item3(New cAccess(mSpectrum.spc.IntensityXRD, MsgX("積分強度", "Integral"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Active, Nothing, Nothing, Nothing, "Integral", Nothing, Nothing, Nothing))
			End With
		End With
		Return mFrame
	End Function
	'================================================================
	Public Function NewMeasure(ByVal XRD As cXRD, ByVal active As Boolean, ByVal ref As Boolean) As cFrame
		Me.XRD = XRD
		Dim Measure As cMeasureXRD = XRD.Measure(0)
		'----------------------------------------
		Me.Measure = New List(Of cMeasureXRD)
		For Each mMeasure As cMeasureXRD In XRD.Measure
			Me.Measure.Add(mMeasure)
		Next
		'----------------------------------------------------------------
		Dim mFrame As New cFrame(Nothing, "Measure", "測定条件")
		'----------------------------------------------------------------
		With mFrame.FrameX()
			With .FrameY(0, 0.5)
				' StartAngle, StopAngle and StepAngle are kept as fields; TouchLoop checks
				' StepAngle to decide whether to show the time estimate.
				StartAngle = .Item(Measure, mSpectrum.spc.StartThetaXRD, ActionBoxStyle.Normal, active)
				StopAngle = .Item(Measure, mSpectrum.spc.StopThetaXRD, ActionBoxStyle.Normal, active)
				StepAngle = .Item(Measure, mSpectrum.spc.StepThetaXRD, ActionBoxStyle.Normal, active)
				.Item(Measure, mSpectrum.spc.VoltageXRD, ActionBoxStyle.Normal, active)
				.Item(Measure, mSpectrum.spc.CurrentXRD, ActionBoxStyle.Normal, active)
			End With
			With .FrameY(0, 0.5)
				' All four move actions must be assigned before Action() runs, because it reads
				' MoveMode and sets the visibility of the other three.
				MoveAction.MoveMode = .Item(Measure, mSpectrum.spc.MoveModeXRD, ActionBoxStyle.Normal, active)
				MoveAction.MoveSpeed = .Item(Measure, mSpectrum.spc.MoveSpeedXRD, ActionBoxStyle.Normal, active)
				MoveAction.FixTime = .Item(Measure, mSpectrum.spc.FixTimeXRD, ActionBoxStyle.Normal, active)
				MoveAction.FixCount = .Item(Measure, mSpectrum.spc.FixCountXRD, ActionBoxStyle.Normal, active)
				MoveAction.Action()
				' The detector fields are listed only on a read-only page.
				If active = False Then
					.Item(Measure, mSpectrum.spc.HighVoltage, ActionBoxStyle.Normal, active)
					.Item(Measure, mSpectrum.spc.PHALower, ActionBoxStyle.Normal, active)
					.Item(Measure, mSpectrum.spc.PHAWindow, ActionBoxStyle.Normal, active)
				End If
			End With
		End With
		'----------------------------------------
		With mFrame.FrameX()
			With .FrameY(0, 0.33)
				.Item(Measure, mSpectrum.spc.ThetaSAngleXRD, ActionBoxStyle.Normal, active)
				.Item(Measure, mSpectrum.spc.PoleA, ActionBoxStyle.Normal, active)
				.Item(Measure, mSpectrum.spc.PoleB, ActionBoxStyle.Normal, active)
			End With
			'----------------------------------------
			With .FrameY(0, 0.33)
				.Item(Measure, mSpectrum.spc.DSlitXRD, ActionBoxStyle.Normal, active)
				.Item(Measure, mSpectrum.spc.SSlitXRD, ActionBoxStyle.Normal, active)
				.Item(Measure, mSpectrum.spc.RSlitXRD, ActionBoxStyle.Normal, active)
			End With
		End With
		'----------------------------------------------------------------
		If active = True Or Not Measure.Item.Count = 0 Then
			With mFrame.FrameX()
				With .List3(Measure.Item, GetType(cMeasureItemXRD), Nothing, 1.0, active)
					.Item3(mSpectrum.spc.StartThetaXRD)
					.Item3(mSpectrum.spc.StopThetaXRD)
				End With
			End With
		End If
		' With exactly one measure SpecialScan is off; with more than one it is on, which makes
		' CheckLoop write the list back.
		SpecialScan.Value = Not XRD.Measure.Count = 1
		Return mFrame
	End Function
	'================================================================
	Public Overrides Sub CheckLoop()
		MyBase.CheckLoop()
		' The first edited entry's scan fields go into XRD.Measure(0), and entries 1 onward
		' replace the rest; three entries in Me.Measure leave XRD.Measure with three.
		If isObject(Measure) And SpecialScan.Value Then
			Dim Measure As cMeasureXRD = XRD.Measure(0)
			Measure.Start = Me.Measure(0).Start
			Measure.Stop = Me.Measure(0).Stop
			Measure.Step = Me.Measure(0).Step
			Measure.FixTime = Me.Measure(0).FixTime
			Measure.FixCount = Me.Measure(0).FixCount
			' The first measure was captured above before Clear, so the same object is put back at
			' index 0.
			XRD.Measure.Clear()
			XRD.Measure.Add(Measure)
			For i As Integer = 1 To Me.Measure.Count - 1
				XRD.Measure.Add(Me.Measure(i))
			Next
		End If
	End Sub
	'----------------------------------------------------------------
	Public Overrides Sub TouchLoop()
		MyBase.TouchLoop()
		' StepAngle is set only by NewMeasure, so this check skips frames built without a
		' measurement page.
		If isObject(StepAngle) Then
			If StepAngle.Active Then
				For Each Measure As cMeasureXRD In XRD.Measure
					' Measures with a zero step are skipped, which avoids dividing by zero below.
					If Not Val(Measure.Step) = 0 Then
						' Example: Start 10, Stop 80, Step 0.02 gives 70/0.02+1 = 3501 points; the
						' Double result is rounded to Integer.
						Dim Count As Integer = (Val(Measure.Stop) - Val(Measure.Start)) / Val(Measure.Step) + 1
						Dim Time As Double = Val(Measure.FixTime)
						If Not Measure.Item.Count = 0 Then
							Count = 0
							For Each Item As cMeasureItemXRD In Measure.Item
								' When sub-ranges exist, the point count is the sum over the
								' ranges, each using the measure's own step.
								Count += (Val(Item.Stop) - Val(Item.Start)) / Val(Measure.Step) + 1
							Next
						End If
						If Measure.Move = MoveModeXRDEnum.Scan Then
							If Not Val(Measure.Speed) = 0 Then
								' In scan mode the time per point is step divided by speed, times
								' 60; step 0.02 and speed 2 give 0.600 s.
								Time = Format(Val(Measure.Step) / Val(Measure.Speed) * 60.0, "0.000")
							End If
						End If
						' Continuing the example, the total is 3501 × 0.6 = 2100.6 s; TimeSpan
						' takes whole seconds, so it shows 00:35:01.
						ControlStatus("Count=" & Count & " Time=" & Time & "sec Total=" & Time * Count & "sec (" & New TimeSpan(0, 0, Time * Count).ToString & ")")
					End If
				Next
			End If
		End If
	End Sub
	'----------------------------------------------------------------
	Public Function NewGraph(ByVal XRD As cXRD) As cFrame
		' The profile draws XRD.Angle against XRD.Raw on XRD.Graph, titled with the data name or,
		' if that is empty, the CSV name.
		Profile = New cProfileXRD(XRD.Graph, Nothing)
		With Profile
			If Not DataSPC.DataName = "" Then
				.Title = "XRD:" & DataSPC.DataName & ""
			Else
				.Title = "XRD:" & DataSPC.CSVName & ""
			End If
			.Data = DataSPC
			.DataX = XRD.Angle
			.DataY = XRD.Raw
			.DataDraw = False
			.XRD = XRD
		End With
		Return Profile.NewFrame()
	End Function
End Class
