''' <summary>
''' 走査の画面（CalibrationXRD, MeasurePHA, MeasureHV の共通の形）: 名前バー、条件の欄、
''' プロファイルの欄、開始・停止・登録のボタンと結果の表示。データの点（DataX, DataY）と
''' 結果の位置（ResultX）をプロファイルに描く。
''' </summary>
Public Class ScanForm
    Inherits Form
    Public WithEvents Master As cMaster
    Public NameStrip As New ToolStrip With {.Dock = DockStyle.Top}
    Public MainPanel As New Panel With {.Dock = DockStyle.Left, .Width = 280}
    Public ProfilePanel As New Panel With {.Dock = DockStyle.Fill}
    Public WithEvents StartButton As New Button With {.Text = "開始", .Width = 90}
    Public WithEvents StopButton As New Button With {.Text = "停止", .Width = 90, .Enabled = False}
    Public WithEvents RegistryButton As New Button With {.Text = "登録", .Width = 90, .Enabled = False}
    Public ResultBox As New Label With {.AutoSize = True, .Padding = New Padding(0, 8, 0, 0)}
    Public MainFrame, ProfileFrame As cFrame
    Public WithEvents Profile As cProfile
    Public DataX, DataY As List(Of Double)
    Public ResultX As Double = Double.NaN

    Public Sub New(ByVal Title As String)
        Text = Title
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(800, 440)
        Dim Buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 36}
        Buttons.Controls.AddRange({StartButton, StopButton, RegistryButton, ResultBox})
        Controls.AddRange({ProfilePanel, MainPanel, Buttons, NameStrip})
    End Sub

    ''' <summary>
    ''' 名前バーに Data を載せる（Build で条件の欄とプロファイルを作る）。
    ''' </summary>
    Public Sub SetData(ByVal Type As Type, ByVal Data As cData)
        Master = Program.NewMaster(Me, Type)
        Master.SetNameBar(NameStrip, Data, Nothing, False, False, True)
    End Sub

    ''' <summary>
    ''' プロファイルの欄: X 軸 ScaleX、強度の Y 軸で DataX, DataY を描く。
    ''' </summary>
    Public Sub NewProfile(ByVal Graph As cGraph, ByVal ScaleX As cAccess, ByVal DataX As List(Of Double), ByVal DataY As List(Of Double))
        Me.DataX = DataX
        Me.DataY = DataY
        ProfileFrame = Master.NewFrame(ProfileFrame, ProfilePanel)
        Profile = New cProfile(ProfileFrame.Page().Block(0).Graph(Graph, 1.0), Nothing)
        Profile.ScaleXAccess = ScaleX
        Profile.ScaleYAccess = spc.IntensityXRD
    End Sub

    ''' <summary>
    ''' 計数器で FixTime 秒数えた cps。
    ''' </summary>
    Public Function Count(ByVal Progress As cProgressXRD, ByVal FixTime As String, ByVal Simulation As SimulationSC) As Double
        Dim SC As New cSC(FixTime, 0, Simulation, 0.0)
        Do While Progress.ReadCounter(SC)
            Progress.DoSleep(0.01)
        Loop
        Return SC.Value
    End Function

    ''' <summary>
    ''' i 番目の点の強度を置き、状態の欄に示して描き直す。
    ''' </summary>
    Public Sub SetPoint(ByVal Progress As cProgressXRD, ByVal i As Integer, ByVal Value As Double)
        DataY(i) = Value
        Progress.Status(CSV(DataX(i) & Profile.ScaleXAccess.Unit, spc.IntensityXRD.TextFormat(Value) & spc.IntensityXRD.Unit))
        Profile.Graph.CalcProfile(DataX, DataY, 1.2)
        Profile.Graph.SetLimit()
    End Sub

    ''' <summary>
    ''' 最も高い点の番号（同じ高さなら最初の点）。
    ''' </summary>
    Public Function PeakIndex() As Integer
        Dim Index As Integer
        For i As Integer = 1 To DataY.Count - 1
            If DataY(Index) < DataY(i) Then Index = i
        Next
        Return Index
    End Function

    Private Sub Profile_Draw(ByVal Canvas As cCanvas, ByVal Graph As cGraph) Handles Profile.Draw
        Profile.DrawFrame(Canvas, ScaleStyle.Scale, ScaleStyle.Scale)
        Graph.DrawLine(Canvas, DataX, DataY, Nothing, False)
    End Sub

    Private Sub Profile_DrawMarker(ByVal Canvas As cCanvas, ByVal Graph As cGraph) Handles Profile.DrawMarker
        If Not Double.IsNaN(ResultX) Then Graph.LineY(Canvas, ResultX, ColorBlue)
    End Sub
End Class
