''' <summary>
''' Builds a dialog for a cMeasureSC with current and maximum labels, a scrolling text list, a
''' bar-graph panel and parameter fields, then runs a repeated single-count reading loop.
''' StartButton validates Data, gets an iMeasureXRD from MakeParam and calls progress.Action in a
''' loop until aborted. Each reading goes to ShowValue, which updates ValueMax, ValueData, the list
''' and an optional CSV log. ShowValue then invalidates GraphPanel so its Paint handler redraws from
''' ValueData. Pausing gives the dialog back for editing until Data validates again.
''' </summary>
Public Class cMeasureSCFrame : Inherits cFrame
    Public WithEvents Data As New cMeasureSC
    Public WithEvents LogButton2 As New cAction(MsgX("記録", "Log"), Nothing, False)
    Public ListBox As New ListBox
    Public WithEvents StartButton As New cAction(Resource.acs.StartButton, Nothing, cProgress.Active)
    Public WithEvents StopButton As New cAction(Resource.acs.StopButton)
    Public WithEvents PauseButton As New cAction(Resource.acs.PauseButton)
    Public WithEvents LogButton As New cAction(MsgX("記録", "Log"), Nothing, False)
    Public WithEvents ClearButton As New cAction(MsgX("クリア", "Clear"))
    Public WithEvents CopyButton As New cAction(MsgX("コピー", "Copy"))
    Public WithEvents GraphPanel As New Panel
    Public NowValue As Label
    Public MaxValue As Label
    ''' <summary>
    ''' Kept as a string and compared with Val; "-1" lets any reading of zero or more become the
    ''' first maximum.
    ''' </summary>
    Public ValueMax As String = "-1"
    ''' <summary>
    ''' Reading history for the graph, trimmed in ShowValue to at most GraphPanel.Height entries.
    ''' </summary>
    Public ValueData As New List(Of String)
    Sub New(Data As cMeasureSC)
        MyBase.New(Data, "MeasureSCDialog", "カウンター", 500, 300)
        Me.Data = Data
        Dim F As cControl
        F = Me.FrameX()
        Dim FY As cControl = F.FrameY()
        Dim F2 As cControl = FY.FrameX(110)
        With F2.FrameY
            NowValue = .LabelBox(1, 0)
            MaxValue = .LabelBox(1, 1)
            With .FrameX(LineSize * 1.5)
                .Item(Me.ClearButton, 0, 0.33)
                .Item(Me.CopyButton, 0, 0.33)
                .Item(Me.LogButton, 0, 0.33)
            End With
        End With
        GraphPanel.Dock = DockStyle.Fill
        GraphPanel.BorderStyle = BorderStyle.Fixed3D
        F2.Frame(100).Control.Controls.Add(GraphPanel)
        With FY.FrameX
            With .Frame().Control
                ListBox.Dock = DockStyle.Fill
                .Controls.Add(ListBox)
            End With
            With .FrameY(200)
                .Item(Me.Data, New cAccess(mSpectrum.spc.Recipe, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, New cRecipeExpand(GetType(cRecipePHA)), Nothing), ActionBoxStyle.Normal, True, False, True)
                .Item()
                ' The theta, X-ray and pole fields take Not mSpectrum.opt.BaseSC as their last
                ' argument; the pole fields also require opt.PoleFigure.
                .Item(Data, New cAccess(mSpectrum.spc.Theta2XRD, Nothing, Nothing, Nothing, "0->Θs,Θd", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing), ActionBoxStyle.Normal, True, False, Not mSpectrum.opt.BaseSC)
                .Item()
                .Item(Data, New cAccess(mSpectrum.spc.VoltageXRD, Nothing, Nothing, Nothing, "0->XG Off", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing), ActionBoxStyle.Normal, True, False, Not mSpectrum.opt.BaseSC)
                .Item(Data, New cAccess(mSpectrum.spc.CurrentXRD, Nothing, Nothing, Nothing, "0->XG Off", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing), ActionBoxStyle.Normal, True, False, Not mSpectrum.opt.BaseSC)
                .Item()
                .Item(Data, mSpectrum.spc.ThetaS, ActionBoxStyle.Normal, True, False, Not mSpectrum.opt.BaseSC)
                .Item(Data, mSpectrum.spc.ThetaD, ActionBoxStyle.Normal, True, False, Not mSpectrum.opt.BaseSC)
                .Item()
                .Item(Data, mSpectrum.spc.PoleA, ActionBoxStyle.Normal, True, False, Not mSpectrum.opt.BaseSC And mSpectrum.opt.PoleFigure)
                .Item(Data, mSpectrum.spc.PoleB, ActionBoxStyle.Normal, True, False, Not mSpectrum.opt.BaseSC And mSpectrum.opt.PoleFigure)
            End With
        End With
        With F.CommandBar()
            .Item(StartButton)
            .Item(StopButton)
            .Item(PauseButton)
        End With
    End Sub
    Private Sub StartButton_Action() Handles StartButton.Click
        If Data.Validate() = False Then Return
        Try
            Using progress As New cProgress(Me.ControlDialog(), StartButton, StopButton)
                With progress
                    PauseButton.Active = True
                    Dim Param = MakeParam(progress)
                    ' One Action call is made before Start, and its result is discarded.
                    .Action(Param)
                    .Start()
                    Do Until .Abort()
                        ShowValue(.Action(Param))
                        ' PauseButton_Action sets Active to False, which signals a pause here.
                        ' Re-arming the button lets a second click resume, and StopButton stays
                        ' off while the dialog is editable.
                        If PauseButton.Active = False Then
                            PauseButton.Active = True
                            StopButton.Active = False
                            Me.ControlDialog.Active = True
                            Do
                                ' Waits in 0.1-second sleeps until the button is clicked again.
                                Do While PauseButton.Active
                                    DoSleep(0.1)
                                Loop
                                PauseButton.Active = True
                            Loop Until Data.Validate()
                            ' Rebuilds the parameters so edits made during the pause take effect.
                            Param = MakeParam(progress)
                            Me.ControlDialog.Active = False
                            StopButton.Active = True
                        End If
                    Loop
                End With
            End Using
        Catch ex As Exception
            ErrorBox(ex)
        End Try
        ' Runs after a normal finish and also after an error shown by ErrorBox.
        PauseButton.Active = False
    End Sub
    Function MakeParam(progress As cProgress) As iMeasureXRD
        With progress
            Dim Param = .NewMeasure(Nothing, .LoadRecipePHA(Data.Recipe))

            ' If either value is zero, both are sent as zero, as the "0->XG Off" hints describe.
            If Data.Voltage = 0 Or Data.Current = 0 Then
                Param.SetXG(0, 0)
            Else
                Param.SetXG(Data.Voltage, Data.Current)
            End If
            ' A Theta2 of 0 turns the offset off and uses ThetaS and ThetaD directly; any other
            ' value sets the offset and Theta2 instead.
            If Val(Data.Theta2) = 0 Then
                .SetOffset(Param, False)
                Param.ThetaS = Data.ThetaS
                Param.ThetaD = Data.ThetaD
            Else
                .SetOffset(Param, True)
                .SetTheta2(Param, Data.Theta2)
            End If
            Param.PoleA = Data.PoleA
            Param.PoleB = Data.PoleB
            ' One count per parameter set, so each Action call yields a single reading.
            Param.Count = 1
            Return Param
        End With
    End Function
    Sub ShowValue(Value As String)
        Dim Market = "  "
        ' The comparison is numeric: with ValueMax "120", a reading of "95" leaves the max alone,
        ' while "150" replaces it and gets the " *" marker.
        If Val(ValueMax) < Val(Value) Then
            ValueMax = Value
            MaxValue.Text = "Max:" & Value & "cps"
            Market = " *"
        End If

        NowValue.Text = Value
        ValueData.Add(Value)
        ' Removes one oldest entry per call once the count passes the panel height.
        If ValueData.Count > GraphPanel.Height Then ValueData.RemoveAt(0)
        Basic.ListTerminal(ListBox, SpaceFormat(Value + Market, 15, 1))

        If CBool(LogButton.Value) Then
            ' When Log is on, each reading appends a timestamp and value line to Counter.csv.
            Using File As New ValraBex.cFile(Common.DataPath("Counter.csv"), OpenMode.Append, False)
                File.Write(CSV(Now(), Value))
            End Using
        End If
        GraphPanel.Invalidate()
    End Sub

    Private Sub ClearButton_Click() Handles ClearButton.Action
        ' NowValue is left showing the last reading; only the maximum, list and history are reset.
        ValueMax = "-1"
        MaxValue.Text = ""
        ListBox.Items.Clear()
        ValueData.Clear()
        GraphPanel.Invalidate()
    End Sub

    Private Sub CopyButton_Click() Handles CopyButton.Action
        Dim Text = ""
        For Each Item As String In ListBox.Items
            ' Drops the last two characters of each line, the width of the marker ShowValue
            ' appends.
            Text += Item.Substring(0, Item.Length - 2) & vbNewLine
        Next
        Basic.SetClipboardText(Text)
    End Sub

    Private Sub GraphPanel_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles GraphPanel.Paint
        Dim Graph As New cGraph
        Dim G As New cGraphic(e.Graphics, GraphPanel.Width, GraphPanel.Height)

        ' Shows only the newest readings that fit: with 300 entries and SizeY 250, Width is 250
        ' and Start is 50.
        Dim Width = Math.Min(G.SizeY, ValueData.Count)
        Dim Start = Math.Max(0, ValueData.Count - Width)

        ' The axis start comes from the negated running maximum, and each reading is drawn at row
        ' i from its negated value to 0.
        Graph.GraphX1 = -ValueMax
        Graph.GraphY1 = G.SizeY - 1

        Dim Max As Double
        ' Finds the largest visible reading; bars equal to it are drawn red and the rest green.
        For i = 0 To Width - 1
            Max = Math.Max(Max, Val(ValueData(Start + i)))
        Next

        Using Bitmap As New cBitmap(GraphPanel.Width, GraphPanel.Height)
            For i = 0 To Width - 1
                Graph.Line(Bitmap, -ValueData(Start + i), i, 0, i, Basic.iif(Max = Val(ValueData(Start + i)), basColor.ColorRed, basColor.ColorGreen))
            Next
            G.Image(Bitmap, 0, 0)
        End Using
    End Sub

    ''' <summary>
    ''' Only marks the pause; the loop in StartButton_Action polls this flag.
    ''' </summary>
    Private Sub PauseButton_Action(Tag As Object) Handles PauseButton.Action
        PauseButton.Active = False
    End Sub
End Class
