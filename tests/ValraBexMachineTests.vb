Imports ValraBex

'ValraBex の装置ジョブ（XG エージング、HV 測定、PHA 測定）を MachineSPC の XRD シミュレーションで
Public Class ValraBexMachineTests
    Implements IDisposable

    Public Sub New()
        ValraBexTests.StartProgram()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each Form In Application.OpenForms.Cast(Of Form).ToList
            Form.Close()
        Next
        ValraBexMeasureTests.CloseMonitor()
    End Sub

    ''' <summary>
    ''' Runs the action on the window thread after the delay, while the program waits or shows a box.
    ''' </summary>
    Friend Shared Sub Later(ByVal Milliseconds As Integer, ByVal Action As Action(Of Object))
        Dim Timer As New Timer With {.Interval = Milliseconds}
        AddHandler Timer.Tick, Sub()
                                   Timer.Stop()
                                   Action(Nothing)
                               End Sub
        Timer.Start()
    End Sub

    ''' <summary>
    ''' Answers the message boxes the program shows next, in order.
    ''' </summary>
    Friend Shared Sub Answer(ByVal ParamArray Results() As DialogResult)
        Dim Timer As New Timer With {.Interval = 100}
        Dim Answered As Integer = 0
        AddHandler Timer.Tick, Sub()
                                   For Each Box In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType.Name = "MessageBoxForm").ToList
                                       Box.DialogResult = Results(Answered)
                                       Answered += 1
                                       If Answered = Results.Length Then Timer.Stop() : Exit For
                                   Next
                               End Sub
        Timer.Start()
    End Sub

    <Fact>
    Public Sub MeasureHV_FindsPeakAndRegistersMasterPha()
        Dim Frame = ValraBexMeasureTests.OpenFrame(Of cMeasureHVFrame)(GetType(cMeasureHV))
        With Frame.Data
            .HVStart = "600" : .HVStop = "640" : .HVStep = "10" : .FixTime = "0.1"
        End With
        Frame.StartButton.RaiseClick(MouseButtons.Left, Nothing, Nothing, Nothing)
        Assert.Equal(5, Frame.Data.DataY.Count)
        Assert.NotNull(Frame.Data.HighVoltage)
        Answer(DialogResult.Yes)
        Frame.RegistryButton.RaiseAction()
        Assert.Equal(Frame.Data.HighVoltage, cRecipePHA.LoadMasterRecipePHA().HighVoltage)
        Assert.NotEmpty(Directory.GetFiles(Common.RecipePath("PHA\History"), "*_HV.pha"))
    End Sub

    <Fact>
    Public Sub MeasurePHA_ScansLowerLevelAndRegistersMasterPha()
        Dim Frame = ValraBexMeasureTests.OpenFrame(Of cMeasurePHAFrame)(GetType(cMeasurePHA))
        With Frame.Data
            .LLStart = "0.6" : .LLStop = "2.0" : .LLStep = "0.2" : .FixTime = "0.1"
        End With
        Frame.StartButton.RaiseClick(MouseButtons.Left, Nothing, Nothing, Nothing)
        ' 2.0 は刻みの上にあり、最後の点として残る（0.6, 0.8 … 2.0）
        Assert.Equal(8, Frame.Data.DataY.Count)
        Assert.True(Frame.Data.DataY.All(Function(y) y > 0))
        Assert.True(Frame.RegistryButton.Active)
        Answer(DialogResult.Yes)
        Frame.RegistryButton.RaiseAction()
        Assert.Equal(Frame.Data.PHALower, cRecipePHA.LoadMasterRecipePHA().PHALower)
        Assert.Equal(Frame.Data.PHAWindow, cRecipePHA.LoadMasterRecipePHA().PHAWindow)
        Assert.NotEmpty(Directory.GetFiles(Common.RecipePath("PHA\History"), "*_PHA.pha"))
    End Sub

    <Fact>
    Public Sub XGAging_RunsEachStepToTheEnd()
        Dim Frame = ValraBexMeasureTests.OpenFrame(Of cXGAgingFrame)(GetType(cXGAgingSPC))
        Dim Data = Frame.Data
        Data.List.Clear()
        Data.List.Add(New cXGAgingItem With {.Voltage = "20", .Current = "2", .MinuteTime = "1"})
        Data.List.Add(New cXGAgingItem With {.Voltage = "30", .Current = "5", .MinuteTime = "1"})
        Data.Update()
        Dim Start = Now
        Frame.StartButton.RaiseAction()
        Assert.True((Now - Start).TotalSeconds >= 120)
        Assert.True(Frame.StartButton.Active)
    End Sub

    <Fact>
    Public Sub MeasureSC_CountsUntilStopAndLogsCounterCsv()
        Dim Folder = Path.Combine(Path.GetTempPath(), "data_" & Guid.NewGuid.ToString("N"))
        Common.SetSystemValue("DataPath", Folder)
        Dim Frame = ValraBexMeasureTests.OpenFrame(Of cMeasureSCFrame)(GetType(cMeasureSC))
        ' 開始を問う設定で「いいえ」: 何も測らず、装置は空き、開始がまた押せる
        Dim Setting = Common.CustomPath("Program.ini")
        Directory.CreateDirectory(Path.GetDirectoryName(Setting))
        File.WriteAllText(Setting, "[Progress]" & vbCrLf & Frame.ControlDialog.Form.Name & ".AskStart=True" & vbCrLf)
        Answer(DialogResult.No)
        Frame.StartButton.RaiseClick(MouseButtons.Left, Nothing, Nothing, Nothing)
        File.Delete(Setting)
        Assert.False(cProgress.Use)
        Assert.True(Frame.StartButton.Active)
        Frame.LogButton.Value = True
        Later(3000, Sub() Frame.StopButton.RaiseAction())
        Frame.StartButton.RaiseClick(MouseButtons.Left, Nothing, Nothing, Nothing)
        Assert.True(Frame.ValueData.Count >= 2)
        Assert.Equal(Frame.ValueData.Count, File.ReadAllLines(Path.Combine(Folder, "Counter.csv")).Length)
    End Sub
End Class
