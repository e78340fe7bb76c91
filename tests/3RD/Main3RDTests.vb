Imports ValraBex

'ValraBex3RD の測定と解析（Main3RD から開く画面）を 3RD の模擬ボードで
Public Class Main3RDTests
    ''' <summary>
    ''' MonitorXRD on the boards (their status read, as Main3RD's timer does) with the sample Sample typed in.
    ''' </summary>
    Friend Shared Function OpenMeasure(ByVal Sample As String) As MonitorXRD
        Ralvinor.StartDevice()
        Ralvinor.Device3RD.StatusRequest()
        Dim Form As MonitorXRD = Program.ShowDialog(GetType(MonitorXRD))
        Application.DoEvents()
        Machine3RDTests.Type(Form, mSpectrum.spc.Sample.Title & "|" & Sample)
        Return Form
    End Function

    ''' <summary>
    ''' Makes a new recipe Name of 20° to [Stop]° by 0.2° at 20 kV through the recipe cell's "..." (its edit):
    ''' the conditions typed, saved under Name through the name bar, and OK.
    ''' </summary>
    Friend Shared Sub MakeRecipe(ByVal Form As MonitorXRD, ByVal Name As String, ByVal [Stop] As String)
        ' 新しいレシピ: レシピの欄を空にしてから
        Machine3RDTests.Type(Form, mSpectrum.spc.Recipe.Title & "|")
        Machine3RDTests.Cell(Form, mSpectrum.spc.Recipe.Title).ExpandBox.PerformClick()
        Dim Menus As IEnumerable = GetType(ToolStripManager).GetField("toolstrips", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
        Menus.Cast(Of WeakReference).Select(Function(w) TryCast(w.Target, ContextMenuStrip)).Last(Function(m) m IsNot Nothing AndAlso m.Visible).Items(0).PerformClick()
        Dim Recipe = Application.OpenForms.OfType(Of Dialog).Single
        Machine3RDTests.Type(Recipe, "開始角度|20", "終了角度|" & [Stop], "測定幅|0.2", "管電圧|20", "管電流|2", "Move Mode|Step", "FT|0.2", "FC|0")
        Machine3RDTests.Tool(Recipe, Resource.msg.comFileSave).PerformClick()
        Machine3RDTests.FileBox(Name)
        Machine3RDTests.Tool(Recipe, Resource.msg.OK).PerformClick()
        Application.DoEvents()
        Assert.Equal(Name, Form.Data.Sample.Recipe)
    End Sub

    ''' <summary>
    ''' Types the texts into the cells of the plane list's row (-1: its new row), as a user ends each with Tab.
    ''' </summary>
    Friend Shared Sub TypeRow(ByVal Form As PoleFigure, ByVal Row As Integer, ByVal ParamArray Texts() As String)
        Dim Grid = Machine3RDTests.AllControls(Form).OfType(Of DataGridView).Single
        If Row = -1 Then Row = Grid.NewRowIndex
        ' 一覧を押すと、一覧に入力が移る
        Grid.Focus()
        For Column = 0 To Texts.Length - 1
            Grid.CurrentCell = Grid.Rows(Row).Cells(Column)
            Grid.BeginEdit(True)
            Grid.EditingControl.Text = Texts(Column)
            Grid.EndEdit()
        Next
    End Sub

    <Fact>
    Public Sub PoleFigure_RefusesAnEmptyOrRepeatedHKL()
        Using New cProgram()
            Ralvinor.StartDevice()
            Ralvinor.Device3RD.StatusRequest()
            Dim Form As PoleFigure = Program.ShowDialog(GetType(PoleFigure))
            Application.DoEvents()
            Form.Data.Item.Clear()
            Form.Data.Update()
            Dim Asked As New List(Of String)
            Dim Start = Sub()
                            Machine3RDTests.Later(1000, Sub()
                                                            For Each Box In Application.OpenForms.OfType(Of MessageBoxForm).ToList
                                                                Asked.Add(Box.Message.Text)
                                                                CType(Box.AcceptButton, Button).PerformClick()
                                                            Next
                                                        End Sub)
                            Form.StartSampleButton.PerformClick()
                            Basic.DoSleep(2)
                        End Sub
            ' 二つ目の面の HKL が空、次にそれを 111 にして重ねる: 開始は誤りの箱だけを出し、何も動かない
            TypeRow(Form, -1, "111", "38", "30")
            TypeRow(Form, -1, "", "44", "30")
            Start()
            TypeRow(Form, 1, "111")
            Start()
            Assert.Equal({Resource.msg.errNullItem, Resource.msg.errDuplicateItem}, Asked)
            Assert.Equal(0.0, Ralvinor.Device3RD.Voltage)
            Form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub NormalMeasure_ScansOnTheBoardsAndSavesSpc()
        Dim Folder = Path.Combine(Path.GetTempPath(), "data_" & Guid.NewGuid.ToString("N"))
        Using New cProgram()
            Basic.SetSystemValue("DataPath", Folder)
            Dim Form = OpenMeasure("S1")
            MakeRecipe(Form, "T1", "21")
            ' 開始と装置の初期化を問われて「はい」
            Machine3RDTests.Answer(DialogResult.Yes, DialogResult.Yes)
            Form.StartButton.PerformClick()
            ' 20〜21° を 0.2° ごと: 6 点、模擬ボードの計数器は 100 cps
            Assert.Equal({100.0, 100.0, 100.0, 100.0, 100.0, 100.0}, Form.DataSPC.Spectrum.XRD(0).Raw.ToArray)
            Dim Files = Directory.GetFiles(Folder, "*", SearchOption.AllDirectories)
            Assert.Contains(Files, Function(f) f.EndsWith("_S1.spc"))
            ' 同じ画面で二つ目の新しいレシピ（20〜20.4°: 3 点）を作って測る。一つ目は残る
            MakeRecipe(Form, "T3", "20.4")
            Machine3RDTests.Answer(DialogResult.Yes, DialogResult.Yes)
            Form.StartButton.PerformClick()
            Assert.Equal(3, Form.DataSPC.Spectrum.XRD(0).Raw.Count)
            ' 二つのセット（20〜20.4° と 30〜30.4°）のレシピ: 両方のセットの点が残る
            Dim Sets As New cRecipeXRD
            Sets.Spectrum.XRD(0).Measure.Add(New cMeasureXRD)
            For Each Item In Sets.Spectrum.XRD(0).Measure
                With Item
                    .Start = "20" : .Stop = "20.4" : .Step = "0.2" : .Voltage = "20" : .Current = "2" : .Move = MoveModeXRDEnum.Step : .FixTime = "0.2" : .FixCount = "0"
                End With
            Next
            Sets.Spectrum.XRD(0).Measure(1).Start = "30" : Sets.Spectrum.XRD(0).Measure(1).Stop = "30.4"
            Sets.Save(Basic.RecipePath("T4" & cRecipeXRD.Extension))
            Machine3RDTests.Type(Form, mSpectrum.spc.Recipe.Title & "|T4")
            Machine3RDTests.Answer(DialogResult.Yes, DialogResult.Yes)
            Form.StartButton.PerformClick()
            Assert.Equal({20.0, 20.2, 20.4, 30.0, 30.2, 30.4}, Form.DataSPC.Spectrum.XRD(0).Angle.ToArray)
            Assert.Equal(6, Form.DataSPC.Spectrum.XRD(0).Raw.Count)
            For Each Made In {({"T1", "21"}), ({"T3", "20.4"})}
                Dim Recipe = CType(New cRecipeXRD().Load(Basic.RecipePath(Made(0) & cRecipeXRD.Extension)), cRecipeXRD)
                Assert.Equal(CDbl(Made(1)), CDbl(Recipe.Spectrum.XRD(0).Measure(0).Stop))
            Next
            Form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub NormalMeasure_RefusesAnXrayAboveTheTubesRange()
        Using New cProgram()
            ' 他の管のレシピ（70 kV: レシピの画面はこの装置の範囲を超える値を保存させない）を選ぶ
            Dim Recipe As New cRecipeXRD
            With Recipe.Spectrum.XRD(0).Measure(0)
                .Start = "20" : .Stop = "21" : .Step = "0.2" : .Voltage = "70" : .Current = "2" : .Move = MoveModeXRDEnum.Step : .FixTime = "0.2" : .FixCount = "0"
            End With
            Recipe.Save(Basic.RecipePath("T2" & cRecipeXRD.Extension))
            Dim Form = OpenMeasure("S2")
            Machine3RDTests.Type(Form, mSpectrum.spc.Recipe.Title & "|T2")
            ' 開始を「はい」、測る前の条件の検査が断る箱を読んで閉じる
            Dim Message As String = Nothing
            Machine3RDTests.Answer(DialogResult.Yes)
            Machine3RDTests.Later(1500, Sub()
                                            Dim Box = Application.OpenForms.OfType(Of MessageBoxForm).Single
                                            Message = Box.Message.Text
                                            Box.DialogResult = DialogResult.OK
                                        End Sub)
            Form.StartButton.PerformClick()
            ' 管の上限（Machine.ini の XG1010: 60 kV）を超える 70 kV: X 線は点かず、何も測らない
            Assert.StartsWith(Resource.msg.ErrorVoltMax, Message)
            Assert.Equal(0.0, Ralvinor.Device3RD.Voltage)
            Assert.Empty(Form.DataSPC.Spectrum.XRD(0).Raw)
            Form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub OmegaScan_MeasuresTheRockingCurveAndSaves()
        Using New cProgram()
            Ralvinor.StartDevice()
            Ralvinor.Device3RD.StatusRequest()
            Dim Form As OmegaScan = Program.ShowDialog(GetType(OmegaScan))
            Application.DoEvents()
            With Form.Data
                .Sample = "W1" : .Start = "-1" : .Stop = "1" : .Step = "0.5" : .Speed = "60" : .Theta2 = "40" : .Voltage = "20" : .Current = "2"
            End With
            Machine3RDTests.Answer(DialogResult.Yes, DialogResult.Yes)
            Form.StartButton.PerformClick()
            ' ω −1〜1 を 0.5 ごと: 5 点
            Assert.Equal({-1.0, -0.5, 0.0, 0.5, 1.0}, Form.Data.DataX.ToArray)
            Assert.Equal({100.0, 100.0, 100.0, 100.0, 100.0}, Form.Data.DataY.ToArray)
            ' 名前バーの保存（名前の箱で名前を付けて OK）と読み直し（箱で選んで OK）
            Dim Name = "W" & Guid.NewGuid.ToString("N").Substring(0, 6)
            Machine3RDTests.Tool(Form, Resource.msg.FileSave).PerformClick()
            Dim Saved = Machine3RDTests.FileBox(Name).Path
            Assert.Empty(Application.OpenForms.OfType(Of FileDialog))
            Assert.True(Form.Enabled)
            Dim Measured = Form.Data
            Machine3RDTests.Tool(Form, Resource.msg.FileOpen).PerformClick()
            Machine3RDTests.FileBox(Name)
            Assert.NotSame(Measured, Form.Data)
            Assert.Equal(Saved, Form.Data.Path)
            Assert.Equal(5, Form.Data.DataY.Count)
            Form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub PoleFigure_ScansAlphaBetaAndWritesPoleFiles()
        Dim Folder = Path.Combine(Path.GetTempPath(), "data_" & Guid.NewGuid.ToString("N"))
        Using New cProgram()
            Basic.SetSystemValue("DataPath", Folder)
            Ralvinor.StartDevice()
            Ralvinor.Device3RD.StatusRequest()
            Dim Form As PoleFigure = Program.ShowDialog(GetType(PoleFigure))
            Application.DoEvents()
            Form.Data.Item.Clear()
            Form.Data.Update()
            ' 条件を打ち、面の一覧の新しい行に打つ
            Machine3RDTests.Type(Form, "試料名|P1", "開始α|0", "終了α|15", "間隔α|15", "開始β|0", "終了β|20", "間隔β|5", "スピードβ|360", "管電圧|20", "管電流|2")
            TypeRow(Form, -1, "111", "38", "30")
            Machine3RDTests.Answer(DialogResult.Yes, DialogResult.Yes)
            Form.StartSampleButton.PerformClick()
            ' α 0 と 15 の各行に β 0〜20 を 5 ごとの 4 区間、ピークとバックグラウンド
            Dim Files = Directory.GetFiles(Folder, "*", SearchOption.AllDirectories)
            Dim Peak = File.ReadAllLines(Files.Single(Function(f) f.EndsWith("111.spk")), Text.Encoding.GetEncoding(932))
            Assert.Equal(2, Peak.Count(Function(l) l.StartsWith("Alpha") And Not l.Contains("=")))
            Assert.Equal(8, Peak.Count(Function(l) l.EndsWith(",000100,00")))
            Assert.Contains(Files, Function(f) f.EndsWith("111.sbg"))
            Form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub Monitor_ShowsTheBoardsInitializesAndShowsTheErrorMainFinds()
        Dim Seen As New List(Of String)
        Dim Steps As Integer
        Dim Timer As New Timer With {.Interval = 2000}
        AddHandler Timer.Tick, Sub()
                                   Dim Main = Application.OpenForms.OfType(Of Main3RD).First
                                   Steps += 1
                                   If Steps = 1 Then
                                       Timer.Stop()
                                       Main.ShowMonitor()
                                       Ralvinor.Device3RD.Angle2Motor.Position = 5
                                       With Ralvinor.Device3RD
                                           .MovePole(20, 45, 0, Nothing)
                                           Do While .BusyPole() : Basic.DoSleep(0.01) : Loop
                                       End With
                                       ' 初期化を問われて「はい」: 原点から −5° へ、ポールは 0 へ
                                       Machine3RDTests.Answer(DialogResult.Yes)
                                       Main.Monitor.InitializeButton.PerformClick()
                                       Basic.DoSleep(0.5)
                                       Seen.Add(Main.Monitor.Monitor.Angle1 & " " & Main.Monitor.Monitor.Angle2 & " " & Main.Monitor.Monitor.PoleA & " " & Main.Monitor.Monitor.PoleB)
                                       ' 画面の θS と θD の欄
                                       Seen.Add(Machine3RDTests.AllControls(Main.Monitor).Any(Function(c) c.Text = "-5.000"))
                                       ' 非常停止ボタンが押された
                                       Ralvinor.Device3RD.StopButton.Fix(1)
                                       Timer.Start()
                                   Else
                                       Timer.Stop()
                                       Seen.Add(Main.Monitor.MachineStatus.Text)
                                       Main.Close()
                                   End If
                               End Sub
        Timer.Start()
        Ralvinor.Main()
        Assert.Equal({"-5.000 -5.000 0.00 0.0", "True", Resource.msg.errEMButton3RD}, Seen)
    End Sub

    ''' <summary>
    ''' A saved .spc (in Folder) with peaks at 38.2° and 44.4° (and the 111 / 200 reflections at 38.1° / 44.3°).
    ''' </summary>
    Friend Shared Function SaveProfile(Optional ByVal Folder As String = Nothing) As String
        Dim Saved = Path.Combine(If(Folder, Path.GetTempPath()), Guid.NewGuid.ToString("N") & ".spc")
        Dim Data As New cDataXRD
        With Data.Spectrum.XRD(0)
            .Measure(0).Start = "30" : .Measure(0).Stop = "50" : .Measure(0).Step = "0.02"
            For X As Double = 30.0 To 50.001 Step 0.02
                .Raw.Add(50 + 1000 * Math.Exp(-((X - 38.2) / 0.1) ^ 2) + 500 * Math.Exp(-((X - 44.4) / 0.1) ^ 2))
            Next
            .Analysis = New cAnalysisXRD With {.SMPoint = "5", .SMNumber = "1", .BGPoint = "10", .BGNumber = "0", .Ka2Width = "0", .Ka2Ratio = "0", .AutoMarkerLevel = "20"}
            .Identify = New cIdentifyXRD
            .Identify.List.Add(New cIdentifyItemXRD With {.HKL = "111", .Theta2 = "38.1"})
            .Identify.List.Add(New cIdentifyItemXRD With {.HKL = "200", .Theta2 = "44.3"})
        End With
        Data.Save(Saved)
        Return Saved
    End Function

    ''' <summary>
    ''' Loads a profile (SaveProfile, in the folder that the name bar's file box shows) through the name bar.
    ''' </summary>
    Friend Shared Function LoadProfile(ByVal Form As ProfileXRD) As String
        Dim Saved = SaveProfile(Path.GetDirectoryName(Form.Master.Data.Path))
        Machine3RDTests.Tool(Form, Resource.msg.FileOpen).PerformClick()
        Assert.Equal(Saved, Machine3RDTests.FileBox(Path.GetFileNameWithoutExtension(Saved)).Path)
        Return Saved
    End Function

    <Fact>
    Public Sub ProfileAnalysis_FindsThePeaksAndRegistersTheAxisOffset()
        Using New cProgram()
            Dim Form As ProfileXRD = Program.ShowDialog(GetType(ProfileXRD))
            Application.DoEvents()
            LoadProfile(Form)
            Form.StartButton.PerformClick()
            Assert.Equal({"38.200", "44.400"}, Form.Data.Spectrum.XRD(0).Peak.Select(Function(p) p.DataX))
            Assert.True(Form.Registry.Active)
            ' 道具メニューの軸校正値登録を「はい」
            Machine3RDTests.Answer(DialogResult.Yes)
            Form.Registry.RaiseClick(MouseButtons.Left, Nothing, Form, Nothing)
            ' 同定の 38.1° と 44.3° に対して測定は 0.1° 高い
            Assert.Equal(-0.1, Val(Basic.GetSystemValue("Machine.XRD.OffsetAngle", "")), 3)
            Form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub PrintPreview_WritesPaperPdfSavesAndPrints()
        Dim Jobs = Function() Process.Start(New ProcessStartInfo("lpstat", "-W all -o") With {.UseShellExecute = False, .RedirectStandardOutput = True}).StandardOutput.ReadToEnd.Split(vbLf).Length
        Dim JobsBefore = Jobs()
        Using New cProgram()
            Dim Form As ProfileXRD = Program.ShowDialog(GetType(ProfileXRD))
            Application.DoEvents()
            Dim Saved = LoadProfile(Form)
            Dim Copy = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), Path.GetFileNameWithoutExtension(Saved) & ".pdf")
            Machine3RDTests.Later(1000, Sub()
                                            Dim Preview = Application.OpenForms.OfType(Of PreviewForm).Single
                                            ' 保存: ファイルの箱が示す名前のまま「Save」
                                            AcceptFileDialog(Nothing)
                                            Preview.cmdSave.PerformClick()
                                            ' 印刷を問われて「はい」: PDF の読み手が既定のプリンターへ
                                            Machine3RDTests.Answer(DialogResult.Yes)
                                            Preview.cmdPrint.PerformClick()
                                            Preview.Close()
                                        End Sub)
            ' Button1 は設計で隠されている（Visible False）: ここだけ表に出して押す
            Form.Button1.Visible = True
            Form.Button1.PerformClick()
            Dim Paper = File.ReadAllBytes(Basic.WorkPath("Paper.pdf"))
            Assert.Equal("%PDF", Text.Encoding.ASCII.GetString(Paper, 0, 4))
            Assert.Equal(Paper, File.ReadAllBytes(Copy))
            Assert.Equal(JobsBefore + 1, Jobs())
            Form.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Opens the print preview of a loaded and analysed profile (ProfileXRD's preview button), presses
    ''' the preview's Word or Excel button twice and gives the text that the stand-in's window Title
    ''' shows after each press.
    ''' </summary>
    Friend Shared Function PrintToOffice(ByVal Press As Func(Of PreviewForm, Button), ByVal Title As String) As List(Of String)
        Dim Shown As New List(Of String)
        Using New cProgram()
            Dim Form As ProfileXRD = Program.ShowDialog(GetType(ProfileXRD))
            Application.DoEvents()
            LoadProfile(Form)
            Form.StartButton.PerformClick()
            Machine3RDTests.Later(1000, Sub()
                                            Dim Preview = Application.OpenForms.OfType(Of PreviewForm).Single
                                            For Each Time In {1, 2}
                                                Press(Preview).PerformClick()
                                                Basic.DoSleep(1)
                                                Dim Window = Application.OpenForms.Cast(Of Form).Single(Function(f) f.Text = Title)
                                                Shown.Add(Window.Controls(0).Text)
                                                Window.Close()
                                            Next
                                            Preview.Close()
                                        End Sub)
            ' Button1 は設計で隠されている（Visible False）: ここだけ表に出して押す
            Form.Button1.Visible = True
            Form.Button1.PerformClick()
            Form.Close()
        End Using
        Return Shown
    End Function

    <Fact>
    Public Sub PrintPreview_WordShowsThePrintoutsTexts()
        Dim Shown = PrintToOffice(Function(Preview) Preview.cmdWord, "Word")
        ' 二度とも、印刷の文（軸の表題、ページ、印刷日時）が Word の代わりの窓に出る
        Assert.Equal(2, Shown.Count)
        For Each Printed In Shown
            Assert.Contains("強度(cps)", Printed)
            Assert.Contains("(1/1)", Printed)
            Assert.Contains("印刷日時:", Printed)
        Next
    End Sub

    <Fact>
    Public Sub PrintPreview_ExcelShowsThePrintoutInCells()
        Dim Shown = PrintToOffice(Function(Preview) Preview.cmdExcel, "Excel")
        ' 二度とも、ページと印刷日時がセルに、軸の表題がテキストボックスに入る
        Assert.Equal(2, Shown.Count)
        For Each Printed In Shown
            Assert.Matches("(?m)^[A-Z]+[0-9]+: \(1/1\)", Printed)
            Assert.Matches("(?m)^[A-Z]+[0-9]+: 印刷日時:", Printed)
            Assert.Contains("Text box: 強度(cps)", Printed)
        Next
    End Sub

    <Fact>
    Public Sub Database_ListsLoadsExportsPrintsAndSqueezes()
        Dim Saved = SaveProfile()
        Dim Sample = "DB" & Guid.NewGuid.ToString("N").Substring(0, 6)
        Dim Export = Path.Combine(Path.GetTempPath(), Sample & ".csv")
        Using New cProgram()
            ' 解析の結果を cDataXRD が登録するとおりに
            Dim Data = CType(New cDataXRD().Load(Saved), cDataXRD)
            Data.Sample.Sample = Sample : Data.Sample.DateTime = Format(Now, "yyyy/MM/dd HH:mm:ss")
            Data.Result = New cResult
            Data.Save(Saved)
            Data.SaveDataBase()
            Ralvinor.StartDevice()
            Dim Monitor As MonitorXRD = Program.ShowDialog(GetType(MonitorXRD))
            Application.DoEvents()
            ' データベースメニューの「今日」
            Program.ShowToday(Monitor)
            Dim Form = Program.DataBaseForm
            Application.DoEvents()
            Dim Column = Form.lstView.Columns.Cast(Of ColumnHeader).First(Function(c) c.Text.Trim = Resource.msg.Sample).Index
            Assert.Equal(Sample, Form.lstView.Items(Form.lstView.Items.Count - 1).SubItems(Column).Text)
            ' 選んだ行（最後の行）を開いている画面へ
            Form.LoadButton.PerformClick()
            Assert.Equal(Saved, Monitor.DataSPC.Path)
            Assert.Equal(Sample, Monitor.Data.Sample.Sample)
            ' CSV: 前に選んだ保存先のまま「Save」
            Basic.SetWorkValue("SaveDialog", "DataBaseCSVFile", Export)
            AcceptFileDialog(Nothing)
            Form.CSVButton.PerformClick()
            Assert.Contains(File.ReadAllLines(Export, Text.Encoding.GetEncoding(932)), Function(l) l.Contains(Sample))
            ' 印刷: Paper.pdf を書いてプレビュー
            File.Delete(Basic.WorkPath("Paper.pdf"))
            Machine3RDTests.Later(1000, Sub() Application.OpenForms.OfType(Of PreviewForm).Single.Close())
            Form.PrintButton.PerformClick()
            Assert.True(File.Exists(Basic.WorkPath("Paper.pdf")))
            ' 絞り込み: サンプル名の「選択」から一覧の値を選んで確定
            Machine3RDTests.Later(1000, Sub()
                                            Dim Squeeze = Application.OpenForms.OfType(Of SqueezeForm).Single
                                            Dim Row = Form.ListTitle.IndexOf(Resource.msg.Sample)
                                            Machine3RDTests.Later(500, Sub()
                                                                           With Application.OpenForms.OfType(Of ListBoxForm).Single
                                                                               .ListBox.SelectedItem = Sample
                                                                               .cmdOK.PerformClick()
                                                                           End With
                                                                       End Sub)
                                            GetType(DataGridView).GetMethod("OnCellClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Squeeze.dgvList, {New DataGridViewCellEventArgs(2, Row)})
                                            Squeeze.cmdOK.PerformClick()
                                        End Sub)
            Form.SqueezeButton.PerformClick()
            Assert.Equal(1, Form.lstView.Items.Count)
            ' 「今週」は日曜から土曜まで: 次の日曜の記録は入らない
            Data.Sample.Sample = Sample & "S" : Data.Sample.DateTime = Format(Today.AddDays(7 - Today.DayOfWeek), "yyyy/MM/dd HH:mm:ss")
            Data.SaveDataBase()
            Program.ShowThisWeek(Monitor)
            Form = Program.DataBaseForm
            Application.DoEvents()
            Dim Week = Form.lstView.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(Column).Text).ToList
            Assert.Contains(Sample, Week)
            Assert.DoesNotContain(Sample & "S", Week)
            Form.Close()
            Monitor.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Accepts the file dialog (mono's) with the file name typed in.
    ''' </summary>
    Friend Shared Sub AcceptFileDialog(ByVal Name As String)
        Machine3RDTests.Later(1000, Sub()
                                        Dim Dialog = Application.OpenForms.Cast(Of Form).Single(Function(f) f.GetType.Namespace = "System.Windows.Forms")
                                        If isObject(Name) Then Machine3RDTests.AllControls(Dialog).OfType(Of ComboBox).First(Function(c) c.DropDownStyle <> ComboBoxStyle.DropDownList).Text = Name
                                        Dialog.AcceptButton.PerformClick()
                                    End Sub)
    End Sub

    <Fact>
    Public Sub Pile_OverlaysNormalizesDeletesSavesAndLoads()
        Dim Saved = SaveProfile()
        Dim PileFile = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".pile")
        Using New cProgram()
            ' 二つの XRD のタブのプロファイルを重ねる: 二つ目は強度が半分
            For Each Name In {"A", "B"}
                Dim Data = CType(New cDataXRD().Load(Saved), cDataXRD)
                With Data.Spectrum.XRD(0)
                    If Name = "B" Then .Raw = .Raw.Select(Function(y) y / 2).ToList
                    .Analysis.Execute(Data.Spectrum.XRD(0))
                End With
                Dim Profile = New cFrameXRD(Data.Spectrum.XRD(0)).Profile
                Profile.DataName = Name
                Program.ShowPile(Profile, Name)
            Next
            Dim Form = Program.PileForm
            Application.DoEvents()
            Assert.Equal({"A", "B"}, Form.chkList.Items.Cast(Of String))
            ' 38〜39° の範囲で揃える: B の規格は 2
            Form.Profile.SetCursor(38, 0, 39, 0)
            Form.NormalButton.PerformClick()
            Assert.Equal(2.0, Form.Pile(1).Standard, 3)
            ' 保存（保存先を打って）、一つ消して、読み直す
            AcceptFileDialog(PileFile)
            Form.SaveButton.PerformClick()
            Form.chkList.SelectedIndex = 0
            Form.DeleteButton.PerformClick()
            Assert.Equal({"B"}, Form.chkList.Items.Cast(Of String))
            AcceptFileDialog(PileFile)
            Form.LoadButton.PerformClick()
            Assert.Equal({"A", "B"}, Form.chkList.Items.Cast(Of String))
            Assert.Equal(2.0, Form.Pile(1).Standard, 3)
            Form.Close()
        End Using
    End Sub
End Class
