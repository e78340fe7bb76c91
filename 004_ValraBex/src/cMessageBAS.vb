''' <summary>
''' Gathers the program's dialog, status and label texts as public String fields that callers read
''' directly. Each field is set once, in declaration order, when a cMessageBAS is created. Some
''' fields are plain Japanese literals. The rest hold whatever Basic.MsgX returns for a Japanese
''' text plus either an English text or Nothing, so each result is fixed at construction and later
''' MsgX calls do not alter an existing instance. errUseMachine and errUseDevice hold the same
''' literal, and errFileNameString doubles its quote character to embed one.
''' </summary>
Public Class cMessageBAS

    Public errUseMachine As String = "装置は使用中です。"

    Public InfoClose As String = "終了処理"
    Public ErrMasterFile As String = "Masterファイルがありません。"


    '------------------------------------------
    '  ガイドライン
    '------------------------------------------
    Public CopyMouseX As String = "X軸値をコピー"
    Public CopyMouseY As String = "Y軸値をコピー"
    Public CopyMouseWidthX As String = "X軸幅をコピー"
    Public CopyMouseWidthY As String = "Y軸幅をコピー"
    Public CopyMouseRangeX As String = "X軸領域をコピー"
    Public CopyMouseRangeY As String = "Y軸領域をコピー"

#Region "質問"
    'ウィンドウ閉じるとき
    Public askDataSave As String = "データを保存しますか？"

    Public errUseDevice As String = "装置は使用中です。"

    Public StartProcess As String = "処理開始"

    '以下は共通
    Public errFileNameString As String = "ファイル名に   \ / : * ? "" < > | .    の文字は使えません。"
    Public errFileString As String = "ファイル名にこれらの文字は使えません。"
    Public errListZero As String = "表が０個です。"
    Public FileOpen As String = "ファイルを開く"
    Public FileSave As String = "ファイルを保存"
    Public FileTool As String = "ツールコマンド"


    '繰り返し測定         
    Public AskRepeatMeasure As String = "繰り返し数を入力してください。"
    Public RepeatMeasure As String = "繰り返し測定"

    'grpMes
    Public MeasureSample As String = "サンプル測定"
    Public MeasureRandam As String = "ランダム測定"


    '条件設定
    Public PHARecipe As String = Basic.MsgX("PHA条件", Nothing)

    '手動測定
    Public errCloseSampleDoor As String = "試料扉が開いています。"

    '計測機
    Public Angle1 As String = "θS軸"
    Public Angle2 As String = "θD軸"
    Public PoleA As String = "α軸"
    Public PoleB As String = "β軸"
    Public errPulseMotorLimitM As String = "下限リミットに到達しています。"
    Public errPulseMotorLimitP As String = "上限リミットに到達しています。"

    Public errPanel13RD As String = "扉１が開いています。"
    Public errPanel23RD As String = "左扉が開いています。"
    Public errPanel33RD As String = "右扉が開いています。"
    Public errPanel43RD As String = "扉４が開いています。"
    Public errXGError3RD As String = "XGにエラーが発生しています。"
    Public errEMButton3RD As String = "非常停止ボタンが押されています。"
    Public errTempCheck3RD As String = "水温が異常です。"
    Public errFlowCheck3RD As String = "流量が異常です。"
    Public errSampleLock3RD As String = "試料台引出ドアが開いています。"
    Public errXrayMonitor3RD As String = "X線出力が異常です。"

    Public ReadyMeasure As String = "測定準備をしています。"

    Public ingXRayOn As String = "X線をONにしています。"
    Public ingXRayOff As String = "X線をOFFにしています。"

    Public processDelete As String = "削除処理"
    '条件設定
    Public processLoad As String = "読込処理"

    Public processSave As String = "保存処理"
    Public processRegister As String = "登録処理"
    Public SaveCalibAxisXRD As String = "この校正値を装置に登録します。"


    Public UnlockInterlock As String = "インターロックを解除します。扉を開けてもX線が出るようになります。注意して作業してください"
    Public BusyMachine As String = "装置の準備をしています。"

    '実験室用ソフト

    Public errCommunication As String = "通信エラーが発生しました。"

    Public OpenDialogTitle As String = "ロードするファイル名を指定してください。"
    Public SaveDialogTitle As String = "セーブするファイル名を指定してください。"

    Public comFileLoad As String = "ファイルをロードします。"
    Public comFileSave As String = "ファイルをセーブします。"

    Public errFileName As String = "ファイル名が間違っています。"
    Public errNotMachineBoard As String = "ボードが接続されていません。"

    Public StopEMButton As String = "非常停止"
    Public StopXGError As String = "高圧電源エラー"
    Public StopXGFlow As String = "冷却流量：流量不足"
    Public StopXGTemp As String = "冷却水温度：温度異常"
    Public StopPanel As String = "扉が開いています"

    Public ErrorVoltMin As String = "電圧が低いです。"
    Public ErrorVoltMax As String = "電圧が高いです。"
    Public ErrorCurrMin As String = "電流が低いです。"
    Public ErrorCurrMax As String = "電流が高いです。"
    Public ErrorPower As String = "電圧*電流を電力以下にしてください。"
    Public errorXGCode As String = "XGの設定が違います。(DipSWとIniファイル)"

    '------------------------------------------
    ' 測定解析条件
    ' Analysis Condition
    '------------------------------------------
    Public err_AnaslysisXRF_Element As String = "解析元素がありません。"
    ' DataItem
    Public Tool As String = "ツール"


    ' Recipe
    Public errRecipeNotFound As String = "レシピが見つかりません"
    Public errExistRecipeFile As String = "条件ファイルが見つかりません"
    Public errExistPHARecipeFile As String = "PHA条件ファイルが見つかりません"

    Public askFileDelete As String = Basic.MsgX("ファイルを削除します。よろしいですか？", "Then delete the file. Are you sure?")

    Public InputDulicateName As String = Basic.MsgX("複写する名前を入力してください。", "Please enter the name you want to copy.")
    Public InputRenameName As String = Basic.MsgX("変更する名前を入力してください。", "Please enter the name you want to change.")
    Public InputMakeNameTitle As String = Basic.MsgX("作成する名前を入力してください。", "Please enter the name you want to create.")

    Public AskUpdateSave As String = Basic.MsgX("変更されています。保存しますか？", Nothing)
    Public AskProcessStart As String = Basic.MsgX("処理を開始しますか？", Nothing)
    Public AskProcessStop As String = Basic.MsgX("処理を停止しますか？", Nothing)

    Public InputText As String = Basic.MsgX("入力してください", Nothing)

    Public Initialize As String = Basic.MsgX("初期化", Nothing)
    Public AskInitialize As String = Basic.MsgX("装置の初期化を行いますか？", Nothing)
    Public errAnalysisCertify_NotElementName As String = Basic.MsgX("元素名が間違っています。", Nothing)
    Public errAnalysisCertify_DoubleBaseElement As String = Basic.MsgX("ベース元素名が重複しています。", Nothing)
    Public errAnalysisCertify_DoubleElement As String = Basic.MsgX("元素名が重複しています。", Nothing)
    Public errAnalysisCertify_BaseValueRangeOut As String = Basic.MsgX("ベース元素の値が異常です。", Nothing)

    Public errNullItem As String = Basic.MsgX("項目がありません。", Nothing)
    Public errDuplicateItem As String = Basic.MsgX("項目が重複しています。", Nothing)
    Public errDataBaseLoad As String = Basic.MsgX("データがありません（所定の位置にありません）。", Nothing)

    Public AskSave As String = Basic.MsgX("保存しますか？", Nothing)
    Public ErrorNotXRF As String = Basic.MsgX("測定条件がありません。", Nothing)


    Public AskNew As String = Basic.MsgX("新規作成を行いますか?", Nothing)

    Public inpMaintenancePassword As String = Basic.MsgX("メンテナンスモードに入ります。パスワードを入力してください。", Nothing)
    Public inpEngineerPassword As String = Basic.MsgX("エンジニアモードに入ります。パスワードを入力してください。", Nothing)
    Public inpOperatorPassword As String = Basic.MsgX("オペレータモードに入ります。パスワードを入力してください。", Nothing)
    Public errPassword As String = Basic.MsgX("パスワードエラーです。", Nothing)


    Public reqSampleChange As String = Basic.MsgX("試料を置き直してください。", Nothing)
    Public reqCloseDoor As String = Basic.MsgX("試料扉を閉じてください。", Nothing)
    Public askPutSampleChange As String = Basic.MsgX("試料を置き直してください。測定をつづけますか？", Nothing)


    Public PreMeasure As String = Basic.MsgX("予備測定", Nothing)
    Public MainMeasure As String = Basic.MsgX("本測定", Nothing)
    Public Measure As String = Basic.MsgX("測定中", Nothing)


    Public askXGAging As String = Basic.MsgX("前回の起動から数日が経過しています。XGエージングを行いますか？", Nothing)
    Public askXGAgingStart As String = Basic.MsgX("XGエージングを行いますか？", Nothing)
    Public XGAging As String = Basic.MsgX("XGエージング", Nothing)

    Public AskRegisterCalibrationValue As String = Basic.MsgX("この校正値をシステムに登録しますか？", Nothing)
    Public ErrRangeXG As String = Basic.MsgX("電圧、電流が範囲外です。", Nothing)

    Public AskEnergyCalibration As String = Basic.MsgX("エネルギー校正を行いますか？", Nothing)
    Public AskComRetry As String = Basic.MsgX("通信エラーです。リトライしますか？Noでプログラムを終了します。", Nothing)

    Public InputGroupName As String = Basic.MsgX("新規のグループ名を入力してください。", Nothing)
    Public CreateGroup As String = Basic.MsgX("グループ作成", Nothing)
    Public ErrorGroupName As String = Basic.MsgX("このグループ名はすでに存在します。", Nothing)

    Public AskControlMeasure As String = Basic.MsgX("管理測定を行います。管理試料を装置にセットして、「はい」をクリックしてください。", Nothing)

    Public errEmptySampleName As String = Basic.MsgX("サンプル名が空です。", Nothing)

    Public Processing As String = Basic.MsgX("処理中...", Nothing)
    Public AskStop As String = Basic.MsgX("停止しますか？", Nothing)
    Public AskEnd As String = Basic.MsgX("終了しますか？", Nothing)
    Public SameValue As String = Basic.MsgX("同一の値です。", Nothing)
    Public FileNotFound As String = Basic.MsgX("ファイルが見つかりません。", Nothing)
    Public AskEdit As String = Basic.MsgX("編集しますか？", Nothing)
    Public AskFileOverwrite As String = Basic.MsgX("ファイルが存在します。上書きしますか？", Nothing)
    Public InputLoadFileName As String = Basic.MsgX("ロードファイル名を入力してください", Nothing)
    Public InputSaveFileName As String = Basic.MsgX("セーブファイル名を入力してください", Nothing)
    Public errNothingTab As String = Basic.MsgX("データタブがありません。", Nothing)

    Public XRFAutoAlDetect As String = Basic.MsgX("試料をAlベースと判断しました。測定を継続しますか？", Nothing)
    Public CloseCover As String = Basic.MsgX("試料カバーを閉じてください。", Nothing)
    Public MachineOffline As String = Basic.MsgX("装置オフラインモードです。（装置の電源がOFFです）", Nothing)

    Public AskPrintout As String = Basic.MsgX("印刷を行います。よろしいですか？", Nothing)
    Public InputMarkerMemo As String = Basic.MsgX("マーカーのメモを入力してください。", Nothing)
    Public InputMarkerTitle As String = Basic.MsgX("マーカーのタイトルを入力してください。", Nothing)

    Public ErrorExistFolder As String = Basic.MsgX("このフォルダーはすでに存在します。", Nothing)
    Public ErrorFileLock As String = Basic.MsgX("ファイルのロックがかかっていて書き込みできません。", Nothing)


#End Region

    Public AskDelete As String = Basic.MsgX("削除しますか？", Nothing)

    Public NotBooleanValue As String = Basic.MsgX("理論値(True,False)ではありません。", Nothing)
    Public NotNumericalValue As String = Basic.MsgX("数値ではありません", Nothing)
    Public SmallValue As String = Basic.MsgX("値が小さいです", Nothing)
    Public BigValue As String = Basic.MsgX("値が大きいです", Nothing)

    Public OK As String = "OK"
    Public Cancel As String = "Cancel"
    Public Clear As String = "Clear"
    Public Apply As String = "Apply"
    Public [Stop] As String = "Stop"

    Public [Error] As String = Basic.MsgX("エラー", "Error")
    Public [Select] As String = Basic.MsgX("選択してください。", "Select")
    Public Information As String = Basic.MsgX("情報", "Information")
    Public askRegistry As String = "この情報を登録しますか？"


    Public SqueezeName As String = Basic.MsgX("項目", Nothing)
    Public SqueezeInput As String = Basic.MsgX("入力", Nothing)
    Public SqueezeSelect As String = Basic.MsgX("選択", Nothing)

    ' PeakPicker
    Public PeakNet As String = Basic.MsgX("強度(Net)", Nothing)
    Public PeakBG As String = Basic.MsgX("強度(BG)", Nothing)
    Public Candidate As String = Basic.MsgX("候補", Nothing)
    Public Score As String = Basic.MsgX("スコア", Nothing)


    'サンプル登録
    Public Recipe As String = Basic.MsgX("レシピ", Nothing)
    Public Sample As String = Basic.MsgX("サンプル名", Nothing)
    Public Comment As String = Basic.MsgX("コメント", Nothing)

    Public IndexNumber As String = Basic.MsgX("測定番号", Nothing)
    Public DateTime As String = Basic.MsgX("測定日時", Nothing)

    Public GroupName As String = Basic.MsgX("グループ名", Nothing)
    Public RecipeName As String = Basic.MsgX("解析レシピ名", Nothing)
    Public Judge As String = Basic.MsgX("判定", Nothing)

    Public Identify As String = Basic.MsgX("種別", Nothing)
    Public ResultName As String = Basic.MsgX("名前", Nothing)
    Public ResultElement As String = Basic.MsgX("元素", Nothing)
    Public ResultValue As String = Basic.MsgX("値", Nothing)
    Public ResultUnit As String = Basic.MsgX("単位", Nothing)
    Public ResultSigma As String = Basic.MsgX("誤差", Nothing)
    Public ResultJudge As String = Basic.MsgX("判定", Nothing)
    Public ResultJudgeStandard As String = Basic.MsgX("判定基準", Nothing)
    Public ResultComment As String = Basic.MsgX("記事", Nothing)

    ' Dialog
    Public DialogNameLabel As String = Basic.MsgX("ファイル名", "File Name")

    ' MainMenu
    Public SpecialMenu As String = Basic.MsgX("特殊", "Special")
    Public EnginnerMode As String = Basic.MsgX("エンジニアモード", "Enginner Mode")
    Public OperatorMode As String = Basic.MsgX("オペレータモード", "Operator Mode")

    '------------------------------------------
    ' リスト系
    '------------------------------------------
    Public ListClear As String = Basic.MsgX("リストクリア", "Clear List")
    Public ListSave As String = Basic.MsgX("リストセーブ", "Save List")
    Public Number As String = Basic.MsgX("番号", Nothing)
    Public FileName As String = Basic.MsgX("ファイル名", Nothing)
    Public CorrelationCoefficient As String = Basic.MsgX("相関係数", Nothing)

    '------------------------------------------
    ' プリント関係
    '------------------------------------------
    Public PrintTitle As String = Basic.MsgX("    蛍光X線分析　結果報告書", Nothing)
    Public PrintGroupTitle As String = Basic.MsgX("グループ設定", Nothing)
    Public PrintMeasureTitle As String = Basic.MsgX("測定条件", Nothing)
    Public PrintPictureTitle As String = Basic.MsgX("カメラ イメージ", Nothing)
    Public PrintCustomTitle As String = Basic.MsgX("管理項目", Nothing)
    Public PrintResultTitle As String = Basic.MsgX("解析結果", Nothing)
    Public PrintSampleTitle As String = Basic.MsgX("サンプル", Nothing)
    Public PrintVoltage As String = Basic.MsgX("管電圧", Nothing)
    Public PrintCurrent As String = Basic.MsgX("管電流", Nothing)
    Public PrintTime As String = Basic.MsgX("測定時間", Nothing)
    Public PrintDeadRate As String = Basic.MsgX("無効率", Nothing)
    Public TotalResult As String = Basic.MsgX("総合判定", Nothing)
    Public MachineName As String = Basic.MsgX("装置名", Nothing)
    Public MachineValue As String = Basic.MsgX("XEM-A2000(E&M)", Nothing)
    Public PrintDateTitle As String = Basic.MsgX("印刷日時:", Nothing)


    Public InputElement As String = Basic.MsgX("元素指定", "Input Element(Single)")
    Public InputOrderElement As String = Basic.MsgX("元素順番指定", "Input Element(Order)")
    Public InputMultiElement As String = Basic.MsgX("元素複数指定", "Input Element(Multi)")

    Public StandardSpectrum As String = Basic.MsgX("基準スペクトル", Nothing)
    Public ReferenceSpectrum As String = Basic.MsgX("参照スペクトル", Nothing)
    Public SubSpectrum As String = Basic.MsgX("差分スペクトル", Nothing)
    Public Spectrum As String = Basic.MsgX("スペクトル", Nothing)

    Public Squeeze As String = Basic.MsgX("絞り込み", Nothing)


End Class
