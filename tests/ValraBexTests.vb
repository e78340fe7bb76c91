Imports ValraBex

'ValraBex (004): 使用許諾の確認（cEngine.CheckLicense）の後ろから始める
Public Class ValraBexTests
    ''' <summary>
    ''' What NewProgram does after the licence check: the program and the settings it loads.
    ''' </summary>
    Friend Shared Sub StartProgram()
        If Ralvinor.prg IsNot Nothing Then Exit Sub
        Ralvinor.prg = New cProgram
        Ralvinor.prg.LoadOption(Common.SystemPath("License.ini"), mSpectrum.opt)
        Ralvinor.prg.LoadGroup(Common.SystemPath("Parameter.ini"), "Paramter", mSpectrum.prm)
        Ralvinor.prg.LoadGroup(Common.SystemPath("Store.ini"), "Store", mSpectrum.str)
        If mSpectrum.opt.BaseXRD Then
            mSpectrum.spc.VoltageSPC = mSpectrum.spc.VoltageXRD
            mSpectrum.spc.CurrentSPC = mSpectrum.spc.CurrentXRD
            mSpectrum.spc.TargetSPC = mSpectrum.spc.TargetXRD
        End If
    End Sub

    ''' <summary>
    ''' A recipe made as the recipe editor makes one: a single XRD range.
    ''' </summary>
    Friend Shared Sub SaveRecipe(ByVal Path As String, ByVal Start As String, ByVal [Stop] As String, ByVal [Step] As String, ByVal Speed As String)
        Dim Recipe As New cRecipeSPC
        Recipe.SingleXRD()
        With Recipe.XRD(0).Measure(0)
            .Start = Start
            .Stop = [Stop]
            .Step = [Step]
            .Move = MoveModeXRDEnum.Scan
            .Speed = Speed
            .Voltage = "20"
            .Current = "2"
        End With
        Recipe.Save(Path)
    End Sub

    Friend Shared Function Descendants(ByVal Control As Control) As IEnumerable(Of Control)
        Return Control.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(Descendants(c)))
    End Function

    Private Shared Function OpenForms() As List(Of Form)
        Return Application.OpenForms.Cast(Of Form).ToList
    End Function

    <Fact>
    Public Sub MainMenu_OpensEachMenuDialog()
        StartProgram()
        Dim Menu As New cMainMenuDialog
        Menu.Show()
        Application.DoEvents()
        ' 最初の配置で Data メニューのストリップがフォームに入る
        Assert.Contains(Menu.MenuStrip, Menu.Form.Controls.Cast(Of Control))
        ' 下段（装置の行）のボタンもフォームの中に収まる
        Dim Buttons = Descendants(Menu.Form).OfType(Of Button)()
        Assert.True(Buttons.Max(Function(b) Menu.Form.RectangleToClient(b.RectangleToScreen(b.ClientRectangle)).Bottom) <= Menu.Form.ClientSize.Height)
        For Each Item In {Menu.NormalMeasure, Menu.OmegaScan, Menu.PoleFigure, Menu.NormalAnalysis, Menu.PileAnalysis,
                          Menu.XGAging, Menu.CalibrationXRD, Menu.MeasureSC, Menu.MeasureHV, Menu.MeasurePHA}
            Dim Before = OpenForms()
            Item.RaiseAction()
            Application.DoEvents()
            Dim Opened = OpenForms().Except(Before).ToList
            Assert.True(Opened.Count = 1, Item.Access.Title)
            Opened(0).Close()
        Next
        Menu.Form.Close()
    End Sub
End Class

'ValraBex の測定（MachineSPC の XRD シミュレーションを通す）
Public Class ValraBexMeasureTests
    Implements IDisposable

    Public Sub New()
        ValraBexTests.StartProgram()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseMonitor()
    End Sub

    ''' <summary>
    ''' Closes MachineSPC and waits until it has gone, so the next job starts a new one.
    ''' </summary>
    Friend Shared Sub CloseMonitor()
        cProgress.CloseMonitor()
        Dim Limit = Now.AddSeconds(20)
        Do While cProgress.isProcess() AndAlso Now < Limit
            Threading.Thread.Sleep(100)
        Loop
        ' mono can stop MachineSPC's closing with a list box error box; the next job needs it gone
        For Each Folder In Directory.GetDirectories("/proc")
            Try
                If File.ReadAllText(Path.Combine(Folder, "cmdline")).Contains("MachineSPC.exe") Then Process.GetProcessById(CInt(Path.GetFileName(Folder))).Kill()
            Catch ex As Exception
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Opens the dialog as the main menu does (cProgram.ShowDialog, cData.Show) and returns its frame.
    ''' </summary>
    Friend Shared Function OpenFrame(Of T As cFrame)(ByVal Type As Type) As T
        Dim Data As cData = Basic.NewObject(Type, "")
        Dim Dialog As New cDialog(Data.WorkLoad())
        Dialog.Show()
        Application.DoEvents()
        Return DirectCast(Dialog.FrameControl, T)
    End Function

    <Fact>
    Public Sub NormalMeasure_WritesSpcAndCsv()
        Dim Folder = Path.Combine(Path.GetTempPath(), "data_" & Guid.NewGuid.ToString("N"))
        Common.SetSystemValue("DataPath", Folder)
        Dim Frame = OpenFrame(Of cMeasureSPCFrame)(GetType(cMeasureJALRATO))
        Frame.Data.Sample.Sample = "S1"
        ValraBexTests.SaveRecipe(Common.RecipePath("Test" & cDataSPC.Extension), "20", "21", "0.25", "60")
        Frame.Data.Sample.Recipe = "Test"
        Frame.StartButton.RaiseClick(MouseButtons.Left, Nothing, Nothing, Nothing)
        Dim Files = Directory.GetFiles(Folder, "*", SearchOption.AllDirectories)
        Assert.Contains(Files, Function(f) f.EndsWith("_S1.spc"))
        Assert.Contains(Files, Function(f) f.EndsWith(".csv"))
        Frame.ControlForm.Close()
    End Sub

    <Fact>
    Public Sub NormalMeasure_StopAbortsTheScan()
        Dim Frame = OpenFrame(Of cMeasureSPCFrame)(GetType(cMeasureJALRATO))
        ValraBexTests.SaveRecipe(Common.RecipePath("Long" & cDataSPC.Extension), "20", "40", "0.1", "6")
        Frame.Data.Sample.Sample = "S2"
        Frame.Data.Sample.Recipe = "Long"
        ValraBexMachineTests.Later(3000, Sub() Frame.StopButton.RaiseAction())
        ValraBexMachineTests.Answer(DialogResult.Yes, DialogResult.OK, DialogResult.No)
        Dim Start = Now
        Frame.StartButton.RaiseClick(MouseButtons.Left, Nothing, Nothing, Nothing)
        Assert.True((Now - Start).TotalSeconds < 60)
        Assert.True(Frame.StartButton.Active)
        Frame.ControlForm.Close()
    End Sub

    <Fact>
    Public Sub OmegaScan_ScansAndSavesOmegaScanFile()
        Dim Frame = OpenFrame(Of cOmegaScanFrame)(GetType(cOmegaScan))
        With Frame.Data
            .Theta2 = "40" : .Start = "-1" : .Stop = "1" : .Step = "0.5" : .Move = MoveModeXRDEnum.Scan : .Speed = "60"
        End With
        Frame.StartButton.RaiseAction()
        Assert.Equal(5, Frame.Data.DataY.Count)
        Dim File = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & cOmegaScan.Extension)
        Frame.Data.Save(File)
        Assert.Equal(5, CType(New cOmegaScan().Load(File), cOmegaScan).DataY.Count)
        Frame.ControlForm.Close()
    End Sub

    <Fact>
    Public Sub CalibrationXRD_RegistersOffsetsInStoreIni()
        Dim Frame = OpenFrame(Of cCalibrationXRDFrame)(GetType(cCalibrationXRD))
        With Frame.Data
            .RoughStart = "-1" : .RoughStop = "1" : .RoughSpeed = "60" : .Range = "0.2" : .Step = "0.1"
        End With
        Frame.StartSDButton.RaiseAction()
        Assert.True(Frame.SaveButton.Active)
        ValraBexMachineTests.Answer(DialogResult.Yes)
        Frame.SaveButton.RaiseAction()
        Assert.Equal(mSpectrum.str.AxisThetaD, Basic.GetIniFileValue("AxisThetaD", "Store", Common.SystemPath("Store.ini")))
        Assert.Equal(mSpectrum.str.AxisThetaS, Basic.GetIniFileValue("AxisThetaS", "Store", Common.SystemPath("Store.ini")))
        Frame.ControlForm.Close()
    End Sub

    <Fact>
    Public Sub PoleFigure_ScansAndWritesSpkAndCsv()
        Dim Folder = Path.Combine(Path.GetTempPath(), "data_" & Guid.NewGuid.ToString("N"))
        Common.SetSystemValue("DataPath", Folder)
        Dim Frame = OpenFrame(Of cPoleFigureFrameMEA)(GetType(cPoleFigureMEA))
        With Frame.Data
            .Sample = "P1" : .StartA = "0" : .StopA = "15" : .StepA = "15" : .StartB = "0" : .StopB = "20" : .StepB = "5" : .SpeedB = "360"
            .List.Clear()
            .List.Add(New cPoleFigure With {.HKL = "200", .Peak = "44", .BG = "46"})
            .List.Add(New cPoleFigure With {.HKL = "111", .Peak = "38", .BG = "30"})
            .Update()
        End With
        Frame.StartSampleButton.RaiseAction()
        ' 各格子面の後で Contour.png が開かれ、全面の測定の後に合成図と ZIP ができる
        Dim Files = Directory.GetFiles(Folder, "*", SearchOption.AllDirectories)
        For Each HKL In {"200", "111"}
            Assert.Contains(Files, Function(f) f.EndsWith(HKL & ".spk"))
            Assert.Contains(Files, Function(f) f.EndsWith(HKL & ".sbg"))
            Assert.Contains(Files, Function(f) f.EndsWith(HKL & Path.DirectorySeparatorChar & "Contour.png"))
        Next
        Assert.Contains(Files, Function(f) f.EndsWith("Mix.png"))
        Assert.Contains(Files, Function(f) f.EndsWith("_Contour.zip"))
        Dim Csv = File.ReadAllLines(Files.Single(Function(f) f.EndsWith("111_spk.csv")))
        Assert.Equal(4 + 4, Csv.Length)
        Frame.ControlForm.Close()
    End Sub

    <Fact>
    Public Sub Monitor_IsShownByMachineSPC()
        Assert.True(cProgress.Active())
        Dim Limit = Now.AddSeconds(20)
        Do Until cProgress.isProcess() OrElse Now > Limit
            Threading.Thread.Sleep(100)
        Loop
        Assert.True(cProgress.ShowMonitor())
        Do While File.Exists(cProgress.CommandPath) AndAlso Now < Limit
            Threading.Thread.Sleep(100)
        Loop
        Assert.False(File.Exists(cProgress.CommandPath))
    End Sub
End Class
