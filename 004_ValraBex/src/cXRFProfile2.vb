''' <summary>
''' Builds a spectrum graph from a cXRF. It copies the energy, raw, profile, fitting and background
''' channels, and optionally adds element markers from peak results. SetDetail or SetDetail2 can
''' then turn it into a zoomed view around one element's lines. In that view, Detail holds a filled
''' fit curve and the graph limits cover the lines with 1.2× vertical headroom. DrawProfile runs on
''' each Draw event of the base graph and paints raw bars, the curves, the markers and any Zoom box.
''' </summary>
Public Class cXRFProfile2
    Inherits cProfileXRF

    Public XRFName As String

    Public Energy As New List(Of Double)
    Public Raw As New List(Of Double)
    Public Profile As New List(Of Double)
    Public Fitting As New List(Of Double)
    Public Detail As New List(Of Double)

    Public Background As New List(Of Double)
    Public Zoom As cXRFProfile2

    Public Marker5 As New List(Of cGraphMarker)
    Public FillColor As Color

    Dim Engine As cXRFElement

    Sub New(ByVal Name As String, ByVal XRF As cXRF, Optional ByVal Result As List(Of cPeakXRF) = Nothing)
        MyBase.New(XRF.Graph)

        Engine = New cXRFElement(ProgramPath, "")

        With XRF
            XRFName = XRF.Name

            Dim Xmax As Double
            Dim Ymax As Double
            ' Raw is divided by CPSRate and is skipped when the source has no raw data, so Raw can
            ' end up shorter than Energy.
            For Index As Integer = 0 To .Engine.Count - 1
                Energy.Add(.Engine.Energy(Index))
                If Not .Raw.Count = 0 Then
                    Raw.Add(.Raw(Index) / .Engine.CPSRate)
                End If
                Profile.Add(.Profile(Index))
                Fitting.Add(.Fitting(Index))
                Background.Add(.Background(Index))


                ' The maxima start at 0, so the area always includes the origin.
                Xmax = Math.Max(Xmax, .Engine.Energy(Index))
                Ymax = Math.Max(Ymax, .Profile(Index))

            Next

            SetArea(0, 0, Xmax, Ymax, True)

            If isObject(Result) Then
                For Each LINa As cPeakXRF In Result
                    If XRF.Name = LINa.Profile Then
                        Dim Element1 As cElementMarker = Engine.SearchMarkerZ(LINa.Name)
                        Dim Energy As Double = Element1.Line(0).Energy
                        Dim Intent As Double
                        ' A marker sits at the fitting value of the first channel whose energy is
                        ' at least the line energy.
                        For Index As Integer = 0 To .Engine.Count - 1
                            If Energy <= Me.Energy(Index) Then
                                Intent = Fitting(Index)
                                Exit For
                            End If
                        Next

                        Marker5.Add(New cGraphMarker(LINa.Name, Element1.Line(0).Energy, Intent))

                    End If
                Next
            End If

        End With

    End Sub

    Public Sub SetDetail(ByVal Lorbevio As cSpectrum, ByVal Result As cResultValue)

        With Result
            Dim XRF As cXRF = Nothing
            ' There is no Exit For, so when several names match, the last matching XRF is used.
            For Each XRFa As cXRF In Lorbevio.XRF
                If Result.Profile = XRFa.Name Then
                    XRF = XRFa
                End If
            Next

            If isNothing(XRF) Then
                SetDetail2(Result.Name)
                Exit Sub
            End If

            XRFName = Result.Name
            FillColor = ConvColor(Result.Color)

            For Index As Integer = 0 To Energy.Count - 1
                ' Result.Fitting starts at channel Range1. For example, with Range1=100, channel
                ' 105 takes Result.Fitting(5), and channels outside the range get 0.
                If RangeCheck(.Range1, Index, .Range2) = 0 Then
                    Detail.Add(.Fitting(Index - .Range1))
                Else
                    Detail.Add(0.0)
                End If

            Next



            Dim Profile1 = Profile
            Dim X1 As Double = -1
            Dim X2 As Double
            Dim Y1 As Double

            Dim Name As cElementMarker = Engine.SearchMarkerZ(Result.Name)


            ' The view spans every easy line ±0.4. For example, lines at 6.4 and 7.06 give X1=6.0
            ' and X2=7.46. An X1 of -1 means the span is not set yet.
            For Each Line1 As cLine In Name.Easy
                Dim Profile2 As Double = 0
                For Index As Integer = 0 To Energy.Count - 1
                    If Energy(Index) > Line1.Energy Then
                        ' A main result measures against Fitting. Otherwise Profile is used, both
                        ' for marker height and for the vertical range.
                        If Result.Main Then
                            Profile2 = Fitting(Index)
                        Else
                            Profile2 = Profile(Index)
                        End If
                        Exit For
                    End If
                Next

                If X1 = -1 Then
                    X1 = Line1.Energy - 0.4
                    X2 = Line1.Energy + 0.4
                Else
                    X1 = Math.Min(X1, Line1.Energy - 0.4)
                    X2 = Math.Max(X2, Line1.Energy + 0.4)
                End If
                Dim Marker = New cGraphMarker(Line1.Name, Line1.Energy, Profile2)
                Marker5.Add(Marker)
            Next

            ' Y1=-1 marks the vertical range as empty until a channel falls inside X1..X2.
            Y1 = -1
            Dim Y2 As Double
            For Index As Integer = 0 To Energy.Count - 1
                If RangeCheck(X1, Energy(Index), X2) = 0 Then
                    If Result.Main Then
                        If Y1 = -1 Then
                            Y1 = Fitting(Index)
                            Y2 = Fitting(Index)
                        Else
                            Y1 = Math.Min(Y1, Fitting(Index))
                            Y2 = Math.Max(Y2, Fitting(Index))
                        End If
                    Else
                        If Y1 = -1 Then
                            Y1 = Profile(Index)
                            Y2 = Profile(Index)
                        Else
                            Y1 = Math.Min(Y1, Profile(Index))
                            Y2 = Math.Max(Y2, Profile(Index))
                        End If
                    End If
                End If
            Next
            SetGraph2(X1, Y1, X2, Y2)
            Profile1 = Nothing

        End With

    End Sub

    Public Sub SetDetail2(ByVal Name As String)
        XRFName = Name
        Dim Profile1 = Profile
        Dim X1 As Double = -1
        Dim X2 As Double
        Dim Y1 As Double

        ' An unknown element returns here, after XRFName has already changed.
        Dim Name1 As cElementMarker = Engine.SearchMarkerZ(Name)
        If isNothing(Name1) Then
            Exit Sub
        End If

        For Each Line1 As cLine In Name1.Easy
            Dim Profile2 As Double = 0
            Dim Back1 As Double = 0
            For Index As Integer = 0 To Energy.Count - 1
                ' Markers here sit at the background level of the first channel above the line
                ' energy.
                If Energy(Index) > Line1.Energy Then
                    Profile2 = Fitting(Index)
                    Back1 = Background(Index)
                    Exit For
                End If
            Next

            ' The half-width of the window around each line comes from CalcLine and depends on the
            ' line energy.
            Dim DeltaX As Double = CalcLine(5, 0.27, 40, 0.519, Line1.Energy)
            If X1 = -1 Then
                X1 = Line1.Energy - DeltaX
                X2 = Line1.Energy + DeltaX
            Else
                X1 = Math.Min(X1, Line1.Energy - DeltaX)
                X2 = Math.Max(X2, Line1.Energy + DeltaX)
            End If

            Dim Marker1 = New cGraphMarker(Line1.Name, Line1.Energy, Back1)
            Marker5.Add(Marker1)
        Next

        Y1 = -1
        Dim Y2 As Double
        For Index As Integer = 0 To Energy.Count - 1
            If RangeCheck(X1, Energy(Index), X2) = 0 Then
                If Y1 = -1 Then
                    Y1 = Fitting(Index)
                    Y2 = Fitting(Index)
                Else
                    Y1 = Math.Min(Y1, Fitting(Index))
                    Y2 = Math.Max(Y2, Fitting(Index))
                End If
            End If
        Next
        ' The upper bounds are floored at 0.1. If no channel falls in the window, Y2 stays 0, and
        ' the top becomes 0.1×1.2=0.12.
        SetGraph2(X1, Y1, Math.Max(X2, 0.1), Math.Max(Y2, 0.1))

        Profile1 = Nothing

    End Sub

    Function Count() As Integer
        Return Profile.Count
    End Function

    Sub SetGraph2(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
        LimitX1 = x1
        LimitY1 = y1
        LimitX2 = x2
        ' The top is stretched by 1.2 to leave room for the marker labels. For example, 500
        ' becomes 600.
        LimitY2 = y2 * 1.2

        SetGraph(x1, y1, x2, y2 * 1.2, True, True)

    End Sub

    Public Sub DrawProfile(ByVal Canvas As cCanvas)
        DrawFrame(Canvas, ScaleStyle.Scale, ScaleStyle.Scale)

        Graph.FrameText(Canvas, XRFName, 42, ColorBold)


        If Not Energy.Count = 0 Then
            With Me


                Dim Xa As List(Of Double) = .Energy
                Dim Ya As List(Of Double) = .Raw
                ' Each bar spans two adjacent energies and is as high as the mean of their raw
                ' values. With empty Raw, no bars are drawn.
                For Index As Integer = 1 To Math.Min(Xa.Count, Ya.Count) - 1
                    Dim Color As New cColor("255, 255, 170")
                    Graph.Box(Canvas, Xa(Index - 1), 0.0, Xa(Index), (Ya(Index - 1) + Ya(Index)) / 2, Color, True)
                Next
                Graph.DrawLine(Canvas, Energy, Profile, ColorBlack)
                Graph.DrawLine(Canvas, Energy, Fitting, ColorBlue)
                Graph.DrawLine(Canvas, Energy, Background, ColorRed)
                If Not Detail.Count = 0 Then
                    ' Detail is drawn filled in the result color and only after SetDetail has
                    ' filled it.
                    Graph.DrawLine(Canvas, Energy, Detail, New cColor(ConvColor(FillColor)), True)
                End If

                For Each Marker0 In Marker5
                    With Marker0
                        Graph.Text(Canvas, .Name, .px, .py, ColorBlue.NewColor(1.0, ContentAlignment.BottomCenter), 0, -0.5)
                    End With
                Next

            End With
        End If

        If isObject(Zoom) Then
            ' The yellow box marks the zoom's X range at the full height of this graph's limits.
            ' The magenta box marks the zoom's own graph rectangle.
            Graph.Box(Canvas, Zoom.GraphX1, LimitY1, Zoom.GraphX2, LimitY2, ColorYellow)
            Graph.Box(Canvas, Zoom.GraphX1, Zoom.GraphY1, Zoom.GraphX2, Zoom.GraphY2, ColorMagenta)

        End If

        ' The frame is drawn again so that it sits over the plotted data.
        DrawFrame(Canvas, ScaleStyle.Scale, ScaleStyle.Scale)

    End Sub

    Private Sub cXRFGraph5_Draw(ByVal Canvas As cCanvas, ByVal Graph As cGraph) Handles MyBase.Draw
        DrawProfile(Canvas)

    End Sub

    Class cGraphMarker
        Sub New(ByVal Name As String, ByVal px As Double, ByVal py As Double)
            Me.Name = Name
            Me.px = px
            Me.py = py
        End Sub

        Public Name As String
        Public px As Double
        Public py As Double
    End Class

End Class
