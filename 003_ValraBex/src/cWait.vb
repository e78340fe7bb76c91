Option Explicit On 
Option Strict On

Imports System.Windows.Forms
Imports System.Drawing

''' <summary>
''' With a title, shows a topmost window holding a status bar. Without one, only the wait cursor is
''' set. Dispose undoes whichever of the two was chosen.
''' </summary>
Public Class cWait : Implements System.IDisposable
    Public WithEvents Form As Form                  'ウェイトフォーム
    Public WithEvents StatusBar As StatusStrip      'ステータスバー
    Public WithEvents Label As ToolStripStatusLabel 'ステータスバー用ラベル
    Public WithEvents Progress As ToolStripProgressBar 'ステータスバー用プログレス。遅延生成
    Public WithEvents Abort As ToolStripButton      '中止ボタン

    '************************************************************************************************************
    '機能      : コンストラクタ
    '返り値    : 
    '引数      : Title : ウェイトタイトル(nullでカーソル)
    '            Abort : True=中止ボタン有り
    '補足      : 
    '************************************************************************************************************
    Public Sub New(Optional ByVal Title As String = Nothing, Optional ByVal Abort As Boolean = False)
        If isObject(Title) Then
            Form = New Form
            StatusBar = New StatusStrip
            StatusBar.SizingGrip = False
            Form.Controls.Add(StatusBar)
            Form.FormBorderStyle = FormBorderStyle.FixedToolWindow
            Form.ControlBox = False
            Form.Width = 300
            ' Client height equals the strip height, so the window shows only the status bar.
            Form.ClientSize = New Size(300, StatusBar.Height)
            Form.StartPosition = FormStartPosition.CenterScreen
            Form.Text = Title
            Form.TopMost = True
            If IsNothing(Label) Then
                Label = New ToolStripStatusLabel
                Label.Spring = True
                Label.TextAlign = ContentAlignment.MiddleLeft
                StatusBar.Items.Insert(0, Label)
            End If
            If Abort Then
                Me.Abort = New ToolStripButton(Resource.msg.Stop)
                StatusBar.Items.Add(Me.Abort)
            End If
            Form.Show()
        Else
            Cursor.Current = Cursors.WaitCursor
        End If
    End Sub

    '************************************************************************************************************
    '機能      : ウェイト終了
    '返り値    : 
    '引数      : 
    '補足      : 
    '************************************************************************************************************
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Form exists only in title mode, otherwise the cursor is restored.
        If isObject(Form) Then
            Form.Close()
            Form = Nothing
        Else
            Cursor.Current = Cursors.Default
        End If
    End Sub

    '************************************************************************************************************
    '機能      : ステータス表示指定
    '返り値    : 
    '引数      : Text : 表示文字
    '            Progress : -1=非表示, 0-100
    '補足      : 
    '************************************************************************************************************
    Public Function Status(Optional ByVal Text As String = Nothing, Optional ByVal Progress As Double = -1) As Boolean
        ' Label exists only when a title was given, so call this only in that mode.
        Label.Text = Text
        If Progress <> -1 Then
            If IsNothing(Me.Progress) Then
                Me.Progress = New ToolStripProgressBar
                ' Index 1 puts the bar between the label at 0 and the stop button.
                StatusBar.Items.Insert(1, Me.Progress)
            End If
            ' The value is clamped to 0-100 before rounding, e.g. 150 gives 100, -5 gives 0, 42.5
            ' gives 42. Only -1 itself leaves the bar untouched.
            Me.Progress.Value = CInt(RangeLimit(0, Progress, 100))
        End If
        ' True once the user confirmed stopping. Without a stop button the Boolean default False
        ' is returned.
        If isObject(Abort) Then
            Return (Not Abort.Enabled)
        End If
    End Function

    '************************************************************************************************************
    '機能      : 中止イベント
    '返り値    : 
    '引数      : 
    '補足      : 
    '************************************************************************************************************
    Private Sub Abort_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Abort.Click
        ' The disabled button is itself the stop flag read by Status and Cancel; answering No
        ' leaves it enabled.
        If MsgBox(Resource.msg.AskStop, MsgBoxStyle.YesNo, "Message") = MsgBoxResult.Yes Then
            Abort.Enabled = False
        End If
    End Sub

    '************************************************************************************************************
    '機能      : 中止確認
    '返り値    : 
    '引数      : 
    '補足      : 
    '************************************************************************************************************
    Public Function Cancel() As Boolean
        If isObject(Abort) Then
            Return (Not Abort.Enabled)
        End If
    End Function

End Class
