' Overlays several cPile curves on one profile graph. A checked list lets the user show or hide
' each curve, delete it, or scale it to a reference peak. Curves arrive through Add, XML load, or
' CSV load and append, and each of these paths ends in Build3 and then SetList. Build3 rebuilds
' every pile's working lists, sets the graph limits and refreshes the button states, and SetList
' refills the list. Graph_Draw reads only the working lists. Dragging on SlideGraph sets SlideX
' and SlideY, which control the 3D offset, and the difference view compares the working values of
' the first two piles.
Imports System.Windows.Forms
Public Class cPileDialog
    Inherits cDialog

    ''' <summary>
    ''' Passed to Profile later in the constructor, and the rest of the class calls Build or Update
    ''' on this object to redraw the overlay.
    ''' </summary>
    Public WithEvents Graph As New cGraph
    ''' <summary>
    ''' Kept apart from Graph so the difference curve can have its own Y range while sharing the
    ''' main X view.
    ''' </summary>
    Public WithEvents SubGraph As New cGraph     'サブグラフ
    Public WithEvents Profile As cProfileSPC
    ''' <summary>
    ''' Order matters: index 0 is the reference for normalization and the minuend of the difference,
    ''' and the index picks the colour and the 3D offset step. It also matches the item index in
    ''' chkList.
    ''' </summary>
    Public WithEvents Pile As New List(Of cPile)
    ''' <summary>
    ''' Difference curve points, recomputed only when ShowSub is turned on; X values come from pile
    ''' 0's raw data.
    ''' </summary>
    Public SubDataX As New List(Of Double)
    Public SubDataY As New List(Of Double)
    ''' <summary>
    ''' Fractions from 0 to 1 of the maximum X and maximum Y, used as the total 3D shift of the last
    ''' pile.
    ''' </summary>
    Public SlideX As Double = 0.5
    Public SlideY As Double = 0.5       '初期位置中央

    '下随先スライド位置
    Public WithEvents SlideGraph As New cGraph(0, 0, 1, 1)

    ''' <summary>
    ''' Supplies ScaleX and ScaleY to Profile; Add replaces it when the caller passes one.
    ''' </summary>
    Public WithEvents RefProfile As New cProfileSPC(New cGraph)         '基準プロファイル
    Public WithEvents LoadButton As New cAction("読み込み")
    Public WithEvents SaveButton As New cAction("保存")
    Public WithEvents CSVLoadButton As New cAction("CSV読み込み")
    Public WithEvents CSVAppendButton As New cAction("CSV追加")
    Public WithEvents StandardButton As New cAction("規格化")
    Public WithEvents DeleteButton As New cAction("削除")

    Public WithEvents Show3D As New cAction("3D表示", , False)
    Public WithEvents ShowStandard As New cAction("規格化表示", , False)
    Public WithEvents ShowSub As New cAction("差分表示", , False)
    Public WithEvents ShowTransparent As New cAction("透過表示", , False)

    Public WithEvents chkList As New CheckedListBox

    Public Sub New()
        MyBase.New("PileDialog", "重ね合わせ", 500, 400)

        With MenuBar()
            .Item(LoadButton)
            .Item(SaveButton)
            .Item(CSVLoadButton)
            .Item(CSVAppendButton)
        End With

        '新しいプロファイルの構築
        Me.Profile = New cProfileSPC(Me.Graph)

        ' At construction RefProfile is still the default instance; later scale copies happen only
        ' in LoadCSVFile.
        Me.Profile.ScaleX = Me.RefProfile.ScaleX
        Me.Profile.ScaleY = Me.RefProfile.ScaleY

        ' Graph on the left; a right column 200 wide holds the delete and normalize row, the list
        ' filling the middle, and the toggles beside the small slide graph.
        With Frame.FrameX()
            .Frame(Profile.NewFrame)
            With .FrameY(200)
                With .FrameX(Me.LineSize * 1.5)
                    .Item(Me.DeleteButton)
                    .Item(Me.StandardButton)
                End With

                With .Frame()
                    Me.chkList.Dock = DockStyle.Fill
                    .Control.Controls.Add(Me.chkList)
                End With

                With .FrameX(100)
                    With .FrameY()
                        .Item(Me.Show3D, Me.LineSize, 1)
                        .Item(Me.ShowStandard, Me.LineSize, 1)
                        .Item(Me.ShowSub, Me.LineSize, 1)
                        .Item(Me.ShowTransparent, Me.LineSize, 1)
                    End With
                    With .FrameY()
                        .GraphView(Me.SlideGraph)
                    End With
                End With
            End With
        End With

        ' With no piles, Build3 returns at once and SetList only clears the list and sets the
        ' button states.
        Build3()
        SetList()

    End Sub

    ''' <summary>
    ''' Appends one pile and, when a reference profile is given, adopts it, then rebuilds so the new
    ''' curve is plotted and listed straight away.
    ''' </summary>
    Public Sub Add(ByVal Pile As cPile, ByVal RefGraph As cProfileSPC)

        If isObject(RefGraph) Then RefProfile = RefGraph

        Me.Pile.Add(Pile)

        If isObject(Profile) Then
            Build3()
            SetList()
        End If

        Exit Sub
    End Sub

    ''' <summary>
    ''' Normalize stays enabled only while a cursor range exists, because Normal reads CursorX1 and
    ''' CursorX2.
    ''' </summary>
    Private Sub Graph_ActiveCursor(ByVal Active As Boolean) Handles Profile.ActiveCursorEvent
        StandardButton.Active = Active
        Exit Sub
    End Sub

    ''' <summary>
    ''' For each pile, sums the raw DataY values (not normalized or offset) whose X passes
    ''' RangeCheck against the drag range, and copies one line "Name sum,count" per pile to the
    ''' clipboard. Example: a pile A with Y values 2 and 3 in range gives "A 5,2".
    ''' </summary>
    Private Sub Graph_DragEnd(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) Handles Profile.GraphDrag
        Dim S As String = ""

        For Each P In Pile
            Dim SUM As Double = 0
            Dim Ct As Integer = 0

            For i% = 0 To P.DataX.Count - 1
                If RangeCheck(x1, P.DataX(i%), x2) = 0 Then
                    SUM += P.DataY(i%)
                    Ct += 1
                End If
            Next
            S &= P.Name & " " & SUM & "," & Ct & vbCrLf

        Next

        If S <> "" Then My.Computer.Clipboard.SetText(S & "")

    End Sub

    Private Sub Graph_Draw(ByVal Canvas As cCanvas, ByVal Graph As cGraph) Handles Profile.Draw
        ' Drawn from last to first so pile 0 ends up on top. Unless transparency is on, each pile
        ' first draws its WorkX2/WorkY2 outline in white, which is closed down to zero and covers
        ' the curves behind it.
        For i% = Pile.Count - 1 To 0 Step -1
            With Pile.Item(i%)
                If .Visible Then
                    If Not ShowTransparent.Value Then
                        Profile.Graph.DrawLine(Canvas, .WorkX2, .WorkY2, basColor.ColorWhite, True)
                    End If
                    Profile.Graph.DrawLine(Canvas, .WorkX, .WorkY, prg.GetColor(i%))


                End If
            End With
        Next

        For i% = Pile.Count - 1 To 0 Step -1
            With Pile.Item(i%)
                If .Visible Then
                    Dim C As cColor = prg.GetColor(i%)
                    ' Legend entry in the curve's colour, aligned to the right edge of the canvas.
                    Canvas.Text(.Name, Canvas.SizeX, i% + 5, C.NewColor(1, ContentAlignment.TopRight), , i%)
                End If
            End With
        Next

        Profile.DrawFrame(Canvas, ScaleStyle.Scale, ScaleStyle.Scale)
        Exit Sub
    End Sub


    ''' <summary>
    ''' Headroom factor for the Y axis: a peak of 100 gives a top of 120. The same factor is passed
    ''' to the difference graph.
    ''' </summary>
    Public Const ScaleOffset As Double = 1.2

    ''' <summary>
    ''' Flag True resets both the limits and the view to the full data extent; False keeps the
    ''' current X view and updates only Y. Turning on 3D forces True because the extent grows.
    ''' </summary>
    Public Sub Build3(Optional ByVal Flag As Boolean = True)
        If Pile.Count = 0 Then Exit Sub

        ' Only pile 0 is checked for data, and the bounds are seeded from its first point.
        If Pile(0).DataX.Count Then

            Dim x1 As Double = Pile(0).DataX(0), y1 As Double = Pile(0).DataY(0)
            Dim x2 As Double = Pile(0).DataX(0), y2 As Double = Pile(0).DataY(0)

            For Each P In Pile
                P.WorkX.Clear()
                P.WorkY.Clear()
                P.WorkX2.Clear()
                P.WorkY2.Clear()

                ' WorkX2/WorkY2 repeat the first and last X with Y set to 0. Example: X 1,2,3 and
                ' Y 5,7,6 give X2 1,1,2,3,3 and Y2 0,5,7,6,0.
                P.WorkX2.Add(P.DataX(0))
                For i% = 0 To P.DataX.Count - 1
                    P.WorkX.Add(P.DataX(i%))
                    P.WorkX2.Add(P.DataX(i%))

                    x1 = Math.Min(x1, P.DataX(i%))
                    x2 = Math.Max(x2, P.DataX(i%))
                Next
                P.WorkX2.Add(P.DataX(P.DataX.Count - 1))

                P.WorkY2.Add(0)
                For i% = 0 To P.DataX.Count - 1
                    P.WorkY.Add(P.DataY(i%))
                    P.WorkY2.Add(P.DataY(i%))
                    If ShowStandard.Value Then
                        ' The index is shifted by one in WorkY2 because of its leading zero.
                        P.WorkY(i%) *= P.Standard
                        P.WorkY2(i% + 1) *= P.Standard
                    End If
                    ' The Y bounds use the scaled values so the normalized view fits, while the X
                    ' bounds use the raw data.
                    y1 = Math.Min(y1, P.WorkY(i%))
                    y2 = Math.Max(y2, P.WorkY(i%))
                Next
                P.WorkY2.Add(0)
            Next

            '3D処理
            If Show3D.Value And Pile.Count <> 1 Then
                ' Pile i is shifted by SX*i/(n-1), so pile 0 stays put and the last pile moves the
                ' full SX. Example: with 3 piles, x2=100 and SlideX=0.5, SX is 50, the shifts are
                ' 0, 25 and 50, and x2 becomes 150. The count check above avoids dividing by zero.
                Dim SX As Double = x2 * SlideX
                Dim SY As Double = y2 * SlideY

                x2 += SX
                y2 += SY

                Flag = True

                For i% = 0 To Pile.Count - 1
                    For j% = 0 To Pile(i%).WorkY.Count - 1
                        Pile(i%).WorkX(j%) += SX / (Pile.Count - 1) * i%
                        Pile(i%).WorkY(j%) += SY / (Pile.Count - 1) * i%
                    Next

                    For j% = 0 To Pile(i%).WorkY2.Count - 1
                        Pile(i%).WorkX2(j%) += SX / (Pile.Count - 1) * i%
                        Pile(i%).WorkY2(j%) += SY / (Pile.Count - 1) * i%
                    Next

                Next
            End If


            ' The baseline is pinned to zero whatever the data's minimum is.
            y2 *= ScaleOffset
            y1 = 0

            If Flag Then
                Profile.LimitX1 = x1
                Profile.LimitX2 = x2
                Profile.LimitY1 = y1
                Profile.LimitY2 = y2

                Profile.GraphX1 = x1
                Profile.GraphX2 = x2
                Profile.GraphY1 = y1
                Profile.GraphY2 = y2

                Profile.Graph.Build()
            Else
                ' Keeps the user's current X range.
                Profile.SetGraph(Profile.GraphX1, y1, Profile.GraphX2, y2)
            End If

            ' May switch off ShowSub or Show3D when too few piles remain.
            ActiveButton()
            Graph.Build()

        End If
    End Sub

    Private Sub chkList_ItemCheck(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles chkList.ItemCheck
        ' ItemCheck fires before the check state changes, so the new state is taken from NewValue.
        Pile.Item(e.Index).Visible = e.NewValue

        Graph.Build()

    End Sub

    Public Sub SetList()
        Me.chkList.Items.Clear()
        For Each P In Pile
            Me.chkList.Items.Add(P.Name, P.Visible)
        Next
        ' Called with Nothing only to refresh the button states after the items are rebuilt.
        chkList_SelectedIndexChanged(Nothing, Nothing)
    End Sub

    Private Sub chkStandard_CheckedChanged() Handles ShowStandard.Update
        Build3(False)
    End Sub

    ''' <summary>
    ''' Saving needs at least one pile, the difference view needs two because it reads Pile(0) and
    ''' Pile(1), and delete needs a selected item. A toggle that becomes inactive is also unchecked.
    ''' </summary>
    Public Sub ActiveButton()
        SaveButton.Active = Pile.Count <> 0

        ShowSub.Active = Pile.Count >= 2
        Show3D.Active = Pile.Count >= 1

        DeleteButton.Active = Me.chkList.SelectedIndex <> -1

        ShowSub.Value = ShowSub.Value And ShowSub.Active
        Show3D.Value = Show3D.Value And Show3D.Active

    End Sub

    Private Sub chkList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkList.SelectedIndexChanged
        ActiveButton()

    End Sub

    ''' <summary>
    ''' Replaces the whole list with the deserialized one before rebuilding.
    ''' </summary>
    Private Sub LoadButton_Click() Handles LoadButton.Action
        Dim Path As String = OpenDialog(DataPath("*.pile"), "PileData")
        If Path = "" Then Exit Sub
        Me.Pile = LoadXML(Path, GetType(List(Of cPile)))
        Build3()
        SetList()
    End Sub

    Private Sub SaveButton_Click() Handles SaveButton.Action
        Dim Path As String = SaveDialog(DataPath("*.pile"), "PileData")
        If Path = "" Then Exit Sub
        SaveXML(Path, Pile)
    End Sub

    Private Sub CSVLoadButton_Action(ByVal Tag As Object) Handles CSVLoadButton.Action
        Dim Path As String = OpenDialog(DataPath("*.csv"), "CSVPileData")
        If Path = "" Then Exit Sub
        LoadCSVFile(Path)
        Build3()
        SetList()
    End Sub

    Private Sub CSVAppendButton_Action(ByVal Tag As Object) Handles CSVAppendButton.Action
        Dim Path As String = OpenDialog(DataPath("*.csv"), "CSVPileData")
        If Path = "" Then Exit Sub
        LoadCSVFile(Path, False)
        Build3()
        SetList()
    End Sub


    ''' <summary>
    ''' Lines are trimmed, and blank lines or lines starting with ' are skipped. A ListX or ListY
    ''' line with exactly three fields sets that axis scale, and a List line names one pile per
    ''' column. A line whose first field is numeric gives X followed by one Y per pile. Index holds
    ''' the pile count before loading, so appended columns map to new piles.
    ''' </summary>
    Public Sub LoadCSVFile(ByVal Path As String, Optional ByVal Clear As Boolean = True)

        Profile.ScaleX = RefProfile.ScaleX
        Profile.ScaleY = RefProfile.ScaleY

        If Clear Then Pile.Clear()

        Dim Index As Integer = Pile.Count

        Using F As New cFile(Path, OpenMode.Input, False)
            Do While Not F.Eof
                Dim S As String = Trim(F.Read)
                If S <> "" And Left(S, 1) <> "'" Then
                    Dim SS() As String = Split(S, ",")
                    Dim Val As String = SS(0).ToUpper

                    If Val = "ListX".ToUpper Then
                        If SS.Length = 3 Then Profile.ScaleX = New cAccess(SS(1), , SS(2), , , , , False, , True, True, True, AccessType.String)

                    ElseIf Val = "ListY".ToUpper Then
                        If SS.Length = 3 Then Profile.ScaleY = New cAccess(SS(1), , SS(2), , , , , False, , True, True, True, AccessType.String)

                    ElseIf Val = "List".ToUpper Then
                        If Clear Then Pile.Clear()
                        For i% = 1 To SS.Length - 1
                            Dim P As New cPile
                            P.Name = SS(i%)
                            Pile.Add(P)
                        Next

                    End If

                    If IsNumeric(SS(0)) Then
                        ' When no List header created piles, one pile is made per column, named 1,
                        ' 2 and so on.
                        If Pile.Count = Index Then
                            For i% = 1 To SS.Length - 1
                                Dim P As New cPile
                                P.Name = i%
                                Pile.Add(P)
                            Next
                        End If

                        For i% = 1 To SS.Length - 1
                            ' Column i goes to pile Index+i-1. Example: appending to 2 existing
                            ' piles, the row "5,10,20" adds (5,10) to pile 2 and (5,20) to pile 3.
                            With Pile.Item(i% - 1 + Index)
                                .DataX.Add(SS(0))
                                .DataY.Add(SS(i%))
                            End With
                        Next
                    End If
                End If
            Loop
        End Using
    End Sub

    ''' <summary>
    ''' The button is active only while an item is selected, so Index is not -1 here.
    ''' </summary>
    Private Sub cmdDelete_Click() Handles DeleteButton.Action
        Dim Index As Integer = Me.chkList.SelectedIndex
        With Me
            .Pile.RemoveAt(Index)
            .Build3()
            .ActiveButton()
            .SetList()
            .Graph.Build()
        End With
    End Sub

    ''' <summary>
    ''' Computes the scale factors between the cursors, then turns the normalized view on and
    ''' rebuilds while keeping the X view.
    ''' </summary>
    Private Sub NormalButton_Click() Handles StandardButton.Action
        Normal(Profile.CursorX1, Profile.CursorX2)
        ShowStandard.Value = True
        Build3(False)
    End Sub

    ''' <summary>
    ''' Takes each pile's maximum raw Y within [x1,x2]. Pile 0's maximum is the reference, and every
    ''' other pile gets Standard = reference/maximum. Example: a reference of 200 and a pile maximum
    ''' of 50 give 4. Pile 0's own Standard is not changed, and a pile whose maximum stays 0 keeps
    ''' its old factor.
    ''' </summary>
    Public Sub Normal(ByVal x1 As Double, ByVal x2 As Double)
        Dim Stand As Double
        For i% = 0 To Pile.Count - 1
            With Pile(i%)
                Dim I1 As Integer = -1
                Dim Dat As Double = 0
                For j% = 0 To .DataX.Count - 1
                    If RangeCheck(x1, .DataX(j%), x2) = 0 Then
                        If I1 = -1 Then I1 = j%
                        Dim I2 As Integer = j%
                        Dat = Math.Max(Dat, .DataY(j%))
                    End If
                Next
                If i% = 0 Then
                    Stand = Dat
                Else
                    If Dat <> 0 Then .Standard = Stand / Dat
                End If

            End With

        Next

    End Sub

    ''' <summary>
    ''' The difference is pile 0 minus pile 1, paired by index on the working values, so
    ''' normalization and the 3D offset are included. Points are matched by position, not by X.
    ''' </summary>
    Private Sub ShowSub_CheckedChanged() Handles ShowSub.Update
        If ShowSub.Value Then
            SubDataX.Clear()
            SubDataY.Clear()

            '計算区間
            Dim tN As Integer
            Dim P0 As cPile = Pile(0)
            Dim P1 As cPile = Pile(1)
            tN = Math.Min(P0.WorkY.Count, P1.WorkY.Count)
            For i% = 0 To tN - 1
                SubDataX.Add(P0.DataX(i%))
                SubDataY.Add(P0.WorkY(i%) - P1.WorkY(i%))
            Next
            ' Y limits come from the difference data, and the X view is copied from the main graph
            ' so both curves line up.
            SubGraph.CalcLimitSub(SubDataX, SubDataY, ScaleOffset)
            SubGraph.GraphX1 = Graph.GraphX1
            SubGraph.GraphX2 = Graph.GraphX2
        End If

        Graph.Update()
    End Sub

    ''' <summary>
    ''' Drawn as a marker layer over the curves, in gray with a zero line.
    ''' </summary>
    Private Sub Profile_DrawUpdate(ByVal Canvas As cCanvas, ByVal Graph As cGraph) Handles Profile.DrawMarker
        If ShowSub.Value Then
            With Profile
                SubGraph.DrawLine(Canvas, SubDataX, SubDataY, basColor.ColorGray)
                SubGraph.LineY(Canvas, 0, basColor.ColorGray)
            End With
        End If
    End Sub

    ''' <summary>
    ''' Both toggles trigger a full rebuild; SlideGraph is redrawn so its marker appears or
    ''' disappears with 3D.
    ''' </summary>
    Private Sub Show3D_CheckedChanged() Handles Show3D.Update, ShowTransparent.Update
        Build3()
        SlideGraph.Build()
    End Sub

    ''' <summary>
    ''' SlideGraph spans 0 to 1 on both axes; the end of the drag is clamped into that range and
    ''' becomes the new offset fractions.
    ''' </summary>
    Private Sub SlideGraph_Drag(ByVal Canvas As cCanvas, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) Handles SlideGraph.Drag
        SlideX = RangeLimit(0, x2, 1)
        SlideY = RangeLimit(0, y2, 1)
        SlideGraph.Build()
        Build3()
    End Sub

    Private Sub SlideGraph_DrawMarker(ByVal Canvas As cCanvas) Handles SlideGraph.Draw
        If SlideX = -1 Then Exit Sub
        ' Green shows the offset direction from the origin; red and blue run from the slide point
        ' to the right and top edges.
        If Show3D.Value Then
            SlideGraph.Line(Canvas, 0, 0, SlideX, SlideY, ColorGreen)
            SlideGraph.Line(Canvas, SlideX, SlideY, 1, SlideY, ColorRed)
            SlideGraph.Line(Canvas, SlideX, SlideY, SlideX, 1, ColorBlue)

        End If
    End Sub


End Class
