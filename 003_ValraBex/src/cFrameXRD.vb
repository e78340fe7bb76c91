''' <summary>
''' XRD のタブ（解析画面、測定画面のプロファイル、XRD レシピの画面の基底）: プロファイル、
''' ピーク一覧、測定条件、解析・同定の条件のページ。
''' </summary>
Public Class cFrameXRD
    Inherits cFrame
    Public DataSPC As cDataSPC
    Public Spectrum As cSpectrum
    Public XRD As cXRD
    Public Profile As cXRDProfile3
    ''' <summary> 参照メニュー: HV、PHA をマスターの PHA レシピ（Recipe\PHA\Master.pha）から写す </summary>
    Public WithEvents ReferenceMenu As New cAction(MsgX("参照", "Reference"))
    Public WithEvents ReferenceHVMenu As New cAction(MsgX("マスターの HV", "Master HV"))
    Public WithEvents ReferencePHAMenu As New cAction(MsgX("マスターの PHA", "Master PHA"))
    Public HighVoltage, PHALower, PHAWindow, FixTime, FixCount As cAction

    Public Sub New(ByVal Name As String, ByVal Title As String, ByVal Control As Control, ByVal SizeX As Integer, ByVal SizeY As Integer, ByVal Resize As Boolean)
        MyBase.New(Name, Title, Control, SizeX, SizeY, Resize)
    End Sub

    ''' <summary>
    ''' 測定中のプロファイルだけ（MonitorXRD）。
    ''' </summary>
    Public Sub New(ByVal XRD As cXRD)
        MyBase.New("FrameXRD", "XRD")
        Me.XRD = XRD
        NewGraph()
    End Sub

    ''' <summary>
    ''' データの XRD のタブ。Active はピークの編集。
    ''' </summary>
    Public Sub New(ByVal XRD As cXRD, ByVal Spectrum As cSpectrum, ByVal DataSPC As cDataSPC, Optional ByVal Active As Boolean = True)
        MyBase.New("FrameXRD", IIf(Spectrum.XRD.Count = 1, "XRD", XRD.Name))
        Me.XRD = XRD
        Me.Spectrum = Spectrum
        Me.DataSPC = DataSPC
        NewGraph()
        With Page("Peak", MsgX("ピーク", "Peak")).Block(0).List(XRD.Peak, GetType(cPeakXRD), Nothing, 1, Active, 0)
            .Item(New cAccess(spc.HKL, Nothing, "Memo"))
            .Item(New cAccess(spc.Theta2XRD, Nothing, "DataX"))
            .Item(New cAccess(spc.ValueD, Nothing, "Value"))
            .Item(New cAccess(spc.IntensityXRD, Nothing, "DataY"))
            .Item(New cAccess(spc.RatioXRD, Nothing, "Ratio"))
            .Item(New cAccess(spc.WidthXRD, Nothing, "Width"))
            .Item(New cAccess(spc.IntensityXRD, MsgX("積分強度", "Integral"), "Integral"))
        End With
        NewMeasure(XRD, False, False)
        NewAnalysis()
    End Sub

    Private Sub NewGraph()
        Profile = New cXRDProfile3(Nothing, XRD, XRD.Name)
        Profile.GraphView.Graph = XRD.Graph
        ' 軸の表題・書式: 2θ と強度
        Profile.ScaleX = spc.Theta2XRD
        Profile.ScaleY = spc.IntensityXRD
        Page("Profile", MsgX("プロファイル", "Profile")).AddControl(Profile.GraphView)
    End Sub

    ''' <summary>
    ''' 測定条件のページ（最初の測定）。読むだけの時は HV と PHA も示す。
    ''' </summary>
    Public Sub NewMeasure(ByVal XRD As cXRD, ByVal Active As Boolean, ByVal Reference As Boolean)
        Me.XRD = XRD
        Dim Measure As cMeasureXRD = XRD.Measure(0)
        With Page("Measure", MsgX("測定条件", "Measure"))
            With .Block(0)
                With .Panel(0.5)
                    .Item(Measure, spc.StartThetaXRD, ItemBoxStyle.Normal, Active)
                    .Item(Measure, spc.StopThetaXRD, ItemBoxStyle.Normal, Active)
                    .Item(Measure, spc.StepThetaXRD, ItemBoxStyle.Normal, Active)
                    .Item(Measure, spc.VoltageXRD, ItemBoxStyle.Normal, Active)
                    .Item(Measure, spc.CurrentXRD, ItemBoxStyle.Normal, Active)
                End With
                With .Panel(0.5)
                    .Item(Measure, spc.MoveModeXRD, ItemBoxStyle.Normal, Active)
                    .Item(Measure, spc.MoveSpeedXRD, ItemBoxStyle.Normal, Active)
                    FixTime = .Item(Measure, spc.FixTimeXRD, ItemBoxStyle.Normal, Active)
                    FixCount = .Item(Measure, spc.FixCountXRD, ItemBoxStyle.Normal, Active)
                    If Not Active Or Reference Then
                        HighVoltage = .Item(Measure, spc.HighVoltage, ItemBoxStyle.Normal, Active)
                        PHALower = .Item(Measure, spc.PHALower, ItemBoxStyle.Normal, Active)
                        PHAWindow = .Item(Measure, spc.PHAWindow, ItemBoxStyle.Normal, Active)
                    End If
                End With
            End With
            With .Block(0)
                With .Panel(0.5)
                    .Item(Measure, spc.ThetaSAngleXRD, ItemBoxStyle.Normal, Active)
                End With
                With .Panel(0.5)
                    .Item(Measure, spc.DSlitXRD, ItemBoxStyle.Normal, Active)
                    .Item(Measure, spc.SSlitXRD, ItemBoxStyle.Normal, Active)
                    .Item(Measure, spc.RSlitXRD, ItemBoxStyle.Normal, Active)
                End With
            End With
        End With
    End Sub

    ''' <summary>
    ''' 解析条件と同定条件のページ（それぞれのレシピを選ぶ・編集する）。
    ''' </summary>
    Public Sub NewAnalysis()
        Page(New cTabRecipe(XRD, "Analysis", GetType(cAnalysisXRD)))
        Page(New cTabRecipe(XRD, "Identify", GetType(cIdentifyXRD)))
    End Sub

    Private Sub ReferenceHVMenu_Action() Handles ReferenceHVMenu.Action
        Dim Master As cMeasureXRD = cRecipePHA.LoadMasterRecipePHA().Spectrum.XRD(0).Measure(0)
        SetReference(HighVoltage, Master.HighVoltage)
    End Sub

    Private Sub ReferencePHAMenu_Action() Handles ReferencePHAMenu.Action
        Dim Master As cMeasureXRD = cRecipePHA.LoadMasterRecipePHA().Spectrum.XRD(0).Measure(0)
        SetReference(PHALower, Master.PHALower)
        SetReference(PHAWindow, Master.PHAWindow)
    End Sub

    ''' <summary>
    ''' 項目のデータ（最初の XRD の最初の測定）のメンバーを書き換え、項目に読み直させる。
    ''' </summary>
    Private Sub SetReference(ByVal Item As cAction, ByVal Value As String)
        If isNothing(Item) Then Exit Sub
        SetMember(DataSPC.Spectrum.XRD(0).Measure(0), Item.Access.Name, Value)
        ControlUpdate()
        ControlTouch()
    End Sub
End Class
