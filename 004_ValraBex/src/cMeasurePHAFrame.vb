' Dialog frame that measures an XRD pulse-height spectrum, derives the lower level (LL) and window
' width (WW) from its peak, and lets the user save them to the master PHA recipe. The Start button
' runs Measure through a cProgress, handing it CalcPHA to turn the scanned points into LL and WW.
' Two draggable profile markers mirror LL and LL+WW. CalcPHA, marker drags and Reset all write LL
' and WW back through UpdateControl, which refreshes the labels, markers and graph. Registry stays
' disabled until CalcPHA has produced a result.
Option Explicit On

Imports ValraBex.basCommon
Imports ValraBex.basMath
Imports ValraBex.basConvert
Imports ValraBex.basColor
Imports ValraBex.Resource

Public Class cMeasurePHAFrame
    Inherits cFrame

    Public WithEvents Data As cMeasurePHA

    Public WithEvents Profile As cProfileSPC

    ''' <summary>
    ''' Start is enabled only when no progress is active; Stop starts disabled.
    ''' </summary>
    Public WithEvents StartButton As New cAction(Resource.acs.StartButton, , cProgress.Active)
    Public WithEvents StopButton As New cAction(Resource.acs.StopButton, , False)

    Public WithEvents ResetButton As New cAction("リセット", Nothing, , True)
    ''' <summary>
    ''' Registry starts disabled, so nothing can be saved before a measurement has produced an LL
    ''' and WW.
    ''' </summary>
    Public WithEvents RegistryButton As New cAction("登録", Nothing, , False)

    Public LLBox As Label
    Public WWBox As Label

    Sub New(ByVal Data As cMeasurePHA)
        MyBase.New(Data, "MeasurePHADialog", "PHA測定", 500, 300, False)


        Me.Data = Data
        Me.Profile = NewProfile()


        With FrameX()
            With .FrameY()
                With .FrameY
                    .Item(Data, mSpectrum.spc.Sample, , True, False, True)
                    .Item(Data, mSpectrum.spc.Comment, , True, False, True)
                End With


                With .FrameX()
                    .Frame(Profile.NewFrame)
                    With .FrameY(200)
                        LLBox = .LabelBox()
                        WWBox = .LabelBox()


                        With .FrameX(LineSize * 1.5)
                            .Item(ResetButton, , 0.5)
                            .Item(RegistryButton, , 0.5)
                        End With

                        .SpaceBox(30)
                        With .FrameY()
                            .Item(Data, New cAccess(spc.PHALower, MsgX("開始LL", "Start LL"), Step:=0.5, Code:="LLStart"))
                            .Item(Data, New cAccess(spc.PHALower, MsgX("終了LL", "Stop LL"), Step:=4.5, Code:="LLStop"))
                            .Item(Data, New cAccess(spc.PHALower, MsgX("測定幅LL", "Step LL"), Default:=0.1, Step:=0.1, Code:="LLStep"))
                            .Item()
                            .Item(Data, New cAccess(mSpectrum.spc.PHAWindow, MsgX("測定WW", "Measure WW"), Step:=0.5, Code:="Window"))
                            .Item(Data, mSpectrum.spc.HighVoltage)

                            .Item(Data, New cAccess(mSpectrum.spc.FixTimeXRD, Default:=1, Step:=1))


                            .Item()
                            .Item(Data, mSpectrum.spc.Theta2XRD)
                            .Item()
                            .Item(Data, mSpectrum.spc.VoltageXRD)
                            .Item(Data, mSpectrum.spc.CurrentXRD)
                        End With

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
        If Data.Validate Then

            Basic.Sort(Data.LLStart, Data.LLStop)

            ' Old points are cleared and the view refreshed first, so the plot starts empty for
            ' the new scan.
            Data.ClearData()
            UpdateControl()

            Try
                Using Progress = New cProgress(ControlDialog(), StartButton, StopButton, Profile)
                    With Progress
                        ' Registry is disabled for the whole run; only CalcPHA turns it back on.
                        RegistryButton.Active = False
                        Measure(Progress)

                        .Start()


                        Measure(Progress)
                    End With
                End Using
            Catch ex As Exception
                Common.ErrorBox(ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Builds one XRD command from the dialog values (offset, tube voltage and current, 2θ, PHA
    ''' detector settings, and an LL scan from LLStart to LLStop in LLStep with FixTime per point),
    ''' then runs it into DataX/DataY with CalcPHA as the callback.
    ''' </summary>
    Sub Measure(ByVal Progress As cProgress)
        With Progress
            .ReadyData(Data.DataX, Data.DataY, Data.LLStart, Data.LLStop, Data.LLStep, spc.AngleXRD, False)

            Dim Command As New iMeasureXRD

            .SetOffset(Command, True)
            .SetXG(Command, Data.Voltage, Data.Current)
            .SetTheta2(Command, Data.Theta2)

            .SetPHA(Command, Data.HighVoltage, Nothing, Data.Window)
            With Command
                .ScanPHA = New iScanXRD(Data.LLStart, Data.LLStop, Data.LLStep)
                .SetTime(.ScanPHA, Data.FixTime)
            End With

            .Action(Command, "", Data.DataX, Data.DataY, AddressOf CalcPHA)
        End With
    End Sub

    ''' <summary>
    ''' Finds the peak of DataY, then scans left and right from it for the first point below one
    ''' tenth of the peak height. LL becomes the X at the left crossing and WW the X distance
    ''' between the crossings, clamped to at least 0. For example, a peak of 1000 gives a threshold
    ''' of 100; if the crossings fall at X=1.2 and X=3.0, then LL=1.2 and WW=1.8.
    ''' </summary>
    Function CalcPHA() As Boolean
        With Data
            Dim Index1 As Integer, Index2 As Integer, Index3 As Integer

            Dim Height As Double

            For i = 0 To .DataY.Count - 1
                If Height < .DataY(i) Then
                    Height = Val(.DataY(i))
                    Index2 = i
                End If
            Next

            ' The left search walks downward from the peak index, so it finds the crossing nearest
            ' the peak.
            For i = Index2 To 0 Step -1
                If .DataY(i) < Height / 10 Then
                    Index1 = i
                    Exit For
                End If
            Next

            For i = Index2 To .DataY.Count - 1
                If .DataY(i) < Height / 10 Then
                    Index3 = i
                    Exit For
                End If
            Next

            Me.Data.PHALower = mSpectrum.spc.PHALower.ValueToText(.DataX(Index1))
            Me.Data.PHAWindow = mSpectrum.spc.PHAWindow.ValueToText(Math.Max(0, .DataX(Index3) - .DataX(Index1)))

            RegistryButton.Active = True

            UpdateControl()
        End With
    End Function

    ''' <summary>
    ''' Recomputes LL and WW from the points already measured, discarding any marker drags. It does
    ''' nothing when there is no data.
    ''' </summary>
    Private Sub ResetButton_Action() Handles ResetButton.Action
        If Data.DataY.Count > 0 Then CalcPHA()
    End Sub

    ''' <summary>
    ''' Markers, labels and graph are all derived from the text values PHALower and PHAWindow. The
    ''' second marker sits at LL+WW, so WW is always drawn relative to LL.
    ''' </summary>
    Sub UpdateControl()
        Data.Update()

        Profile.Marker2(0).DataX = Val(Data.PHALower)
        Profile.Marker2(1).DataX = Val(Data.PHALower) + Val(Data.PHAWindow)

        Data.Graph.Update()

        LLBox.Text = "LL:" & Data.PHALower
        WWBox.Text = "WW:" & Data.PHAWindow
    End Sub

    Function NewProfile() As cProfileSPC
        Dim Profile As New cProfileSPC(Data.Graph)

        With Profile
            .SetData("PHA", Data, Data.DataX, Data.DataY, spc.PHA, spc.IntensityXRD)

            .AddMarker(New cMarker(Val(Data.PHALower), Nothing, MarkerMode.MoveX, , True))
            .AddMarker(New cMarker(Val(Data.PHALower) + Val(Data.PHAWindow), Nothing, MarkerMode.MoveX, , True))
        End With

        Return Profile
    End Function

    ''' <summary>
    ''' Converts the dragged marker positions back into text values, with WW as the gap between the
    ''' markers. For example, markers at 1.5 and 3.0 give LL=1.5 and WW=1.5.
    ''' </summary>
    Private Sub Profile_UpdateMarker(ByVal Marker As ValraBex.cMarker, ByVal Index As Integer) Handles Profile.UpdateMarker
        Data.PHALower = mSpectrum.spc.PHALower.ValueToText(Profile.Marker2(0).DataX)
        Data.PHAWindow = mSpectrum.spc.PHAWindow.ValueToText(Profile.Marker2(1).DataX - Profile.Marker2(0).DataX)

        UpdateControl()
    End Sub

    Private Sub Profile_Draw(ByVal Canvas As ValraBex.cCanvas, ByVal Graph As ValraBex.cGraph) Handles Profile.Draw
        Profile.DrawFrame(Canvas, ScaleStyle.Scale, ScaleStyle.Scale)
        Graph.DrawLine(Canvas, Data.DataX, Data.DataY)
    End Sub

    Private Sub Profile_DrawMarker(ByVal Canvas As ValraBex.cCanvas, ByVal Graph As ValraBex.cGraph) Handles Profile.DrawMarker
        Graph.LineY(Canvas, Val(Data.PHALower), ColorBlue)
        Graph.LineY(Canvas, Val(Data.PHALower) + Val(Data.PHAWindow), ColorBlue)
    End Sub

    ''' <summary>
    ''' After a yes/no confirmation, writes LL and WW into the loaded master PHA recipe, saves it to
    ''' its own path and records a history entry under "PHA".
    ''' </summary>
    Private Sub RegistryButton_Action() Handles RegistryButton.Action
        If YesNoBox(Resource.msg.askRegistry) Then
            With cRecipePHA.LoadMasterRecipePHA
                .PHALower = Data.PHALower
                .PHAWindow = Data.PHAWindow

                .Save(.Path)
                .SaveHistory("PHA")
            End With
        End If
    End Sub
End Class
