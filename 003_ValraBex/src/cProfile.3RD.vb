''' <summary>
''' この版の画面が呼ぶ cProfile の名前（ValraBex.exe の cProfile を共に使う）: グラフビューからの
''' 作り方、描画・マーカー・範囲ドラッグ・表示範囲の変更の知らせ、描くデータ。
''' </summary>
Partial Public Class cProfile
    Public Event Draw(ByVal Canvas As cCanvas, ByVal Graph As cGraph)
    Public Event DrawMarker(ByVal Canvas As cCanvas, ByVal Graph As cGraph)
    Public Event GraphDrag(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
    Public Event ChangeGraph()
    Public Event Marker(ByVal Canvas As cCanvas, ByVal Graph As cGraph, ByVal px As Double, ByVal py As Double)
    Public DataName As String
    Public DataX, DataY As List(Of Double)
    ''' <summary> マウスがグラフの枠の中にある </summary>
    Public InOut As Boolean
    ''' <summary> 上端の余白の倍率（cXRFProfile2.SetGraph2） </summary>
    Public ScaleOffset As Double = 1
    ''' <summary> X 軸の目盛りの間隔（EXM のグループ測定が決める） </summary>
    Public AxisStepX As Integer

    ''' <summary> 重ねたグラフを分けて描く（cXRDGraph2 の二段表示） </summary>
    Public SeparateMode As Boolean
    ''' <summary> マーカーの色 </summary>
    Public MarkerColor As Color = Color.Blue
    ''' <summary> CSV 保存のボタン（SetCSVButton の処理を呼ぶ）。有効・無効は CSVButton に写る。 </summary>
    Public WithEvents ToolCSV As New ToolStripButton With {.DisplayStyle = ToolStripItemDisplayStyle.Image}
    Private CSVSave As EventHandler

    ''' <summary>
    ''' CSV 保存の処理をグラフのメニュー（CSVButton）とボタン（ToolCSV）に付ける。
    ''' </summary>
    Public Sub SetCSVButton(Optional ByVal Save As EventHandler = Nothing)
        CSVSave = Save
        ToolCSV.Text = CSVButton.Access.Title
        If isObject(CSVButton.Access.Image) Then ToolCSV.Image = CSVButton.Access.Image.Bitmap
        CSVButton.Visible = isObject(Save)
    End Sub

    Private Sub CSVButton_Action3() Handles CSVButton.Action
        If isObject(CSVSave) And ToolCSV.Enabled Then CSVSave(Me, EventArgs.Empty)
    End Sub

    Private Sub ToolCSV_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolCSV.Click
        If isObject(CSVSave) Then CSVSave(Me, EventArgs.Empty)
    End Sub

    Private Sub ToolCSV_EnabledChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ToolCSV.EnabledChanged
        CSVButton.Active = ToolCSV.Enabled
    End Sub

    ''' <summary>
    ''' ピークの印: ピーク位置の縦線とその面指数（Memo）を、試料の色で描く。
    ''' </summary>
    Public Sub DrawMarker2(ByVal Peak As cPeakXRD, ByVal Canvas As cCanvas, ByVal Graph As cGraph, ByVal Color As Color)
        Dim X As Double = Val(Peak.DataX)
        If X < Graph.GraphX1 Or X > Graph.GraphX2 Then Exit Sub
        Dim Code As New cColor(ConvColor(Color))
        Graph.DrawLine(Canvas, New List(Of Double) From {X, X}, New List(Of Double) From {Graph.GraphY1, Graph.GraphY2}, Code)
        If Peak.Memo <> "" Then Graph.Text(Canvas, Peak.Memo, X, Graph.GraphY2, Code)
    End Sub

    ''' <summary>
    ''' グラフビュー（画面のグラフの欄）に描くプロファイル。
    ''' </summary>
    Public Sub New(ByVal View As cGraphView, ByVal Data As Object)
        Me.New(View.Graph, View)
        GraphView = View
    End Sub

    ''' <summary> プロファイルを描くグラフの欄（画面に置く部品） </summary>
    Public GraphView As cGraphView

    Public Property ScaleXAccess As cAccess
        Get
            Return ScaleX
        End Get
        Set(ByVal Value As cAccess)
            ScaleX = Value
        End Set
    End Property

    Public Property ScaleYAccess As cAccess
        Get
            Return ScaleY
        End Get
        Set(ByVal Value As cAccess)
            ScaleY = Value
        End Set
    End Property

    ''' <summary>
    ''' X の表示範囲を別のグラフに揃える。
    ''' </summary>
    Public Sub SetGraphX(ByVal Graph As cGraph)
        SetGraphX(Graph.GraphX1, Graph.GraphX2)
    End Sub

    ''' <summary>
    ''' ビューの描画: 枠の内側のキャンバス（Setup）で Draw を知らせる。
    ''' </summary>
    Private Sub Graph_Draw(ByVal Canvas As cCanvas) Handles Graph.Draw
        Me.Canvas = Setup(Canvas)
        RaiseEvent Draw(Me.Canvas, Graph)
    End Sub

    Private Sub Graph_DrawMarker(ByVal Canvas As cCanvas) Handles Graph.DrawMarker
        RaiseEvent DrawMarker(Canvas, Graph)
    End Sub

    Private Sub View_Mouse3(ByVal px As Integer, ByVal py As Integer, ByVal InOut As Boolean) Handles View.Mouse
        Me.InOut = InOut
    End Sub

    Private Sub Graph_Update() Handles Graph.UpdateEvent
        RaiseEvent ChangeGraph()
    End Sub

    ''' <summary>
    ''' 範囲のドラッグが終わった時、選んだ範囲（カーソル）を知らせる。
    ''' </summary>
    Private Sub View_DragEnd3(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer) Handles View.DragEnd
        If isCursor() Then RaiseEvent GraphDrag(CursorX1, CursorY1, CursorX2, CursorY2)
    End Sub

    ''' <summary>
    ''' 左クリックの位置（マーカーを置く位置）を知らせる。
    ''' </summary>
    Private Sub View_ClickD3(ByVal px As Integer, ByVal py As Integer, ByVal Button As MouseButtons) Handles View.ClickD
        If isObject(Canvas) And Button = MouseButtons.Left Then RaiseEvent Marker(Canvas, Graph, Graph.MouseX(Canvas, px - Canvas.AreaX1), Graph.MouseY(Canvas, py - Canvas.AreaY1))
    End Sub
End Class
