' Builds the main menu: a database menu of date-range items, and a frame holding four groups of
' actions for measurement, analysis, machine and SC tasks. Most action handlers open their
' matching dialog type through prg.ShowDialog. Pile analysis instead shows a cPileDialog, and the
' monitor goes to cProgress.ShowMonitor. The flags for groups and actions come from mSpectrum.opt,
' prg.Engineer and cProgress.Active(), read once when an instance is created. Closing the dialog
' calls cProgress.CloseCheck.
Option Strict On

Public Class cMainMenuDialog : Inherits cDialog
	''' <summary>
	''' The fifth argument of each group is computed from options. When BaseSC is set, the three
	''' groups here get False and SCGroup gets True. When BaseSC is clear, each group follows its
	''' own option, and SCGroup follows prg.Engineer.
	''' </summary>
	Public WithEvents MeasureGroup As New cAction("測定", Nothing, Nothing, True, Not mSpectrum.opt.BaseSC And mSpectrum.opt.MeasureGroup, Nothing)
	Public WithEvents AnalysisGroup As New cAction("解析", Nothing, Nothing, True, Not mSpectrum.opt.BaseSC And mSpectrum.opt.AnalysisGroup, Nothing)
	Public WithEvents MachineGroup As New cAction("装置", Nothing, Nothing, True, Not mSpectrum.opt.BaseSC And mSpectrum.opt.MachineGroup, Nothing)
	Public WithEvents SCGroup As New cAction("SC", Nothing, Nothing, True, mSpectrum.opt.BaseSC Or prg.Engineer, Nothing)
	Public WithEvents NormalMeasure As New cAction("通常測定", Resource.img.MainMeasure, Nothing, True, True, Nothing)
	Public WithEvents OmegaScan As New cAction("ω測定", Resource.img.MainOmegaScan, Nothing, True, True, Nothing)
	Public WithEvents PoleFigure As New cAction("ポールフィギュア", Resource.img.MainPoleFiguer, Nothing, True, mSpectrum.opt.PoleFigure, Nothing)
	Public WithEvents NormalAnalysis As New cAction("通常解析", Resource.img.MainAnalysis, Nothing, True, True, Nothing)
	Public WithEvents PileAnalysis As New cAction("重ね合わせ", Resource.img.MainPile, Nothing, True, mSpectrum.opt.AnalysisPile, Nothing)
	''' <summary>
	''' The value from cProgress.Active() is read only once, when this field is initialized.
	''' </summary>
	Public WithEvents Monitor As New cAction("装置モニタ", Resource.img.MainMonitor, Nothing, True, cProgress.Active(), Nothing)
	Public WithEvents XGAging As New cAction("XGエージング", Resource.img.MainXGAging, Nothing, True, True, Nothing)
	Public WithEvents CalibrationXRD As New cAction("装置較正", Resource.img.MainCalibrationXRD, Nothing, True, prg.Engineer, Nothing)
	Public WithEvents MeasureSC As New cAction("カウンター", Resource.img.MainMeasureSC, Nothing, True, True, Nothing)
	Public WithEvents MeasureHV As New cAction("HV測定", Resource.img.MainMeasureHV, Nothing, True, True, Nothing)
	Public WithEvents MeasurePHA As New cAction("PHA測定", Resource.img.MainMeasurePHA, Nothing, True, True, Nothing)

	Public Sub New()
		MyBase.New("MainJALRATODialog", "メインメニュー", 0, 0)

		' データベース（登録した結果の一覧）
		With MenuBar().Menu(DatabaseMenu)
			.Item(DatabaseToday)
			.Item(DatabaseYesterday)
			.Item(DatabaseThisWeek)
			.Item(DatabaseLastWeek)
			.Item(DatabaseThisMonth)
			.Item(DatabaseLastMonth)
			.Item(DatabaseAllDay)
		End With

		' VB runs the field initializers above before this constructor body, so every action
		' passed to Group and Item is already constructed.
		Dim d = Frame() : With d
			With .Group(MeasureGroup)
				.Item(NormalMeasure, 0, 1)
				.Item(OmegaScan, 0, 1)
				.Item(PoleFigure, 0, 1)
			End With
			With .Group(AnalysisGroup)
				.Item(NormalAnalysis, 0, 1)
				.Item(PileAnalysis, 0, 1)
			End With
			With .Group(MachineGroup)
				.Item(Monitor, 0, 1)
				.Item(XGAging, 0, 1)
				.Item(CalibrationXRD, 0, 1)
			End With
			With .Group(SCGroup)
				.Item(MeasureSC, 0, 1)
				.Item(MeasureHV, 0, 1)
				.Item(MeasurePHA, 0, 1)
			End With
			' The logo is optional: when Company.bmp does not exist under the system path, the
			' frame is built without one.
			Dim path = Common.SystemPath("Company.bmp")
			If IO.File.Exists(path) Then .Logo(New Bitmap(path))
		End With
	End Sub

	''' <summary>
	''' Closing the main menu passes control to cProgress.CloseCheck.
	''' </summary>
	Private Sub cMainMenuDialog_CloseEvent() Handles Me.CloseEvent
		cProgress.CloseCheck()
	End Sub

	Private Sub NormalMeasure_Action() Handles NormalMeasure.Action
		prg.ShowDialog(GetType(cMeasureJALRATO), True, True)
	End Sub
	Private Sub OmegaScan_Action() Handles OmegaScan.Action
		prg.ShowDialog(GetType(cOmegaScan), True, True)
	End Sub
	Private Sub PoleFigure_Action() Handles PoleFigure.Action
		prg.ShowDialog(GetType(cPoleFigureMEA), True, True)
	End Sub
	Private Sub NormalAnalysis_Action() Handles NormalAnalysis.Action
		prg.ShowDialog(GetType(cDataSPC), True, True)
	End Sub
	''' <summary>
	''' Unlike the other handlers, this one takes the Tag argument and does not use prg.ShowDialog.
	''' It shows a new cPileDialog and passes this dialog's form to Show.
	''' </summary>
	Private Sub PileAnalysis_Action(ByVal Tag As Object) Handles PileAnalysis.Action
		Dim d As New cPileDialog : d.Show(Me.Form)
	End Sub
	Private Sub Monitor_Action() Handles Monitor.Action
		cProgress.ShowMonitor()
	End Sub
	Private Sub XGAging_Action() Handles XGAging.Action
		prg.ShowDialog(GetType(cXGAgingSPC), True, True)
	End Sub
	Private Sub CalibrationXRD_Action() Handles CalibrationXRD.Action
		prg.ShowDialog(GetType(cCalibrationXRD), True, True)
	End Sub
	Private Sub MeasureSC_Action() Handles MeasureSC.Action
		prg.ShowDialog(GetType(cMeasureSC), True, True)
	End Sub
	Private Sub MeasureHV_Action() Handles MeasureHV.Action
		prg.ShowDialog(GetType(cMeasureHV), True, True)
	End Sub
	Private Sub MeasurePHA_Action() Handles MeasurePHA.Action
		prg.ShowDialog(GetType(cMeasurePHA), True, True)
	End Sub
End Class
