''' <summary>
''' Builds a settings window: a form holding a panel that fills it and a status strip whose label
''' shows validation messages. Pages made through Page add tabs and views to that panel, and their
''' parts subscribe to Build, Update and the three validation events. Show and ShowDialog create a
''' cMaster from the owner form, raise Build and FlushEvent, then display the form; ShowDialog also
''' adds an OK button. Clicking OK runs Validate and closes the dialog only when no message comes
''' back. RaiseUpdate and the Paint handler defer Update to the next repaint.
''' </summary>
Public Class cSetup

    Public WithEvents Form As New Form
    Public WithEvents Panel As New Panel
    Public WithEvents StatusBar As New StatusStrip
    Public WithEvents StatusLabel As New ToolStripStatusLabel
    Public WithEvents TabControl As TabControl
    Public Data As Object
    Public WithEvents OKButton As New ToolStripButton("OK")
    Public UpdateFlag As Boolean
    Public WithEvents Master As cMaster

    Public Sub New(ByVal Name As String, ByVal Title As String, ByVal Data As Object, Optional ByVal ControlBox As Boolean = True)

        Me.Data = Data

        Form.Name = Name
        Form.Text = Title
        Form.ControlBox = ControlBox
        Form.Size = New Size(500, 400)
        Panel.Dock = DockStyle.Fill

        Form.Controls.Add(Panel)
        Form.Controls.Add(StatusBar)
        StatusBar.Items.Add(StatusLabel)
        StatusLabel.Spring = True
        StatusLabel.TextAlign = ContentAlignment.MiddleLeft

    End Sub

    Public Function Page(Optional ByVal Name As String = Nothing, Optional ByVal Title As String = Nothing) As cSetupPage
        Return New cSetupPage(Me, Name, Title)
    End Function

    Public Event ValidateEvent0()
    Public Event ValidateEvent1(ByRef Text As String)
    Public Event ValidateEvent2()

    ''' <summary>
    ''' Handlers of ValidateEvent1 may set Text by reference to an error message; if none does, the
    ''' late-bound Data.validate supplies one. Nothing means valid, so ValidateEvent2 fires and True
    ''' is returned. Otherwise the message goes to the status label, and the function ends without a
    ''' Return, yielding False.
    ''' </summary>
    Public Function Validate() As Boolean
        Dim Text As String

        RaiseEvent ValidateEvent0()

        Text = Nothing
        RaiseEvent ValidateEvent1(Text)

        If IsNothing(Text) Then
            Text = Data.validate
        End If

        If IsNothing(Text) Then
            RaiseEvent ValidateEvent2()
            Return True
        Else
            Beep()
            StatusLabel.Text = Text
            UpdateFlag = False
        End If

    End Function

    Public Sub RaiseUpdate()
        ' Invalidate only requests a repaint, so the Update event runs later in Form_Paint, once
        ' per flagged repaint.
        UpdateFlag = True
        Form.Invalidate()
    End Sub

    Public Event Update()
    Private Sub Form_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Form.Paint
        If UpdateFlag Then
            ' The status message is cleared before subscribers refresh, so a stale validation
            ' error does not stay visible after an update.
            StatusLabel.Text = ""
            RaiseEvent Update()
            UpdateFlag = False
        End If
    End Sub

    Public Sub Show(Optional ByVal Form As Form = Nothing)
        Master = New cMaster(Form, Nothing)
        RaiseBuild()
        Me.Form.Show(Form)
    End Sub

    Public Function ShowDialog(Optional ByVal Form As Form = Nothing) As Boolean
        StatusBar.Items.Add(OKButton)
        Master = New cMaster(Form, Nothing)
        RaiseBuild()
        Return Me.Form.ShowDialog(Form) = DialogResult.OK
    End Function

    Public Event Build()
    Public Event FlushEvent()

    Public Sub RaiseBuild()
        Dim Index As Integer

        ' Rebuilding can change the selected tab, so the index is saved first and restored
        ' afterwards; Math.Max turns -1 (no selection) into 0.
        If isObject(TabControl) Then
            Index = TabControl.SelectedIndex
            RaiseEvent Build()
            RaiseEvent FlushEvent()
            TabControl.SelectedIndex = Math.Max(0, Index)
        Else
            RaiseEvent Build()
            RaiseEvent FlushEvent()
        End If
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        If Validate() Then
            Form.DialogResult = DialogResult.OK
        Else

        End If
    End Sub

End Class
