' Builds the tube excitation spectrum and the per-element peak models used to fit an X-ray
' fluorescence spectrum, and prepares the measured spectrum by smoothing it and estimating its
' background. StartFP fills Intensity0 to Intensity3 and sizes μλ over Energy0. CalcFP rescales
' atom weights, sums sample attenuation, calls CalcFPItem per atom and turns each atom's line
' ratios into channel arrays through SetGauss, which caches one peak shape per key in the atom's
' LineGauss. MakeSmoothing rebuilds Energy, Profile, Fitting and Background from Raw, and
' MakeBackground and MakeManualBackground then read Profile and overwrite Background. AutoAnalysis
' appends elements whose first line rises above a threshold to FitElement.
Option Explicit On
Imports mXRF
Imports Ionic.Zip
Partial Public Class cXRFEngine
    Inherits cParameter3


    ''' <summary>
    ''' Runs once through the Do block unless an atom is dropped or a zero peak height is found;
    ''' Continue Do then starts over from the first atom, calling CalcFPItem again for every
    ''' remaining atom.
    ''' </summary>
    Public Sub CalcFP(ByVal Detail As Boolean, ByVal ParamArray Engine() As cXRFEngine)
        Dim i1 As Integer, i2 As Integer


        'Mass attenuation coefficient for all X-ray.
        'Make WeightFP by fitted.
        sum = 0
        ' Fitted atoms contribute WeightFP to sum and balance atoms contribute Weight to wt.
        ' Example: WeightFP values 2 and 3 with one balance atom of Weight 0.5 give sum = 5 / 0.5
        ' = 10.
        Dim wt As Double = 0
        For Each c1 In Atom
            If c1.Balance = False Then
                sum += c1.WeightFP
            Else
                wt += c1.Weight
            End If
        Next
        ' When the balance weight is exactly 1, sum is left as the plain WeightFP total.
        If wt <> 1 Then
            sum /= (1 - wt)
        Else

        End If
        ' Continuing the example: the fitted weights become 0.2 and 0.3 and the balance WeightFP
        ' becomes 5. All weights then add up to 1.
        For Each c1 In Atom
            If c1.Balance = False Then
                c1.Weight = c1.WeightFP / sum
            Else
                c1.WeightFP = c1.Weight * sum
            End If
            If Double.IsNaN(c1.Weight) Then
                i1 = 0
            End If
        Next

        ' Sample attenuation at each excitation energy is the weight-averaged μiλ of all atoms at
        ' the same Energy0 index.
        For i3 = 0 To Energy0.Count - 1

            Dim c2 As Double = 0
            For Each c1 In Atom
                c2 += c1.Weight * c1.μiλ(i3)
            Next
            μλ(i3) = c2
        Next
        ' Each line's μ is the sample attenuation at that line, summed over atoms by weight using
        ' the AtomIndex column of μi.
        For Each c1 In Atom
            For Each c2 In c1.Line

                Dim c4 As Double = 0
                For Each c3 In Atom
                    c4 += c3.Weight * c2.μi(c3.AtomIndex)
                Next
                c2.μ = c4
                If Double.IsNaN(c4) Then
                    i1 = 0
                End If
            Next
        Next

        Do
            For Each c1 In Atom
                CalcFPItem(c1, Detail)

                If c1.WeightFP <= 0 Then
                    ' Continue Do leaves the For Each at once, so the changed collection is not
                    ' enumerated further; the pass restarts from the first atom.
                    Atom.Remove(c1)
                    Continue Do
                End If
            Next
            For Each c1 In Atom
                If c1.Line.Count <> 0 Then
                    If isObject(c1) Then
                        ' Matrix is taken from the first line's Ratio before the filter scaling
                        ' below changes it.
                        c1.Matrix = c1.Line(0).Ratio * sum / c1.Weight
                        Dim c4 As Double = 0
                        ' Example: scaled ratios of 8 and 2 give a largest value c4 of 8. The
                        ' second loop then stores 8 and 2 in Ratio2, sets Ratio to 1 and 0.25, and
                        ' sets Height to 8.
                        For Each c2 In c1.Line
                            'Rate of Filter and Peak hight
                            c2.Ratio *= c2.Filter2 * sum
                            c4 = Math.Max(c4, c2.Ratio)

                        Next
                        For Each c2 In c1.Line
                            c2.Ratio2 = c2.Ratio
                            c2.Ratio = c2.Ratio / c4
                        Next
                        c1.Height = c4
                        ' An atom with no visible peak gets WeightFP -1, and all atoms are
                        ' recomputed from the start.
                        If c4 = 0 Then
                            c1.WeightFP = -1
                            Continue Do
                        End If


                        ' The arrays are cleared because SetGauss only adds to them.
                        For i2 = 0 To Count() - 1
                            c1.Gauss(i2) = 0
                            c1.Gauss2(i2) = 0
                        Next

                        ' Fitted lines go into Gauss and the other lines into Gauss2. Escape and
                        ' sum peaks always go into Gauss.
                        For Each c2 In c1.Line
                            If c2.Fitting Then
                                SetGauss(c1.Gauss, c1, c2.Energy, c2.Ratio, CInt(c2.Line), 1, c2.Line)
                            Else
                                SetGauss(c1.Gauss2, c1, c2.Energy, c2.Ratio, CInt(c2.Line), 1, c2.Line)
                            End If

                            ' The escape peak sits at the line energy plus EscapeEnergyK. It is
                            ' cached under the line number plus 21, with width ratio 1 and no
                            ' line-specific tail.
                            If c1.Atom.EscapeEnergyK <> 0 And c2.Edge = Edge.K Then
                                Dim c6 As Double = c2.Energy + c1.Atom.EscapeEnergyK
                                SetGauss(c1.Gauss, c1, c6, c2.Ratio * c1.Atom.EscapeRatioK, CInt(c2.Line) + 21)
                            End If
                            If c1.Atom.EscapeEnergyL <> 0 And c2.Edge <> Edge.K Then
                                Dim c6 As Double = c2.Energy + c1.Atom.EscapeEnergyL
                                SetGauss(c1.Gauss, c1, c6, c2.Ratio * c1.Atom.EscapeRatioL, CInt(c2.Line) + 21)
                            End If
                            'Add Sum
                            If c1.Atom.SumEnergyK <> 0 And c2.Edge = Edge.K Then
                                ' Every ordered pair of K lines is used, including a line paired
                                ' with itself. For example, a Ka1 pair sits at twice its energy
                                ' plus SumEnergyK. The height is the product of both scaled ratios
                                ' and Current. The key is first line × 21 + second line + 42.
                                For Each c7 In c1.Line

                                    If c7.Edge = Edge.K Then
                                        Dim c9 As Double = c2.Energy + c7.Energy + c1.Atom.SumEnergyK
                                        Dim c10 As Double = c2.Ratio * c1.Atom.SumRatioK
                                        Dim c11 As Double = c7.Ratio * c1.Atom.SumRatioK
                                        SetGauss(c1.Gauss, c1, c9, c10 * c11 * Val(Current), CInt(c2.Line) * 21 + CInt(c7.Line) + 42)
                                    End If

                                Next
                            End If
                            'Add sum
                            If c1.Atom.SumEnergyL <> 0 And c2.Edge <> Edge.K Then
                                For Each c7 In c1.Line

                                    If c7.Edge <> Edge.K Then
                                        Dim c9 As Double = c2.Energy + c7.Energy + c1.Atom.SumEnergyL
                                        Dim c10 As Double = c2.Ratio * c1.Atom.SumRatioL
                                        Dim c11 As Double = c7.Ratio * c1.Atom.SumRatioL
                                        SetGauss(c1.Gauss, c1, c9, c10 * c11 * Val(Current), CInt(c2.Line) * 21 + CInt(c7.Line) + 42)
                                    End If

                                Next
                            End If

                        Next
                    End If
                End If
            Next
            Exit Do
        Loop

    End Sub
    ''' <summary>
    ''' Adds Ratio times a cached peak shape into Gauss. Gauss is an array, so although it is passed
    ''' ByVal, the caller's array is changed.
    ''' </summary>
    Public Sub SetGauss(ByVal Gauss() As Double, ByVal Atom As cFPAtom, ByVal Energy As Double, ByVal Ratio As Double, _
                        ByVal no As Integer, Optional ByVal WRatio As Double = 1, Optional ByVal Line As Line = -1)
        Dim Gauss2 As cFPGauss
        If Double.IsNaN(Ratio) Then
            Exit Sub
        End If
        ' Once a shape exists for key no, later calls reuse it and ignore Energy, WRatio and Line.
        ' A key therefore keeps the shape from its first call.
        Gauss2 = Atom.LineGauss(no)
        If IsNothing(Gauss2) Then
            Gauss2 = New cFPGauss()
            Atom.LineGauss(no) = Gauss2
            ReDim Gauss2.Gauss(Count() - 1)
            For i2 = 0 To Count() - 1
                ' The Gaussian is centred on the channel of Energy. Its width is the detector
                ' resolution at Energy × WRatio.
                Dim ch1 As Double = EnergyToChannel(Energy)
                Dim w1 As Double = EnergyToResolutionCh(Energy * WRatio)
                Dim c2 As Double = SingleGauss(i2, ch1, w1)
                Dim ch2 As Double = ChannelToEnergy(i2)

                ' Only channels below the centre get extra tails. For Ka1 there are up to three
                ' wider Gaussians, and for Kb1 or Kb2 up to two, each scaled by its H factor. The
                ' larger of these and the main Gaussian is kept.
                If i2 < ch1 Then
                    Select Case Line
                        Case Line.Ka1
                            If Atom.Atom.Ka2H1 <> 0 Then

                                c2 = Math.Max(c2, SingleGauss(i2, ch1, w1 * Atom.Atom.Ka2W1) * Atom.Atom.Ka2H1)
                            End If
                            If Atom.Atom.Ka2H2 <> 0 Then

                                c2 = Math.Max(c2, SingleGauss(i2, ch1, w1 * Atom.Atom.Ka2W2) * Atom.Atom.Ka2H2)
                            End If
                            If Atom.Atom.Ka2H3 <> 0 Then

                                c2 = Math.Max(c2, SingleGauss(i2, ch1, w1 * Atom.Atom.Ka2W3) * Atom.Atom.Ka2H3)
                            End If
                        Case ValraBex.Line.Kb1, ValraBex.Line.Kb2
                            If Atom.Atom.Kb1H1 <> 0 Then
                                c2 = Math.Max(c2, SingleGauss(i2, ch1, w1 * Atom.Atom.Kb1W1) * Atom.Atom.Kb1H1)
                            End If
                            If Atom.Atom.Kb1H2 <> 0 Then
                                c2 = Math.Max(c2, SingleGauss(i2, ch1, w1 * Atom.Atom.Kb1W2) * Atom.Atom.Kb1H2)
                            End If
                        Case ValraBex.Line.La1

                        Case Else

                    End Select
                Else
                    Select Case Line
                        Case ValraBex.Line.La1

                    End Select
                End If

                Gauss2.Gauss(i2) = c2
            Next
        End If
        ' Reached on every call with a valid Ratio, whether the shape was just built or taken from
        ' the cache.
        For i2 = 0 To Count() - 1
            Gauss(i2) += Gauss2.Gauss(i2) * Ratio
        Next


    End Sub
    ''' <summary>
    ''' Cauchy profile with half-width at half-maximum Width and area 1. Example: Width 2 at Pos =
    ''' Center gives 1/(2π) ≈ 0.159.
    ''' </summary>
    Public Function SingleLorentz(ByVal Pos As Double, ByVal Center As Double, ByVal Width As Double) As Double

        SingleLorentz = 1 / Math.PI * (Width / ((Pos - Center) ^ 2 + Width ^ 2))
    End Function
    Sub AutoAnalysis(ByVal Element As cXRFElement)
        ' Rate is a percentage of the highest spectrum count. Example: a maximum of 2000 with Rate
        ' 5 gives a threshold of 100.
        Dim Rate As Double = GetParameter("Rate", "AutoAnalysis")
        Dim Max1 As Double
        For i1 = 0 To Spectrum.Count - 1
            Max1 = Math.Max(Max1, Spectrum(i1))
        Next
        Max1 *= Rate / 100
        Dim sp1() As String = Split(GetParameter("Element", "AutoAnalysis"), ",")
        For Each i1 As String In sp1
            Dim c1 As cElement = CType(mAtom.AtomData(i1), cElement)
            ' Only the single channel at the element's first line energy is tested.
            If c1.Line.Count <> 0 Then
                Dim ch1 As Integer = CInt(EnergyToChannel(c1.Line(0).Energy))
                ' The channel is read only when RangeCheck returns 0 for it against the spectrum
                ' bounds.
                If RangeCheck(0, ch1, Spectrum.Count - 1) = 0 Then
                    Dim c2 As Double = Spectrum(ch1)
                    If c2 > Max1 Then
                        FitElement = CSV(FitElement, i1)
                    End If
                End If
            End If
        Next

    End Sub
    ''' <summary>
    ''' FilterList1 gets the tube-side filters from TargetFilter and then from the Filter1 entry.
    ''' FilterList2 gets the detector-side filters from DetectorFilter and then from Filter2. Empty
    ''' entries are skipped only in the Filter2 list.
    ''' </summary>
    Public Sub StartFP(ByVal Element As cXRFElement)
        Dim t1() As String = Split(GetParameter("TargetFilter", "FP"), "|")

        For Each t2 As String In t1
            FilterList1.Add(New cFilter(t2, Element))
        Next
        t1 = Split(GetParameter(Filter1, "Filter"), "|")
        For Each t2 As String In t1
            FilterList1.Add(New cFilter(t2, Element))
        Next
        t1 = Split(GetParameter("DetectorFilter", "FP"), "|")
        For Each t2 As String In t1
            FilterList2.Add(New cFilter(t2, Element))
        Next
        t1 = Split(GetParameter(Filter2, "Filter"), "|")
        For Each t2 As String In t1
            If t2 <> "" Then FilterList2.Add(New cFilter(t2, Element))
        Next
        Detector = New cFilter(GetParameter("Detector", "FP"), Element)

        t1 = Split(GetParameter(Filter1 & "_" & Format(Math.Floor(Val(Voltage)), "0"), "Filter"), ";")
        t1 = Split(t1(0), ",")
        Dim c1 As cElement = Element.AtomData2(GetParameter("IncidenceTarget", "FP"))
        ' 連続 X 線の式は X 線管のターゲット元素の原子番号を使う
        Target = c1
        ' T is a fixed scale shared by every intensity term below.
        Dim T As Double = 50000
        Dim cc3 As New cCorrectCurve(GetParameter(Filter1 & "_Q", "Filter"))
        Dim cc4 As New cCorrectCurve(GetParameter(Filter1 & "_T", "Filter"))
        Dim cc1 As New cCorrectCurve(GetParameter(Filter1 & "_Fa", "Filter"))
        Dim cc2 As New cCorrectCurve(GetParameter(Filter1 & "_Fb", "Filter"))
        ' A is the continuum exponent, J scales the target's own lines, and B and C scale the
        ' filter element's lines. All four are read from correction curves at the tube voltage.
        Dim A As Double = cc3(CDbl(Voltage))
        Dim J As Double = cc4(CDbl(Voltage))
        Dim B As Double = cc1(CDbl(Voltage))
        Dim C As Double = cc2(CDbl(Voltage))
        ReDim Intensity0(Energy0.Count - 1)
        ReDim Intensity1(Energy0.Count - 1)
        ReDim Intensity2(Energy0.Count - 1)
        ReDim Intensity3(Energy0.Count - 1)
        ReDim μλ(Energy0.Count - 1)

        For i1 = 0 To Energy0.Count - 1
            Dim En As Double = Energy0(i1)
            ' Energies above the voltage keep the zeros from ReDim in Intensity0 to Intensity2.
            If En <= CDbl(Voltage) Then


                Dim Lamda As Double = Element.EnergyToLamda(En)
                Dim Lamda2 As Double = Element.EnergyToLamda(CDbl(Voltage))
                ' At En equal to the voltage, Lamda equals Lamda2, so the continuum term is zero.
                Intensity0(i1) = T * Target.Atom * ((Lamda / Lamda2) - 1) ^ A * (1 / (Lamda * Lamda))
                For Each c2 In c1.Line
                    Dim Fluor As Double = c1.FluorYield(CInt(c2.Edge))
                    Intensity0(i1) += T * J * SingleGauss(EnergyToChannel(En), _
                                                        EnergyToChannel(c2.Energy), EnergyToResolutionCh(c2.Energy)) * Fluor * c2.Ratio

                Next
                ' Intensity1 keeps the unfiltered tube spectrum: continuum plus target lines.
                Intensity1(i1) = Intensity0(i1)
                Dim FF As Double = 1
                For Each f1 In FilterList1
                    FF *= f1.Transmissivity(En)
                Next
                Intensity0(i1) *= FF
                ' The first atom of the last tube-side filter must have at least three lines. Its
                ' first two lines are scaled by B and its third by C.
                Dim Element2 As cElement = FilterList1(FilterList1.Count - 1).Atom(0)
                Intensity0(i1) += T * B * SingleGauss(EnergyToChannel(En), _
                                        EnergyToChannel(Element2.Line(0).Energy), EnergyToResolutionCh(Element2.Line(0).Energy))
                Intensity0(i1) += T * B * SingleGauss(EnergyToChannel(En), _
                                        EnergyToChannel(Element2.Line(1).Energy), EnergyToResolutionCh(Element2.Line(1).Energy))
                Intensity0(i1) += T * C * SingleGauss(EnergyToChannel(En), _
                            EnergyToChannel(Element2.Line(2).Energy), EnergyToResolutionCh(Element2.Line(2).Energy))
                ' Intensity2 holds the filtered spectrum including those filter lines.
                Intensity2(i1) = Intensity0(i1)


            End If
            Dim DD As Double = 1
            DD *= Detector.Absorption(En)
            ' Intensity3 is computed for every energy, including those above the voltage.
            Intensity3(i1) = T * DD
        Next
    End Sub
    Public Sub MakeSmoothing(ByVal Point As Integer, ByVal Repeat As Integer)
        Dim cSmooth1(Count() - 1) As Double
        Dim cSmooth2(Count() - 1) As Double
        ' Counts are divided by live time × current, with a floor of 0.0001 to avoid dividing by
        ' zero.
        Dim LiveCurrent As Double = Math.Max(0.0001, CDbl(LiveTime) * CDbl(Current))

        For i1 = 0 To Raw.Count - 1
            cSmooth2(i1) = Raw(i1) / LiveCurrent
            ' MaxPeak is never reset here, so it keeps the largest value from earlier calls too.
            MaxPeak = Math.Max(MaxPeak, cSmooth2(i1))
        Next


        ' Each pass smooths the previous result. With Repeat 0, the profile is just the normalized
        ' raw data.
        For i2 As Integer = 0 To Repeat - 1

            '1st phase
            For j1 As Integer = 0 To Raw.Count - 1
                cSmooth1(j1) = cSmooth2(j1)
            Next
            FFT_smoothing(cSmooth1, cSmooth2, 0, Count() - 1, Point)

        Next
        Energy.Clear()
        Profile.Clear()
        Fitting.Clear()
        Background.Clear()
        ' Loops use Raw.Count while arrays use Count(), so Raw must not be longer than Count().
        For i1 = 0 To Raw.Count - 1

            Energy.Add(ChannelToEnergy(i1))
            Profile.Add(cSmooth2(i1))
            Fitting.Add(0)
            Background.Add(Profile(i1))
        Next
    End Sub
    ''' <summary>
    ''' Builds Background in Number rounds. Each round smooths what is left of Profile above the
    ''' current background and adds it on.
    ''' </summary>
    Public Sub MakeBackground(ByVal Ch1 As Integer, ByVal Ch2 As Integer, ByVal Point As Integer, ByVal Repeat As Integer, ByVal Number As Integer)
        Dim Profile2(Count() - 1) As Double
        For i As Integer = 0 To Count() - 1
            Background(i) = 0
        Next
        For i As Integer = 0 To Number - 1

            For i1 As Integer = 0 To Count() - 1
                ' Channels below Ch1 take the residual at Ch1.
                Profile2(i1) = Profile(Math.Max(Ch1, i1)) - Background(Math.Max(Ch1, i1))

            Next
            Dim cSmooth1(Count() - 1) As Double
            For i2 As Integer = 0 To Repeat - 1
                For j1 As Integer = 0 To Raw.Count - 1
                    cSmooth1(j1) = Profile2(j1)
                Next
                BGSmoothing(cSmooth1, Profile2, Ch1, Ch2, Point)
            Next
            For i1 As Integer = 0 To Raw.Count - 1
                Background(i1) += Profile2(i1)
            Next
            ' At the end of each round, channels 0 to Ch1 are set back to Profile itself.
            For i1 As Integer = 0 To Ch1
                Background(i1) = Profile(i1)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Draws a straight background between the mean Profile levels of two channel windows.
    ''' </summary>
    Public Sub MakeManualBackground(ByVal Energy1 As Double, ByVal Energy2 As Double, _
                                    ByVal Energy3 As Double, ByVal Energy4 As Double)
        Dim Ch1 As Integer = CInt(EnergyToChannel(Energy1))
        Dim Ch2 As Integer = CInt(EnergyToChannel(Energy2))
        Dim Ch3 As Integer = CInt(EnergyToChannel(Energy3))
        Dim Ch4 As Integer = CInt(EnergyToChannel(Energy4))
        ' The loops below assume each pair runs from low channel to high channel.
        Basic.Sort(Ch1, Ch2)
        Basic.Sort(Ch3, Ch4)

        Dim Int1 As Double
        For i As Integer = Ch1 To Ch2
            Int1 += Profile(i)
        Next
        ' Example: channels 100 to 104 give the mean of 5 values.
        Int1 /= Ch2 - Ch1 + 1
        Dim Int2 As Double
        For i As Integer = Ch3 To Ch4
            Int2 += Profile(i)
        Next
        Int2 /= Ch4 - Ch3 + 1
        ' Only channels Ch2 to Ch3 are overwritten; Background keeps its old values elsewhere.
        ' CalcLine is given Energy2 and Energy3 as they were passed in, not the sorted channels.
        For i As Integer = Ch2 To Ch3
            Background(i) = CalcLine(Energy2, Int1, Energy3, Int2, ChannelToEnergy(i))
        Next

    End Sub

End Class
