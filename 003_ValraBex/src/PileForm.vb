''' <summary>
''' Overlays several cPile curves on one profile graph so they can be compared, optionally scaled to
''' a common peak, staggered into a pseudo-3D stack, or shown as the difference between the first
''' two. Add or LoadButton fills the Pile list, and Build turns each pile's DataX/DataY into the
''' WorkX/WorkY line and the WorkX2/WorkY2 filled outline, then sets the Profile axis range.
''' Graph_Draw paints those work arrays, and the checkboxes, the slide graph and the list rebuild or
''' redraw through Build, ActiveButton and Graph.Build. RefProfile must be set by Add before the
''' form loads, because frmPile_Load copies its scale settings.
''' </summary>
Public Class PileForm
    ''' <summary>
    ''' Redrawn through Build whenever piles, visibility or display options change; Profile is
    ''' created over it in frmPile_Load.
    ''' </summary>
    Public WithEvents Graph As New cGraph
    Public WithEvents SubGraph As New cGraph
    Public WithEvents Profile As cProfile
    ''' <summary>
    ''' Index order matters: pile 0 is the reference for Normal and ShowSub, is drawn on top, and
    ''' gets no 3D offset.
    ''' </summary>
    Public WithEvents Pile As New List(Of cPile)
    ''' <summary>
    ''' Difference curve of pile 0 minus pile 1, filled only while ShowSub is checked.
    ''' </summary>
    Public SubDataX As New List(Of Double)
    Public SubDataY As New List(Of Double)
    Public WithEvents Master As cMaster
    ''' <summary>
    ''' Fractions from 0 to 1 of the largest X and Y used as the total 3D offset; set by dragging on
    ''' SlideGraph.
    ''' </summary>
    Public SlideX As Double = 0.5
    Public SlideY As Double = 0.5
    ''' <summary>
    ''' Fixed 0..1 by 0..1 area where the user picks SlideX and SlideY.
    ''' </summary>
    Public WithEvents SlideGraph As New cGraph(0, 0, 1, 1)
    Public WithEvents RefProfile As cProfile


    Private Sub frmPile_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Master = New cMaster(Me, Nothing)
        With Master.Frame(ProfilePanel)
            With .Page
                With .Block(0)
                    ' Profile must exist before Build runs, so Add only builds once this load has
                    ' run.
                    Profile = New cProfile(.Graph(Graph, 1), Nothing)
                    Profile.ScaleXAccess = RefProfile.ScaleXAccess
                    Profile.ScaleYAccess = RefProfile.ScaleYAccess
                End With
            End With
        End With

        Profile.PileButton.Visible = False
        With Master.Frame(SlidePanel)
            With .Page
                With .Block(0)
                    .Graph(SlideGraph, 1)
                End With
            End With
        End With

        Build(True)
        SetList()
    End Sub
    'ファイル追加できるように
    Public Sub Add(ByVal Pile As cPile, ByVal RefGraph As cProfile)
        If IsNothing(RefProfile) Then RefProfile = RefGraph
        Me.Pile.Add(Pile)
        If isObject(Profile) Then
            Build()
            SetList()
        End If
    End Sub
    ''' <summary>
    ''' Normalising needs a cursor range on the profile, so the button follows the cursor state.
    ''' </summary>
    Private Sub Graph_ActiveCursor(ByVal Active As Boolean) Handles Profile.ActiveCursorEvent
        NormalButton.Enabled = Active
    End Sub
    ''' <summary>
    ''' Copies to the clipboard one line per pile, "Name sum,count", where sum adds the raw DataY
    ''' (not normalised or offset) of the points RangeCheck places inside the dragged X range.
    ''' </summary>
    Private Sub Graph_DragEnd(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) Handles Profile.GraphDrag
        Dim Data$ = ""
        For Each Item As cPile In Pile
            Dim m As Double = 0
            Dim c As Integer = 0
            For n = 0 To Item.DataX.Count - 1
                If RangeCheck(x1, Item.DataX(n), x2) = 0 Then
                    m += Item.DataY(n)
                    c += 1
                End If
            Next
            Data &= Item.Name & " " & m & "," & c & vbCrLf
        Next
        My.Computer.Clipboard.SetText(Data)
    End Sub

    Private Sub Graph_Draw(ByVal Canvas As cCanvas, ByVal Graph As cGraph) Handles Profile.Draw
        ' Drawn from last to first so pile 0 ends on top; the same colour index n is used for the
        ' line and the name.
        For n = Pile.Count - 1 To 0 Step -1
            Dim Item = Pile(n)
            If Item.Visible Then
                ' Unless transparent, the closed outline is first filled white, hiding the piles
                ' behind it.
                If TransparentButton.Checked = False Then Profile.Graph.DrawLine(Canvas, Item.WorkX2, Item.WorkY2, ColorWhite, True)
                Profile.Graph.DrawLine(Canvas, Item.WorkX, Item.WorkY, New cColor(mProgram.Program.GetColor(n)), False)
            End If
        Next

        For n As Integer = Pile.Count - 1 To 0 Step -1
            With Pile(n)
                If .Visible Then
                    Dim Color As New cColor(mProgram.Program.GetColor(n))
                    ' Names are right-aligned at the top right, one row per pile index, offset by
                    ' 5.
                    Canvas.Text(.Name, Canvas.SizeX, n + 5, Color.NewColor(1, ContentAlignment.TopRight, 0, False, True), 0, n)
                End If
            End With
        Next
        Profile.DrawFrame(Canvas, ScaleStyle.Scale, ScaleStyle.Scale)
    End Sub
    ''' <summary>
    ''' Flag True resets the full axis limits and view to the data; False keeps the current X view
    ''' and only refits Y.
    ''' </summary>
    Public Sub Build(Optional ByVal Flag As Boolean = True)
        If Pile.Count = 0 Then Exit Sub
        If Pile(0).DataX.Count = 0 Then Exit Sub
        ' Extremes are seeded from pile 0's first point, so pile 0 needs at least one point; the
        ' other piles must hold as many DataY values as DataX values.
        Dim MinValueX As Double = Pile(0).DataX(0)
        Dim MinValueY As Double = Pile(0).DataY(0)
        Dim MaxValueX As Double = Pile(0).DataX(0)
        Dim MaxValueY As Double = Pile(0).DataY(0)
        For Each Item As cPile In Pile
            Item.WorkX.Clear()
            Item.WorkY.Clear()
            Item.WorkX2.Clear()
            Item.WorkY2.Clear()

            ' WorkX2 repeats the first and last X, and WorkY2 adds 0 at both ends, so the outline
            ' closes down to Y = 0; e.g. X 1,2,3 with Y 5,7,6 gives X2 1,1,2,3,3 and Y2 0,5,7,6,0.
            Item.WorkX2.Add(Item.DataX(0))
            For n As Integer = 0 To Item.DataX.Count - 1
                Item.WorkX.Add(Item.DataX(n))
                Item.WorkX2.Add(Item.DataX(n))
                MinValueX = Math.Min(MinValueX, Item.DataX(n))
                MaxValueX = Math.Max(MaxValueX, Item.DataX(n))
            Next
            Item.WorkX2.Add(Item.DataX(Item.DataX.Count - 1))
            Item.WorkY2.Add(0)
            For n As Integer = 0 To Item.DataX.Count - 1
                Item.WorkY.Add(Item.DataY(n))
                Item.WorkY2.Add(Item.DataY(n))
                If ShowNormal.Checked Then
                    Item.WorkY(n) *= Item.Standard
                    ' Index n + 1 because WorkY2 starts with the extra 0.
                    Item.WorkY2(n + 1) *= Item.Standard
                End If
                MinValueY = Math.Min(MinValueY, Item.WorkY(n))
                MaxValueY = Math.Max(MaxValueY, Item.WorkY(n))
            Next
            Item.WorkY2.Add(0)
        Next

        ' Pile m is shifted by m/(Count-1) of the total offset, so the last pile moves by the full
        ' amount; e.g. 3 piles, MaxValueX 100, SlideX 0.5 gives dx 50 and X shifts 0, 25, 50.
        If Show3D.Checked Then
            Dim dx As Double = MaxValueX * SlideX
            Dim dy As Double = MaxValueY * SlideY
            MaxValueX += dx
            MaxValueY += dy
            ' The stacked piles need the wider range, so limits are always reset here.
            Flag = True

            For m = 0 To Pile.Count - 1
                For n As Integer = 0 To Pile(m).WorkY.Count - 1
                    Pile(m).WorkX(n) += dx / (Pile.Count - 1) * m
                    Pile(m).WorkY(n) += dy / (Pile.Count - 1) * m
                Next
                For n As Integer = 0 To Pile(m).WorkY2.Count - 1
                    Pile(m).WorkX2(n) += dx / (Pile.Count - 1) * m
                    Pile(m).WorkY2(n) += dy / (Pile.Count - 1) * m
                Next
            Next

        End If

        ' Adds 20% headroom above the highest curve.
        MaxValueY *= 1.2


        If Flag Then
            Profile.LimitX1 = MinValueX
            Profile.LimitX2 = MaxValueX
            Profile.LimitY1 = MinValueY
            Profile.LimitY2 = MaxValueY

            Profile.GraphX1 = MinValueX
            Profile.GraphX2 = MaxValueX
            Profile.GraphY1 = MinValueY
            Profile.GraphY2 = MaxValueY
            Profile.RaiseBuild()
        Else
            Profile.SetGraph(Profile.GraphX1, MinValueY, Profile.GraphX2, MaxValueY, True, True)
        End If
        ActiveButton()
        Graph.Build()
    End Sub
    Private Sub chkList_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles chkList.ItemCheck
        ' NewValue is a CheckState; Unchecked converts to False, anything else to True.
        Pile(e.Index).Visible = e.NewValue
        Graph.Build()
    End Sub
    Public Sub SetList()
        chkList.Items.Clear()
        For Each Item As cPile In Pile
            chkList.Items.Add(Item.Name, Item.Visible)
        Next
        ' Refreshes the button states, since clearing the list drops the selection.
        chkList_SelectedIndexChanged(Nothing, Nothing)
    End Sub
    Private Sub chkStandard_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShowNormal.CheckedChanged
        Build(False)
    End Sub
    ''' <summary>
    ''' Subtraction and 3D need at least two piles; those boxes are also unchecked when disabled, so
    ''' their handlers run.
    ''' </summary>
    Public Sub ActiveButton()
        SaveButton.Enabled = (Pile.Count <> 0)
        ShowSub.Enabled = Pile.Count >= 2
        Show3D.Enabled = Pile.Count >= 2
        DeleteButton.Enabled = (chkList.SelectedIndex <> -1)

        ShowSub.Checked = ShowSub.Checked And ShowSub.Enabled
        Show3D.Checked = Show3D.Checked And Show3D.Enabled
    End Sub
    Private Sub chkList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkList.SelectedIndexChanged
        ActiveButton()
    End Sub
    Private Sub LoadButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadButton.Click
        Dim Filename$ = OpenDialog("C:\Data\*.pile", "PileData", "", Nothing)
        If Filename$ <> "" Then
            ' Replaces the whole list with the deserialised one rather than appending.
            Pile = LoadXML(Filename, GetType(List(Of cPile)))
            Build()
            SetList()
        End If
    End Sub
    Private Sub SaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveButton.Click
        Dim Filename$ = SaveDialog("C:\Data\*.pile", "PileData")
        If Filename$ <> "" Then SaveXML(Filename, Pile)
    End Sub
    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteButton.Click
        ' DeleteButton is only enabled while an item is selected, so the index is not -1.
        Dim n = chkList.SelectedIndex
        With Me
            .Pile.RemoveAt(n)
            ActiveButton()
            Build()
            SetList()
            Graph.Build()
        End With
    End Sub

    Private Sub NormalButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NormalButton.Click
        ' Checking ShowNormal may already rebuild through its handler; the explicit Build(False)
        ' covers the case where it was already checked.
        Normal(Profile.CursorX1, Profile.CursorX2)
        ShowNormal.Checked = True
        Build(False)
    End Sub
    ''' <summary>
    ''' Sets each pile's Standard so its peak DataY inside x1..x2 matches pile 0's; e.g. pile 0 peak
    ''' 200 and pile 1 peak 50 give Standard 4.
    ''' </summary>
    Public Sub Normal(ByVal x1 As Double, ByVal x2 As Double)
        Dim S0 As Double
        For m% = 0 To Pile.Count - 1
            Dim Item = Pile(m%)
            Dim Flag% = -1
            ' Starts at 0, so a range holding only negative values counts as peak 0.
            Dim Y As Double = 0
            Dim v2% = 0
            For n As Integer = 0 To Item.DataX.Count - 1
                If RangeCheck(x1, Item.DataX(n), x2) = 0 Then
                    If Flag% = -1 Then Flag% = n
                    v2 = n
                    Y = Math.Max(Y, Item.DataY(n))
                End If
            Next
            If m = 0 Then
                S0 = Y
            Else
                ' A zero peak leaves that pile's previous Standard unchanged; pile 0's Standard is
                ' never changed.
                If Y <> 0 Then
                    Item.Standard = S0 / Y
                End If
            End If
        Next
    End Sub
    Private Sub ShowSub_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShowSub.CheckedChanged
        If ShowSub.Checked Then
            SubDataX.Clear()
            SubDataY.Clear()
            Dim p0 = Pile(0)
            Dim p1 = Pile(1)
            ' Walks pile 0's points and subtracts pile 1 index by index, using WorkY, so
            ' normalisation and 3D offsets are included; pile 1 needs at least as many points.
            For n = 0 To p0.DataX.Count - 1
                SubDataX.Add(p0.DataX(n))
                SubDataY.Add(p0.WorkY(n) - p1.WorkY(n))
            Next
            ' Fits SubGraph's range to the difference with the same 1.2 headroom factor.
            SubGraph.CalcLimitSub(SubDataX, SubDataY, 1.2)
        End If
        Graph.Update()
    End Sub
    'ShowSub が　Checked の場合
    Private Sub Profile_DrawUpdate(ByVal Canvas As cCanvas, ByVal Graph As cGraph) Handles Profile.DrawMarker
        ' Drawn at the marker stage, on top of the pile curves, together with a zero line.
        If ShowSub.Checked Then
            With Profile
                SubGraph.DrawLine(Canvas, SubDataX, SubDataY, ColorGray, False)
                SubGraph.LineY(Canvas, 0, ColorGray)
            End With
        End If
    End Sub
    Private Sub Show3D_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Show3D.CheckedChanged
        ' Show3D also fires Show3D_CheckedChanged2, so both handlers run on each change.
        Build(True)
        SlideGraph.Update()
    End Sub
    Private Sub Show3D_CheckedChanged2(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Show3D.CheckedChanged, TransparentButton.CheckedChanged
        Graph.Build()
        SlideGraph.Update()
    End Sub
    Private Sub SlideGraph_DragMove(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal sx As Double, ByVal sy As Double, ByVal Button As System.Windows.Forms.MouseButtons, ByVal AreaX As Integer, ByVal AreaY As Integer) Handles SlideGraph.DragMove
        If Button = Windows.Forms.MouseButtons.Left Then
            ' Clamped to 0..1 so the offset never exceeds the largest value; Build() resets the
            ' axis range.
            SlideX = RangeLimit(0, x2, 1)
            SlideY = RangeLimit(0, y2, 1)
            SlideGraph.Update()
            Build()
        End If
    End Sub
    Private Sub SlideGraph_DrawMarker(ByVal Canvas As cCanvas) Handles SlideGraph.DrawMarker
        ' Green runs from the origin to the chosen point; red and blue run from it to the right
        ' and top edges.
        If SlideX = -1 Then Exit Sub
        If Show3D.Checked Then
            SlideGraph.Line(Canvas, 0, 0, SlideX, SlideY, ColorGreen)
            SlideGraph.Line(Canvas, SlideX, SlideY, 1, SlideY, ColorRed)
            SlideGraph.Line(Canvas, SlideX, SlideY, SlideX, 1, ColorBlue)
        End If

    End Sub
End Class
