' Lays out and paints three composite controls: a graph view, a titled row of action buttons and a
' logo strip. cGraphView docks a cViewBox in its control and relays events both ways. Graph build
' and update events drive the view, and the view's setup and drag events call back into the graph.
' cGroupBox places its visible buttons in a single framed row and returns -1 from ControlSetup
' when none is shown.
Imports System.Diagnostics.Debug

Public Class cGraphView
    Inherits cControl

    Public WithEvents Graph As cGraph
    Public WithEvents Canvas As cCanvas
    Public WithEvents View As cViewBox


    Public Sub New(Control As cControl, Graph As cGraph)
        MyBase.New(Control)
        View = New cViewBox()
        Me.Graph = Graph
        View.Dock = DockStyle.Fill
        Me.Control.Controls.Add(View)
    End Sub


    ''' <summary>
    ''' A graph build sets the view up again, while a graph update only calls Panel on it.
    ''' </summary>
    Private Sub Graph_BuildEvent() Handles Graph.BuildEvent
        View.Setup()
    End Sub

    Private Sub Graph_UpdateEvent() Handles Graph.UpdateEvent
        View.Panel()
    End Sub

    ''' <summary>
    ''' Both drag endpoints are converted from view pixels to graph coordinates. The conversion uses
    ''' the canvas stored by the SetupEvent handler below, so it always maps against the last canvas
    ''' the view handed over.
    ''' </summary>
    Private Sub View_Drag(x1 As Integer, y1 As Integer, x2 As Integer, y2 As Integer) Handles View.Drag
        Graph.RaiseDrag(Canvas, Graph.MouseX(Canvas, x1), Graph.MouseY(Canvas, y1), Graph.MouseX(Canvas, x2), Graph.MouseY(Canvas, y2))
    End Sub

    ''' <summary>
    ''' The canvas is kept so that later drags can map coordinates on it, and then the graph is
    ''' asked to draw on it.
    ''' </summary>
    Private Sub cGraphControl_FrameDraw(Canvas As cCanvas) Handles View.SetupEvent
        Me.Canvas = Canvas
        Graph.RaiseDraw(Canvas)
    End Sub

    Public Overrides Sub ProfileLoop()
        Notice(Me)
    End Sub

End Class

Public Class cGroupBox
    Inherits cControl

    Public GroupBox As cActionBox

    Public Sub New(Control As cControl, Action As cAction)
        MyBase.New(Control, 115, 0)
        GroupBox = New cActionBox(Me, 0, 1, 0, Action)
    End Sub

    Public Overrides Sub Item(Action As cAction, Optional Length As Integer = 0, Optional Ratio As Double = 1)
        GroupBox.NewPanelButton(GroupBox, Action)
    End Sub

    ''' <summary>
    ''' Each button is placed only when both it and the group are visible, left to right with 6
    ''' pixels between buttons. The inner box ends 2 pixels past the last shown button. Example:
    ''' visible widths 40 and 30 go at 0 and 46, the box becomes 78 wide, P ends at 82 and SizeX
    ''' rises to at least 94.
    ''' </summary>
    Public Overrides Function ControlSetup(ByRef SizeX As Integer, ByRef SizeY As Integer) As Integer
        Dim Flag As Boolean = Nothing

        MyBase.ControlSetup(SizeX, SizeY)
        GroupBox.Control.Location = New Drawing.Point(10, 18)
        Dim P As Integer = 0
        For Each GroupAction As cActionBox In GroupBox.Member
            If GroupAction.GetVisible() And GroupBox.GetVisible() Then
                GroupAction.Control.Location = New Drawing.Point(P, 0)
                P += GroupAction.Control.Width
                GroupBox.Control.Width = P + 2
                P += 6
                ' The inner box takes the height of the last shown button.
                GroupBox.Control.Height = GroupAction.Control.Height
                Flag = True
                GroupAction.Control.Visible = True
            Else
                GroupAction.Control.Visible = False
            End If
        Next

        Control.Width = P
        SizeX = Math.Max(SizeX, P + 12)

        ' The normal Size is returned only if at least one button was shown; otherwise the result
        ' is -1.
        If Flag Then
            Return Size
        Else
            Return -1
        End If

    End Function

    Private Sub cControlGroup_Paint(sender As Object, e As Windows.Forms.PaintEventArgs) Handles Control.Paint
        Dim Graphic As New cGraphic(e.Graphics, Control.Width, Control.Height)
        Dim x1 As Integer = 10
        Dim y1 As Integer = 3
        ' The gray frame runs from (5,7) to 12 pixels past the inner box's width and 5 pixels
        ' above the bottom. The title box drawn next, at (10,3), overlaps its top edge.
        Graphic.Box(5, 7, GroupBox.Control.Width + 12, Graphic.SizeY() - 5, ColorGray)
        Graphic.Box(x1, y1, Graphic.TextSizeX(GroupBox.Action.Access.Title) + x1, Graphic.TextSizeY("0") + y1, ColorControl, True)
        Graphic.Text(GroupBox.Action.Access.Title, x1 + 2, y1)
        Graphic = Nothing
    End Sub

End Class

Public Class cLogoBox
    Inherits cControl

    Public Sub New(Control As cControl, Bitmap As Drawing.Bitmap)
        ' The row height is the bitmap height plus the 10 pixels of spacing set above and below
        ' it.
        MyBase.New(Control, Bitmap.Height + 20)
        SpaceY1 = 10
        SpaceY2 = 10
        Dim PB As New Windows.Forms.PictureBox
        With PB
            .Image = Bitmap
            .SizeMode = PictureBoxSizeMode.AutoSize
            .Location = New Drawing.Point(0, Space)
        End With
        ' The row is split horizontally: first a frame with no size given, then one 20 pixels
        ' wider than the picture, which holds the picture.
        isPanelX = True
        Dim cc1 As cControl = Frame()
        cc1 = Nothing
        Dim cc2 As cControl = Frame(PB.Width + 20)
        cc2.Control.Controls.Add(PB)
        cc2 = Nothing

    End Sub

    ''' <summary>
    ''' The size given in the constructor is kept, and SizeX and SizeY are left untouched.
    ''' </summary>
    Public Overrides Function ControlSetup(ByRef SizeX As Integer, ByRef SizeY As Integer) As Integer
        Return Size
    End Function
End Class
