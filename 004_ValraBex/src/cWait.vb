Imports System.Drawing
Imports System.Windows.Forms
Imports Resource.msg

''' <summary>
''' With a title this shows a small top-most status window. Without one it only sets the wait
''' cursor, and Dispose undoes whichever was done.
''' </summary>
Public Class cWait : Implements IDisposable
  Public WithEvents Form As Form
  Public WithEvents StatusBar As StatusStrip
  Public WithEvents Label As ToolStripStatusLabel
  Public WithEvents Progress As ToolStripProgressBar
  Public WithEvents Abort As ToolStripButton
  Public Sub New(Optional ByVal Title As String = Nothing, Optional ByVal Abort As Boolean = False)
    If isObject(Title) Then
      Form = New Form
      StatusBar = New StatusStrip
      StatusBar.SizingGrip = False
      Form.Controls.Add(StatusBar)
      Form.FormBorderStyle = FormBorderStyle.FixedToolWindow
      ' With no close box, the window goes away only through Dispose.
      Form.ControlBox = False
      Form.Width = 300
      Form.ClientSize = New Size(300, StatusBar.Height)
      Form.StartPosition = FormStartPosition.CenterScreen
      Form.Text = Title
      Form.TopMost = True
      If isNothing(Label) Then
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

  Public Sub Dispose() Implements IDisposable.Dispose
    If isObject(Form) Then
      Form.Close()
      Form = Nothing
    Else
      Cursor.Current = Cursors.Default
    End If
  End Sub

  ''' <summary>
  ''' Progress -1 leaves the bar untouched. Returns True once the user has confirmed an abort.
  ''' </summary>
  Public Function Status(Optional ByVal Text As String = Nothing, Optional ByVal Progress As Double = -1) As Boolean
    Label.Text = Text
    If Progress <> -1 Then
      If isNothing(Me.Progress) Then
        Me.Progress = New ToolStripProgressBar
        ' Index 1 keeps the bar between the label and the abort button.
        StatusBar.Items.Insert(1, Me.Progress)
      End If
      Me.Progress.Value = CInt(RangeLimit(0, Progress, 100))
    End If
    If isObject(Abort) Then
      Return Not Abort.Enabled
    End If
  End Function

  Private Sub Abort_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Abort.Click
    If MsgBox(Resource.msg.AskStop, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
      ' The disabled button is the abort flag that Status and Cancel read, and it also blocks a
      ' second click.
      Abort.Enabled = False
    End If
  End Sub

  Public Function Cancel() As Boolean
    If isObject(Abort) Then
      Return Not Abort.Enabled
    End If
  End Function

End Class
