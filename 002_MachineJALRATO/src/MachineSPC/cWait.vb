Imports MachineJALRATO
Imports System.Windows.Forms
Namespace Global.MachineSPC
''' <summary>
''' Wait display for use in a Using block. With a title it shows a small tool window holding status
''' text, optional progress and an optional stop button. Without one it only sets the wait cursor.
''' Dispose undoes whichever was set up.
''' </summary>
Public Class cWait
    Implements IDisposable

    Public WithEvents Form As Form
    Public WithEvents StatusBar As StatusStrip
    Public WithEvents Label As ToolStripStatusLabel
    Public WithEvents Progress As ToolStripProgressBar
#Disable Warning SA0007
    Public WithEvents Abort As ToolStripButton
#Enable Warning SA0007
    '===============================================================================================
    'Title     :  開始
    '-----------------------------------------------------------------------------------------------
    Public Sub New(
        Optional ByVal Title As String = Nothing,
        Optional ByVal Abort As Boolean = False)
        If isObject(Title) Then
            'ステータスバー作成
            Form = New System.Windows.Forms.Form
            StatusBar = New System.Windows.Forms.StatusStrip
            StatusBar.SizingGrip = False
            Form.Controls.Add(StatusBar)
            'ウインドウ作成
            Form.FormBorderStyle = FormBorderStyle.FixedToolWindow
            ' Without a control box the operator cannot close the window; it closes only through
            ' Dispose.
            Form.ControlBox = False
            Form.Width = 300
            ' The client height equals the status strip's height, so the window shows nothing but
            ' the strip.
            Form.ClientSize = New Size(300, StatusBar.Height)
            Form.StartPosition = FormStartPosition.CenterScreen
            Form.Text = Title
            Form.TopMost = True
            If isNothing(Label) Then
                Label = New ToolStripStatusLabel
                Label.Spring = True
                Label.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
                ' The label sits at index 0 and Spring fills the spare width, so the stop button
                ' added later stays at the right edge.
                StatusBar.Items.Insert(0, Label)
            End If
            If Abort Then
                Me.Abort = New ToolStripButton(MsgX("停止", "Stop"))
                StatusBar.Items.Add(Me.Abort)
            End If
            ' Show is modeless, so the caller keeps running its measurement loop while the window
            ' is up.
            Form.Show()
        Else
            ' With no title there is no window; Label, StatusBar and Abort stay Nothing.
            Cursor.Current = Cursors.WaitCursor
        End If
    End Sub
    '===============================================================================================
    'Title     :  終了
    'Parameter :  (引数なし)
    '-----------------------------------------------------------------------------------------------
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Mirrors the constructor: close the window if one was built, otherwise restore the
        ' cursor.
        If isObject(Form) Then
            Form.Close()
            Form = Nothing
        Else
            Cursor.Current = Cursors.Default
        End If
    End Sub
    '===============================================================================================
    'Title     :  表示
    'Parameter :  Text       メッセージ
    '          :  進行度     進行度(%)
    'Return    :  True     停止中
    '          :  False    停止していない
    '-----------------------------------------------------------------------------------------------
    Public Function Status(
        Optional ByVal Text As String = Nothing,
        Optional ByVal Progress As Double = -1) As Boolean
        ' Call only on an instance created with a title, because Label exists only then.
        Me.Label.Text = Text
        '進行度がある場合
        If Progress <> -1 Then
            'まだ作成されていない場合
            If isNothing(Me.Progress) Then
                ' A Progress of -1 means no progress is shown. The bar is created on first use,
                ' and the value is limited to 0–100 to match the bar's range.
                Me.Progress = New ToolStripProgressBar
                ' Index 1 puts the bar between the label and the stop button.
                StatusBar.Items.Insert(1, Me.Progress)
            End If
            '値設定
            Me.Progress.Value = RangeLimit(0, Progress, 100)
        End If
        'キャンセル有の場合
        If isObject(Abort) Then
            ' A disabled stop button is the stop flag. Without a stop button the function returns
            ' False.
            Return Not Abort.Enabled
        End If
    End Function
    '===============================================================================================
    'Title     :  停止クリック時
    'Parameter :  sender         ...
    'Parameter :  e              ...
    'Return    :  なし
    '-----------------------------------------------------------------------------------------------
    Private Sub Abort_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Abort.Click
        ' The confirmation keeps a stray click from stopping the measurement.
        If MsgBox(MsgX("停止しますか？", "Stop?"), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            ' Disabling also blocks a second click. Status and Cancel report True from now on.
            Abort.Enabled = False
        End If
    End Sub
    '===============================================================================================
    'Title     :  停止チェック
    'Parameter :  (引数なし)
    'Return    :  True     停止中
    '          :  False    停止していない
    '-----------------------------------------------------------------------------------------------
    Public Function Cancel() As Boolean
        'キャンセル有の場合
        If isObject(Abort) Then
            ' Lets a loop poll for a stop without touching the displayed text or progress.
            Return Not Abort.Enabled
        End If
    End Function
End Class
End Namespace
