' Builds an HV measurement dialog with sample fields, a profile graph, an HV readout with Reset
' and Registry buttons, and scan settings. Start runs an HV scan through a cProgress, which fills
' Data.DataX and Data.DataY and then calls CalcHV to pick the HV with the highest intensity.
' Dragging the graph marker overrides that choice, and UpdateControl keeps the marker, label and
' graph in step with Data.HighVoltage. Registry writes the chosen HV to the master PHA recipe and
' opens a PHA measurement preset with the same HV, 2θ and tube settings.
Imports System.IO
Imports ValraBex.Common

Public Class cMeasureHVFrame
	Inherits cFrame

	'========================================================================================
	'	インスタンス変数/コンストラクタ
	'========================================================================================

	Public WithEvents Data As cMeasureHV
	''' <summary>
	''' Created in the constructor before the layout, because its frame is placed in the dialog; its
	''' events drive the marker and the drawing below.
	''' </summary>
	Public WithEvents Profile As cProfileSPC
	Public WithEvents StartButton As cAction = New cAction(Resource.acs.StartButton, Nothing, cProgress.Active, True)
	Public WithEvents StopButton As cAction = New cAction(Resource.acs.StopButton, Nothing, False, True)
	Public WithEvents ResetButton As cAction = New cAction("リセット", Nothing, Nothing, True, True)
	''' <summary>
	''' Starts inactive; CalcHV enables it once a peak is chosen, and Start disables it again for a
	''' new scan.
	''' </summary>
	Public WithEvents RegistryButton As cAction = New cAction("登録", Nothing, Nothing, False, True)
	Public CenterBox As Label

	Sub New(Data As cMeasureHV)
		MyBase.New(Data, "MeasureHVDialog", "HV測定", 500, 300, False)
		Me.Data = Data

		Me.Profile = NewProfile()

		With FrameX()
			With .FrameY()
				With .FrameY()
					.Item(Data, spc.Sample)
					.Item(Data, spc.Comment)
				End With
				With .FrameX()
					.Frame(Profile.NewFrame)
					Dim v = .FrameY(200)
					Me.CenterBox = v.LabelBox
					With v.FrameX(CInt(LineSize * 1.5))
						.Item(ResetButton, , 0.5)
						.Item(RegistryButton, , 0.5)
					End With
					v.SpaceBox(30)
					With v.FrameY
						.Item(Data, New cAccess(spc.HighVoltage, MsgX("開始HV", "Start HV"), , , , , , , , , , , , , 600, "HVStart"))
						.Item(Data, New cAccess(spc.HighVoltage, MsgX("終了HV", "Stop HV"), , , , , , , , , , , , , 1000, "HVStop"))
						.Item(Data, New cAccess(spc.HighVoltage, MsgX("測定幅HV", "Step HV"), , , , , 1, , , , , , , , 10, "HVStep"))
						.Item()
						.Item(Data, New cAccess(spc.PHALower, , , , , , , , , , , , , , 1))
						.Item(Data, New cAccess(spc.PHAWindow, , , , , , , , , , , , , , 0.5))
						.Item(Data, New cAccess(spc.FixTimeXRD, , , , , , 1, , , , , , , , 1))
						.Item()
						.Item(Data, spc.Theta2XRD, , , , Not opt.BaseSC)
						.Item()
						.Item(Data, spc.VoltageXRD, , , , Not opt.BaseSC)
						.Item(Data, spc.CurrentXRD, , , , Not opt.BaseSC)
					End With
				End With
			End With
			With .CommandBar()
				.Item(StartButton)
				.Item(StopButton)
			End With
		End With
	End Sub

	Private Sub StartButton_Action() Handles StartButton.Click
		' Nothing runs unless Data validates, and the two bounds are ordered first so the scan is
		' given low to high.
		If Data.Validate() Then
			Basic.Sort(Data.HVStart, Data.HVStop)
			' The old HV is cleared and shown before scanning, so the label and marker do not show
			' a previous peak during a new run.
			Data.HighVoltage = Nothing
			UpdateControl()
			Try
				' Using disposes the progress object on both the normal return and an exception,
				' and ErrorBox reports the exception.
				Using Progress = New cProgress(ControlDialog, StartButton, StopButton, Profile)
					Measure(Progress)
					Progress.Start()
					RegistryButton.Active = False
					Measure(Progress)
					Return
				End Using
			Catch e As Exception
				ErrorBox(e)
			End Try
		End If
	End Sub

	''' <summary>
	''' Clears the data, sets the HV range on the progress object, and builds one iMeasureXRD with
	''' offset, tube voltage and current, 2θ, PHA lower level and window, and an HV scan with a
	''' fixed time per step; CalcHV is passed as the callback.
	''' </summary>
	Sub Measure(Progress As cProgress)
		With Progress
			Data.ClearData()
			.ReadyData(Data.DataX, Data.DataY, Data.HVStart, Data.HVStop, Data.HVStep, spc.HighVoltage, False)
			Dim m As New iMeasureXRD
			.SetOffset(m, True)
			.SetXG(m, Data.Voltage, Data.Current)
			.SetTheta2(m, Data.Theta2)
			.SetPHA(m, Nothing, Data.PHALower, Data.PHAWindow)
			With m
				.ScanHV = New iScanXRD(Data.HVStart, Data.HVStop, Data.HVStep)
				.SetTime(.ScanHV, Data.FixTime)
			End With
			.Action(m, "", Data.DataX, Data.DataY, AddressOf CalcHV)
		End With
	End Sub

	''' <summary>
	''' Keeps the DataX of the largest DataY as HV text. Y starts at 0, so only positive counts
	''' qualify, and ties keep the first. For counts 5, 12, 12, 3 at 600, 610, 620, 630 the result
	''' is 610. With no positive count, HighVoltage stays Nothing.
	''' </summary>
	Function CalcHV() As Boolean
		With Data
			.HighVoltage = Nothing
			Dim Y As Double
			For i = 0 To .DataY.Count - 1
				If Y < .DataY(i) Then
					Y = Val(.DataY(i))
					.HighVoltage = spc.HighVoltage.ValueToText(.DataX(i))
				End If
			Next
			RegistryButton.Active = True
			UpdateControl()
		End With
	End Function

	''' <summary>
	''' Drops a marker-dragged value by recomputing the peak from the data.
	''' </summary>
	Private Sub ResetButton_Action() Handles ResetButton.Action
		CalcHV()
	End Sub

	'========================================================================================
	'	コントロール
	'========================================================================================
	Sub UpdateControl()
		' Marker 0 is the only marker, the one added in NewProfile.
		Profile.Marker2(0).DataX = Val(Data.HighVoltage)
		CenterBox.Text = "HV:" & Data.HighVoltage
		Data.Update()
		Profile.Graph.Update()
	End Sub

	'========================================================================================
	'	Profile
	'========================================================================================
	Function NewProfile() As cProfileSPC
		Dim p As New cProfileSPC(Data.Graph)
		With p
			' Plots DataX against DataY with HV on X and intensity on Y.
			.SetData("HV", Data, Data.DataX, Data.DataY, spc.HighVoltage, spc.IntensityXRD)
			.AddMarker(New cMarker(Val(Data.HighVoltage), 0, MarkerMode.MoveX))
		End With
		Return p
	End Function
	Private Sub Profile_Build() Handles Profile.Build
		Profile.CalcLimit(Data.DataX, Data.DataY, 1, 1.2)
	End Sub
	Private Sub Profile_UpdateMarker(Marker As cMarker, Index As Integer) Handles Profile.UpdateMarker
		' A dragged marker's X becomes HV text through spc.HighVoltage, which replaces the
		' computed peak.
		Data.HighVoltage = spc.HighVoltage.ValueToText(Profile.Marker2(0).DataX)
		UpdateControl()
	End Sub
	Private Sub Profile_Draw(Canvas As cCanvas, Graph As cGraph) Handles Profile.Draw
		Profile.DrawFrame(Canvas)
		Graph.DrawLine(Canvas, Data.DataX, Data.DataY)
	End Sub
	Private Sub Profile_DrawMarker(Canvas As cCanvas, Graph As cGraph) Handles Profile.DrawMarker
		' Draws a vertical blue line at the current HV.
		Graph.LineY(Canvas, Val(Data.HighVoltage), ColorBlue)
	End Sub

	'========================================================================================
	'	Method
	'========================================================================================
	Private Sub RegistryButton_Action() Handles RegistryButton.Action
		' After confirmation, the HV is saved to the master PHA recipe and logged in its history
		' under "HV".
		If YesNoBox(Resource.msg.askRegistry) Then
			With cRecipePHA.LoadMasterRecipePHA
				.HighVoltage = Data.HighVoltage
				.Save(.Path)
				.SaveHistory("HV")
			End With
			Dim pha As New cMeasurePHA()
			' The object returned by WorkLoad replaces the new instance before it is prefilled and
			' shown.
			pha = CType(pha.WorkLoad(), cMeasurePHA)
			With pha
				.HighVoltage = Data.HighVoltage
				.Theta2 = Data.Theta2
				.Voltage = Data.Voltage
				.Current = Data.Current
				.Update()
				.Show()
			End With
		End If
	End Sub
End Class

''' <summary>
''' Holds a PHA measurement's settings as text, plus its data lists and graph; its recipes match
''' "*.MeasurePHA" under RecipePath.
''' </summary>
Public Class cMeasurePHA
	Inherits cData
	Public Const Extension = ".MeasurePHA"
	Public Sample As String
	Public Comment As String

	Public PHALower As String
	Public PHAWindow As String
	Public HighVoltage As String

	Public LLStart As String
	Public LLStop As String
	Public LLStep As String
	Public Window As String
	Public FixTime As String

	Public Theta2 As String
	Public Voltage As String
	Public Current As String
	Public Sub New()
		MyBase.New(RecipePath("*.MeasurePHA"))
	End Sub

	Public DataX As New List(Of Double)
	Public DataY As New List(Of Double)
	Public WithEvents Graph As New cGraph

	''' <summary>
	''' Empties the name, data, PHA values and graph, so a new run starts from a blank plot.
	''' </summary>
	Sub ClearData()
		DataName = ""
		DataX.Clear()
		DataY.Clear()
		PHALower = Nothing
		PHAWindow = Nothing
		Graph.Clear()
		Graph.Build()
	End Sub

	Overrides Function DataFrame() As cFrame
		Return New cMeasurePHAFrame(Me)
	End Function
End Class
