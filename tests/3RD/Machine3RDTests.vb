Imports ValraBex

'ValraBex3RD の装置の仕事（Machine3RD から開く画面）を 3RD の模擬ボードで
Public Class Machine3RDTests
    ''' <summary>
    ''' Runs the action on the window thread after the delay, while the program counts or waits.
    ''' </summary>
    Friend Shared Sub Later(ByVal Milliseconds As Integer, ByVal Action As Action)
        Dim Timer As New Timer With {.Interval = Milliseconds}
        AddHandler Timer.Tick, Sub()
                                   Timer.Stop()
                                   Action()
                               End Sub
        Timer.Start()
    End Sub

    ''' <summary>
    ''' Answers the message boxes the program shows next, in order (its own and mono's MsgBox).
    ''' </summary>
    Friend Shared Sub Answer(ByVal ParamArray Results() As DialogResult)
        Dim Timer As New Timer With {.Interval = 100}
        Dim Answered As Integer
        Dim Done As New HashSet(Of Form)
        AddHandler Timer.Tick, Sub()
                                   For Each Box In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType.Name = "MessageBoxForm" AndAlso Done.Add(f)).ToList
                                       Box.DialogResult = Results(Answered)
                                       Answered += 1
                                       If Answered = Results.Length Then Timer.Stop() : Exit For
                                   Next
                               End Sub
        Timer.Start()
    End Sub

    ''' <summary>
    ''' Runs a job that registers Recipe\PHA\Master.pha, and puts the shipped master back after it.
    ''' </summary>
    Friend Shared Sub KeepMasterPHA(ByVal Job As Action)
        Dim Master = Basic.RecipePath("PHA\Master.pha")
        Dim Shipped = File.ReadAllBytes(Master)
        Try
            Job()
        Finally
            File.WriteAllBytes(Master, Shipped)
        End Try
    End Sub

    ''' <summary>
    ''' The value cell of the item row titled Title.
    ''' </summary>
    Friend Shared Function Cell(ByVal Form As Control, ByVal Title As String) As cCellBox
        Return AllControls(Form).OfType(Of cCellBox).First(Function(c) c.Parent.Controls.OfType(Of Label).Any(Function(l) l.Text = Title))
    End Function

    ''' <summary>
    ''' Types the texts into the cells titled "Title|Text" (or picks them from the cell's list) and ends each with Enter.
    ''' </summary>
    Friend Shared Sub Type(ByVal Form As Control, ByVal ParamArray Entries() As String)
        For Each Entry In Entries
            Dim Box = Cell(Form, Entry.Split("|"c)(0))
            Dim Edit As Control = If(CType(Box.ComboBox, Control), Box.TextBox)
            If isObject(Box.ComboBox) AndAlso Box.ComboBox.DropDownStyle = ComboBoxStyle.DropDownList Then
                ' 一覧を開いて選ぶ
                Box.ComboBox.DroppedDown = True
                Box.ComboBox.SelectedItem = Entry.Split("|"c)(1)
                Box.ComboBox.DroppedDown = False
            Else
                Edit.Text = Entry.Split("|"c)(1)
            End If
            Box.SetValue(Edit.Text)
        Next
    End Sub

    ''' <summary>
    ''' The button of the form's tool and name bars that says Text.
    ''' </summary>
    Friend Shared Function Tool(ByVal Form As Control, ByVal Text As String) As ToolStripItem
        Return AllControls(Form).OfType(Of ToolStrip).SelectMany(Function(s) s.Items.Cast(Of ToolStripItem)).First(Function(i) i.Text = Text)
    End Function

    ''' <summary>
    ''' The name bar's file box: picks or types Name and presses OK.
    ''' </summary>
    Friend Shared Function FileBox(ByVal Name As String) As FileDialog
        Dim Box = Application.OpenForms.OfType(Of FileDialog).Single
        If Box.txtName.Visible Then Box.txtName.Text = Name Else Box.lstFile.SelectedItem = Name
        Box.cmdOK.PerformClick()
        Application.DoEvents()
        Return Box
    End Function

    ''' <summary>
    ''' The control and every control inside it.
    ''' </summary>
    Friend Shared Function AllControls(ByVal Control As Control) As List(Of Control)
        Dim List As New List(Of Control) From {Control}
        For i = 0 To Integer.MaxValue
            If i = List.Count Then Exit For
            List.AddRange(List(i).Controls.Cast(Of Control))
        Next
        Return List
    End Function

    <Fact>
    Public Sub Counter_CountsUntilStopLogsAndExports()
        Using New cProgram()
            Ralvinor.StartDevice()
            Dim Log = Basic.DatabasePath("Counter.csv")
            If File.Exists(Log) Then File.Delete(Log)
            Dim Form As MeasureSC = Program.ShowDialog(GetType(MeasureSC))
            Application.DoEvents()
            Form.Data.Recipe = "Master"
            Form.LogButton.Checked = True
            ' 出荷の PHA 条件（Recipe\PHA\Master.pha）で HV を設定し、1 秒ごとに数える
            Later(6000, Sub() Form.StopButton.PerformClick())
            Form.StartButton.PerformClick()
            Assert.True(Form.ValueData.Count >= 2)
            Assert.Equal(Form.ValueData.Count, File.ReadAllLines(Log).Length)
            Assert.Equal(100.0, Val(Form.ValueData(0)), 0)
            Form.ExcelButton.PerformClick()
            Dim Export = Directory.GetFiles(Basic.WorkPath(""), "Counter_*.csv").OrderBy(Function(f) f).Last
            Assert.Equal(Form.ValueData.Count, File.ReadAllLines(Export).Length)
            Form.ClearButton.PerformClick()
            Assert.Empty(Form.ValueData)
            Form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub XGAging_RunsEachStepAndLeavesXrayOff()
        Using New cProgram()
            Ralvinor.StartDevice()
            ' 主画面の監視タイマーが読む装置の状態（インターロック）
            Ralvinor.Device3RD.StatusRequest()
            Dim Form As XGAgingXRD = Program.ShowDialog(GetType(XGAgingXRD))
            Application.DoEvents()
            Form.Data.List.Clear()
            Form.Data.List.Add(New cXGAgingItemXRD With {.Voltage = "20", .Current = "2", .MinuteTime = "0.05"})
            Form.Data.List.Add(New cXGAgingItemXRD With {.Voltage = "30", .Current = "5", .MinuteTime = "0.05"})
            Dim Seen As New HashSet(Of String)
            Dim Timer As New Timer With {.Interval = 500}
            AddHandler Timer.Tick, Sub() Seen.Add(Ralvinor.Device3RD.Voltage & "/" & Ralvinor.Device3RD.Current)
            Timer.Start()
            ' 開始と装置の初期化を問われて「はい」
            Answer(DialogResult.Yes, DialogResult.Yes)
            Form.StartButton.PerformClick()
            Timer.Stop()
            Assert.Contains("20/2", Seen)
            Assert.Contains("30/5", Seen)
            Dim V, C As Double
            Ralvinor.Device3RD.GetXG(V, C)
            Assert.Equal(0.0, V)
            Form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub PHAScan_ScansTheLowerLevelAndRegistersMasterPHA()
        Using New cProgram()
            Ralvinor.StartDevice()
            Dim Form As MeasurePHA = Program.ShowDialog(GetType(MeasurePHA))
            Application.DoEvents()
            With Form.Data
                .LLStart = "1.2" : .LLStop = "0.8" : .LLStep = "0.1" : .Window = "0.5" : .HighVoltage = "700" : .FixTime = "0.2"
            End With
            Form.StartButton.PerformClick()
            ' 開始と終了は並べ替えられ 0.8〜1.2 を 0.1 ごと: 終了も含めて 5 点、模擬ボードは 100 cps で平ら
            Assert.Equal({0.8, 0.9, 1.0, 1.1, 1.2}, Form.Data.DataX.Select(Function(x) Math.Round(x, 3)).ToArray)
            Assert.Equal({100.0, 100.0, 100.0, 100.0, 100.0}, Form.Data.DataY.ToArray)
            ' 1/10 を切る点がなく、走査の両端: LL 0.8、WW 0.4
            KeepMasterPHA(Sub()
                              Answer(DialogResult.Yes)
                              Form.RegistryButton.PerformClick()
                              With cRecipePHA.LoadMasterRecipePHA().Spectrum.XRD(0).Measure(0)
                                  Assert.Equal({"700", "0.800", "0.400"}, { .HighVoltage, .PHALower, .PHAWindow})
                              End With
                          End Sub)
            Form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub PHAScan_TakesLLAndWWWhereThePeakFallsBelowATenth()
        Using New cProgram()
            Ralvinor.StartDevice()
            Dim Form As MeasurePHA = Program.ShowDialog(GetType(MeasurePHA))
            Application.DoEvents()
            ' 2.0 V の山: 1.0 と 3.5 V で 1/10 を切る
            Form.Data.DataX.AddRange({0.5, 1.0, 1.5, 2.0, 2.5, 3.0, 3.5, 4.0})
            Form.Data.DataY.AddRange({5, 50, 400, 1000, 600, 200, 80, 20})
            Form.CalcPHA()
            Assert.Equal({"1.000", "2.500"}, {Form.Data.PHALower, Form.Data.PHAWindow})
            Assert.True(Form.RegistryButton.Enabled)
            Form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub HVScan_ScansTheHighVoltageAndRegistersMasterPHA()
        Using New cProgram()
            Ralvinor.StartDevice()
            Dim Form As MeasureHV = Program.ShowDialog(GetType(MeasureHV))
            Application.DoEvents()
            With Form.Data
                .HVStart = "600" : .HVStop = "700" : .HVStep = "40" : .PHALower = "1" : .PHAWindow = "2" : .FixTime = "0.2"
            End With
            Form.StartButton.PerformClick()
            ' 600〜700 V を 40 V ごと: 終了を超えず 3 点、平らな計数では最初の点が最も高い
            Assert.Equal({600.0, 640.0, 680.0}, Form.Data.DataX.ToArray)
            Assert.Equal({100.0, 100.0, 100.0}, Form.Data.DataY.ToArray)
            KeepMasterPHA(Sub()
                              Answer(DialogResult.Yes)
                              Form.RegistryButton.PerformClick()
                              Assert.Equal("600", cRecipePHA.LoadMasterRecipePHA().Spectrum.XRD(0).Measure(0).HighVoltage)
                          End Sub)
            Form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub Calibration_ScansThetaSAndThetaDAndRegistersTheOffsets()
        Using New cProgram()
            Ralvinor.StartDevice()
            Ralvinor.Device3RD.StatusRequest()
            Ralvinor.Device3RD.Angle1Motor.Offset0 = 0
            Ralvinor.Device3RD.Angle2Motor.Offset0 = 0
            Dim Form As CalibrationXRD = Program.ShowDialog(GetType(CalibrationXRD))
            Application.DoEvents()
            With Form.Data
                .RoughStart = "-1" : .RoughStop = "1" : .RoughSpeed = "60" : .Range = "0.5" : .Step = "0.5" : .Speed = "60" : .Voltage = "20" : .Current = "2"
            End With
            ' 開始と装置の初期化を問われて「はい」
            Answer(DialogResult.Yes, DialogResult.Yes)
            Form.StartButton.PerformClick()
            ' ラフ −1〜1 の平らな計数の中心は −1、芯出しはその ± 0.5 を 0.5 ごと
            Assert.Equal({-1.5, -1.0, -0.5}, Form.Data.DataX.ToArray)
            Assert.Equal({100.0, 100.0, 100.0}, Form.Data.DataY.ToArray)
            Answer(DialogResult.Yes)
            Form.RegistryButton.PerformClick()
            Assert.Equal({-1.5, 1.5}, {Val(Basic.GetSystemValue("Machine.3RD.ofAngle1", "")), Val(Basic.GetSystemValue("Machine.3RD.ofAngle2", ""))})
            Ralvinor.Device3RD.Angle1Motor.Offset0 = 0
            Ralvinor.Device3RD.Angle2Motor.Offset0 = 0
            Form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub MachineDrive_MovesTheAxesAndSwitchesTheXray()
        Using New cProgram()
            Ralvinor.StartDevice()
            Ralvinor.Device3RD.StatusRequest()
            ' 装置設定の装置駆動: モニターを横に出して開く
            Dim Machine As Machine3RD = Program.ShowDialog(GetType(Machine3RD))
            Application.DoEvents()
            Machine.MachineButton.PerformClick()
            Application.DoEvents()
            Assert.Single(Application.OpenForms.OfType(Of Monitor3RD))
            Dim Form = Application.OpenForms.OfType(Of Service3RD).Single
            With Form.Data
                .Angle1 = "10" : .Angle2 = "12" : .PoleA = "15" : .PoleB = "90" : .Voltage = "20" : .Current = "2"
            End With
            Form.GonioButton.PerformClick()
            Form.PoleButton.PerformClick()
            With Ralvinor.Device3RD
                Assert.Equal({"10.000", "12.000", "15.00", "90.0"}, { .Angle1, .Angle2, .PoleA, .PoleB})
            End With
            Form.XGButton.PerformClick()
            Assert.Equal("20/2", Ralvinor.Device3RD.Voltage & "/" & Ralvinor.Device3RD.Current)
            Form.XGOffButton.PerformClick()
            Dim V, C As Double
            Ralvinor.Device3RD.GetXG(V, C)
            Assert.Equal(0.0, V)
            Form.Close()
            Machine.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Answers the next input boxes (InputBox2) with the texts, in order.
    ''' </summary>
    Friend Shared Sub AnswerInput(ByVal ParamArray Texts() As String)
        Dim Timer As New Timer With {.Interval = 100}
        Dim Answered As Integer
        AddHandler Timer.Tick, Sub()
                                   For Each Box In Application.OpenForms.OfType(Of InputBoxForm).Where(Function(f) f.DialogResult = DialogResult.None).ToList
                                       Box.txtText.Text = Texts(Answered)
                                       Box.cmdOK.PerformClick()
                                       Answered += 1
                                       If Answered = Texts.Length Then Timer.Stop() : Exit For
                                   Next
                               End Sub
        Timer.Start()
    End Sub

    <Fact>
    Public Sub Maintenance_ShowsTheStatusAndDrivesTheBoards()
        Dim Seen As New List(Of String)
        Using New cProgram()
            ' System.ini の ProgramMode=Maintenance で始めた時
            Program.ProgramMode = ProgramMode.Maintenance
            Later(2000, Sub()
                            Dim Form = Application.OpenForms.OfType(Of Maintenance3RD).Single
                            Dim Board = Ralvinor.Device3RD
                            ' 監視と駆動の画面も開き、0.1 秒ごとに状態を読む
                            Seen.Add(Application.OpenForms.OfType(Of Monitor3RD).Count & Application.OpenForms.OfType(Of Service3RD).Count & " " & Form.VMON.Text & " " & Form.lblCode.Text)
                            ' 警報・HV リセット・ブザー・ポールの扉の出力
                            Form.AlarmButton.Checked = True : Form.HVResetButton.Checked = True : Form.BuzzerButton.Checked = True : Form.PoleSwitch.Checked = True
                            Seen.Add(CSV(Board.Alarm.GetPort, Board.XGReset.GetPort, Board.BuzzerPort.GetPort, Board.PoleDoor.GetPort))
                            ' SC の同期パルスは計数ボードの入力に届く（読んだ値を箱に示す）
                            Answer(DialogResult.OK)
                            Form.Button1.PerformClick()
                            Seen.Add(Board.PortPHA.GetPort(Board.PortPHA.ScanSyncPort))
                            ' θS だけのリミット間の往復運転: 停止は動きの合間に効き、次の動きの後で終わる
                            For Each Motor In Board.Motor
                                Motor.LineFlag.Checked = Motor Is Board.Angle1Motor
                            Next
                            Later(1000, Sub() Form.cmdStop.PerformClick())
                            Form.cmdAuto.PerformClick()
                            Seen.Add(Board.Angle1Motor.Busy() & " " & Board.Angle1Motor.Pulse.GetPort())
                            ' 指定の二点の間を 1 回: 0 から 1 へ
                            AnswerInput("0", "1", "1")
                            Answer(DialogResult.Yes)
                            Form.cmdAuto2.PerformClick()
                            Seen.Add(Board.Angle1Motor.Position)
                            ' β を 0 から 3600 まで 30 ごとに送る運転と、初期化前に戻す印（STS -2）
                            Form.Button8.PerformClick()
                            Form.Button2.PerformClick()
                            Seen.Add(Board.PoleBMotor.Pulse.GetPort() & " " & Board.PortHID.Status)
                            Form.Close()
                        End Sub)
            Ralvinor.Main3RD()
        End Using
        Assert.Equal({"11 0 1010", "1,1,1,1", "1", "False 100000", "1", "36000 -2"}, Seen)
    End Sub

    <Fact>
    Public Sub MaintenancePHA_SetsUpTheCounterBoardCountsAndLogs()
        Dim Seen As New List(Of String)
        Using New cProgram()
            Program.ProgramMode = ProgramMode.Maintenance
            Later(2000, Sub()
                            Dim Maintenance = Application.OpenForms.OfType(Of Maintenance3RD).Single
                            Later(1000, Sub()
                                            Dim Form = Application.OpenForms.OfType(Of MaintenancePHA).Single
                                            ' 範囲外の HV は 1250 V に抑えて書く
                                            Form.txtHV.Text = "1300" : Form.txtLLD.Text = "0.5" : Form.txtULD.Text = "2" : Form.chkGate.Checked = True
                                            Form.cmdSetup.PerformClick()
                                            With Form.PortPHA
                                                Seen.Add(CSV(Form.txtHV.Text, Math.Round(.HV), .Gate, .GetPort(.LLDPort) = .CalcPHA(0.5), .GetPort(.ULDPort) = .CalcPHA(2)))
                                            End With
                                            ' 1 秒ごとの計数を停止まで
                                            Form.txtTime.Text = "1"
                                            Later(1500, Sub() Form.cmdStop.PerformClick())
                                            Form.cmdStart.PerformClick()
                                            Seen.Add(Form.lstList.Items(0).ToString.Trim)
                                            ' 数え続けながら 1 秒ごとの記録（時刻、計数の時間、計数）: 計数が増える
                                            Form.lstList.Items.Clear()
                                            Later(2500, Sub() Form.cmdStop.PerformClick())
                                            Form.Button10.PerformClick()
                                            Dim Counts = Form.lstList.Items.Cast(Of String).Select(Function(l) Val(l.Split(","c)(2))).ToList
                                            Seen.Add(Counts.Count >= 2 AndAlso Counts(1) > Counts(0))
                                            Form.Close()
                                            Maintenance.Close()
                                        End Sub)
                            Maintenance.MaintenancecPHA.PerformClick()
                        End Sub)
            Ralvinor.Main3RD()
        End Using
        Assert.Equal({"1250,1250,True,True,True", "100.000", "True"}, Seen)
    End Sub
End Class
