' Plots one stored series in a 600 by 400 frame, with its title, the data in black and a red zero
' line.
Imports ValraBex.basColor
Imports ValraBex.basDisplay
Imports ValraBex.basMath
Imports ValraBex.basDate

Public Class cSubPileFrame
    Inherits cFrame
    Public Sub New()
        MyBase.New("SubPileFrame", "差分", Nothing, 600, 400, True)
    End Sub
    Public WithEvents Graph As cGraph
    Public WithEvents Profile As cProfile
    Public DataTitle As String
    Public DataX As New List(Of Double)
    Public DataY As New List(Of Double)
    ''' <summary>
    ''' Axes are scaled from DataX and DataY here, so DataTitle and both lists must be filled before
    ''' this runs.
    ''' </summary>
    Public Overrides Sub SetDialog(ByVal Dialog As cDialog)
        With Page()
            With .Block(0)
                Profile = New cProfile(.Graph(Graph, 1), Nothing)
            End With
        End With
        Profile.PileButton.Visible = False
        Profile.CalcGraph(DataX, DataY, True, 1, 1)
    End Sub
    ''' <summary>
    ''' This is wired to Profile.Draw rather than Graph.Draw.
    ''' </summary>
    Private Sub Graph_Draw(ByVal Canvas As cCanvas, ByVal Graph As cGraph) Handles Profile.Draw
        With Profile
            .DrawFrame(Canvas, ScaleStyle.Scale, ScaleStyle.Scale)
            .Graph.FrameText(Canvas, DataTitle, 42, Nothing, 0, 0)
            .Graph.DrawLine(Canvas, DataX, DataY, ColorBlack, False)
            ' The red y = 0 line spans LimitX1 to LimitX2 as a baseline.
            .Graph.Line(Canvas, .LimitX1, 0, .LimitX2, 0, ColorRed)
        End With
    End Sub
End Class
