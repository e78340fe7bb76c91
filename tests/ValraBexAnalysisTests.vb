Imports ValraBex

'ValraBex の解析（XRD / XRF / 重ね合わせ / コマンド行）
Public Class ValraBexAnalysisTests
    Public Sub New()
        ValraBexTests.StartProgram()
    End Sub

    ''' <summary>
    ''' An XRD CSV as cDataSPC.LoadXRD reads it: two Gaussian peaks on a flat background.
    ''' </summary>
    Friend Shared Function SaveProfileCSV(ByVal Recipe As String) As String
        Dim Path = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".csv")
        Dim Lines As New List(Of String) From {"Sample,A1", "Recipe," & Recipe, "DateTime," & Now.ToString("yyyy/MM/dd HH:mm:ss"), "Start,20", "Stop,60", "Step,0.02"}
        For i = 0 To 2000
            Dim x = 20 + i * 0.02
            Lines.Add("," & x.ToString("0.00") & "," & CInt(100 + 5000 * Math.Exp(-((x - 28.44) / 0.1) ^ 2) + 2000 * Math.Exp(-((x - 47.3) / 0.1) ^ 2)))
        Next
        IO.File.WriteAllLines(Path, Lines)
        Return Path
    End Function

    ''' <summary>
    ''' A recipe with the analysis and identification conditions the recipe editor sets.
    ''' </summary>
    Friend Shared Sub SaveAnalysisRecipe(ByVal Name As String)
        Dim Recipe As New cRecipeSPC
        Recipe.SingleXRD()
        Recipe.XRD(0).Analysis = New cAnalysisXRD With {.SMPoint = "5", .SMNumber = "1", .BGPoint = "21", .BGNumber = "20", .Ka2Width = "0", .Ka2Ratio = "0", .AutoMarkerLevel = "20", .CurveA = "0", .CurveB = "0", .CurveC = "0"}
        Recipe.XRD(0).Identify = New cIdentifyXRD
        Recipe.XRD(0).Identify.List.Add(New cIdentifyItemXRD With {.HKL = "111", .Theta2 = "28.44"})
        Recipe.XRD(0).Identify.List.Add(New cIdentifyItemXRD With {.HKL = "220", .Theta2 = "47.30"})
        Recipe.Save(Common.RecipePath(Name & cDataSPC.Extension))
    End Sub

    <Fact>
    Public Sub ShowAnalysisAutoSave_FindsIdentifiesAndSavesPeaks()
        Dim Folder = Path.Combine(Path.GetTempPath(), "data_" & Guid.NewGuid.ToString("N"))
        Common.SetSystemValue("DataPath", Folder)
        SaveAnalysisRecipe("Si")
        ' Ralvinor.Main の /ShowAnalysis <file> /AutoSave /AutoClose と同じ手順
        Dim dat = cDataSPC.LoadXRD(SaveProfileCSV("Si"))
        Dim rec As cDataSPC = dat.Load(Common.RecipePath(dat.Sample.Recipe & cDataSPC.Extension))
        dat.XRD(0).Analysis = rec.XRD(0).Analysis
        dat.XRD(0).Identify = rec.XRD(0).Identify
        dat.Execute()
        Dim Peaks = dat.XRD(0).Peak
        Assert.Equal({"111", "220"}, Peaks.Select(Function(p) p.Memo).ToArray())
        Assert.Equal(28.44, Val(Peaks(0).DataX), 2)
        Assert.Equal(47.3, Val(Peaks(1).DataX), 2)
        dat.AutoSave(-1)
        Dim Files = Directory.GetFiles(Folder, "*", SearchOption.AllDirectories)
        Assert.Contains(Files, Function(f) f.EndsWith("_A1.spc"))
        Assert.Contains(Files, Function(f) f.EndsWith(".csv"))
        ' 登録した結果は今日のデータベース一覧に出る
        Dim Menu As New cMainMenuDialog
        Menu.DatabaseToday.RaiseClick(MouseButtons.Left, Nothing, Nothing, Nothing)
        Assert.Contains(dat.Path, Ralvinor.prg.DataBaseForm.ListPath)
        ' Custom.ini の列で一覧に行が出る
        With Ralvinor.prg.DataBaseForm.lstView
            Assert.Contains(.Columns.Cast(Of ColumnHeader), Function(c) c.Text.Trim = "_FilePath")
            Assert.Contains(.Items.Cast(Of ListViewItem), Function(i) i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Any(Function(s) s.Text = dat.Path))
        End With
        ' 絞り込みのボタンは一覧の項目を並べた窓を開く
        Dim Squeezed As Boolean
        ValraBexMachineTests.Later(1000, Sub()
                                             For Each Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Name = "SqueezeDialog" Or f.GetType.Name = "MessageBoxForm").ToList
                                                 Squeezed = Squeezed Or Form.Name = "SqueezeDialog"
                                                 Form.Close()
                                             Next
                                         End Sub)
        Ralvinor.prg.DataBaseForm.SqueezeButton.RaiseAction()
        Assert.True(Squeezed)
        Ralvinor.prg.DataBaseForm.Form.Close()
    End Sub

    <Fact>
    Public Sub NormalAnalysis_DialogExecutesLoadedCsv()
        SaveAnalysisRecipe("Si")
        Dim Frame = ValraBexMeasureTests.OpenFrame(Of cFrameSPC)(GetType(cDataSPC))
        ' LoadXRDCSV の読み込み（ファイル選択の後）と同じ
        With Frame.ControlDialog()
            .BaseData = cDataSPC.LoadXRD(SaveProfileCSV(""))
            .SetTouch(False)
            .LoadFrame()
            Frame = .FrameControl
        End With
        Dim rec As cDataSPC = Frame.DataSPC.Load(Common.RecipePath("Si" & cDataSPC.Extension))
        Frame.DataSPC.XRD(0).Analysis = rec.XRD(0).Analysis
        Frame.DataSPC.XRD(0).Identify = rec.XRD(0).Identify
        Frame.StartButton.RaiseAction()
        Assert.Equal({"111", "220"}, Frame.DataSPC.XRD(0).Peak.Select(Function(p) p.Memo).ToArray())
        Assert.True(Frame.Registry.Active)
        Dim Previewed As Boolean
        ValraBexMachineTests.Later(2000, Sub()
                                             For Each Form In Application.OpenForms.OfType(Of PrintPreviewDialog).ToList
                                                 Previewed = True
                                                 Form.Close()
                                             Next
                                         End Sub)
        Frame.PreviewButton.RaiseAction()
        Assert.True(Previewed)
        Frame.ControlForm.Close()
    End Sub

    <Fact>
    Public Sub Pile_NormalisedDifferenceOfTwoCsvProfiles()
        Dim Csv = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".csv")
        File.WriteAllLines(Csv, {"ListX,2θ,deg", "ListY,Int,cps", "List,A,B", "10,100,50", "11,400,200", "12,200,100"})
        Dim Dialog As New cPileDialog
        Dialog.Show(Nothing)
        Dialog.LoadCSVFile(Csv)
        Dialog.Build3()
        Dialog.SetList()
        Assert.Equal({"A", "B"}, Dialog.Pile.Select(Function(p) p.Name).ToArray())
        Dialog.Normal(10, 12)
        Assert.Equal(2.0, Dialog.Pile(1).Standard)
        Dialog.ShowStandard.Value = True
        Dialog.Build3(False)
        Dialog.ShowSub.Value = True
        Assert.Equal({0.0, 0.0, 0.0}, Dialog.SubDataY.ToArray())
        Dialog.ShowStandard.Value = False
        Dialog.Build3(False)
        Dialog.ShowSub.Value = False
        Dialog.ShowSub.Value = True
        Assert.Equal({50.0, 200.0, 100.0}, Dialog.SubDataY.ToArray())
        Dialog.Form.Close()
    End Sub

    <Fact>
    Public Sub XRF_SyntheticSpectrumGivesElementResults()
        Dim Data As New cDataSPC
        Data.Spectrum.XRF.Add(New cXRF)
        Dim XRF = Data.XRF(0)
        With XRF
            .Voltage = "40" : .Current = "0.1" : .LiveTime = "100" : .RealTime = "100" : .DeadRate = "0" : .Filter1 = "0" : .Filter2 = ""
            .CalibrateEA = "10" : .CalibrateEB = "0" : .CalibrateRA = "0.000125" : .CalibrateRB = "3607"
            .Analysis = New cAnalysisXRF With {.Element = "Fe,Cu", .Fitting = ""}
            ' 10 eV/ch: Fe Kα 6.40 keV, Fe Kβ 7.06 keV, Cu Kα 8.05 keV, Cu Kβ 8.90 keV
            For ch = 0 To 2047
                Dim e = ch * 10.0
                ' 分解能は FWHM² = 4 ln2 (E² RA + RB) eV²
                Dim Peak = Function(Center As Double) Math.Exp(-(e - Center) ^ 2 / (e * e * 0.000125 + 3607))
                .Raw.Add(CInt(20 + 20000 * Peak(6404) + 2800 * Peak(7058) + 10000 * Peak(8048) + 1400 * Peak(8905)))
            Next
        End With
        Data.Execute()
        ' 元素表と FP.ini による定量: Fe の Kα が Cu の 2 倍のスペクトル
        Dim Peaks = Data.Spectrum.Peak
        Assert.Equal({"Fe", "Cu"}, Peaks.Select(Function(p) p.Name).ToArray())
        Assert.True(Val(Peaks(1).Value) > 0)
        Assert.Equal(100.0, Peaks.Sum(Function(p) Val(p.Value)), 2)
    End Sub
End Class

'XRF の装置（License.ini [Option] の XRF、MachineSPC の XRF シミュレーション）での測定と解析
Public Class ValraBexXRFTests
    Implements IDisposable

    Private ReadOnly MachineIni As String = Path.Combine(Path.GetDirectoryName(Common.ProgramPath("")), "MachineSPC", "Machine.ini")
    Private ReadOnly KeepIni As String = File.ReadAllText(MachineIni)

    Public Sub New()
        File.WriteAllText(MachineIni, KeepIni.Replace("Monitor=XRD", "Monitor=XRF"))
        ValraBexTests.StartProgram()
        ' XRF の装置のサイトの設定（NewProgram が BaseXRF で読み替える管球の範囲も）
        With mSpectrum.opt
            .MainXRF = True : .BaseXRF = True : .MainXRD = False : .BaseXRD = False
        End With
        mSpectrum.spc.VoltageSPC = mSpectrum.spc.VoltageXRF
        mSpectrum.spc.CurrentSPC = mSpectrum.spc.CurrentXRF
        mSpectrum.spc.TargetSPC = mSpectrum.spc.TargetXRF
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ValraBexMeasureTests.CloseMonitor()
        File.WriteAllText(MachineIni, KeepIni)
    End Sub

    ''' <summary>
    ''' Measures an XRF recipe (Ni, Zn) in the normal measure dialog, left open.
    ''' </summary>
    Private Shared Function MeasureXRF() As cMeasureSPCFrame
        Dim Folder = Path.Combine(Path.GetTempPath(), "data_" & Guid.NewGuid.ToString("N"))
        Common.SetSystemValue("DataPath", Folder)
        Dim Recipe As New cRecipeSPC
        With Recipe.AddXRF()
            .Voltage = "40" : .Current = "0.1" : .MeasureTime = "2" : .Filter1 = "0" : .Filter2 = "0"
            .CalibrateEA = "10" : .CalibrateEB = "0" : .CalibrateRA = "0.000125" : .CalibrateRB = "3607"
            .Analysis = New cAnalysisXRF With {.Element = "Ni,Zn", .Fitting = ""}
        End With
        Recipe.Save(Common.RecipePath("NiZn" & cDataSPC.Extension))
        Dim Frame = ValraBexMeasureTests.OpenFrame(Of cMeasureSPCFrame)(GetType(cMeasureJALRATO))
        Frame.Data.Sample.Sample = "X1"
        Frame.Data.Sample.Recipe = "NiZn"
        Frame.StartButton.RaiseClick(MouseButtons.Left, Nothing, Nothing, Nothing)
        Assert.Single(Directory.GetFiles(Folder, "*_X1.spc", SearchOption.AllDirectories))
        Return Frame
    End Function

    ''' <summary>
    ''' Hands the data to the normal analysis dialog (as its file menu loads one) and runs Analysis.
    ''' </summary>
    Private Shared Function Analyse(ByVal Data As cDataSPC) As cFrameSPC
        Dim Frame = ValraBexMeasureTests.OpenFrame(Of cFrameSPC)(GetType(cDataSPC))
        With Frame.ControlDialog()
            .BaseData = Data
            .SetTouch(False)
            .LoadFrame()
            Frame = .FrameControl
        End With
        Application.DoEvents()
        Frame.StartButton.RaiseAction()
        Return Frame
    End Function

    <Fact>
    Public Sub XRF_MeasuredSpectrumIsShownAndAnalysedInTheDialog()
        Dim Measured = MeasureXRF()
        ' 測定画面の解析ボタンが解析画面を開く: その欄の持ち主（cActionBox）から画面の枠へ
        Measured.AnalysisButton.RaiseAction()
        Application.DoEvents()
        Dim Form = Application.OpenForms.Cast(Of Form).Last
        Dim Box = ValraBexTests.Descendants(Form).OfType(Of cCellBox).First
        Dim Owner As cActionBox = CType(GetType(cCellBox).GetField("ActionEvent", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Box), [Delegate]).Target
        Dim Frame As cFrameSPC = Owner.ControlDialog().FrameControl
        Assert.NotSame(Measured.DataSPC, Frame.DataSPC)
        Frame.StartButton.RaiseAction()
        ' シミュレーションのスペクトル（1024 ch）とそのエネルギー軸で描画され、解析が通る
        Dim XRF = Frame.DataSPC.XRF(0)
        Assert.Equal(1024, XRF.Raw.Count)
        Assert.Equal(1024, XRF.Energy.Count)
        Assert.Equal(10.23, XRF.Energy.Last, 6)
        Assert.Equal("2", XRF.LiveTime)
        Assert.False(Frame.Registry.Active)
        Frame.ControlForm.Close()
        Measured.ControlForm.Close()
    End Sub

    <Fact>
    Public Sub XRF_SavedSpectrumReopensAndAnalysesAgain()
        ' Ni + Zn の合成スペクトル（Kα / Kβ）を測定データとして保存し、開き直して解析する
        Dim Data = New cDataSPC
        Dim Path = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid.ToString("N") & cDataSPC.Extension)
        With Data.AddXRF()
            .Voltage = "40" : .Current = "0.1" : .LiveTime = "100" : .RealTime = "100" : .DeadRate = "0" : .Filter1 = "0" : .Filter2 = ""
            .CalibrateEA = "10" : .CalibrateEB = "0" : .CalibrateRA = "0.000125" : .CalibrateRB = "3607"
            .Analysis = New cAnalysisXRF With {.Element = "Ni,Zn", .Fitting = ""}
            For ch = 0 To 2047
                Dim e = ch * 10.0
                Dim Peak = Function(Center As Double) Math.Exp(-(e - Center) ^ 2 / (e * e * 0.000125 + 3607))
                .Raw.Add(CInt(20 + 10000 * Peak(7478) + 1400 * Peak(8265) + 10000 * Peak(8639) + 1400 * Peak(9572)))
            Next
        End With
        Data.Sample.Sample = "NiZn"
        Data.Save(Path)
        Dim Frame = Analyse(New cDataSPC().Load(Path))
        Assert.Equal(Data.XRF(0).Raw.ToArray, Frame.DataSPC.XRF(0).Raw.ToArray)
        Assert.Equal({"Ni", "Zn"}, Frame.DataSPC.Spectrum.Peak.Select(Function(p) p.Name).OrderBy(Function(n) n).ToArray())
        Assert.Equal(100.0, Frame.DataSPC.Spectrum.Peak.Sum(Function(p) Val(p.Value)), 2)
        ' グラフのメニューの「XRFタブのセーブ」と「XRFタブのロード」: 読み込んだタブがスペクトルとグラフに入る
        Dim Members As Func(Of cControl, IEnumerable(Of cControl)) = Function(c) c.Member.SelectMany(Function(m) {m}.Concat(Members(m)))
        Dim FrameXRF = Members(Frame).OfType(Of cFrameXRF).Single
        Dim Recipe = Common.RecipePath("NiZn.xrfRecipe")
        FileBox(Recipe)
        FrameXRF.SaveXRFButton.RaiseAction()
        Dim Saved = FrameXRF.XRF
        FileBox(Recipe)
        FrameXRF.LoadXRFButton.RaiseAction()
        Assert.NotSame(Saved, FrameXRF.XRF)
        Assert.Equal(Saved.Raw.ToArray, FrameXRF.XRF.Raw.ToArray)
        Assert.Same(FrameXRF.XRF, Frame.DataSPC.XRF(0))
        Assert.Same(FrameXRF.XRF.Graph, FrameXRF.Profile.Graph)
        File.Delete(Recipe)
        Frame.ControlForm.Close()
    End Sub

    ''' <summary>
    ''' Answers the next file box (mono's own): types Path as the file name and presses Save or Open.
    ''' </summary>
    Private Shared Sub FileBox(ByVal Path As String)
        ValraBexMachineTests.Later(1000, Sub()
                                             Dim Controls = ValraBexTests.Descendants(Application.OpenForms.Cast(Of Form).Last)
                                             Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = Path
                                             Controls.OfType(Of Button).First(Function(b) b.Text = "Save" Or b.Text = "Open").PerformClick()
                                         End Sub)
    End Sub
End Class
