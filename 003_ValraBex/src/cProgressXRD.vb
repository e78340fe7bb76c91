''' <summary>
''' 計測の進行状況を表すオブジェクト
''' </summary>
Public Class cProgressXRD
    Inherits cProgress
    '各種デバイス
    Public DeviceXRD As cDeviceXRD

    '使用の宣言を行ったもの
    Public ActiveUse As Boolean         'デバイスの使用宣言（単体）

    '自動的に終了操作を行うもの
    Public ActiveSample As Boolean      'サンプルステージ
    ''' <summary>
    ''' Backing field for the ActiveGonio property; MoveGonio sets it, and Dispose reads it to
    ''' decide whether to stop, re-initialize and park the goniometer.
    ''' </summary>
    Public ActiveGonio_ As Boolean      'ゴニオメータ
    ''' <summary>
    ''' MovePole sets this, and Dispose then stops the pole, waits for it, and drives all three pole
    ''' axes back to 0.
    ''' </summary>
    Public ActivePole As Boolean        'ポールメータ
    ''' <summary>
    ''' SetXG sets this, and Dispose then sends SetXG(0, 0, False) to the X-ray source.
    ''' </summary>
    Public ActiveXG As Boolean          'X線源
    ''' <summary>
    ''' Dispose sounds the buzzer only when this is set and spc.MeasureBuzzer.Value is also true.
    ''' </summary>
    Public ActiveBuzzer As Boolean      'ブザーモード

    ''' <summary>
    ''' Only raises the device's InitGonioFlag. The flag is cleared again at the end of Start and is
    ''' set directly in Dispose before Initialize.
    ''' </summary>
    Public Overridable Sub InitGonio()
        DeviceXRD.InitGonioFlag = True
    End Sub

    ''' <summary>
    ''' The inverse of Abort(), so it reports success as long as no abort has been requested.
    ''' </summary>
    Public Function Success() As Boolean
        Return Not Abort()
    End Function

    Public Property ActiveGonio As Boolean
        Get
            Return ActiveGonio_
        End Get
        Set(value As Boolean)
            ActiveGonio_ = value
        End Set
    End Property

    ''' <summary>
    ''' 生成(Progress.Masterは省略可)
    ''' </summary>
    ''' <param name="Master">必要なオブジェクトを集めたもの</param>
    ''' <param name="StartButton">スタートボタン</param>
    ''' <param name="StopButton">ストップボタン</param>
    Public Sub New(Optional ByVal Master As cMaster = Nothing, Optional ByVal StartButton As Button = Nothing, Optional ByVal StopButton As Button = Nothing)
        ' The base constructor runs first; then the device from StartDevice is cast. DirectCast
        ' fails if that object is not a cDeviceXRD, while Nothing passes through and is only
        ' caught later by Ready.
        MyBase.New(Master, StartButton, StopButton)

        '各種デバイス
        DeviceXRD = DirectCast(StartDevice(), cDeviceXRD)
    End Sub

    ''' <summary>
    ''' 廃棄する（サブクラス用）
    ''' </summary>
    Public Overrides Sub Dispose()
        ' Teardown order matters: moving axes are stopped and waited on, the X-ray source is
        ' turned off, the goniometer is re-initialized and parked, and the pole is zeroed. Any
        ' exception in that block is swallowed, so unlock, buzzer, UseDevice release and the base
        ' Dispose still run.
        With DeviceXRD

            '停止ボタンを切る
            If IsObject(StopButton) Then StopButton.Enabled = True

            '動作中のものを止める
            Try
                ' Stop is sent before Wait, so the wait only covers deceleration and not the rest
                ' of a long move.
                If ActiveGonio = True Then
                    StopGonio()
                    WaitGonio()
                End If
                If ActivePole = True Then
                    StopPole()
                    WaitPole()
                End If

                'デバイスに終了命令を送る
                If ActiveXG = True Then .SetXG(0, 0, False)
                If ActiveGonio = True Then
                    DeviceXRD.InitGonioFlag = True
                    .Initialize()
                    ' Goes to the Double overload with OffsetFlag False, so both axes are sent to
                    ' -5 without the angle offset being applied.
                    MoveGonio(-5, -5, Nothing, False)
                End If
                If ActivePole = True Then MovePole(0, 0, 0)
                ' Both park moves are issued before either wait, so the goniometer and pole travel
                ' at the same time. If an abort is pending, DoSleep throws inside these waits and
                ' the Catch ends them.
                If ActiveGonio = True Then WaitGonio()
                If ActivePole = True Then WaitPole()
            Catch ex As Exception
            End Try

            '排出と移動
            If ActiveSample = True Then .Unlock()
            If ActiveBuzzer = True Then
                If spc.MeasureBuzzer.Value Then DeviceXRD.Buzzer()
            End If

            '終了宣言を行う
            If ActiveUse = True Then .UseDevice = False
        End With

        ' Base cleanup runs last, after the device has been released.
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' デバイスを準備する（サブクラス用）
    ''' </summary>
    Public Overrides Sub Ready()
        MyBase.Ready()

        '各種デバイス
        DeviceXRD = DirectCast(StartDevice(), cDeviceXRD)
        ' Ready fetches the device again after the base Ready and fails with the machine-board
        ' error when there is none.
        If IsNothing(DeviceXRD) Then ThrowError(Resource.msg.errNotMachineBoard)
    End Sub

    ''' <summary>
    ''' デバイスの使用を開始
    ''' </summary>
    Public Sub Start()
        ' Precondition: no other progress may hold the device. An inactive device makes Start
        ' return before ActiveUse is set, so Dispose will not release UseDevice in that case.
        With DeviceXRD

            '他言動のものは終了しておく
            If DeviceXRD.UseDevice Then Throw New Exception(Resource.msg.errUseDevice)
            If Not .Active Then Exit Sub

            '使用設定(Startを呼ぶ前に！！)
            ActiveUse = True
            .UseDevice = True

            '初期化の確認フラグをたてる
            .Start()
            ' When the device requests initialization, the user is asked first (skipped in debug
            ' mode). A No throws an empty-message exception, but ActiveUse is already true, so
            ' Dispose still releases the device.
            If .InitialzeFlag Then
                If Not Program.DebugMode Then
                    If MsgBox(Resource.msg.AskInitialize, MsgBoxStyle.YesNo, Resource.msg.Select) = MsgBoxResult.No Then _
                        Throw New Exception("")
                End If
                .InitGonioFlag = True
                .InitPoleFlag = True
            End If

            'サンプルステージの初期化とロック
            ActiveSample = True
            ' ActiveSample is set before Lock, so Dispose unlocks the stage even if Lock or
            ' Initialize throws. After a successful Initialize, all three init flags are cleared.
            .Lock()
            .Initialize()
            .InitialzeFlag = False
            .InitGonioFlag = False
            .InitPoleFlag = False
        End With
    End Sub

    ''' <summary>
    ''' Ｘ線源の指令値をチェック
    ''' </summary>
    ''' <param name="Voltage">電圧</param>
    ''' <param name="Current">電流</param>
    ''' <param name="Index">あれば引数の"?"を置き換える</param>
    Public Sub CheckXG(ByVal Voltage As Double, ByVal Current As Double, Optional ByVal Index As Integer = -1)
        ' The device returns an error value for the voltage/current pair. ThrowError receives it
        ' together with Index, which the summary says replaces a "?" in the message.
        ThrowError(DeviceXRD.CheckXG(Voltage, Current), Index)
    End Sub

    ''' <summary>
    ''' Ｘ線源の指令を出す
    ''' </summary>
    ''' <param name="Voltage">電圧</param>
    ''' <param name="Current">電流</param>
    Public Sub SetXG(Optional ByVal Voltage As Double = 0, Optional ByVal Current As Double = 0, Optional ByVal Abort As Boolean = False)
        ' ActiveXG is set before the check, so even a rejected command leaves Dispose responsible
        ' for switching the source off.
        ActiveXG = True
        ' A zero voltage is sent unchecked; it is the same call Dispose uses to turn the source
        ' off.
        If Voltage <> 0 Then CheckXG(Voltage, Current)
        DeviceXRD.SetXG(Voltage, Current, Abort)
    End Sub

    ''' <summary>
    ''' エラーをセットできるならセットして返す
    ''' </summary>
    Public Overloads Function CheckError()
        ' Declared without a return type, so it returns Object holding whatever the device's
        ' CheckError gives.
        Return DeviceXRD.CheckError()
    End Function

    ''' <summary>
    ''' マスターのオブジェクトでステータスをセット
    ''' </summary>
    Public Sub Status(ByVal Text As String)
        Master.Status = Text
    End Sub

    ''' <summary>
    ''' しばらく待つ
    ''' </summary>
    ''' <param name="Time">秒数</param>
    Public Overloads Sub DoSleep(Optional ByVal Time As Double = 1)
        ' Every polling loop in this class waits through here. After sleeping, a device error
        ' (checked only while the device is Active) or a pending abort raises an exception, and
        ' that exception is the way those loops stop early.
        Basic.DoSleep(Time)
        If DeviceXRD.Active Then
            ThrowError(DeviceXRD.CheckError())
        End If
        If Abort() Then Throw New Exception("")
    End Sub

    ''' <summary>
    ''' レシピをロードしてXRDをメニューとする
    ''' </summary>
    ''' <param name="Name">レシピ名</param>
    Public Function LoadDataXRD(ByVal Name As String) As cDataXRD
        ' Loads the named recipe, then overwrites only Spectrum.XRD(0).Measure(0) high voltage,
        ' PHA lower and PHA window with the values from the "Master" PHA recipe. Other XRD entries
        ' and measures keep their own values.
        Dim Recipe As cDataXRD = New cDataXRD()
        Recipe = DirectCast(Recipe.RecipeLoad(Name), cDataXRD)
        If IsNothing(Recipe) Then Throw New Exception(Resource.msg.errExistRecipeFile)

        'マスター部分の電圧、LLD,ULDを置き換え
        Dim Master As cRecipePHA = LoadRecipePHA()
        Recipe.Spectrum.XRD(0).Measure(0).HighVoltage = Master.Spectrum.XRD(0).Measure(0).HighVoltage
        Recipe.Spectrum.XRD(0).Measure(0).PHALower = Master.Spectrum.XRD(0).Measure(0).PHALower
        Recipe.Spectrum.XRD(0).Measure(0).PHAWindow = Master.Spectrum.XRD(0).Measure(0).PHAWindow
        Return Recipe
    End Function

    ''' <summary>
    ''' レシピをロードしてPHAをメニューとする
    ''' </summary>
    ''' <param name="Name">レシピ名</param>
    Public Function LoadRecipePHA(Optional ByVal Name As String = "Master") As cRecipePHA
        ' The default name "Master" is the recipe LoadDataXRD copies its detector settings from.
        Dim Recipe As cRecipePHA = New cRecipePHA()
        Recipe = DirectCast(Recipe.Load(Name), cRecipePHA)
        If IsNothing(Recipe) Then Throw New Exception(Resource.msg.errExistPHARecipeFile)
        Return Recipe
    End Function

    ''' <summary>
    ''' カウンターのスキャン計測をスタートする
    ''' </summary>
    ''' <param name="Step">角度ピッチ</param>
    ''' <param name="Speed">スキャンスピード</param>
    Public Sub StartScanSC(ByVal [Step] As Double, ByVal Speed As Double)
        DeviceXRD.StartScanSC([Step], Speed)
    End Sub

    ''' <summary>
    ''' カウンターのスキャン計測を読みとる
    ''' </summary>
    ''' <param name="Index">計測データの場所を指定できる</param>
    ''' <returns>終了したならデータ</returns>
    Public Function GetScanSC(ByVal Index As Integer, ByVal SC As cSC) As Double
        ' MeasureScanXRD treats a return of -1 as "point not ready yet" and keeps polling.
        Return DeviceXRD.GetScanSC(Index, SC)
    End Function

    ''' <summary>
    ''' ピークホールドアナライザの電圧しばりをセットする
    ''' </summary>
    ''' <param name="HV">高圧</param>
    ''' <param name="Lower">下限</param>
    ''' <param name="Window">幅</param>
    Public Sub SetPHA(ByVal HV As String, ByVal Lower As String, ByVal Window As String)
        ' The three values are stored on the device before the command is sent, so they stay
        ' readable on the device afterwards.
        DeviceXRD.HighVoltage = HV
        DeviceXRD.PHALower = Lower
        DeviceXRD.PHAWindow = Window
        DeviceXRD.SetPHA(HV, Lower, Window)
    End Sub

    ''' <summary>
    ''' カウンター計測をスタートする
    ''' </summary>
    Public Sub StartCounter()
        DeviceXRD.StartCounter()
    End Sub

    ''' <summary>
    ''' カウンターの計測を読みとる
    ''' </summary>
    ''' <returns>一回のジャスト計測が終了したらTrue</returns>
    Public Function ReadCounter(ByVal SC As cSC) As Boolean
        ' MeasureStepXRD keeps polling, sleeping 10 ms between calls, for as long as this returns
        ' True.
        Return DeviceXRD.ReadCounter(SC)
    End Function

    ''' <summary>
    ''' カウンターの計測を停止する
    ''' </summary>
    Public Sub StopCounter(ByVal SC As cSC)
        DeviceXRD.StopCounter(SC)
    End Sub

    ''' <summary>
    ''' サンプルセルを移動する（Ｘ線管位置=Sample0でつかう）
    ''' </summary>
    Public Overridable Sub MoveSample(ByVal Sample As Integer)
    End Sub

    ''' <summary>
    ''' ポールの極点計測軸をセット
    ''' </summary>
    Public Sub MovePole(ByVal PoleA As String, ByVal PoleB As String, Optional ByVal PoleG As String = "0", Optional ByVal SpeedB As String = Nothing)
        ActivePole = True
        ' Val turns each string into a number, so an empty or non-numeric axis value becomes 0.
        ' SpeedB is passed through as text.
        DeviceXRD.MovePole(Val(PoleA), Val(PoleB), Val(PoleG), SpeedB)
    End Sub

    ''' <summary>
    ''' ポール移動終了を判定する（終了していればFalse）
    ''' </summary>
    Public Function BusyPole() As Boolean
        ' On abort, a stop command is sent, but the device's busy state is still returned, so
        ' WaitPole keeps looping until DoSleep throws.
        If Abort() Then DeviceXRD.StopPole()
        Return DeviceXRD.BusyPole()
    End Function

    ''' <summary>
    ''' ポール移動終了を待つ
    ''' </summary>
    Public Sub WaitPole()
        ' Polls every 10 ms. DoSleep throws on an abort or device error, which is the only other
        ' way out of the loop.
        Do While Me.BusyPole()
            Me.DoSleep(10 / 1000)
        Loop
    End Sub

    ''' <summary>
    ''' ポールを停止
    ''' </summary>
    Public Sub StopPole()
        DeviceXRD.StopPole()
    End Sub

    ''' <summary>
    ''' ゴニオメータの角度測定軸をセットする2
    ''' </summary>
    ''' <param name="Angle">測定角度</param>
    ''' <param name="ThetaS">θS（省略時は測定角度の半分）</param>
    ''' <param name="Speed">移動スピード</param>
    Public Sub MoveGonio(ByVal Angle As String, Optional ByVal ThetaS As String = Nothing, Optional ByVal Speed As String = Nothing, Optional ByVal Check As Boolean = False)
        ' Takes the requested 2θ minus the configured offset and splits it evenly into θS and θD.
        ' With an offset of 0, Angle "40" gives 20 and 20.
        Dim Angle0 As Double = GetSystemValue("Machine.XRD.OffsetAngle", 0)
        Angle = CDbl(Angle) - Angle0
        Dim ThetaS_ As Double = CDbl(Angle) / 2
        Dim Angle0_ As Double = CDbl(Angle) / 2

        ' An omitted, empty or "0" θS keeps the even split. Otherwise θD absorbs the difference so
        ' that θS + θD stays equal to the angle. For example, 40 with θS 15 gives θD = 20 + (20 −
        ' 15) = 25.
        If Val(ThetaS) <> 0 Then
            Angle0_ += ThetaS_ - Val(ThetaS)
            ThetaS_ = CDbl(ThetaS)
        End If

        ' The variable names are swapped relative to the settings: MaxTheta holds
        ' Machine.XRD.MinAngle (default -5) and MinTheta holds Machine.XRD.MaxAngle (default 75).
        ' Both θS and θD must fall inside that range, or an exception is thrown.
        Dim MaxTheta As Double = GetSystemValue("Machine.XRD.MinAngle", -5)
        Dim MinTheta As Double = GetSystemValue("Machine.XRD.MaxAngle", 75)
        If RangeCheck(MaxTheta, ThetaS_, MinTheta) <> 0 Then Throw New Exception(MsgX("θSが範囲外です。" & ThetaS_))
        If RangeCheck(MaxTheta, Angle0_, MinTheta) <> 0 Then Throw New Exception(MsgX("θDが範囲外です。" & Angle0_))

        ' With Check True, this only validates. Otherwise it moves through the Double overload
        ' with OffsetFlag False, because the offset has already been subtracted above.
        If Not Check Then MoveGonio(ThetaS_, Angle0_, Speed)
    End Sub

    ''' <summary>
    ''' Marks the goniometer active before moving, so Dispose will park it.
    ''' </summary>
    Public Sub MoveGonio(ByVal Angle1 As Double, ByVal Angle2 As Double, Optional ByVal Speed As String = Nothing, Optional ByVal OffsetFlag As Boolean = False)
        ActiveGonio = True

        '2θ用のオフセット処理を行う
        Dim OffsetAngle As Double = GetSystemValue("Machine.XRD.OffsetAngle", 0)
        ' Each axis loses half the offset, so the sum (2θ) shifts by the full offset. For example,
        ' an offset of 0.2 takes 0.1 off each axis.
        If OffsetFlag Then
            Angle1 -= OffsetAngle / 2
            Angle2 -= OffsetAngle / 2
        End If

        DeviceXRD.MoveGonio(Angle1, Angle2, Speed)
    End Sub

    ''' <summary>
    ''' ゴニオメータの移動終了を判定する（終了していればFalse）
    ''' </summary>
    Public Function BusyGonio() As Boolean
        ' Same abort behaviour as BusyPole: a stop is sent, but the loop only ends through DoSleep
        ' throwing.
        If Abort() Then DeviceXRD.StopGonio()
        Return DeviceXRD.BusyGonio()
    End Function

    ''' <summary>
    ''' ゴニオメータの移動終了を待つ
    ''' </summary>
    Public Sub WaitGonio()
        ' Polls every 10 ms; DoSleep's exception on abort or device error ends the wait early.
        Do While Me.BusyGonio()
            Me.DoSleep(10 / 1000)
        Loop
    End Sub

    ''' <summary>
    ''' ゴニオメータを停止
    ''' </summary>
    Public Sub StopGonio()
        DeviceXRD.StopGonio()
    End Sub

    ''' <summary>
    ''' XRD測定（セルモード・回折角とプロファイルの生成を行う）
    ''' </summary>
    ''' <param name="XRD">測定するXRD</param>
    ''' <returns>異常があればTrue</returns>
    Public Function MeasureXRD(ByVal XRD As cXRD, ByVal Progress As cProgress) As Boolean
        With XRD
            'XRD測定セット
            .Angle.Clear()
            .Raw.Clear()
            .Graph.Clear()
            .Graph.Build()
            ' Every measure set's angles are first gathered into Angle, so the profile below is
            ' calculated over the complete range before any measurement starts.
            Dim MeasureSet As List(Of cMeasureXRD) = .MakeMeasure()
            Dim Profile As New List(Of Double)
            For Each m As cMeasureXRD In MeasureSet
                For i As Integer = 0 To m.Count() - 1
                    Dim A As Double = m.Angle(i)
                    .Angle.Add(A)
                Next
            Next

            'プロファイルを作成
            XRD.Graph.CalcProfile(Profile, Nothing, 1.2)

            ' 各セットは Angle と Raw を作り直すので、測り終えたセットの分を集めて最後に戻す
            Dim AllAngle As New List(Of Double), AllRaw As New List(Of Double)
            For Each m As cMeasureXRD In MeasureSet
                ' Step sets move point by point and count at each angle; every other move mode
                ' runs as a continuous scan.
                If m.Move = MoveModeXRDEnum.Step Then
                    Me.MeasureStepXRD(XRD, m, Progress)
                Else
                    Me.MeasureScanXRD(XRD, m, Progress)
                End If
                AllAngle.AddRange(.Angle) : AllRaw.AddRange(.Raw)
            Next
            .Angle.Clear() : .Angle.AddRange(AllAngle)
            .Raw.Clear() : .Raw.AddRange(AllRaw)
        End With

        ' Returns True whenever the sets finish without throwing.
        Return True
    End Function

    ''' <summary>
    ''' XRD測定（ステップ・角度指定が必要）
    ''' </summary>
    ''' <param name="XRD">測定するXRD</param>
    ''' <returns>異常があればTrue</returns>
    Public Function MeasureStepXRD(ByVal XRD As cXRD, ByVal Measure As cMeasureXRD, ByVal Progress As cProgressXRD) As Boolean
        ' MakeMeasureData rebuilds XRD.Angle and XRD.Raw as this set's grid, and the results are
        ' written into Raw by index.
        With XRD
            Dim Progress2 As cProgressXRD = Progress
            Dim Start As Double = Measure.Start
            Dim Stop_ As Double = Measure.Stop
            Dim Step_ As Double = Measure.Step
            Progress2.MakeMeasureData(XRD.Angle, XRD.Raw, Start, Stop_, Step_, True)
            ' The X-ray source and PHA are set while the goniometer travels to the start, and then
            ' the code waits for the move to finish.
            Progress2.MoveGonio(Measure.Start, Measure.ThetaS)
            Progress2.SetXG(Measure.Voltage, Measure.Current)
            Progress2.SetPHA(Measure.HighVoltage, Measure.PHALower, Measure.PHAWindow)
            Progress2.WaitGonio()

            'セット回数分だけ繰り返す
            For i As Integer = 0 To Measure.Count() - 1
                Dim Angle As Double = Measure.Angle(i)
                Progress2.MoveGonio(CStr(Angle), Measure.ThetaS)
                Progress2.WaitGonio()

                '測定ルーチン
                Dim SC As New cSC(Measure.FixTime, Measure.FixCount, SimulationSC.MeasureXRD, 0)
                SC.SimAngle = Angle
                Do While Progress2.ReadCounter(SC)
                    Progress2.DoSleep(10 / 1000)
                Loop
                ' The count is formatted to text and then stored back into the Double list, so Raw
                ' holds the rounded value that the status line also shows.
                Dim Value As String = spc.IntensityXRD.TextFormat(SC.Value)
                Progress2.Status(CSV(Angle & spc.AngleXRD.Unit, Value & spc.IntensityXRD.Unit))

                '測定値を返す
                XRD.Raw(i) = Value
                ' The graph is refreshed after every point.
                XRD.Graph.SetLimit()

                'データが壊されている場合に備え少し停止
                Me.DoSleep(10 / 1000)
            Next

            Progress2 = Nothing
        End With

        Return True
    End Function

    ''' <summary>
    ''' XRD測定（スキャン・FIFOに注意）
    ''' </summary>
    ''' <param name="XRD">測定するXRD</param>
    Public Sub MeasureScanXRD(ByVal XRD As cXRD, ByVal Measure As cMeasureXRD, ByVal Progress As cProgressXRD)
        With XRD
            Dim Progress2 As cProgressXRD = Progress

            Dim Start As Double = Measure.Start
            Dim Stop_ As Double = Measure.Stop
            Dim Step_ As Double = Measure.Step
            ' Builds this set's grid into XRD.Angle and XRD.Raw. The scan then moves to Start,
            ' applies PHA, waits, and only after that switches on the X-ray source.
            Progress2.MakeMeasureData(XRD.Angle, XRD.Raw, Start, Stop_, Step_, True)
            Progress2.MoveGonio(CStr(Start), Measure.ThetaS)
            Progress2.SetPHA(Measure.HighVoltage, Measure.PHALower, Measure.PHAWindow)
            Progress2.WaitGonio()
            Progress2.SetXG(Measure.Voltage, Measure.Current)

            Dim SC As New cSC(0, 0, SimulationSC.MeasureXRD, 0)
            ' The counter is read once with a zero-time counter object before the scan is started.
            Progress2.ReadCounter(SC)

            'カウンターのスキャン計測をスタート
            Progress2.StartScanSC(Step_ / 2, Measure.Speed)

            'ゴニョメータの移動ファイルにスピードを入れてスタート
            Progress2.MoveGonio(CStr(Stop_), Measure.ThetaS, Measure.Speed)

            Dim NowCount As Double = 0.0
            For i As Integer = 0 To XRD.Angle.Count - 1
                Do
                    'カウンターをセット
                    Progress2.BusyGonio()
                    SC.SimAngle = XRD.Angle(i)
                    Dim Value As Double = Progress2.GetScanSC(i, SC)

                    ' A value of -1 means point i is not available yet. Each point is waited for
                    ' in order, and the only other exit is DoSleep throwing.
                    If Value <> -1 Then
                        Dim Angle As Double = XRD.Angle(i)
                        Dim AngleText As String = XRD.Angle(i)
                        Dim Value2 As String = spc.IntensityXRD.TextFormat(Value)
                        Progress2.Status(CSV(AngleText & spc.AngleXRD.Unit, Value2 & spc.IntensityXRD.Unit))

                        'データ格納
                        XRD.Raw(i) = Value2

                        '適度にグラフを更新する
                        NowCount += 1
                        ' The graph and abort check run every 101 points. For example, 1001 points
                        ' give 9 such refreshes inside the loop.
                        If (NowCount > 100) Then
                            Progress2.DoSleep(0)
                            XRD.Graph.SetLimit()
                            NowCount = 0
                        End If

                        Exit Do
                    End If

                    '少し待つ
                    XRD.Graph.SetLimit()
                    ' Waits 1 ms before polling the same point again.
                    Progress2.DoSleep(1 / 1000)

                Loop While True
            Next

            ' Draws the final points that came after the last periodic refresh.
            XRD.Graph.SetLimit()
            Progress2 = Nothing
        End With
    End Sub

    ''' <summary>
    ''' 測定角度の計画書を作成し、角度点の数を返す
    ''' </summary>
    ''' <returns>角度点の数</returns>
    Public Function MakeMeasureDataCount(ByRef Start As Double, ByRef [Stop] As Double, ByRef [Step] As Double) As Integer
        ' Count is the number of whole steps that fit, plus one, and Stop is snapped back onto
        ' that grid. For example, Start 10, Stop 20.05 and Step 0.1 give Count 101 and Stop 20.0.
        ' A Stop on the grid stays (a floating-point quotient such as 3.9999999 counts as 4).
        ' A Step of zero makes CInt overflow. A Stop below Start gives zero or fewer points, so
        ' nothing is added.
        Dim Count As Integer = CInt(Math.Floor(([Stop] - Start) / [Step] + 0.000001) + 1)
        [Stop] = (Count - 1) * [Step] + Start
        ' By the time this limit is checked, the caller's Stop has already been snapped onto the
        ' grid.
        If Count > 100001 Then Throw New Exception(MsgX("データ個数は100001以下にしてください。現在:" & Count))
        Return Count
    End Function

    ''' <summary>
    ''' 測定角度の計画書を作成する
    ''' スキャン式のときはX,Y両方とも増加させる
    ''' </summary>
    ''' <param name="DataX">角度点のリスト</param>
    ''' <param name="DataY">強度、回折強度のリスト</param>
    Public Sub MakeMeasureData(ByVal DataX As List(Of Double), ByVal DataY As List(Of Double), ByRef Start As Double, ByRef [Stop] As Double, ByVal [Step] As Double, Optional ByVal Scan As Boolean = True)
        '点数分のデータを確保
        DataX.Clear()
        ' Both lists are cleared and refilled with one entry per grid point, so Angle and Raw
        ' always end up the same length.
        DataY.Clear()
        Dim Count As Integer = MakeMeasureDataCount(Start, [Stop], [Step])
        For i As Integer = 0 To Count - 1
            ' Each angle is formatted to six decimals and converted back, which removes
            ' accumulated floating-point noise. For example, Start 10, Step 0.1 and i = 3 give
            ' 10.3.
            DataX.Add(Format(i * [Step] + Start, "0.000000"))
            DataY.Add(0)
        Next

        'スキャン式のときは最初の点と最後の点を加える
        If Scan Then
            ' Start and Stop are ByRef, so in scan mode the caller receives bounds widened by half
            ' a step. For example, 10..20 with Step 0.1 becomes 9.95..20.05.
            Start -= [Step] / 2
            [Stop] += [Step] / 2
        End If
    End Sub

End Class
