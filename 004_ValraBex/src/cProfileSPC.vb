''' <summary>
''' Shows a spectrum held as parallel DataX/DataY lists and draws it as a line inside a scaled
''' frame. A double-click zooms around the nearest peak, or rescales by a factor when there are no
''' lists. The Check, Pos and Move marker handlers share grip indexes on cPeakXRD markers: 0 is the
''' apex, and 1 and 2 are the left and right half-height edges. The toolbar exports pairs, fits the
''' height to the cursor span or opens the pile view, and the data-dependent buttons are hidden when
''' the lists are empty.
''' </summary>
Public Class cProfileSPC
    Inherits cProfile2

    Public Title As String
    Public Data As cData
    ''' <summary>
    ''' Indexes are shared between the two lists; the exports stop at the shorter list, but ClickD
    ''' reads DataY at every DataX index.
    ''' </summary>
    Public DataX, DataY As List(Of Double)
    Public GaussPeak As List(Of cPeakXRD)
    Public DataDraw As Boolean = True

    Public Sub Print(ByVal Canvas As cCanvas)
        Me.Canvas = Setup(Canvas)
        RaiseDraw(Me.Canvas)
    End Sub

    ''' <summary>
    ''' Adds the same button sequence as SetBasicToolButton, so a change to one needs the same
    ''' change in the other.
    ''' </summary>
    Public Overridable Function NewFrame() As cFrame
        Dim Frame As New cFrame(Nothing, "ProfileSPC", "プロファイル")
        Frame.isPanelY = True

        With Frame
            .ProfileFlag = True
            Dim Temp = .GraphView(Graph)
            If isObject(Temp) Then View = Temp.View
            With .ToolBar
                .Item(QuickButton)
                .Item(WideButton)
                .Item(LockButton)
                .Item()
                .Item(ZoomButton)
                .Item(PeakButton)
                .Item()
                .Item(ManualButton)
                .Item(PileButton)
                .Item()
                .Item(CSVButton)
                .Item(EXCELButton)
                .Item(BitmapButton)
            End With
        End With
        Return Frame
    End Function

    Public Sub New(ByVal Graph As cGraph, Optional ByVal View As cGraphView = Nothing)
        MyBase.New(Graph, View)

        ' These placeholder scales, formatted "0.000", stay only until SetData or a subclass
        ' assigns real ones.
        ScaleX = New cAccess("X", Nothing, "unit", , "0.000")
        ScaleY = New cAccess("Y", Nothing, "unit", , "0.000")
    End Sub

    Public Sub SetBasicToolButton(ByVal Panel As cControl)
        With Panel
            .Item(QuickButton)
            .Item(WideButton)
            .Item(LockButton)
            .Item()
            .Item(ZoomButton)
            .Item(PeakButton)
            .Item()
            .Item(ManualButton)
            .Item(PileButton)
            .Item()
            .Item(CSVButton)
            .Item(EXCELButton)
            .Item(BitmapButton)
        End With
    End Sub

    ''' <summary>
    ''' The lists are reference types, so the profile keeps the caller's own list objects.
    ''' </summary>
    Public Sub SetData(ByVal Title As String, ByVal Data As cData, ByVal DataX As List(Of Double), ByVal DataY As List(Of Double), ByVal ScaleX As cAccess, ByVal ScaleY As cAccess)
        Me.Title = Title
        Me.Data = Data
        Me.DataX = DataX
        Me.DataY = DataY
        Me.ScaleX = ScaleX
        Me.ScaleY = ScaleY
    End Sub
    Public Overrides Sub ClickD(ByVal px As Double, ByVal py As Double, ByVal button As System.Windows.Forms.MouseButtons)
        Dim i, j, k As Integer
        Dim xx1, xx2 As Double
        If Me.Active Then
            If isObject(DataX) Then
                ' While Buffer has entries, the double-click only calls Wide and the peak search
                ' is skipped.
                If Buffer.Count <> 0 Then
                    Wide()
                    Return
                End If

                ' Stops at the first sample right of the click; if no sample lies to the right, i
                ' ends at Count and the next loop does not run.
                For i = 0 To DataX.Count - 1
                    If px < DataX(i) Then Exit For
                Next
                ' Climbs rightward while Y does not fall, stopping on a local top; only the
                ' no-sample-to-the-right case keeps i at Count and returns.
                For i = i To DataX.Count - 1 - 1
                    If DataY(i) > DataY(i + 1) Then Exit For
                Next
                If i = DataX.Count Then Return

                ' Walks back left across any flat or rising run, so i settles on the left end of
                ' the top.
                For i = i To 1 Step -1
                    If DataY(i) > DataY(i - 1) Then Exit For
                Next
                ' The view top is 1.3 times the apex, and py/10 is the edge threshold: an apex of
                ' 1000 gives a top of 1300 and edges at the first samples below 130.
                px = DataX(i) : py = DataY(i) * 1.3
                ' Where no sample on a side falls that low, the outermost sample is the edge.
                xx1 = DataX(0) : xx2 = DataX(DataX.Count - 1)

                For j = i To 0 Step -1
                    If py / 10 > DataY(j) Then
                        xx1 = DataX(j) : Exit For
                    End If
                Next
                For k = i To DataX.Count - 1
                    If py / 10 > DataY(k) Then
                        xx2 = DataX(k) : Exit For
                    End If
                Next

                ' The X span is twice the apex-to-edge distance on each side: an apex at 50 with
                ' edges at 48 and 53 gives 46 to 56.
                SetGraph(px - (px - xx1) * 2, 0, px + (xx2 - px) * 2, py, True, True)
            Else
                With Me
                    ' Half-extents around CursorX1/Y1: the left button halves them to zoom in 2x,
                    ' and any other button doubles them.
                    Dim W As Double = (.GraphX2 - .GraphX1) / 2
                    Dim H As Double = (.GraphY2 - .GraphY1) / 2
                    If button = Windows.Forms.MouseButtons.Left Then
                        W /= 2 : H /= 2
                    Else
                        W *= 2 : H *= 2
                    End If
                    SetGraph(.CursorX1 - W, .CursorY1 - H, .CursorX1 + W, .CursorY1 + H, True, True)
                End With
            End If
        End If
    End Sub


    Private Sub Graph_CheckMarkerEvent(ByRef Index As Integer, ByVal Marker As cPeakXRD, ByVal Canvas As cCanvas, ByVal Graph As cGraph, ByVal px As Double, ByVal py As Double) Handles MyBase.CheckMarkerEvent2
        Dim x2, y2, mx2, my2 As Integer
        With Marker
            x2 = Graph.CalcX(Canvas, CDbl(.DataX)) : y2 = Graph.CalcY(Canvas, CDbl(.DataY))
            mx2 = Graph.CalcX(Canvas, px) : my2 = Graph.CalcY(Canvas, py)

            ' The apex grip is a box SizeY pixels wide, centred on the apex, spanning SizeX pixels
            ' from the apex pixel row.
            If RangeCheck(x2 - .SizeY / 2, mx2, x2 + .SizeY / 2) = 0 AndAlso RangeCheck(y2, my2, y2 - .SizeX) = 0 Then
                Index = Math.Sqrt((x2 - mx2) ^ 2 + (y2 - my2) ^ 2)
                Index = 0
            ElseIf Graph.CheckMarker(Canvas, px, py, CDbl(.DataX) - Val(.WidthL), CDbl(.DataY) / 2) Then
                Index = 1
            ElseIf Graph.CheckMarker(Canvas, px, py, CDbl(.DataX) + Val(.WidthR), CDbl(.DataY) / 2) Then
                Index = 2
            Else
                Index = -1
            End If
        End With
    End Sub

    Private Sub Graph_MoveMarkerEvent(ByVal Marker As cPeakXRD, ByVal px As Double, ByVal py As Double, ByVal Index As Integer) Handles MyBase.MoveMarkerEvent2
        With Marker
            Select Case Index
                Case 0
                    ' Positions are stored as text in the scale's format, and Value is then
                    ' recomputed from the stored apex X.
                    .DataX = ScaleX.ValueToText(px)
                    .DataY = ScaleY.ValueToText(py)
                    .Value = basXRDMain.Theta2ToD(CDbl(.DataX))
                Case 1
                    ' Clamped at zero so an edge cannot cross the apex: with an apex at 30,
                    ' dragging to 29.6 gives 0.4, and dragging to 30.2 gives 0.
                    .WidthL = ScaleX.ValueToText(Math.Max(0, CDbl(.DataX) - px))
                    .Width = ScaleX.ValueToText(Val(.WidthL) + Val(.WidthR))
                Case 2
                    .WidthR = ScaleX.ValueToText(Math.Max(0, px - CDbl(.DataX)))
                    .Width = ScaleX.ValueToText(Val(.WidthL) + Val(.WidthR))
            End Select
        End With
    End Sub
    Private Sub Graph_PosMarkerEvent(ByVal Marker As cPeakXRD, ByRef PosX As Double, ByRef PosY As Double, ByVal Index As Integer) Handles MyBase.PosMarkerEvent
        With Marker
            Select Case Index
                Case 0
                    ' Must return the same points that Graph_CheckMarkerEvent tests, or a drag
                    ' would start away from the grip.
                    PosX = .DataX : PosY = .DataY
                Case 1
                    PosX = .DataX - Val(.WidthL) : PosY = .DataY / 2
                Case 2
                    PosX = .DataX + Val(.WidthR) : PosY = .DataY / 2
            End Select
        End With
    End Sub
    Private Sub Graph_AskAddMarkerEvent(ByRef Flag As Boolean) Handles MyBase.AskAddMarkerEvent
        ' Flag is left untouched when there is no list.
        If isObject(DataX) Then Flag = DataX.Count <> 0
    End Sub


    Private Sub Profile_BuildEvent() Handles MyBase.Build
        ' Limits are recomputed from the data on each Build.
        If isObject(DataX) Then CalcLimit(DataX, DataY, 1, 1.2)
    End Sub
    Private Sub Profile_DrawBuild(ByVal Canvas As cCanvas, ByVal Graph As cGraph) Handles MyBase.Draw
        ' When DataDraw is off, neither the frame nor the curve is drawn.
        If DataDraw Then
            With Me
                .DrawFrame(Canvas, ScaleStyle.Scale, ScaleStyle.Scale)
                .Graph.DrawLine(Canvas, DataX, DataY)
            End With
        End If
    End Sub
    Private Sub EXCELButton_Action() Handles EXCELButton.Action
        ' Tab-separated text with a header row of scale titles, placed on the clipboard.
        Dim txt As String = ScaleX.Title & vbTab & ScaleY.Title & vbCrLf
        Dim i As Integer
        For i = 0 To Math.Min(DataX.Count, DataY.Count) - 1
            txt &= DataX(i) & vbTab & DataY(i) & vbCrLf
        Next
        SetClipboardText(txt)
    End Sub
    Private Sub CSVButton_Action() Handles CSVButton.Action
        Dim Path As String = SaveDialog(DataPath("*.csv"), "Profile.CSVSave"), i As Integer

        If Path <> "" Then
            ' Using closes the file even if a write fails.
            Using F As New cFile(Path, OpenMode.Output, False)
                F.Write(CSV({ScaleX.Title, ScaleY.Title}))
                For i = 0 To Math.Min(DataX.Count, DataY.Count) - 1
                    F.Write(CSV({CStr(DataX(i)), CStr(DataY(i))}))
                Next
            End Using
        End If
    End Sub
    Private Sub PeakButton_Action() Handles PeakButton.Action
        Dim i As Integer, Max As Double
        For i = 0 To DataX.Count - 1
            ' Takes the largest Y among samples whose X lies between the cursors; Max starts at 0,
            ' so all-negative data yields 0.
            If RangeCheck(Me.CursorX1, DataX(i), Me.CursorX2) = 0 Then Max = Math.Max(Max, DataY(i))
        Next
        ' Only the top changes, to 110% of that maximum.
        SetGraph(Me.GraphX1, Me.GraphY1, Me.GraphX2, Max * 1.1, True, True)
    End Sub
    Private Sub cGraphControl_FrameDraw(ByVal Canvas As ValraBex.cCanvas) Handles View.SetupEvent
        If isObject(DataX) Then
            ' When DataX is Nothing, the visibility of these buttons is not changed.
            PeakButton.Visible = Not DataX.Count = 0
            PileButton.Visible = Not DataX.Count = 0
            CSVButton.Visible = Not DataX.Count = 0
            EXCELButton.Visible = Not DataX.Count = 0
        End If
    End Sub
    Private Sub PileButton_Action() Handles PileButton.Action
        If isObject(Data) Then
            ' The pile label prefers Title, then the data's name, and is empty when there is no
            ' data.
            If Title <> "" Then
                prg.ShowPile(Me, Title)
            Else
                prg.ShowPile(Me, Data.DataName)
            End If
        Else
            prg.ShowPile(Me, "")
        End If
    End Sub

    Public WithEvents ToolButton As New cAction(Resource.acs.ToolMenu)
    Public WithEvents ToolCSV As ToolStripButton

    Event ToolMenu()
    Private Sub ToolButton_Action() Handles ToolButton.Action
        ' Forwards the tool button to listeners of ToolMenu.
        RaiseEvent ToolMenu()
    End Sub
End Class
