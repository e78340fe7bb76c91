''' <summary>
''' Per-element and per-line data objects, plus a filter-layer model. A cFPAtom builds a correction
''' factor from two spline tables read from the engine's ElementCorrect1 and ElementCorrect2 texts,
''' and keeps its lines as cFPLine objects. Its Flush fills tables of one element's mass absorption
''' and jump ratios at the line energies of every element, then has each of its lines refresh its
''' own entries for that element. Marker turns the line list into a text of mean energies and scaled
''' intensities per line group. cFilter parses a composition text into normalized weights, a density
''' and a thickness, and gives transmission through that layer.
''' </summary>
Public Class cFPAtom
    Public FPCorrect As Double = 1.0
    Public Balance As Boolean
    Public AtomIndex As Integer
    Public WeightFP As Double
    Public Weight As Double
    Public μiλ() As Double
    Public Kipλ(,) As Double
    Public LineData() As Double
    ''' <summary>
    ''' Indexed by element and by that element's line number 0 to 20; Kip's last index picks one of
    ''' four edges.
    ''' </summary>
    Public μi(AtomMax - 1, 20) As Double
    Public Kip(AtomMax - 1, 20, 3) As Double
    Public Sub New(ByVal Atom As cElement, ByVal Engine As cXRFEngine)

        Dim E1 As cEquation
        Dim E2 As cEquation

        Dim s1() As String
        Dim s2() As String

        Dim sn As String
        Dim sv As String
        Dim sn2 As String
        Dim sv2 As String
        Dim s_1 As Double
        Dim s_2 As Double

        Me.Atom = Atom

        E1 = New cEquation
        ' SplitElementValue splits each comma-separated entry into an element name and a value,
        ' which are added at that element's index; empty entries from doubled or trailing commas
        ' are skipped.
        s1 = Split(Engine.ElementCorrect1, ",")
        For Each s As String In s1
            If s <> "" Then
                sn = ""
                sv = ""
                Call SplitElementValue(sn, sv, s)
                E1.Add(AtomData(sn).Index, sv)
            End If
        Next

        E2 = New cEquation
        s2 = Split(Engine.ElementCorrect2, ",")
        For Each s As String In s2
            If s <> "" Then
                sn2 = ""
                sv2 = ""
                Call SplitElementValue(sn2, sv2, s)
                E2.Add(AtomData(sn2).Index, sv2)
            End If
        Next

        E1.ReadySpline()
        E2.ReadySpline()
        s_1 = E1.Spline(Atom.Index)
        s_2 = E2.Spline(Atom.Index)

        ' Both splines are evaluated at this element's index. A zero result counts as 1, so that
        ' table leaves FPCorrect, the product of the two, unchanged.
        If s_1 = 0 Then
            s_1 = 1
        End If
        If s_2 = 0 Then
            s_2 = 1
        End If
        FPCorrect = s_1 * s_2
    End Sub
    Public Fitting As Boolean = False
    Public Line As New List(Of cFPLine)
    Public ElementCorrect As Double = 1.0
    Public Atom As cElement
    Public Height As Double
    Public workFlag As Boolean = True
    Public Value As Double
    Public Micro As Boolean
    Public PeakNet As Double
    Public PeakBG As Double
    Public Net As Double
    Public BG As Double
    Public ROI As Double
    Public FWHM As Double
    Public Matrix As Double
    Public Gauss() As Double
    Public Gauss2() As Double
    Public LineGauss(483) As cFPGauss
    Public IntensityStyle As String = "0.000"
    Public EnergyStyle As String = "0.000"
    ''' <summary>
    ''' For every element i and each of its first 21 lines, stores the Atom argument's element's
    ''' mass absorption at that line's energy and its jump ratios for edge indices 0 to 3. Slots
    ''' beyond an element's line count keep their earlier values.
    ''' </summary>
    Public Sub Flush(ByVal Atom As cFPAtom, ByVal Element As cXRFElement)
        Dim element1 As cElement = Element.Element(Atom.AtomIndex)
        Dim i As Integer
        Dim j As Integer
        For i = 0 To AtomMax - 1
            For j = 0 To 20
                If j < Element.Element(i).Line.Count Then
                    μi(i, j) = element1.MassAbsorption2(Element.Element(i).Line(j).Energy)
                    For k As Integer = 0 To 3
                        Kip(i, j, k) = element1.JumpRatio(Element.Element(i).Line(j).Energy, CType(k, Edge))
                    Next
                End If
            Next
        Next
        For Each l In Me.Line
            l.Flush(Atom, Element)
        Next
    End Sub
    ''' <summary>
    ''' Gives an energy window spanning every line ± 10 widths; e.g. a single line at 6.4 with width
    ''' 0.05 gives 5.9 to 6.9. Line(0) seeds the bounds, so the list must not be empty.
    ''' </summary>
    Public Sub CalcRange(ByRef x1 As Double, ByRef x2 As Double)
        x1 = Me.Line(0).Energy - Me.Line(0).Width * 10.0
        x2 = Me.Line(0).Energy + Me.Line(0).Width * 10.0
        For Each l In Me.Line
            x1 = Math.Min(x1, l.Energy - l.Width * 10.0)
            x2 = Math.Max(x2, l.Energy + l.Width * 10.0)
        Next
    End Sub
    ''' <summary>
    ''' Builds label, mean group energy and intensity (Height × summed Ratio + PeakBG) / cpsRate per
    ''' group, with groups joined by ';'. Ll and Lg energies are summed rather than averaged, since
    ''' they have no counter.
    ''' </summary>
    Public Function Marker(ByVal cpsRate As Double) As String
        Dim Ka, Kb, Ll, Lg As Double
        Dim KaL, KbL, LlL, LgL As Double
        Dim KaN, KbN As Integer
        Dim La, Lb, LaL, LbL As Double
        Dim LaN, LbN As Integer
        Dim ka1 As String = ""
        Dim kb1 As String = ""
        With Me
            If IsNothing(Me) Or Me.Line.Count = 0 Then
                Return ""
            End If
            Marker = ""
            For Each l1 In .Line
                Select Case l1.Line
                    Case ValraBex.Line.Ka1, ValraBex.Line.Ka2, ValraBex.Line.KL2, ValraBex.Line.KL3
                        Ka = Ka + l1.Energy
                        KaL = KaL + l1.Ratio
                        KaN = KaN + 1
                    Case ValraBex.Line.Kb1, ValraBex.Line.Kb2, ValraBex.Line.KM2, ValraBex.Line.KM3, ValraBex.Line.KM4
                        Kb = Kb + l1.Energy
                        KbL = KbL + l1.Ratio
                        KbN = KbN + 1
                    Case ValraBex.Line.La1, ValraBex.Line.La2
                        La = La + l1.Energy
                        LaL = LaL + l1.Ratio
                        LaN = LaN + 1
                    Case ValraBex.Line.Lb1, ValraBex.Line.Lb2, ValraBex.Line.Lb3, ValraBex.Line.Lb4, ValraBex.Line.Lb5, ValraBex.Line.Lb6
                        Lb = Lb + l1.Energy
                        LbL = LbL + l1.Ratio
                        LbN = LbN + 1
                    Case ValraBex.Line.Ll
                        Ll = Ll + l1.Energy
                        LlL = LlL + l1.Ratio
                    Case ValraBex.Line.Lg1
                        Lg = Lg + l1.Energy
                        LgL = LgL + l1.Ratio
                End Select
                ' The labels come from the last Ka1 or La1 line met; with neither present they
                ' stay empty.
                Select Case l1.Line
                    Case ValraBex.Line.Ka1
                        ka1 = "Ka"
                        kb1 = "Kb"
                    Case ValraBex.Line.La1
                        ka1 = "La"
                        kb1 = "Lb"
                End Select
            Next
            ' An element with L lines only shows its La and Lb groups in the first two places.
            If KaN = 0 Then
                Ka = La : KaL = LaL : KaN = LaN
                Kb = Lb : KbL = LbL : KbN = LbN
            End If
            ' Example: Ka lines at 6.40 and 6.38 with ratios 0.6 and 0.3, Height 1000, PeakBG 10
            ' and cpsRate 2 give "6.390" and (900 + 10) / 2 = "455.000".
            Marker = Marker & Basic.CSV(ka1, Format(Ka / KaN, EnergyStyle), Format((.Height * KaL + .PeakBG) / cpsRate, IntensityStyle)) & ";"
            Marker = Marker & Basic.CSV(kb1, Format(Kb / KbN, EnergyStyle), Format((.Height * KbL + .PeakBG) / cpsRate, IntensityStyle))
            ' Ll and Lg are appended only when an La1 line set the label.
            If ka1 = "La" Then
                Marker = Marker & ";" & Basic.CSV("Ll", Format(Ll, EnergyStyle), Format((.Height * LlL + .PeakBG) / cpsRate, IntensityStyle))
                Marker = Marker & ";" & Basic.CSV("Lg", Format(Lg, EnergyStyle), Format((.Height * LgL + .PeakBG) / cpsRate, IntensityStyle))
            End If
            Marker = Marker
        End With
    End Function
End Class
Public Class cFPLine
    Public Name As String
    Public Line As Line
    Public Edge As Edge
    Public Energy As Double
    Public EdgeEnergy As Double
    Public Width As Double
    Public Ratio2 As Double
    Public Ratio As Double
    Public μ As Double
    Public ωi_Rip As Double
    Public μi(AtomMax - 1) As Double
    Public Kip(AtomMax - 1, 3) As Double
    Public Filter2 As Double
    Public Fitting As Boolean = True
    ''' <summary>
    ''' Refreshes only the slot for the given atom's own index: that element's mass absorption at
    ''' this line's energy, and its jump ratios for edges K to L3.
    ''' </summary>
    Public Sub Flush(ByVal Atom As cFPAtom, ByVal Element As cXRFElement)
        Dim i As Integer = Atom.AtomIndex
        μi(i) = Element.Element(i).MassAbsorption2(Energy)
        For Ed As ValraBex.Edge = ValraBex.Edge.K To ValraBex.Edge.L3
            Kip(i, Ed) = Element.Element(i).JumpRatio(Energy, Ed)
        Next
    End Sub

End Class
Public Class cFPGauss
    Public Gauss() As Double
End Class
Public Class cFilter
    Public Atom As New List(Of cElement)
    Public Weight As New List(Of Double)
    Public Density As Double
    Public Thickness As Double
    ''' <summary>
    ''' Text is "element[:weight],..." followed by ";thickness" or ";density;thickness". A missing
    ''' weight counts as 1, and the weights are divided by their sum, e.g. "Fe:3,Ni" gives 0.75 and
    ''' 0.25.
    ''' </summary>
    Public Sub New(ByVal Text As String, ByVal element As cXRFElement)
        Dim element1 As cElement
        Dim sum, σ As Double
        Dim t1() As String
        Dim t2() As String
        Dim ts As String
        Dim tw() As String
        Dim j As Double

        t1 = Split(Text, ";")
        t2 = Split(t1(0), ",")
        sum = 0
        σ = 0.0
        For Each ts In t2
            tw = Split(ts, ":")
            element1 = element.Element(AtomData(Trim(tw(0))).Index)
            Atom.Add(element1)
            If tw.Length = 2 Then
                Weight.Add(tw(1))
                sum = sum + CDbl(tw(1))
            Else
                Weight.Add(1.0)
                sum = sum + 1.0
            End If
            σ = σ + element1.Density
        Next
        For j = 0 To Weight.Count - 1
            Weight(j) = Weight(j) / sum
        Next
        ' Without an explicit density, the layer takes the plain mean of its elements' densities,
        ' not weighted by composition.
        If t1.Length = 3 Then
            Density = t1(1)
            Thickness = t1(2)
        Else
            Density = σ / Weight.Count
            Thickness = t1(1)
        End If
    End Sub
    Public Function Absorption(ByVal Energy As Double) As Double
        Return 1.0 - Transmissivity(Energy)
    End Function
    ''' <summary>
    ''' Exponential attenuation exp(-μ · Density · Thickness), where μ is the weight-averaged mass
    ''' absorption; e.g. μ = 10, Density = 2, Thickness = 0.01 gives exp(-0.2) ≈ 0.819, so
    ''' Absorption returns about 0.181.
    ''' </summary>
    Public Function Transmissivity(ByVal Energy As Double) As Double
        Dim s As Double
        s = 0

        For i As Integer = 0 To Atom.Count - 1
            s = s + Atom(i).MassAbsorption2(Energy) * Weight(i)
        Next
        Return Math.Exp(-s * Density * Thickness)
    End Function
End Class
