''' <summary>
''' Shows an X-ray diffraction profile on a cProfileSPC graph, with the horizontal axis in 2θ and
''' the vertical axis in intensity. When an XRD object is attached, the Build handler sizes the
''' graph from its processed profile, or from the raw counts while no profile exists. The Draw
''' handler then plots that data, and it sets DataY and Marker7 so that later base-class work uses
''' the same series. Four toggle actions control the peak labels and rebuild the graph when they
''' change. Adding or freeing a marker, or rebuilding the markers, edits the XRD engine and then
''' calls XRD.Update.
''' </summary>
Public Class cProfileXRD
    Inherits cProfileSPC

    Public WithEvents ShowHKL As cAction
    Public WithEvents ShowTheta2 As cAction
    Public WithEvents ShowValueD As cAction
    Public WithEvents ShowDetail As cAction
    Public WithEvents XRD As cXRD

    Sub New(ByVal Graph As cGraph, Optional ByVal View As cGraphView = Nothing)
        MyBase.New(Graph, View)

        ' Each toggle starts from the matching shared setting in mSpectrum.spc, so a new view
        ' opens with the user's last label choices.
        ShowHKL = New cAction(mSpectrum.spc.ShowHKL)
        ShowTheta2 = New cAction(mSpectrum.spc.ShowTheta2)
        ShowValueD = New cAction(mSpectrum.spc.ShowValueD)
        ShowDetail = New cAction(mSpectrum.spc.ShowDetail)

        ScaleX = mSpectrum.spc.Theta2XRD
        ScaleY = mSpectrum.spc.IntensityXRD
    End Sub

    Public Overrides Function NewFrame() As cFrame
        Dim Frame As New cFrame(Nothing, "ProfileXRD", "プロファイル")

        Frame.isPanelY = True

        With Frame
            .ProfileFlag = True
            ' View is only replaced when the frame returns a chart view object; otherwise the View
            ' given to the constructor is kept.
            Dim ChartView As Object = .GraphView(Graph)
            If isObject(ChartView) Then
                View = ChartView.View
            End If
            With .ToolBar
                .Item(QuickButton)
                .Item(WideButton)
                .Item(LockButton)
                .Item()
                .Item(ZoomButton)
                .Item(PeakButton)
                .Item()
                .Item(QuickXButton)
                .Item(QuickYButton)
                .Item()
                .Item(ManualButton)
                .Item(PileButton)
                .Item()
                .Item(CSVButton)
                .Item(EXCELButton)
                .Item(BitmapButton)
                ' The four label toggles come after this Frame call, so they are grouped apart
                ' from the plotting and export buttons.
                .Frame()
                .Item(ShowDetail)
                .Item(ShowHKL)
                .Item(ShowTheta2)
                .Item(ShowValueD)
            End With
        End With
        Return Frame
    End Function

    Private Sub Profile_BuildEvent2() Handles MyBase.Build
        ' Sets the plot limits from the base DataX/DataY series, passing 1.0 and 1.2 as its last
        ' two arguments.
        CalcLimit(DataX, DataY, 1.0, 1.2)
    End Sub

    Private Sub ShowMarker_Update() Handles ShowHKL.Update, ShowTheta2.Update, ShowValueD.Update, ShowDetail.Update
        ' Only the HKL toggle changes state here: memo text is shown exactly when ShowHKL is on.
        ' The other three toggles take effect when the rebuild redraws the labels.
        MarkerMemo = CBool(ShowHKL.Value)
        Graph.Build()
    End Sub

    Private Sub Profile_DrawBuild(ByVal Canvas As cCanvas, ByVal Graph As cGraph) Handles MyBase.Draw

        If DataDraw Then
            With Me
                .DrawFrame(Canvas, ScaleStyle.Scale, ScaleStyle.Scale)
                .Graph.DrawLine(Canvas, DataX, DataY)
            End With
        End If

    End Sub

    Private Sub cXRFGraph_Marker(ByVal Canvas As cCanvas, ByVal Graph As cGraph, ByVal px As Double, ByVal py As Double) Handles MyBase.Marker

        If isObject(GaussPeak) Then
            For Each q In GaussPeak
                Call DrawMarker2(q, Canvas, Graph, Color.Red)
            Next
            ' The readout is empty unless InOut is set. It shows the cursor 2θ and intensity, the
            ' d spacing from Theta2ToD, and that d converted back to 2θ.
            Call Me.Graph.FrameText(Canvas, iif(InOut, Format(px, ScaleX.Style) & ScaleX.Unit & "  " & Format(py, ScaleY.Style) & ScaleY.Unit & "  d:" & Theta2ToD(px) & " " & DToTheta2(Theta2ToD(px)) & "", ""), 19, ColorRed, 0, 0)
        End If
    End Sub

    Private Sub Graph_Draw(ByVal Canvas As cCanvas, ByVal Graph As cGraph) Handles MyBase.Draw
        If isObject(XRD) Then
            With Me
                If isObject(XRD.Engine.RefDataX) Then
                    Call Graph.DrawLine(Canvas, XRD.Engine.RefDataX, XRD.Engine.RefDataY, ColorGray)
                End If
                ' An empty Profile means the data has not been processed yet, so the raw counts
                ' are plotted and no peak markers are attached.
                If XRD.Profile.Count = 0 Then
                    Call Graph.DrawLine(Canvas, XRD.Angle, XRD.Raw)
                    .DataY = XRD.Raw
                    .Marker7 = Nothing
                Else
                    ' Detail mode plots the processing stages over each other: raw in gray, Kα2
                    ' work data in green, smoothing in blue and background in red, with the
                    ' engine's WorkLine text.
                    If CBool(.ShowDetail.Value) Then
                        Call .Graph.FrameText(Canvas, XRD.Engine.WorkLine, 44, ColorRed, 0, 0)
                        Call .Graph.DrawLine(Canvas, XRD.Angle, XRD.Raw, ColorGray)
                        Call .Graph.DrawLine(Canvas, XRD.Angle, XRD.Engine.WorkKa2, ColorGreen)
                        Call .Graph.DrawLine(Canvas, XRD.Angle, XRD.Smoothing, ColorBlue)
                        Call .Graph.DrawLine(Canvas, XRD.Angle, XRD.Background, ColorRed)
                    Else
                        Call .Graph.DrawLine(Canvas, XRD.Angle, XRD.Profile)
                    End If
                    .DataY = XRD.Profile
                    .Marker7 = XRD.Peak
                End If
                ' The frame is drawn after the lines so that the axes stay on top of the data.
                .DrawFrame(Canvas, ScaleStyle.Scale, ScaleStyle.Scale)
            End With
        End If
    End Sub

    Private Sub Profile_BuildEvent() Handles MyBase.Build
        If isObject(XRD) Then
            ' This picks the same series as Graph_Draw, so the profile limits match what is
            ' plotted.
            If XRD.Profile.Count = 0 Then
                Me.Graph.CalcProfile(XRD.Angle, XRD.Raw, 1.2)
            Else
                Me.Graph.CalcProfile(XRD.Angle, XRD.Profile, 1.2)
            End If
        End If
    End Sub

    Private Sub Graph_DrawMarkerEvent(ByVal Marker As cPeakXRD, ByVal Canvas As cCanvas, ByVal Graph As cGraph, ByVal Color As System.Drawing.Color) Handles MyBase.DrawMarkerEvent2
        If isObject(XRD) Then
            With Marker
                Dim sw As Integer = Canvas.TextSizeX("0")
                Dim sx As Integer = Graph.CalcX(Canvas, .DataX)
                Dim sy As Integer = Graph.CalcY(Canvas, .DataY)

                ' A flagged marker is always red; any other marker uses the color passed in by the
                ' caller.
                Dim C As cColor = iif(.Flag, ColorRed, New cColor(ConvColor(Color)))
                C = C.NewColor(1, ContentAlignment.MiddleLeft, 270, False)

                Dim m As Integer
                If .Flag Then m = 0

                If MarkerTitle Or MarkerValue Or MarkerMemo Then
                    'ライン
                    If isObject(.BaseX) Then
                        Dim by As Integer = Graph.CalcX(Canvas, .BaseX)
                        Canvas.Line(by, sy - 3, by, sy - (sw * 1) - 3, ColorRed)
                    End If
                    ' The tick rises from 3 pixels above the peak top to one digit width higher,
                    ' and the label is placed at that tick's upper end.
                    Canvas.Line(sx, sy - 3, sx, sy - (sw * 1) - 3, C)
                End If

                '値の表示
                Dim Text As String = ""
                ' Label text is built in a fixed order, d value first and then angle. For example,
                ' Value "3.14" and DataX 28.4 with both toggles on give "(3.14Å) (28.4 deg) ".
                If .Value <> "" And ShowValueD.Value Then
                    Text = "(" & .Value & "Å) "
                End If

                If ShowTheta2.Value Then
                    Text &= "(" & .DataX & " deg) "
                End If

                Dim Title As String = ""

                If MarkerTitle And .Title <> "" Then
                    Title &= .Title & " "
                End If
                If MarkerValue And Text <> "" Then
                    Title &= Text & " "
                End If
                If MarkerMemo And .Memo <> "" Then
                    Title &= .Memo
                End If

                ' The stored label size is one digit width times the title length plus one, so a
                ' 10-character title records 11 digit widths.
                .SizeX = Canvas.TextSizeX("0") * (Title.Length + 1)
                .SizeY = Canvas.TextSizeY("0")
                Canvas.Text(Title, sx + 2, sy - (sw * 1) - 3, C)

                '----------------------------------------------
                'デバッグ用描画
                '----------------------------------------------

                Dim dx As Double = .DataX
                Dim dy As Double = .DataY
                Dim w As Double = .Width
                ' Channel index of the peak center in the engine's data. The loop below steps
                ' outward from it through DataX.
                Dim cn As Integer = XRD.Engine.GetChanel(dx)

                If .Flag Then
                    Dim lx As New List(Of Double)
                    Dim ly As New List(Of Double)
                    Dim rx As New List(Of Double)
                    Dim ry As New List(Of Double)
                    lx.Add(dx)
                    ly.Add(dy)
                    rx.Add(dx)
                    ry.Add(dy)
                    For i = 1 To 50
                        ' Once either side runs past the data, every larger i fails as well. Both
                        ' curves therefore stop at the nearer edge: with cn = 10, each side gets
                        ' 11 points including the center.
                        If 0 <= cn - i And cn + i < DataX.Count Then
                            Dim ldx As Double = Val(DataX(cn - i))
                            Dim rdx As Double = Val(DataX(cn + i))
                            lx.Add(ldx)
                            ' Each side is a Gaussian scaled to the peak height dy, using twice
                            ' its own half width, so asymmetric peaks draw with different left and
                            ' right spreads.
                            ly.Add(SingleGauss(ldx, dx, CDbl(.WidthL) * 2) * dy)
                            rx.Add(rdx)
                            ry.Add(SingleGauss(rdx, dx, CDbl(.WidthR) * 2) * dy)
                        End If
                    Next
                    Call Graph.DrawLine(Canvas, lx, ly, ColorRed)
                    Call Graph.DrawLine(Canvas, rx, ry, ColorRed)
                    ' Boxes at half height, WidthL left and WidthR right of the center, show the
                    ' fitted half widths; the third box marks the peak top.
                    Call Graph.Mark(Canvas, dx - CDbl(.WidthL), CDbl(.DataY) / 2, GraphMark.Box, ColorRed, False, 1)
                    Call Graph.Mark(Canvas, dx + CDbl(.WidthR), CDbl(.DataY) / 2, GraphMark.Box, ColorRed, False, 1)
                    Call Graph.Mark(Canvas, dx, CDbl(.DataY), GraphMark.Box, ColorRed, False, 1)
                End If

            End With
        End If
    End Sub

    Private Sub Graph_AddMarkerEvent(ByVal px As Double, ByVal py As Double) Handles MyBase.AddMarkerEvent
        If isObject(XRD) Then
            ' A new marker has an empty title and its d spacing taken from the clicked 2θ.
            ' XRD.Update then reprocesses the data with that marker included.
            XRD.Engine.SetMarker(px, py, "", Theta2ToD(px))
            XRD.Update()
        End If
    End Sub

    Private Sub Profile_FreeMarkerEvent(ByVal Marker As cPeakXRD) Handles MyBase.FreeMarkerEvent
        If isObject(XRD) Then
            ' Integrals are recomputed before Update so that the refreshed results no longer count
            ' the freed marker.
            XRD.Engine.CalcIntegral()
            XRD.Update()
        End If
    End Sub

    Private Sub cProfileXRD_BuildMarkerEvent() Handles MyBase.BuildMarkerEvent
        If isObject(XRD) Then
            XRD.Update()
        End If
    End Sub
End Class
