''' <summary>
''' Places an upper graph, a lower difference graph and an optional side shift bar inside a host
''' panel, draws a second XRD dataset over the first with a vertical offset, and plots their
''' point-by-point difference below. SetData loads the datasets and fits a Y ratio for the shift
''' bar, then calls Build, which works out the offset and the differences; picking a new shift
''' percentage runs Build again. DataY2 holds the second curve already offset, and SubData holds the
''' unshifted differences. The draw handlers and CSVSave read both, so Build or AddData must fill
''' them first.
''' </summary>
Public Class cXRDGraph2

	'-------------------------------------------------------------------------------
	'メンバー
	'-------------------------------------------------------------------------------
	'オブジェクト
	Public Data1 As cXRD						'データ1
	Public Data2 As cXRD						'データ2
	Public Index As Integer = -1
	'内部

	Public WithEvents Panel0 As Panel			'移動用パネル
	Public WithEvents Panel1 As New Panel		'上グラフ配置用
	Public WithEvents Panel2 As New Panel		'下グラフ配置用
	Public WithEvents Panel3 As New TRDShiftGraph	'シフトバー

	Public WithEvents Graph1 As cXRDProfile3	'グラフ
	Public WithEvents Graph2 As cProfile		'グラフ
	''' <summary>
	''' Values as drawn: each Data2 Y value plus Graph1.GraphY1, which Build sets to zero or to a
	''' negative offset.
	''' </summary>
	Public DataY2 As List(Of Double)			'データY2のKcpsデータ
	Public Shift As Double
	Public WithEvents ToolShift As New ToolStripComboBox

	''' <summary>
	''' Data1 Y minus Data2 Y at each index, without the offset; it is plotted in the lower graph
	''' and saved as the last CSV column.
	''' </summary>
	Public SubData As New List(Of Double)
	''' <summary>
	''' Multiplies the shift offset in Build and sets the step size in CalcSubData; values below 1
	''' count as 1 in Build.
	''' </summary>
	Public StageCount As Integer
	Public ShiftMode As Boolean = True

	'-------------------------------------------------------------------------------
	'画面
	'-------------------------------------------------------------------------------
	'*******************************************************************************
	'*	コンストラクタ
	'*******************************************************************************
	Sub New(ByVal Panel0 As Panel)
		Dim buf() As String ' v01.30

		Me.Panel0 = Panel0
		Me.Panel0.Controls.Add(Panel1)
		Me.Panel0.Controls.Add(Panel2)
		Me.Panel0.Controls.Add(Panel3)
		pnlGraph_Resize(Nothing, Nothing)

		Graph1 = New cXRDProfile3(Panel1, "")
		Graph2 = New cProfile(New cGraphView(New cGraph, 1.0), Nothing)
		Panel3.Graph = Graph1
		Panel3.Graph0 = Me

		With ToolShift
			' With the default table, index 1 is "5", so Shift starts at 0.05; a table needs at
			' least two entries.
			buf = Split(Common2.GetSpecialValue("PileRatioTable", "0,5,10,20,50,100"), ",")	' v01.30
			For Each b As String In buf : .Items.Add(b & "%") : Next
			Shift = Val(buf(1)) / 100
			.SelectedIndex = 1
			.DropDownStyle = ComboBoxStyle.DropDownList
			.AutoSize = False
			.Width = 70
		End With
	End Sub

	Sub SetCSVButton()
		Graph1.SetCSVButton(AddressOf CSVSave)
	End Sub

	Private Sub pnlGraph_Resize(sender As Object, e As EventArgs) Handles Panel0.Resize
		Dim Width As Integer = Panel0.Width, Height As Integer

		With Panel3
			If .Visible Then
				.Top = 0
				.Left = Width - .Width
				.Height = Panel0.Height
				Width -= .Width
			End If
		End With

		' The lower graph gets a quarter of the host height: with a height of 400, Panel2 is 100
		' high and Panel1 is 300.
		Height = Panel0.Height / 4

		With Panel1
			.Left = 0
			.Width = Width
			.Height = Panel0.Height - Height
			.Top = 0
		End With

		With Panel2
			.Left = 0
			.Width = Width
			.Height = Height
			.Top = Panel1.Height
		End With


	End Sub

	'-------------------------------------------------------------------------------
	'データセット
	'-------------------------------------------------------------------------------
	Sub SetData(ByVal Data1 As cXRD, Optional ByVal Data2 As cXRD = Nothing)
		' The current graph settings are copied before Data1's graph replaces them and are
		' reapplied at the end, and their X range is also passed to the lower graph.
		Dim g As cGraph = Graph1.Graph.Clone
		Dim r1, r2, r As Double

		' CSVSave reads both datasets, so the button is enabled only when both are given.
		Graph1.ToolCSV.Enabled = isObject(Data1) And isObject(Data2)

		Me.Data1 = Data1
		Me.Data2 = Data2
		If isObject(Data1) Then
			Graph1.Graph = Me.Data1.Graph
			Graph1.DataX = Data1.MakeDataX
			Graph1.DataY = Data1.MakeDataY
			If isObject(Data2) Then
				'倍数の最適値を求める;Kcps表示でもCPSで計算する
				r1 = Data1.RatioY : r2 = Data2.RatioY
				' Both ratios are reset to 1 so the fit works on CPS values, and the larger of the
				' two fitted ratios is kept. The original ratios are restored right after.
				Data1.SetRatioY(1) : Data2.SetRatioY(1)
				r = CalcXRDRatioYA(Data1.MakeDataY, Data2.MakeDataY) : r = Math.Max(r, Val(CalcXRDRatioYB(Data1.MakeDataY, Data2.MakeDataY)))
				Data1.SetRatioY(r1) : Data2.SetRatioY(r2)
				'シフトバーにデータをセット
				Panel3.SetData(Data2, r)
			End If
		Else
			Graph1.DataX = Nothing
			Graph1.DataY = Nothing
		End If

		Graph1.CalcGraph(Graph1.DataX, Graph1.DataY, True)
		Build()

		Graph1.SetGraph(g)
		If Graph1.Buffer.Count <> 0 Then
			Graph2.SetGraphX(g.GraphX1, g.GraphX2)
		End If
	End Sub

	Sub Build()
		Dim i As Integer
		If isObject(Data1) Then
			'Y軸の移動
			Graph1.Graph.GraphY1 = -Graph1.GraphY2 * Shift * Math.Max(StageCount, 1)
			If ShiftMode = False Then Graph1.Graph.GraphY1 = 0		' v01.40
			Graph1.LimitY1 = Graph1.GraphY1		'LimitY1を先に設定しないと下記のY2座標計算でエラーになる
			Graph1.SeparateMode = True
			If isObject(Data2) Then
				DataY2 = Data2.MakeDataY
				'差の計算
				SubData.Clear()
				' The loop follows DataY2's length and indexes Graph1.DataY by the same index, so
				' Data1 needs at least as many points. Each difference is taken before the offset
				' is added.
				For i = 0 To DataY2.Count - 1
					SubData.Add(Graph1.DataY(i) - DataY2(i))
					DataY2(i) += Graph1.GraphY1
				Next
				RaiseEvent SubDataEvent()
				' The X range is copied from the upper graph so both panels line up.
				Graph2.CalcGraph(Graph1.DataX, SubData, True) : Graph2.GraphX1 = Graph1.GraphX1 : Graph2.GraphX2 = Graph1.GraphX2
			End If
		Else
			DataY2 = Nothing
		End If

		Graph1.View.Setup()
		Graph2.View.Setup()
	End Sub

	Event SubDataEvent()

	''' <summary>
	''' Repeats Build's difference step for a supplied list without recomputing the offset or
	''' raising SubDataEvent. Because DataY2 refers to the caller's list, the offset is added to
	''' that list in place.
	''' </summary>
	Sub AddData(Data As List(Of Double))
		Dim i As Integer
		DataY2 = Data
		SubData.Clear()
		For i = 0 To DataY2.Count - 1
			SubData.Add(Graph1.DataY(i) - DataY2(i))
			DataY2(i) += Graph1.GraphY1
		Next
		Graph2.CalcGraph(Graph1.DataX, SubData, True)
		Graph1.View.Setup()
		Graph2.View.Setup()
	End Sub
	''' <summary>
	''' 追加データとの差分を追加する
	''' </summary>
	Function CalcSubData(Data As List(Of Double), Count As Integer) As List(Of Double)
		' Returns a copy of Data raised by step Count+1: with LimitY1 -150 and StageCount 3, Count
		' 0 gives -50 and Count 2 gives -150. When StageCount is 0, the whole LimitY1 is used.
		Dim y As Double = Graph1.LimitY1 / Math.Max(StageCount, 1) * (Count + 1)
		If StageCount = 0 Then y = Graph1.LimitY1
		CalcSubData = New List(Of Double)
		For i As Integer = 0 To Data.Count - 1
			CalcSubData.Add(Data(i) + y)
		Next
	End Function
	Event GraphDraw(ByVal Canvas As cCanvas, ByVal Graph As cGraph)

	Private Sub Graph1_ChangeGraph() Handles Graph1.ChangeGraph
		' Keeps the lower graph's X range matched to the upper graph after it changes.
		Graph2.SetGraphX(Graph1.Graph)
	End Sub

	'-------------------------------------------------------------------------------
	'グラフ描画
	'-------------------------------------------------------------------------------
	Private Sub Graph1_Draw(ByVal Canvas As cCanvas, ByVal Graph As cGraph) Handles Graph1.Draw
		If isObject(Data2) Then
			' The second curve uses the shifted DataY2 and the marker color.
			Graph1.Graph.DrawLine(Canvas, Graph1.DataX, DataY2, New cColor(ConvColor(Graph1.MarkerColor)))
		End If
		RaiseEvent GraphDraw(Canvas, Graph1.Graph)
	End Sub

	Private Sub ToolShift_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ToolShift.SelectedIndexChanged
		' Val reads the leading number and stops at "%", so "20%" becomes 0.2.
		Shift = Val(ToolShift.Text) / 100
		Build()
	End Sub

	Private Sub Graph2_Draw(Canvas As cCanvas, Graph As cGraph) Handles Graph2.Draw
		With Graph2
			.DrawFrame(Canvas)
			.Graph.FrameText(Canvas, Resource.msg.SubSpectrum, 42, ColorBold)
			' A zero line across the current X range.
			.Graph.Line(Canvas, .GraphX1, 0, .GraphX2, 0, ColorGray)
			.Graph.DrawLine(Canvas, Graph1.DataX, SubData)
		End With
	End Sub

	''' <summary>
	''' Mode 0 hides the shift bar, Mode 1 shows a narrow 130-pixel bar without the width and shift
	''' controls, and any other value shows it unchanged. The layout is then recomputed.
	''' </summary>
	Sub ShiftPanel(Mode As Integer)
		If Mode = 0 Then
			Panel3.Visible = False
		Else
			Panel3.Visible = True
			If Mode = 1 Then
				Panel3.Width = 130
				With Panel3
					.cmdWidthM.Visible = False
					.cmdWidthP.Visible = False
					.lblPointW.Visible = False
					.lblRepeatW.Visible = False
					.lblShift.Visible = False
					.ScrollBarX.Visible = False
				End With
			End If
		End If
		pnlGraph_Resize(Nothing, Nothing)
	End Sub

	Sub CSVSave()
		Dim fn As String = Basic.SaveDialog(DataPath("*.csv"), "XRDGraph2.CSVSave")
		If FileWriteLock(fn) Then
			Using f As New cFile(fn, OpenMode.Output)
				With f
					.Write("Data1," & Data1.Path)
					.Write("Data2," & Data2.Path)
					.Write("")
					Dim Unit As String = "(" & Graph1.ScaleYAccess.Unit & ")"
					.Write(Basic.CSV("Angle(deg)", "Data1" & Unit, "Data2" & Unit, "Data1-Data2" & Unit))
					For i As Integer = 0 To Graph1.DataX.Count - 1
						' Subtracting GraphY1 removes the display offset Build added, so the third
						' column holds Data2's values.
						.Write(Basic.CSV(Graph1.DataX(i), Graph1.DataY(i), DataY2(i) - Graph1.GraphY1, SubData(i)))
					Next
				End With
			End Using
		End If
	End Sub

End Class
