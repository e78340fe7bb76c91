''' <summary>
''' グラフの欄（cBlock.Graph）: ビュー（cViewBox）にグラフを描く。ビューが描く時にグラフの Draw
''' を起こし（描くのは Draw を受ける側）、グラフの作り直し・更新でビューを描き直す。
''' </summary>
Public Class cGraphView
    Inherits cControl
    Public WithEvents Graph As cGraph
    Public WithEvents View As New cViewBox With {.Dock = DockStyle.Fill}
    Public Canvas As cCanvas

    Public Sub New(ByVal Graph As cGraph, ByVal Ratio As Double)
        Me.Graph = Graph
        Me.Ratio = Ratio
        Control.Controls.Add(View)
    End Sub

    Private Sub View_SetupEvent(ByVal Canvas As cCanvas) Handles View.SetupEvent
        Me.Canvas = Canvas
        Graph.RaiseDraw(Canvas)
    End Sub

    Private Sub Graph_BuildEvent() Handles Graph.BuildEvent
        View.Setup()
    End Sub

    Private Sub Graph_UpdateEvent() Handles Graph.UpdateEvent
        View.Panel()
    End Sub
End Class
