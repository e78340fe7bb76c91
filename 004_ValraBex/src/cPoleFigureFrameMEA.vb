' Builds a pole figure measurement dialog that collects sample details, alpha and beta ranges and
' a list of reflection planes. It drives an X-ray diffractometer to record peak and background
' intensities for each plane, then turns the saved files into contour, gray and pile images.
' StartMeasure expands the bound settings into one cPoleFigure per plane. Measure1 keeps picking
' the lowest pending 2θ angle and hands it to Measure2 (stepwise) or Measure3 (spiral), which fill
' the point lists before SavePole writes them. Analysis1 renders one saved .spk file, and Analysis
' does this for every plane folder of a run and zips the images. GraphData is the figure the live
' graph draws, and the beta offset feeds both the graph and every analysis.
Imports System.IO

''' <summary>
''' ポールフィギュア測定
''' </summary>
Public Class cPoleFigureFrameMEA
    Inherits cFrame
    ''' <summary>
    ''' Bound settings object: holds the shared ranges, speed, tube settings, offset and recipe,
    ''' plus the HKL list whose rows become separately measured planes.
    ''' </summary>
    Public WithEvents Data As cPoleFigureMEA
    ''' <summary>
    ''' Handed to each cProgress that wraps a measurement run.
    ''' </summary>
    Public WithEvents Profile As cProfileSPC
#Region "Control"
    '開始ボタン
    Public WithEvents StartSampleButton As cAction
    ''' <summary>
    ''' Its handler passes Spiral=True to StartMeasure; the sample button passes False, and
    ''' otherwise both share the same path.
    ''' </summary>
    Public WithEvents StartSpirlButton As cAction

    '停止ボタン
    Public WithEvents StopButton As cAction

    '解析ボタン
    Public WithEvents Analysis1Button As cAction
    '一括解析ボタン
    Public WithEvents AnalysisButton As cAction
#End Region
#Region "Graph"
    'グラフ
    Public WithEvents Graph As cGraph
    'グラフ表示用データー
    Public WithEvents GraphData As cPoleFigure
    'βオフセット
    Public WithEvents OffsetB As cAction
#End Region
    ''' <summary>
    ''' Buttons are created before the layout because the tool menu and command bar take these
    ''' instances. Data is assigned before layout because List3 reads Me.Data.List, while the Item
    ''' calls use the parameter of the same name.
    ''' </summary>
    Sub New(Data As cPoleFigureMEA)
        'フレーム作成
        MyBase.New(Nothing, "PoleFigureDialog", "ポールフィギュア", 500, 300, False)
        'ボタン作成
        StartSampleButton = New cAction(New cAccess(Basic.MsgX("サンプル測定"), Resource.img.Start, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False), Nothing, cProgress.Active(), True, Nothing)
        StartSpirlButton = New cAction(New cAccess(Basic.MsgX("スパイラル測定"), Resource.img.Start, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False), Nothing, cProgress.Active(), True, Nothing)
        ' The stop button comes from a shared resource access, and cProgress later receives it
        ' together with the start button that was pressed.
        StopButton = New cAction(Resource.acs.StopButton, Nothing, False, True, Nothing)
        Analysis1Button = New cAction(New cAccess(Basic.MsgX("一点解析"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False), Nothing, True, True, Nothing)
        AnalysisButton = New cAction(New cAccess(Basic.MsgX("連続解析"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False), Nothing, True, True, Nothing)
        'グラフ作成
        Graph = New cGraph
        '初期化
        Me.Data = Data
        ' Analysis commands go in the tool menu, apart from the measurement buttons in the command
        ' bar.
        With ToolMenu
            .Add(Analysis1Button)
            .Add(AnalysisButton)
        End With
        'コントロール配置
        With FrameX()
            With .FrameY()
                With .Block()
                    With .Panel(0.7)
                        .Item(Data, spc.Sample)
                        .Item(Data, spc.Comment)
                    End With
                    With .Panel(0.3)
                        ' The recipe selected here is the Data.Recipe that BuildMeasure receives
                        ' in every live update and analysis.
                        .Item(Data, New cAccess(spc.Recipe, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, New cRecipeExpand(GetType(cPoleFigureANL)), Nothing))
                        ' Keeping the returned cAction lets OffsetB_Update re-rotate the displayed
                        ' figure as soon as the offset is edited, with no new measurement.
                        OffsetB = .Item(Data, New cAccess(spc.PoleB, Basic.MsgX("回転補正", "Offset β"), Nothing, Nothing, Nothing, Nothing, -360, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, "0", "OffsetB", Nothing, Nothing, Nothing))
                        OffsetB.UseActive = True
                    End With
                End With
                With .FrameX()
                    .GraphView(Graph)
                    With .FrameY(200)
                        With .FrameY()
                            ' Alpha defaults are 0 to 60 in steps of 15, which StartMeasure turns
                            ' into alpha rows through DataCount.
                            .Item(Data, New cAccess(spc.PoleA, Basic.MsgX("開始α"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 0, "StartA", Nothing, Nothing, Nothing))
                            .Item(Data, New cAccess(spc.PoleA, Basic.MsgX("終了α"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 60, "StopA", Nothing, Nothing, Nothing))
                            .Item(Data, New cAccess(spc.PoleA, Basic.MsgX("間隔α"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 15, "StepA", Nothing, Nothing, Nothing))
                            .Item()
                            ' Beta defaults are 0 to 180 in steps of 0.1. A spiral run ignores
                            ' this start and stop and always covers 0 to 360 per row.
                            .Item(Data, New cAccess(spc.PoleB, Basic.MsgX("開始β"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 0, "StartB", Nothing, Nothing, Nothing))
                            .Item(Data, New cAccess(spc.PoleB, Basic.MsgX("終了β"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 180, "StopB", Nothing, Nothing, Nothing))
                            .Item(Data, New cAccess(spc.PoleB, Basic.MsgX("間隔β"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 0.1, "StepB", Nothing, Nothing, Nothing))
                            ' Beta speed uses the MoveSpeedXRD spec but is stored as SpeedB;
                            ' Measure3 also derives the alpha speed from it.
                            .Item(Data, New cAccess(spc.MoveSpeedXRD, Basic.MsgX("スピードβ"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 360, "SpeedB", Nothing, Nothing, Nothing))
                            .Item()
                            .Item(Data, spc.VoltageXRD)
                            .Item(Data, spc.CurrentXRD)
                            .Item()
                        End With
                        With .FrameY()
                            ' Each grid row is a cPoleFigure that carries only HKL, peak angle and
                            ' background angle; StartMeasure copies the shared settings in later.
                            With .List3(Me.Data.List, GetType(cPoleFigure))
                                .Item3(spc.HKL)
                                .Item3(spc.PeakTheta2)
                                .Item3(New cAccess(spc.BGTheta2, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing))
                            End With
                        End With
                    End With
                End With
            End With
            'コマンドボタン
            With .CommandBar()
                .Item(StartSampleButton, 0)
                .Item(StartSpirlButton, 0)
                .Item(StopButton, 0)
            End With
        End With
    End Sub
    ''' <summary>チェック</summary>
    Overrides Sub CheckLoop()
        ' Base checks run first. Then the list must not be empty, and every HKL must be non-blank
        ' and unique, because SavePole builds folder and file names from HKL and duplicates would
        ' write to the same files.
        MyBase.CheckLoop()
        CheckListZero(Data.List)
        For L As Integer = 0 To Data.List.Count - 1
            Dim List As cPoleFigure = Data.List(L)
            ' Trimming happens in place, so stored HKL values lose surrounding spaces before they
            ' are compared and before they appear in paths.
            List.HKL = Trim(List.HKL)
            ' Row numbers in the message are 1-based, so a blank third row reports Line=3.
            If List.HKL = "" Then Throw New Exception(Resource.msg.errNullItem & "(Line=" & L + 1 & ")")
            ' Comparing only with later rows checks each pair once, and the error names the later
            ' row: duplicates in rows 1 and 4 report Line=4.
            For L2 As Integer = L + 1 To Data.List.Count - 1
                If List.HKL = Data.List(L2).HKL Then Throw New Exception(Resource.msg.errDuplicateItem & "(Line=" & L2 + 1 & ")")
            Next
        Next
    End Sub
#Region "Measure"
    ''' <summary>サンプル測定開始</summary>
    Private Sub StartSampleButton_Action() Handles StartSampleButton.Action
        ' Sample measurement is the non-spiral mode.
        Call StartMeasure(False, StartSampleButton)
    End Sub
    ''' <summary>スパイラル測定開始</summary>
    Private Sub StartSpirlButton_Action(Tag As Object) Handles StartSpirlButton.Action
        Call StartMeasure(True, StartSpirlButton)
    End Sub

    ''' <summary>測定</summary>
    Sub StartMeasure(Spiral As Boolean, StartButton As cAction)
        'チェック
        If Data.Validate() = False Then Exit Sub
        'ボタンロック
        StartSampleButton.Active = False
        ' Both start buttons stay disabled for the whole run and are re-enabled after the Try
        ' whether it finished or failed. A failed Validate exits before they are touched.
        StartSpirlButton.Active = False
        Try '1
            'プログレス表示
            Using Progress As New cProgress(ControlDialog, StartButton, StopButton, Profile)
                With Progress
                    'データー作成日付
                    Data.DateTime = .MakeNowDate()
                    'スパイラル測定をデーターに展開
                    Dim DataList As New List(Of cPoleFigure)
                    ' Each list row is expanded into a full cPoleFigure that combines the shared
                    ' settings with the row's own angles and gets an empty list of alpha rows.
                    For Each Item As cPoleFigure In Data.List
                        '1パターン作成
                        Dim Data As New cPoleFigure
                        ' The new item gets its ranges, speed and tube settings only through this
                        ' copy from Me.Data, since the following lines set just HKL, Peak, BG and
                        ' Data.
                        CoreCopy(Me.Data, Data, GetType(cPoleFigure))
                        Data.HKL = Item.HKL
                        Data.Peak = Item.Peak
                        Data.BG = Item.BG
                        Data.Data = New List(Of cPoleFigureData)
                        'Αカウント数
                        Dim PoleACount As Integer = .DataCount(Data.StartA, Data.StopA, Data.StepA)
                        'Α毎のBカウント数
                        For PA As Integer = 0 To PoleACount - 1
                            Dim DataA As New cPoleFigureData
                            ' With StartA 0 and StepA 15, row PA=2 gets alpha 30 in step mode and
                            ' 37.5 in spiral mode, because spiral rows sit half a step into each
                            ' alpha band.
                            DataA.PoleA = spc.PoleA.ValueToText(Data.StepA * PA + Data.StartA + Basic.iif(Spiral = True, Data.StepA / 2, 0))
                            'Βカウント数
                            Dim StartB As Double = Data.StartB
                            Dim StopB As Double = Data.StopB
                            ' Spiral runs cover a full turn on every alpha row, whatever beta
                            ' range was entered.
                            If Spiral = True Then StartB = 0 : StopB = 360
                            Dim PoleBCount As Integer = .DataCount(StartB, StopB, Data.StepB)
                            'B軸
                            For PB As Integer = 0 To PoleBCount - 1 - 1 'スパイラルは1つ少ない
                                DataA.PoleB.Add(spc.PoleB.ValueToText(Data.StepB * PB + StartB + Data.StepB / 2))
                                DataA.Value.Add(0)
                            Next
                            'スパイラルモード
                            If Spiral = True And PA = PoleACount - 1 Then Exit For
                            Data.Data.Add(DataA)
                        Next
                        DataList.Add(Data)
                    Next
                    'ディレクトリー作成
                    Dim Path As String
                    '一括測定
                    Dim Turret = "0"
                    ' The run folder sits under DataPath\PoleFigure and is named by MakeAutoPath
                    ' from the sample; SavePole later adds one HKL subfolder per plane inside it.
                    Path = DataPath("PoleFigure\" & .MakeAutoPath(Data.Sample))
                    ' Both prompts are enabled for the start and stop of this run.
                    .AskStart = True
                    .AskStop = True
                    ' The recipe named "Master" is loaded once and reused by both Measure1 passes.
                    Dim Recipe As cRecipePHA = .LoadRecipePHA("Master")
                    ' Measure1 runs once before Start and once after it on the same list. Each
                    ' pass only picks planes whose first row still lacks raw data or a background
                    ' value, so planes filled in the first pass are skipped in the second. Whether
                    ' a pass measures at all depends on Progress.ActiveStart, which Measure1
                    ' checks before each plane.
                    Call Measure1(Turret, Progress, Spiral, Recipe, Path, DataList)
                    .Start()
                    Call Measure1(Turret, Progress, Spiral, Recipe, Path, DataList)
                    ' The whole run folder is then analysed, one subfolder per plane.
                    Call Analysis(Path)
                End With
            End Using
        Catch ex As Exception
            ' Any failure in setup, measurement or analysis ends up here, and the button re-enable
            ' below still runs.
            ErrorBox(ex)
        End Try '1
        'ボタンロック解除
        StartSpirlButton.Active = True
        StartSampleButton.Active = True
    End Sub
    ''' <summary>
    ''' The next plane is chosen by the smallest 2θ among all pending peaks and backgrounds, so the
    ''' detector visits angles in ascending order across planes. A peak is pending while Data(0).Raw
    ''' is empty, and a background while Data(0).BG is blank.
    ''' </summary>
    Sub Measure1(Turret As String, Progress As cProgress, Spiral As Boolean, Recipe As cRecipePHA, Path As String, List As List(Of cPoleFigure))
        With Progress
            ' A fresh device module is created for each pass with the given turret and recipe.
            Dim XRD As iMeasureXRD = .NewMeasure(Turret, Recipe, True)
            Dim MinData As cPoleFigure
            Dim MinValue As Double 'ピーク角度は0を含む
            Dim MinFlag As Boolean 'Peak=True

            Do '2
                '最小値の項目
                MinData = Nothing
                ' This is the starting value for the minimum search; any angle below it can be
                ' selected.
                MinValue = 1000000
                MinFlag = False
                'ピークの最小値
                For Each DataN As cPoleFigure In List
                    'ピーク角度は0を含む
                    If Val(DataN.Peak) <> 0 And DataN.Data(0).Raw.Count = 0 AndAlso Val(DataN.Peak) < MinValue Then
                        MinData = DataN
                        MinValue = Val(DataN.Peak)
                        MinFlag = True
                    End If
                    'BGの最小値
                    If Val(DataN.BG) <> 0 And DataN.Data(0).BG = "" AndAlso Val(DataN.BG) < MinValue Then
                        MinData = DataN
                        MinValue = Val(DataN.BG)
                        MinFlag = False
                    End If
                Next
                'データーがなければ抜ける
                If Basic.isNothing(MinData) Then Exit Do
                '電圧、電流設定
                .SetXG(XRD, MinData.Voltage, MinData.Current)
                'アボート
                If .Abort() = True Then Exit Sub
                '格子面を開始できたら測定
                If Progress.ActiveStart = True Then
                    'ステージ補正
                    MinData.OffsetB = Data.OffsetB
                    '測定
                    If Spiral = False Then Call Measure2(XRD, Progress, MinValue, Path, MinData, MinFlag) Else Call Measure3(XRD, Progress, MinValue, Path, MinData, MinFlag)
                    '解析
                    If MinData.isComplete Then
                        Dim Path1 As String = Path & "\" & MinData.HKL & "\" & MinData.HKL & ".spk"
                        Call Analysis1(Path1)
                        ShowFile(ChangeFileName(Path1, "Contour.png"))
                    End If
                Else
                    .Action(XRD, False)
                    Exit Sub
                End If
            Loop '2
        End With
    End Sub
    ''' <summary>
    ''' Step measurement: for each alpha row it sets alpha, runs a beta scan for the peak or a
    ''' single point at StartB for the background, and polls until the device reports Result 0.
    ''' SavePole writes the plane after the last row.
    ''' </summary>
    Sub Measure2(XRD As iMeasureXRD, Progress As cProgress, Peak As String, Path As String, Data As cPoleFigure, PeakMode As Boolean)
        With Progress
            ' The live graph follows the plane being measured.
            GraphData = Data 'グラフ表示用
            'ピークシータセット
            .SetTheta2(XRD, Peak)
            For Each Item As cPoleFigureData In Data.Data
                ' A stop makes the plane end between rows, and SavePole is then not reached.
                If StopButton.Active = False Then Exit Sub

                Dim StartB As Double = Data.StartB
                Dim StopB As Double = Data.StopB
                'ステージ補正
                .SetOffset(XRD, True)

                With XRD
                    .PoleA = Item.PoleA
                    'ピークモード
                    If PeakMode = True Then
                        ' The peak scan moves beta across the entered range at the shared beta
                        ' speed.
                        .ScanPB = New iScanXRD(StartB, StopB, Data.StepB, Me.Data.SpeedB)
                        .SetTime(.ScanPB)     '測定時間
                        ' Only peak scans take one off the Count that SetTime produced; the
                        ' single-point background scan keeps SetTime's value.
                        .Count -= 1     '終端停止
                    Else
                        'BGモード
                        .ScanPB = New iScanXRD(StartB, StartB, Data.StepB, Me.Data.SpeedB)
                        .SetTime(.ScanPB)     '測定時間
                    End If
                End With

                ' This status prefix names the plane and the alpha row being measured.
                Dim Title As String = CSV("HKL:" & Data.HKL, spc.PoleA.Title & ":" & Item.PoleA) & ","
                'XRD実行
                Call DoSleep(0.01)
                ' One Execute starts the row, and every later poll uses Busy.
                .Command(New iCommand(iCommandEnum.Execute, XRD))
                Dim Result As iResult
                Do
                    '測定中
                    Result = .Command(New iCommand(iCommandEnum.Busy))
                    Dim Data1 As String = ""
                    '測定成功
                    If Basic.isObject(Result.ResultXRD) Then
                        'データー保存
                        If PeakMode = True Then
                            'ピーク
                            Item.Raw.Clear()
                            For L As Integer = 0 To Result.ResultXRD.Data.Count - 1
                                Data1 = spc.IntensityXRD.ValueToText(Result.ResultXRD.Data(L))
                                Item.Raw.Add(Data1)
                                ' Each raw value pairs with the beta at the same index, so Data1
                                ' ends as the last point's beta and intensity for the status line.
                                Data1 = CSV(spc.PoleB.Title, Item.PoleB(Item.Raw.Count - 1), Data1 & spc.IntensityXRD.Unit)
                            Next
                        Else
                            'BG
                            If Result.ResultXRD.Data.Count <> 0 Then
                                ' Only the first returned value is used as the row's background.
                                Item.BG = spc.IntensityXRD.ValueToText(Result.ResultXRD.Data(0))
                                Data1 = CSV("BG ", Item.BG & spc.IntensityXRD.Unit)
                            End If
                        End If
                        ' The figure is rebuilt from the partial data so the graph refreshes
                        ' during the scan.
                        Data.BuildMeasure(Data.Recipe)
                        ' An abort sends the device command, but the loop keeps polling until
                        ' Result reaches 0.
                        If .Abort() = True Then .Command(New iCommand(iCommandEnum.Abort))

                        Graph.Build()
                        Call DoSleep(0.01)
                    End If
                    Call Status(Title & Result.Status & " " & Data1)
                    Call DoSleep(0.1)
                    ' Result 0 ends polling for this row.
                    If Result.Result = 0 Then Exit Do
                Loop
            Next
            '保存
            Call SavePole(Path, Data, PeakMode)
        End With '1
    End Sub
    ''' <summary>スパイラル測定</summary>
    ''' <param name="XRD">装置モジュール</param>
    ''' <param name="Progress">プログレス</param>
    ''' <param name="Peak">ピークシータ</param>
    ''' <param name="Path">保存パス</param>
    ''' <param name="Data">データー</param>
    ''' <param name="PeakMode">ピークデーターなのか</param>
    Sub Measure3(XRD As iMeasureXRD, Progress As cProgress, Peak As String, Path As String, Data As cPoleFigure, PeakMode As Boolean)
        ' Spiral measurement: one continuous device run in which beta turns DataCountA full
        ' revolutions while alpha advances, so the whole plane takes one command instead of one
        ' per alpha row.
        With Progress
            GraphData = Data 'グラフ表示用
            ' This flag makes SavePole write the .spiral marker file.
            Data.Spiral = True
            'ピークシータセット
            .SetTheta2(XRD, Peak)
            'α軸データー数
            Dim DataCountA As Integer = .DataCount(Data.StartA, Data.StopA, Data.StepA) - 1
            'β軸データー数
            Dim DataCountB As Integer = .DataCount(0, 360, Data.StepB) - 1
            'データー作成
            Dim StartB As Double = 0
            ' If DataCount returns 5 for StartA 0, StopA 60 and StepA 15, DataCountA is 4 and beta
            ' runs from 0 to 1440, which is four turns, one per row kept by StartMeasure.
            Dim StopB As Double = 360 * DataCountA
            ' Alpha advances StepA for each beta revolution: SpeedB 360 and StepA 15 give 15 × 360
            ' / 360 = 15. The Double is stored as text.
            Dim StepA As String = Data.StepA * (Data.SpeedB / 360)
            Dim PoleA As List(Of Double) = New List(Of Double)
            Dim PoleB As List(Of Double) = New List(Of Double)
            Call .ReadyData(PoleA, PoleB, StartB, StopB, Data.StepB, spc.PoleB, False)
            '実測定
            .SetOffset(XRD, True) 'ステージ補正
            With XRD
                If PeakMode = True Then
                    .ScanPA = New iScanXRD(Data.StartA, Data.StopA, Data.StepA, StepA)
                    .ScanPB = New iScanXRD(StartB, StopB, Data.StepB, Me.Data.SpeedB)
                    .SetTime(.ScanPB) '測定時間
                    .Count -= 1     '終端停止
                Else
                    'BG
                    StepA = "200"
                    .ScanPA = New iScanXRD(Data.StartA, Data.StopA, Data.StepA, StepA)
                    .ScanPB = New iScanXRD(StartB, StartB, Data.StepB, Me.Data.SpeedB)
                    .SetTime(.ScanPA) '測定時間
                    .Count -= 1     '終端停止
                End If
            End With
            Dim Title As String = CSV("Spiral HKL:" & Data.HKL) & ","
            'XRD実行
            Call DoSleep(0.01)
            .Command(New iCommand(iCommandEnum.Execute, XRD))
            Dim Result As iResult
            Do
                '測定中
                Result = .Command(New iCommand(iCommandEnum.Busy))
                Dim Data1 As String = ""
                '測定成功
                If Basic.isObject(Result.ResultXRD) Then
                    'データー保存
                    Dim DataN As Integer = 0 'スパイラルの格子面
                    ' The pointer starts at the first row and is used directly in background mode.
                    Dim DataX As cPoleFigureData = Data.Data(0)
                    If PeakMode = True Then DataX.Raw.Clear() 'ピークデーターの場合、クリア
                    For L As Integer = 0 To Result.ResultXRD.Data.Count - 1

                        '1列分を取得したらポインタを移動
                        If PeakMode = True AndAlso L Mod DataCountB = 0 Then DataX = Data.Data(DataN) : DataX.Raw.Clear() : DataN += 1

                        Data1 = spc.IntensityXRD.ValueToText(Result.ResultXRD.Data(L))
                        'ピークデーターの場合
                        If PeakMode = True Then
                            DataX.Raw.Add(Data1)
                            Data1 = CSV(spc.PoleA.Title, DataX.PoleA, spc.PoleB.Title, DataX.PoleB(DataX.Raw.Count - 1), Data1 & spc.IntensityXRD.Unit)
                        Else
                            ' In background mode each returned value belongs to the alpha row with
                            ' the same index, so L=2 goes to Data.Data(2).
                            Data.Data(L).BG = Data1
                            Data1 = CSV(spc.PoleA.Title, Data.Data(L).PoleA, "BG", Data1 & spc.IntensityXRD.Unit)
                        End If
                    Next
                    '格子面グラフ用データー作成
                    Data.BuildMeasure(Data.Recipe)
                    ' As in step mode, an abort is passed to the device and polling continues
                    ' until Result is 0.
                    If .Abort() = True Then .Command(New iCommand(iCommandEnum.Abort))
                    Graph.Build()
                    Call DoSleep(0.01)
                End If
                Call Status(Title & Result.Status & " " & Data1)
                Call DoSleep(0.1)
                If Result.Result = 0 Then Exit Do
            Loop
            ' The status line is cleared once the spiral run reports completion.
            Call Status("")
        End With '1
        '保存
        Call SavePole(Path, Data, PeakMode)
    End Sub
    ''' <summary>
    ''' Writes the plane in a [CONDITION]/[MESUREDATA] text layout to
    ''' &lt;Path&gt;\&lt;HKL&gt;\&lt;HKL&gt;.spk or .sbg, then a CSV for the GUI named
    ''' &lt;HKL&gt;_spk.csv or &lt;HKL&gt;_sbg.csv in the same folder.
    ''' </summary>
    Sub SavePole(Path As String, Data As cPoleFigure, Peak As Boolean)
        Path = Path & "\" & Data.HKL & "\" & Data.HKL
        Dim Path2 As String = Path
        ' The peak or background mode picks both the data file extension and the suffix of the CSV
        ' name.
        If Peak = True Then Path &= ".spk" : Path2 &= "_spk" Else Path &= ".sbg" : Path2 &= "_sbg"

        Using File As New cFile(Path, OpenMode.Output, False)
            With File
                'コンディション編集
                .Write("[CONDITION]")
                .Write("file name =" & Path)
                .Write("Date =" & Data.DateTime)
                .Write("Sample Name =" & Data.Sample)
                .Write("X-Ray Tube Voltage =" & Data.Voltage)
                .Write("X-Ray Tube Current =" & Data.Current)
                .Write("Divergence Slit =")
                .Write("Receiving Slit =")
                .Write("Index of Reflection Plane =" & Data.HKL)
                ' A background file records the BG angle; theta is written as half of it, so 2θ 44
                ' gives theta 22.
                Dim Val1 As Double = Data.Peak
                If Peak = False Then Val1 = Data.BG
                .Write("Reflection Angle 2Theta =" & Val1)
                .Write("Reflection Angle Theta =" & Val1 / 2)
                .Write("Alpha axis start position =" & Data.StartA)
                .Write("Alpha axis stop position =" & Data.StopA)
                .Write("Alpha axis step =" & Data.StepA)
                .Write("Beta axis start position =" & Data.StartB)
                .Write("Beta axis stop position =" & Data.StopB)
                .Write("Beta axis step =" & Data.StepB)
                .Write("Beta axis rotation speed =" & Data.SpeedB)
                .Write("Beta axis scanning method = continuous")
                .Write("FT counting time =---")
                .Write("")
                'データーセクション編集
                .Write("[MESUREDATA]")
                ' One block is written for each alpha row, headed by its alpha value.
                For Each Item As cPoleFigureData In Data.Data
                    .Write("Alpha＝" & Item.PoleA)
                    If Peak = True Then
                        For L As Integer = 0 To Item.Raw.Count - 1
                            ' Each line holds beta to three decimals, the count as a six-digit
                            ' integer and a fixed 00 field; beta 0.05 with count 1234 gives
                            ' 000.050, 001234 and 00.
                            .Write(CSV(Format(Val(Item.PoleB(L)), "000.000"), Format(Val(Item.Raw(L)), "000000"), "00"))
                        Next
                    Else
                        For L As Integer = 0 To Item.PoleB.Count - 1
                            ' A background row repeats its single BG value for every beta of that
                            ' row.
                            .Write(CSV(Format(Val(Item.PoleB(L)), "000.000"), Format(Val(Item.BG), "000000"), "00"))
                        Next
                    End If
                Next
            End With
        End Using
        ' Spiral data gets an empty companion file with the same name and the .spiral extension.
        If Data.Spiral = True Then My.Computer.FileSystem.WriteAllText(IO.Path.ChangeExtension(Path, ".spiral"), "", False)
        'GUI用
        Using File As New cFile(Path2 & ".csv", OpenMode.Output, False)
            With File
                ' These header lines name the axes and units for the GUI.
                .Write("ListX,β,deg")
                .Write("ListY,Int,cps")
                .Write("")
                Dim Title As String = "List"
                For Each Item1 As cPoleFigureData In Data.Data
                    ' The header row collects one column title per alpha row, such as "15deg".
                    Title = CSV(Title, Item1.PoleA & "deg")
                Next
                .Write(Title)
                ' Rows follow the first alpha row's Value count, one per beta; in peak mode, a row
                ' with fewer values simply contributes no cell at a missing index.
                For I As Integer = 0 To Data.Data(0).Value.Count - 1
                    Dim Line As String = Data.Data(0).PoleB(I)
                    For Each Item As cPoleFigureData In Data.Data
                        If Peak = True Then
                            If I < Item.Value.Count Then
                                Line = CSV(Line, Item.Value(I))
                            End If
                        Else
                            Line = CSV(Line, Item.BG)
                        End If
                    Next
                    .Write(Line)
                Next
            End With
        End Using
    End Sub

#End Region

#Region "Analysis"
    ''' <summary>診断1点</summary>
    Private Sub Analysis1Button_Action(Tag As Object) Handles Analysis1Button.Action
        ' The chosen .spk path also fixes where Analysis1 writes its images.
        Dim Path As String = OpenDialog(DataPath("*.spk"), "cPoleFigureMEA.Analysis")
        If Path <> "" Then
            '診断
            GraphData = Analysis1(Path)
            'グラフ作成
            Graph.Build()
            'ビューデーター更新
            Data.Sample = GraphData.Sample
            ' The loaded file's settings are copied back into the bound dialog data, so a new run
            ' can repeat the same conditions.
            Data.Comment = GraphData.Comment
            Data.DateTime = GraphData.DateTime
            Data.StartA = GraphData.StartA
            Data.StopA = GraphData.StopA
            Data.StepA = GraphData.StepA
            Data.StartB = GraphData.StartB
            Data.StopB = GraphData.StopB
            Data.StepB = GraphData.StepB
            Data.SpeedB = GraphData.SpeedB
            Data.Voltage = GraphData.Voltage
            Data.Current = GraphData.Current
            ' The offset goes the other way, from the dialog to the loaded figure, so the graph
            ' uses the current correction.
            GraphData.OffsetB = Data.OffsetB
            ' The plane list is replaced with a single row that holds the loaded plane's HKL and
            ' angles.
            Data.List.Clear()
            Dim GP As New cPoleFigure
            GP.HKL = GraphData.HKL
            GP.Peak = GraphData.Peak
            GP.BG = GraphData.BG
            Data.List.Add(GP)
            Data.Update()
        End If
    End Sub
    ''' <summary>診断全部</summary>
    Private Sub AnalysisButton_Action(Tag As Object) Handles AnalysisButton.Action
        Dim Path As String = OpenDialog(DataPath("*.spk"), "cPoleFigureMEA.Analysis")
        If Path <> "" Then
            Using Wait As New cWait
                ' The chosen .spk lies in <run>\<HKL>\, so two GetDirectoryName calls give the run
                ' folder that Analysis expects.
                Analysis(IO.Path.GetDirectoryName(IO.Path.GetDirectoryName(Path)))
            End Using
        End If
    End Sub
    ''' <summary>診断</summary>
    Sub Analysis(Path As String)
        ' These work folders gather each plane's images by type before zipping.
        Dim Path1 As String = WorkPath("Contour") '外形ZIP用
        Dim Path2 As String = WorkPath("Pile") 'ファイル
        Dim Path3 As String = WorkPath("Gray") '完成図
        ' The work folders are created before the existence check, so they exist even when Path is
        ' missing.
        CreateDirectory(Path1, True)
        CreateDirectory(Path2, True)
        CreateDirectory(Path3, True)

        'ディレクトリーの存在を確認
        If Directory.Exists(Path) = False Then Exit Sub
        '合成計算
        Dim Data1(370, 75) As Integer : Dim Poly1 As cPoleFigure = Nothing
        ' Three contour grids and their figures hold the first three planes found, and Poly counts
        ' the planes to choose the slot.
        Dim Data2(370, 75) As Integer : Dim Poly2 As cPoleFigure = Nothing
        Dim Data3(370, 75) As Integer : Dim Poly3 As cPoleFigure = Nothing
        '子フォルダー数を数える
        Dim PathL() As String = Directory.GetDirectories(Path)
        '最高ポーライズ数
        Dim Poly As Integer = 0 '0～2
        Dim Data As cPoleFigure = Nothing
        '全ディレクトリーを検索
        For Each PathI As String In PathL
            'ファイル名を取得
            Dim FileT As String = IO.Path.GetFileName(PathI)
            'パスファイル名を作成
            Path = IO.Path.Combine(PathI, FileT & ".spk")
            'ファイル存在確認
            If IO.File.Exists(Path) = False Then Continue For
            '診断
            Analysis1(Path)
            '完成図、パイル線を移動
            FileCopy(ChangeFileName(Path, "Contour.png"), Path1 & "\" & FileT & ".png")
            ' Each image is copied under the plane folder's name, so every work folder holds one
            ' file per HKL.
            FileCopy(ChangeFileName(Path, "Gray.png"), Path3 & "\" & FileT & ".png")
            FileCopy(ChangeFileName(Path, "Pile.png"), Path2 & "\" & FileT & ".png")
            'データー取得
            Data = cPoleFigure.LoadPoleFigure(Path)
            ' The figure is loaded again from the file so the combined contour uses the current
            ' offset and recipe.
            Data.OffsetB = Me.Data.OffsetB '回転補正
            '外形データー作成
            Data.BuildMeasure(Me.Data.Recipe)
            '外形データー作成
            Select Case Poly
                ' A fourth or later plane is still analysed and imaged, but it matches no Case and
                ' joins no grid.
                Case 0
                    Data.CalcContourX(Data1)
                    Poly1 = Data
                Case 1
                    Data.CalcContourX(Data2)
                    Poly2 = Data
                Case 2
                    Data.CalcContourX(Data3)
                    Poly3 = Data
            End Select
            Poly += 1
        Next
        'グラフ出力
        If Basic.isObject(Data) Then
            ' The combined image is drawn only when at least one plane file was found, using the
            ' last loaded figure to draw all three grids.
            Using Bitmap As New cBitmap(600, 600)
                Bitmap.FrameBox()
                Data.DrawContour3(Bitmap, Data1, Data2, Data3, Poly1, Poly2, Poly3)
                Bitmap.Save(ChangeFileName(IO.Path.GetDirectoryName(Path), "Mix.png"))
            End Using
        End If
        ' Each work folder is zipped into a file next to it, which is the source of the copies
        ' below.
        MakeZipFile(Path1)
        MakeZipFile(Path2)
        MakeZipFile(Path3)
        ' After the loop Path holds the last <run>\<HKL>\<HKL>.spk, so two levels up is the run
        ' folder that receives the zips.
        Path = IO.Path.GetDirectoryName(IO.Path.GetDirectoryName(Path))
        'ファイル名でZIPをコピー
        Dim Title4 As String = Mid(IO.Path.GetFileName(Path), 17)
        FileCopy(Path1 & ".zip", Path & "\" & Title4 & "_Contour.zip")
        FileCopy(Path2 & ".zip", Path & "\" & Title4 & "_Pile.zip")
        FileCopy(Path3 & ".zip", Path & "\" & Title4 & "_Gray.zip")
        ' Explorer opens the run folder without waiting.
        Shell("Explorer.exe """ & Path & """", AppWinStyle.NormalFocus, False, -1)
    End Sub
    ''' <summary>
    ''' Loads a saved .spk, applies the dialog's beta offset and recipe, and writes Contour.png,
    ''' Gray.png and Pile.png through ChangeFileName; Measure1, Analysis and the one-point button
    ''' all rely on these names.
    ''' </summary>
    Function Analysis1(Path As String) As cPoleFigure
        'データー取得
        Dim Data As cPoleFigure = cPoleFigure.LoadPoleFigure(Path)
        Data.OffsetB = Me.Data.OffsetB '回転補正
        '外形データー作成
        Data.BuildMeasure(Me.Data.Recipe)
        'グラフ出力
        Using Bitmap As New cBitmap(600, 600)
            ' The same contour drawing is called with False for Contour.png and with True for
            ' Gray.png.
            Data.DrawContour(Bitmap, False)
            Bitmap.FrameBox()
            Bitmap.Save(ChangeFileName(Path, "Contour.png"))
        End Using
        '完成図
        Using Bitmap As New cBitmap(600, 600)
            Data.DrawContour(Bitmap, True)
            Bitmap.FrameBox()
            Bitmap.Save(ChangeFileName(Path, "Gray.png"))
        End Using
        '内容
        Using Bitmap As New cBitmap(600, 600)
            Data.DrawPile(Bitmap)
            Bitmap.FrameBox()
            Bitmap.Save(ChangeFileName(Path, "Pile.png"))
        End Using
        Return Data
    End Function
    ''' <summary>グラフ画面更新</summary>
    Private Sub Graph_Draw(Canvas As cCanvas) Handles Graph.Draw
        ' Nothing is drawn until a measurement or an analysis has set GraphData.
        If Basic.isObject(GraphData) Then
            GraphData.DrawContour(Canvas)
        End If
    End Sub
    ''' <summary>βオフセット</summary>
    Private Sub OffsetB_Update() Handles OffsetB.Update
        ' An offset edit updates the displayed figure at once; images already saved keep the
        ' offset used when they were drawn.
        If Basic.isObject(GraphData) Then
            GraphData.OffsetB = OffsetB.Value
            Graph.Build()
        End If
    End Sub
#End Region

End Class
