' Guards a long-running operation started from a form. Construction disables the start control and
' enables the stop control, and Dispose restores both, shows any stored error and clears the
' master's status. Abort reports true once the stop button has been clicked and disabled or the
' stop action deactivated. Ready asks for confirmation first, and the helpers raise or store
' errors and build timestamped output paths.
Imports System.Windows.Forms
Public Class cProgress : Implements IDisposable
	Public AskStart As Boolean = False
	Public AskStop As Boolean = False

	Public WithEvents Form As Form
	Public WithEvents StartButton As Button
	Public WithEvents StopButton As Button
	Public WithEvents Master As cMaster
	Public WithEvents StartAction As cAction
	Public WithEvents StopAction As cAction
	Public Active As Boolean = True
	Public [Error] As String
	Public DateTime As Date
	Sub New(ByVal Form As Form, Optional ByVal StartButton As Button = Nothing, Optional ByVal StopButton As Button = Nothing)
		Me.Form = Form
		Me.StartButton = StartButton : Me.StopButton = StopButton
		If isObject(StartButton) Then StartButton.Enabled = False
		If isObject(StopButton) Then StopButton.Enabled = True
	End Sub
	Sub New(ByVal Master As cMaster, ByVal StartButton As Button, ByVal StopButton As Button)
		Me.Master = Master
		If isObject(Me.Master) Then Me.Master.Active = False : Form = Master.Form
		Me.StartButton = StartButton : Me.StopButton = StopButton
		If isObject(StartButton) Then StartButton.Enabled = False
		If isObject(StopButton) Then StopButton.Enabled = True
	End Sub
	Sub New(ByVal Master As cMaster, Optional ByVal StartAction As cAction = Nothing, Optional ByVal StopAction As cAction = Nothing)
		Me.Master = Master
		' Master is used here without a check, so this overload needs a non-null Master.
		Me.Master.Active = False : Form = Master.Form
		Me.StartAction = StartAction
		Me.StopAction = StopAction
		If isObject(StartAction) Then StartAction.Active = False
		If isObject(StopAction) Then StopAction.Active = True
	End Sub
	Overridable Sub Dispose() Implements IDisposable.Dispose
		If isObject(Master) Then Master.Active = True
		If isObject(StartButton) Then StartButton.Enabled = True
		If isObject(StopButton) Then StopButton.Enabled = False
		If isObject(StartAction) Then StartAction.Active = True
		If isObject(StopAction) Then StopAction.Active = False
		' The error box runs before Form is cleared below, because Form is passed to it as the
		' owner.
		If [Error] <> "" Then Common2.ErrorBox([Error], Form)
		If isObject(Master) Then Master.Status = ""
    Master = Nothing : Form = Nothing : StartButton = Nothing : StopButton = Nothing
  End Sub
  Overridable Sub Ready()
    AskStart = Program.GetLanguage("Progress." + Master.Form.Name + ".AskStart", AskStart, True)
    AskStop = Program.GetLanguage("Progress." + Master.Form.Name + ".AskStop", AskStop, True)
    If Program.DebugMode Then AskStart = False : AskStop = False
    If AskStart Then
      ' The empty message matters: ErrorBox ignores empty messages, so when this is caught and
      ' passed to it, declining the start ends the run without an error dialog.
      If MsgBox(Resource.msg.AskProcessStart, MsgBoxStyle.YesNo, Resource.msg.StartProcess) = MsgBoxResult.No Then Throw New Exception("")
    End If
  End Sub
  Sub ListZeroCheck(ByVal List)
    If List.Count = 0 Then Throw New Exception(Resource.msg.errListZero)
  End Sub
	Sub ThrowError(ByVal Text As String, Optional ByVal Line As Integer = -1)
		If Text <> "" Then
			If Line <> -1 Then Text &= "(Line=" & (Line + 1) & ")"
			Throw New Exception(Text)
		End If
	End Sub
	Sub SetError(ByVal Text As String)
		' The message is kept for Dispose to show.
		[Error] = Text
		Active = False
	End Sub
	Sub ErrorBox(ByVal Ex As Exception)
		If Ex.Message <> "" Then Common2.ErrorBox(Ex.Message, Nothing)
	End Sub
	Private Sub StopButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StopButton.Click
		If AskStop Then
			If MsgBox(Resource.msg.AskProcessStop, MsgBoxStyle.YesNo, Resource.msg.Select) = MsgBoxResult.Yes Then StopButton.Enabled = False
		Else
			StopButton.Enabled = False
		End If
	End Sub
	Function Abort() As Boolean
		' The stop button takes precedence over the stop action; with neither present, the
		' function returns False.
		If isObject(StopButton) Then Return Not StopButton.Enabled
		If isObject(StopAction) Then Return Not StopAction.Active
	End Function
	Function MakeNowDate() As String ' ReWrite Date!!
		DateTime = Now()
		Return Format(DateTime, "yyyy/MM/dd HH:mm:ss")
	End Function

	Function MakeAutoPath(ByVal Sample As String, Optional ByVal Index As Integer = -1) As String
		Dim path As String = ActiveFileName(Sample)
		' Uses DateTime as set by MakeNowDate, so that must run first; otherwise the default Date
		' is formatted.
		path = Format(DateTime, "yyyyMMdd_HHmmss") & IIf(path <> "", "_" & path, "")
		path = Format(DateTime, "yyyy_MM") & "\" & path
		' Index is zero-based here too: Index 0 appends "_1", giving a path shaped
		' yyyy_MM\yyyyMMdd_HHmmss_sample_1.
		If Index <> -1 Then path &= "_" & (Index + 1)
		Return path
	End Function
End Class
