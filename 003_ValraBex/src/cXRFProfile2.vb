''' <summary>
''' データセット
''' </summary>
Public Class cXRFProfile2
    Inherits cProfile

    Public XRFName As String

    ''' <summary>
    ''' These are parallel per-channel lists that share one index i. The constructor fills all of
    ''' them except Detail, which only SetDetail fills.
    ''' </summary>
    Public Energy As List(Of Double) = New List(Of Double)
    Public Raw As List(Of Double) = New List(Of Double)
    Public Profile As List(Of Double) = New List(Of Double)
    Public Fitting As List(Of Double) = New List(Of Double)
    Public Detail As List(Of Double) = New List(Of Double)
    Public Background As List(Of Double) = New List(Of Double)

    ''' <summary>
    ''' When set, DrawProfile outlines this view's range with two boxes.
    ''' </summary>
    Public Zoom As cXRFProfile2

    ''' <summary>
    ''' Labels are added by the constructor, SetDetail and SetDetail2. Nothing in this class removes
    ''' them, so repeated calls add more.
    ''' </summary>
    Public Marker5 As List(Of cGraphMarker) = New List(Of cGraphMarker)
    Public FillColor As Color

    Private Engine As cXRFElement = New cXRFElement(ProgramPath(""), "")


    ''' <summary>
    ''' Each channel of XRF is copied. Raw is divided by CPSRate and is copied only when XRF has raw
    ''' data, so Raw may stay empty. The area then runs from the origin to the largest energy and
    ''' the largest profile value.
    ''' </summary>
    Public Sub New(ByVal Name As String, ByVal XRF As cXRF, Optional ByVal Result As List(Of cPeakXRF) = Nothing)
        MyBase.New(New cGraphView(XRF.Graph, 1.0), Nothing)

        '------------------------------------------------

        Dim i As Integer
        Dim LimitX As Double
        Dim LimitY As Double

        XRFName = XRF.Name

        With XRF
            For i = 0 To .Count - 1

                Energy.Add(.Energy(i))

                If .Raw.Count <> 0 Then
                    Raw.Add(.Raw(i) / .CPSRate())
                End If

                Profile.Add(.Profile(i))
                Fitting.Add(.Fitting(i))
                Background.Add(.Background(i))

                ' Both limits start at 0, so the area's upper corner is never below the origin.
                LimitX = Math.Max(LimitX, .Energy(i))
                LimitY = Math.Max(LimitY, .Profile(i))
            Next
            '-------------------------------------------
            SetArea(0.0, 0.0, LimitX, LimitY, True)

            If IsObject(Result) Then

                ' For each result on this profile, the label sits at the element's first line
                ' energy. Its height is Fitting at the first channel whose energy is at least that
                ' energy. For example, with a line at 6.40 and channels at 6.38 and 6.41, the
                ' height is Fitting at 6.41. Area has no initializer, so when no channel qualifies
                ' it keeps the previous match's value.
                For Each xxx In Result
                    If XRF.Name = xxx.Profile Then
                        Dim Marker As cElementMarker
                        Dim Area As Double
                        Marker = Engine.SearchMarkerZ(xxx.Name)
                        ' This local shadows the Energy field, which is why the list below is read
                        ' as Me.Energy.
                        Dim Energy As Double = Marker.Line(0).Energy

                        For i = 0 To .Count - 1
                            If (Energy <= Me.Energy(i)) Then
                                Area = Me.Fitting(i)
                                Exit For
                            End If
                        Next

                        Me.Marker5.Add(New cGraphMarker(xxx.Name, Marker.Line(0).Energy, Area))
                    End If
                Next
                '-----------------------------------------
            End If


        End With
        '------------------------------------------------
    End Sub

    ''' <summary>
    ''' The last XRF whose name matches Result.Profile is chosen. When none matches, SetDetail2
    ''' zooms by element name instead.
    ''' </summary>
    Public Sub SetDetail(ByVal Lorbevio As cSpectrum, ByVal Result As cResultValue)

        Dim Element As cXRF = Nothing
        For Each xxx In Lorbevio.XRF
            If Result.Profile = xxx.Name Then
                Element = xxx
            End If
        Next

        If IsNothing(Element) Then
            SetDetail2(Result.Name)
            Return
        End If

        '------------------------------------------------
        XRFName = Result.Name
        FillColor = ConvColor(Result.Color)
        '------------------------------------------------
        Dim i As Integer
        ' Channels for which RangeCheck with Range1 and Range2 gives 0 read Result.Fitting shifted
        ' by Range1. For example, with Range1 = 100, channel 105 reads index 5. Every other
        ' channel gets 0.0, so Detail matches Energy in length.
        For i = 0 To Energy.Count - 1
            If RangeCheck(Result.Range1, i, Result.Range2) = 0 Then
                Detail.Add(Result.Fitting(i - Result.Range1))
            Else
                Detail.Add(0.0)
            End If
        Next

        Dim Ys As List(Of Double)
        Ys = Profile

        '------------------------------------------------
        Dim Marker As cElementMarker
        Marker = Engine.SearchMarkerZ(Result.Name)


        Dim X1 As Double = -1
        Dim X2 As Double
        ' Each easy line adds a label at the first channel above its energy, using Fitting for a
        ' main result and Profile otherwise. The x window is the union of ±0.4 around every line:
        ' lines at 6.40 and 7.06 give 6.00 to 7.46.
        For Each Line In Marker.Easy
            Dim Y As Double
            For i = 0 To Energy.Count - 1
                If Energy(i) > Line.Energy Then
                    If Result.Main Then
                        Y = Fitting(i)
                    Else
                        Y = Profile(i)
                    End If
                    Exit For
                End If
            Next
            '------------------------------------------------
            If X1 = -1 Then
                X1 = Line.Energy - 0.4
                X2 = Line.Energy + 0.4
            Else
                X1 = Math.Min(X1, Line.Energy - 0.4)
                X2 = Math.Max(X2, Line.Energy + 0.4)
            End If

            Dim Marker5 As New cGraphMarker(Line.Name, Line.Energy, Y)
            Me.Marker5.Add(Marker5)
        Next
        '------------------------------------------------
        Dim Y1, Y2 As Double
        Y1 = -1
        ' The y range covers the same series used for the labels, over channels inside the x
        ' window. If no channel falls inside it, Y1 stays at the -1 marker and Y2 at 0.
        For i = 0 To Energy.Count - 1
            If RangeCheck(X1, Energy(i), X2) = 0 Then
                If Result.Main Then
                    If Y1 = -1 Then
                        Y1 = Fitting(i)
                        Y2 = Fitting(i)
                    Else
                        Y1 = Math.Min(Y1, Fitting(i))
                        Y2 = Math.Max(Y2, Fitting(i))
                    End If
                Else
                    If Y1 = -1 Then
                        Y1 = Profile(i)
                        Y2 = Profile(i)
                    Else
                        Y1 = Math.Min(Y1, Profile(i))
                        Y2 = Math.Max(Y2, Profile(i))
                    End If
                End If
            End If
        Next
        SetGraph2(X1, Y1, X2, Y2)

        '------------------------------------------------

        Ys = Nothing
    End Sub

    ''' <summary>
    ''' SetDetail2 zooms in the same way as SetDetail, but it always uses Fitting. When the element
    ''' is unknown it returns with only XRFName changed.
    ''' </summary>
    Public Sub SetDetail2(ByVal Name As String)
        '------------------------------------------------
        XRFName = Name
        '------------------------------------------------
        Dim Ys As List(Of Double)
        Ys = Profile

        Dim Marker As cElementMarker
        Dim X1 As Double = -1
        Dim X2 As Double
        Dim i As Integer

        Marker = Engine.SearchMarkerZ(Name)

        If IsNothing(Marker) Then Return

        For Each Line In Marker.Easy

            Dim Area As Double = 0
            Dim Back As Double = 0

            For i = 0 To Energy.Count - 1
                If Energy(i) > Line.Energy Then
                    Area = Fitting(i)
                    Back = Background(i)
                    Exit For
                End If
            Next

            '------------------------------------------------
            Dim EnergyRange As Double
            ' The half-width comes from CalcLine on the line energy, so the window varies per line
            ' instead of the fixed 0.4 used in SetDetail.
            EnergyRange = CalcLine(5.0, 0.27, 40.0, 0.519, Line.Energy)

            '------------------------------------------------
            If X1 = -1 Then
                X1 = Line.Energy - EnergyRange
                X2 = Line.Energy + EnergyRange
            Else
                X1 = Math.Min(X1, Line.Energy - EnergyRange)
                X2 = Math.Max(X2, Line.Energy + EnergyRange)
            End If

            ' This label sits at background height rather than at the fitted peak.
            Dim Marker5 As New cGraphMarker(Line.Name, Line.Energy, Back)
            Me.Marker5.Add(Marker5)
        Next
        '------------------------------------------------
        Dim Y1, Y2 As Double
        Y1 = -1
        For i = 0 To Energy.Count - 1
            If RangeCheck(X1, Energy(i), X2) = 0 Then
                If Y1 = -1 Then
                    Y1 = Fitting(i)
                    Y2 = Fitting(i)
                Else
                    Y1 = Math.Min(Y1, Fitting(i))
                    Y2 = Math.Max(Y2, Fitting(i))
                End If
            End If
        Next

        ' The upper limits are floored at 0.1 so an empty window still has extent: no channels
        ' inside leaves Y2 at 0, which becomes 0.1.
        SetGraph2(X1, Y1, Math.Max(X2, 0.1), Math.Max(Y2, 0.1))

        Ys = Nothing
    End Sub

    Public Function Count() As Integer
        Count = Profile.Count
    End Function

    ''' <summary>
    ''' ScaleOffset scales only the top y limit. The stored LimitY1 and LimitY2 also give the height
    ''' of the yellow box in a parent's DrawProfile.
    ''' </summary>
    Public Sub SetGraph2(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
        LimitX1 = x1 : LimitY1 = y1
        LimitX2 = x2 : LimitY2 = y2 * ScaleOffset

        SetGraph(x1, y1, x2, y2 * ScaleOffset, True, True)
    End Sub

    ''' <summary>
    ''' The order is frame, name, raw bars, the profile, fitting and background curves, detail,
    ''' labels and zoom boxes. The frame is drawn again at the end to lie over the fills.
    ''' </summary>
    Public Sub DrawProfile(ByVal Canvas As cCanvas)

        DrawFrame(Canvas, ScaleStyle.Scale, ScaleStyle.Scale)

        '------------------------------------------------
        ' 名称
        Graph.FrameText(Canvas, XRFName, 42, ColorBold, 0, 0)
        '------------------------------------------------
        If Energy.Count <> 0 Then
            Dim X As List(Of Double) = Me.Energy
            Dim Y As List(Of Double) = Me.Raw
            Dim i As Integer
            ' Bar i spans channels i-1 to i, and its height is the mean of their raw values: 10
            ' and 14 give 12. The bars stop at the shorter of Energy and Raw, so an empty Raw
            ' draws none.
            For i = 1 To Math.Min(X.Count, Y.Count) - 1
                Dim clr As New cColor("255, 255, 170")
                Graph.Box(Canvas, X.Item(i - 1), 0.0, X.Item(i), (Y.Item(i - 1) + Y.Item(i)) / 2, clr, True)
            Next
            '-------------------------------------------
            Graph.DrawLine(Canvas, Me.Energy, Profile, ColorBlack, False)
            Graph.DrawLine(Canvas, Me.Energy, Fitting, ColorBlue, False)
            Graph.DrawLine(Canvas, Me.Energy, Background, ColorRed, False)
            '-------------------------------------------
            If Detail.Count <> 0 Then Graph.DrawLine(Canvas, Me.Energy, Detail, New cColor(ConvColor(FillColor)), True)

            '-------------------------------------------
            For Each xxx In Marker5
                With xxx
                    Graph.Text(Canvas, .Name, .px, .py, ColorBlue.NewColor(1, ContentAlignment.BottomCenter, 0, False, True), 0, -0.5)
                End With
            Next
        End If
        '-------------------------------------------
        If IsObject(Zoom) Then
            Graph.Box(Canvas, Zoom.GraphX1, LimitY1, Zoom.GraphX2, LimitY2, ColorYellow, False)
            Graph.Box(Canvas, Zoom.GraphX1, Zoom.GraphY1, Zoom.GraphX2, Zoom.GraphY2, ColorMagenta, False)
        End If
        '-------------------------------------------
        DrawFrame(Canvas, ScaleStyle.Scale, ScaleStyle.Scale)
    End Sub

    Private Sub cXRFGraph5_Draw(ByVal Canvas As cCanvas, ByVal Graph As cGraph) Handles MyBase.Draw
        DrawProfile(Canvas)
    End Sub

    ''' <summary>
    ''' Holds a label name and its position in data units: energy for px, intensity for py.
    ''' </summary>
    Public Class cGraphMarker
        Public Name As String
        Public px As Double
        Public py As Double
        Public Sub New(ByVal Name As String, ByVal px As Double, ByVal py As Double)
            Me.Name = Name
            Me.px = px
            Me.py = py
        End Sub
    End Class

End Class
