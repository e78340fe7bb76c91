''' <summary>
''' データセット
''' </summary>
Public Class cXRDProfile3
    Inherits cProfile

    ''' <summary>
    ''' Set by GraphBuild; it is the source that MakeDataX and MakeDataY are called on to produce
    ''' the plotted arrays.
    ''' </summary>
    Public XRDData As cXRD
    Public Title As String

    Public Sub New(ByVal Panel As Panel, ByVal Data As cXRD, ByVal Title As String, Optional ByVal Zoom As Boolean = True)
        MyBase.New(New cGraphView(New cGraph, 1.0), Nothing)

        Me.Title = Title

        ' The graph is built only when Data is given; otherwise the view keeps the empty cGraph
        ' passed to the base constructor, as with the second constructor.
        If IsObject(Data) Then

            '------------------------------------------------
            Graph = Data.Graph

            ScaleY2 = 1.5
            '------------------------------------------------
            GraphBuild(Data)
            '------------------------------------------------
        End If

    End Sub

    Public Sub New(ByVal Panel As Panel, ByVal Title As String)
        MyBase.New(New cGraphView(New cGraph, 1.0), Nothing)

        Me.Title = Title
    End Sub

    ''' <summary>
    ''' While InOut is true, the label shows the cursor's X and Y, each formatted with its scale's
    ''' style and unit, plus the d value that Theta2ToD computes from px. Otherwise an empty string
    ''' is drawn, so the label is blank.
    ''' </summary>
    Private Sub cXRFGraph_Marker(ByVal Canvas As cCanvas, ByVal Graph As cGraph, ByVal px As Double, ByVal py As Double) Handles MyBase.Marker
        Me.Graph.FrameText(Canvas, CStr(IIf(InOut, Format(px, ScaleXAccess.Style) & ScaleXAccess.Unit & _
                                              "  " & Format(py, ScaleYAccess.Style) & ScaleYAccess.Unit & _
                                              "  d:" & Theta2ToD(px), "")), 19, ColorRed, 0, 0)
    End Sub

    ''' <summary>
    ''' DataX and DataY must be filled before Draw runs, because Draw plots them. CalcGraph then
    ''' fits the scaling to these arrays.
    ''' </summary>
    Public Sub GraphBuild(ByVal Data As cXRD)
        XRDData = Data
        '------------------------------------------------
        DataX = XRDData.MakeDataX()
        DataY = XRDData.MakeDataY()
        Graph = XRDData.Graph
        CalcGraph(DataX, DataY, True, 1.0, 1.0)
    End Sub

    ''' <summary>
    ''' The frame is drawn first, then the axis title and the dataset title, and the curve last so
    ''' it sits on top.
    ''' </summary>
    Private Sub Graph_Draw(ByVal Canvas As cCanvas, ByVal Graph As cGraph) Handles MyBase.Draw

        DrawFrame(Canvas, ScaleStyle.Scale, ScaleStyle.Scale)

        Me.Graph.FrameText(Canvas, ScaleXAccess.Title, 96, Nothing, 0, 0)

        Me.Graph.FrameText(Canvas, Title, 42, ColorBold, 0, 0)

        Me.Graph.DrawLine(Canvas, DataX, DataY, Nothing, False)
    End Sub

End Class
