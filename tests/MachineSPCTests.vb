Imports MachineJALRATO
Imports MachineSPC

'MachineSPC (002): Command.xml / Result.xml を XRD シミュレーションで処理する
Public Class MachineSPCTests
    Private Shared Function NewMachine(Optional Machine As cMachine = Nothing) As cMachine
        If Machine Is Nothing Then Machine = New cMachineUserXRD
        Machine.MachinePath = Path.Combine(Path.GetTempPath(), "machine_" & Guid.NewGuid.ToString("N"))
        Machine.CommandPath = Path.Combine(Machine.MachinePath, "Command.xml")
        Machine.ResultPath = Path.Combine(Machine.MachinePath, "Result.xml")
        Directory.CreateDirectory(Machine.MachinePath)
        Return Machine
    End Function

    Private Shared Function Send(Machine As cMachine, Command As iCommand) As iResult
        Basic.SaveXML(Machine.CommandPath, Command)
        Machine.Tick()
        Assert.False(File.Exists(Machine.CommandPath))
        Return Basic.LoadXML(Machine.ResultPath, GetType(iResult))
    End Function

    Private Shared Function RunToEnd(Machine As cMachine, Measure As iMeasureXRD) As iResult
        Assert.Equal(0, Send(Machine, New iCommand(iCommandEnum.Execute, Measure)).Result)
        Dim Result As iResult = Nothing
        Dim Limit = Now.AddSeconds(60)
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(50)
            Machine.Request()
            Result = Send(Machine, New iCommand(iCommandEnum.Busy))
        Loop While Result.Result = iResult.enmResult.Working AndAlso Now < Limit
        Return Result
    End Function

    Private Shared Function Scan(Voltage As String) As iMeasureXRD
        Dim Measure As New iMeasureXRD("1")
        Measure.SetXG(Voltage, "5")
        Measure.SetPHA("700", "1", "3")
        Measure.ScanTS = New iScanXRD("14", "16", "0.5", "120")
        Measure.SetTime(Measure.ScanTS)
        Return Measure
    End Function

    <Fact>
    Public Sub Check_RefusedVoltageReturnsMinusOneAndMessage()
        Dim Machine = NewMachine()
        Dim Result = Send(Machine, New iCommand(iCommandEnum.Check, Scan("5")))
        Assert.Equal(-1, Result.Result)
        Assert.False(String.IsNullOrEmpty(Result.Message))
        Assert.Null(Machine.Sequence)
        Assert.Equal(0, Send(Machine, New iCommand(iCommandEnum.Check, Scan("25"))).Result)
    End Sub

    <Fact>
    Public Sub Execute_ScanRunsToCompletionWithOnePointPerStep()
        Dim Machine = NewMachine()
        Assert.Equal(0, Send(Machine, New iCommand(iCommandEnum.Check, Scan("25"))).Result)
        Dim Result = RunToEnd(Machine, Scan("25"))
        Assert.Equal(0, Result.Result)
        Assert.Equal(5, Result.ResultXRD.Data.Count)
    End Sub

    <Fact>
    Public Sub Machine3RD_BoardsMoveMotorsAndScan()
        Dim Machine As cMachine3RD = NewMachine(New cMachine3RD)
        Assert.True(Machine.Active3RD)
        Assert.True(Machine.ActivePHA)
        Machine.ThetaSMotor.Position = 2
        Machine.ThetaSMotor.BusyWait()
        Assert.Equal(2.0, Machine.ThetaSMotor.Position, 3)
        Machine.Request()
        Dim Measure = Scan("0")
        Measure.SetXG("0", "0")
        Measure.ScanTD = New iScanXRD("14", "16", "0.5", "120")
        Dim Result = RunToEnd(Machine, Measure)
        Assert.Equal(0, Result.Result)
        Assert.Equal(5, Result.ResultXRD.Data.Count)
        Assert.Equal(16.0, Machine.ThetaDMotor.Position, 3)
    End Sub

    <Fact>
    Public Sub MaintenanceEDF_MCAUpdateWritesSpectrum()
        Dim Form As New MaintenanceEDF With {.Machine = New cMachineEDF With {.DebugMode = True}}
        Form.Machine.Start()
        Form.Show()
        File.Delete(Basic.WorkPath("MCA.csv"))
        Form.MeasureTime.Text = "1"
        Form.MCAStartButton.PerformClick()
        Assert.True(Form.UpdateCheck.Checked)
        Dim Limit = Now.AddSeconds(20)
        While Form.UpdateCheck.Checked AndAlso Now < Limit
            Application.DoEvents()
        End While
        Assert.False(Form.UpdateCheck.Checked)
        Dim Counts = File.ReadAllLines(Basic.WorkPath("MCA.csv")).Select(Function(x) CInt(x)).ToArray()
        Assert.Equal(1024, Counts.Length)
        Assert.Equal(Counts.Max(), Counts(512))
        Assert.True(Counts(512) > Counts(0))
        Form.Close()
    End Sub
End Class
