' Form that sets up and runs an omega scan and plots intensity against omega. On load it creates
' the master and name bar. The master's Build event passes in a cOmegaScan, builds the parameter
' panel from its fields, and binds the profile graph to its DataX and DataY lists. The start
' handler runs the instrument inside a progress session: it applies the recipe's PHA settings,
' checks the generator, moves to the start angle and scans toward the stop angle. It then polls
' one count per angle into DataY while refreshing the graph. The profile's Build and Draw events
' recompute limits and redraw from the same lists.
Partial Public Class OmegaScan

  Public WithEvents Master As cMaster
  Public WithEvents Data As cOmegaScan
  Public WithEvents Profile As cProfile

  Private Sub PoleFigure_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Master = Program.NewMaster(Me, GetType(OmegaScan))
    Master.SetNameBar(Me.NameStrip, New cOmegaScan, Nothing, True, True, True)

    ' Start is enabled only if the device is active when the form loads.
    StartButton.Enabled = Ralvinor.DeviceXRD.Active
  End Sub

  Public MainFrame, ProfileFrame As cFrame

  Private Sub Master_Build(ByVal Data As cData) Handles Master.Build
    Me.Data = Data
    MainFrame = Me.Master.NewFrame(MainFrame, MainPanel)
    With MainFrame
      With .Page()
        With .Block(0)
          With .Panel(1.0)
            .Item(Data, spc.Sample, ItemBoxStyle.Normal, True, False)
            ' The third argument matches the cOmegaScan fields Start, Stop and Step, which the
            ' start handler later reads as omega angles.
            .Item(Data, New cAccess(spc.OmegaAngleXRD, Basic.MsgX("開始ω", Nothing), "Start", -2, Nothing, Nothing, Nothing, Nothing), ItemBoxStyle.Normal, True, False)
            .Item(Data, New cAccess(spc.OmegaAngleXRD, Basic.MsgX("終了ω", Nothing), "Stop", 2, Nothing, Nothing, Nothing, Nothing), ItemBoxStyle.Normal, True, False)
            .Item(Data, New cAccess(spc.OmegaAngleXRD, Basic.MsgX("間隔ω", Nothing), "Step", 0.1, Nothing, Nothing, Nothing, Nothing), ItemBoxStyle.Normal, True, False)
            .Item(Data, New cAccess(spc.MoveSpeedXRD, Basic.MsgX("スピード", Nothing), "Speed", 4, Nothing, Nothing, Nothing, Nothing), ItemBoxStyle.Normal, True, False)
            .Item(Data, New cAccess(spc.Theta2XRD, Nothing, Nothing, 25, Nothing, Nothing, Nothing, Nothing), ItemBoxStyle.Normal, True, False)

            .Item(Data, spc.VoltageXRD, ItemBoxStyle.Normal, True, False)
            .Item(Data, spc.CurrentXRD, ItemBoxStyle.Normal, True, False)
            .Item(Data, spc.MachineXRD, ItemBoxStyle.Normal, True, False)

          End With
        End With
      End With
    End With
    ProfileFrame = Me.Master.NewFrame(ProfileFrame, ProfilePanel)
    With ProfileFrame
      With .Page()
        With .Block(0)
          Me.Profile = NewProfile(.Graph(Me.Data.Graph, 1.0), Data)
          With Me.Profile
            .ScaleXAccess = spc.OmegaAngleXRD
            .ScaleYAccess = spc.IntensityXRD
            ' Draw replaces DataName with "Omega:" plus the data name on every redraw.
            .DataName = "Omega:" & System.IO.Path.GetFileNameWithoutExtension(Data.Path) & ""
            .DataX = Me.Data.DataX
            .DataY = Me.Data.DataY
          End With
        End With
      End With

    End With
  End Sub

  Private Sub StartSampleButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StartButton.Click
    ' If validation fails, nothing is measured and the previous data stays in place.
    If Not Me.Data.Validate Then Exit Sub
    Using App As New cProgressXRD(Master, StartButton, StopButton)
      With App
        Me.Data.DateTime = .MakeNowDate
        .InitGonio()

        Try
          .AskStart = True
          .AskStop = True
          .Ready()
          Dim Recipe As cRecipePHA = .LoadRecipePHA("Master")
          Dim Measure As cMeasureXRD = Recipe.Spectrum.XRD(0).Measure(0)

          .CheckXG(Data.Voltage, Data.Current, -1)
          .Start()
          ' The settings are stored as strings and converted implicitly here, so text that isn't
          ' numeric throws and is reported by ErrorBox.
          Dim StartAngle As Double = Data.Start
          Dim StopAngle As Double = Data.Stop
          Dim StepAngle As Double = Data.Step
          ' The loop below indexes DataY(I) for every entry of DataX, so MakeMeasureData must
          ' leave both lists the same length.
          Data.ClearData()
          .MakeMeasureData(Me.Data.DataX, Me.Data.DataY, StartAngle, StopAngle, StepAngle, True)

          ' The two targets are Theta2/2 plus and minus omega, so they always sum to Theta2. With
          ' Theta2 25 and Start -2 they are 10.5 and 14.5.
          .MoveGonio(Me.Data.Theta2 / 2 + StartAngle, Me.Data.Theta2 / 2 - StartAngle, Nothing, True)
          .SetPHA(Measure.HighVoltage, Measure.PHALower, Measure.PHAWindow)
          .WaitGonio()

          .SetXG(Data.Voltage, Data.Current, False)

          ' The scan starts before the move to the stop angle at scan speed, so counts are
          ' collected while the goniometer travels.
          Dim SC As New cSC(0, 0, SimulationSC.MeasureOmega, 0)
          .ReadCounter(SC)
          .StartScanSC(StepAngle, Data.Speed)
          .MoveGonio(Me.Data.Theta2 / 2 + StopAngle, Me.Data.Theta2 / 2 - StopAngle, Data.Speed, True)
          Dim LastCount As Double = 0

          For I As Integer = 0 To Me.Data.DataX.Count - 1
            While True
              .BusyGonio()
              SC.SimAngle = Me.Data.DataX(I)
              Dim RawCount As Double = .GetScanSC(I, SC) 'set angle
              If RawCount <> -1 Then
                Dim NewAngle As String = Me.Data.DataX(I)
                ' The count is formatted as text and converted back into DataY, so stored values
                ' carry the display format's precision.
                Dim NewCount As String = spc.IntensityXRD.TextFormat(RawCount)
                .Status(CSV(NewAngle & spc.AngleXRD.Unit, NewCount & spc.IntensityXRD.Unit))
                Me.Data.DataY(I) = NewCount
                .DoSleep(0.001)
                Dim Count As Integer
                Count += 1
                ' Count goes from 0 to 1 before this test, so the profile is recalculated after
                ' every point.
                If Count > 0 Then
                  Me.Data.Graph.CalcProfile(Nothing, Me.Data.DataY, 1.2)
                  Me.Data.Graph.SetLimit()
                  Count = 0
                End If
                Exit While
              Else
                Me.Data.Graph.SetLimit()
                .DoSleep(0.001)
              End If
            End While
          Next I

          ' A last recalculation follows the final point. Only a completed scan turns the buzzer
          ' on; errors go to ErrorBox instead.
          Me.Data.Graph.CalcProfile(Nothing, Me.Data.DataY, 1.2)
          Me.Data.Graph.SetLimit()
          .ActiveBuzzer = True
        Catch ex As Exception
          .ErrorBox(ex)
        End Try
      End With
    End Using
  End Sub

  Public Function NewProfile(ByVal View As cGraphView, ByVal Data As cOmegaScan) As cProfile
    Return New cProfile(View, Nothing)
  End Function

  Private Sub Profile_BuildEvent() Handles Profile.Build
    Me.Profile.CalcLimit(Data.DataX, Data.DataY, 1, 1.2)
  End Sub

  Private Sub Profile_DrawBuild(ByVal Canvas As cCanvas, ByVal Graph As cGraph) Handles Profile.Draw
    With Me.Profile
      ' Data here is the form's field set in Build. Rebinding on each draw keeps the profile on
      ' the current lists and name.
      .DataName = "Omega:" & Data.DataName
      .DataX = Data.DataX
      .DataY = Data.DataY
      .DrawFrame(Canvas, ScaleStyle.Scale, ScaleStyle.Scale)
      .Graph.DrawLine(Canvas, Data.DataX, Data.DataY, Nothing, False)
    End With
  End Sub

End Class
