' Turns a detector spectrum into a calibrated energy axis, a smoothed profile with its background,
' peak and region sums, and fundamental-parameter line intensities. Settings are read through the
' class's default indexer, under key "FP" unless another key is given. Make loads the correction
' curves, the geometry sines and the incident energy grid. Start builds the channel energy axis,
' rescales the incident intensities and runs StartProfile, which fills Spectrum with profile minus
' background. All energy-to-channel and peak-width conversions read the CalibrateXX3 coefficients
' that SetCalibrate derives. Calibrate chains Make, Start and an iterative two-peak fit that
' rewrites those coefficients.
Partial Public Class cXRFEngine
    Inherits cParameter3


    Public Function GetParameter(Name As String, Optional Key As String = "FP") As String
        GetParameter = Me(Name, "", Key)
    End Function
    Public Sub SetParameter(Name As String, Value As String, Optional Key As String = "FP")
        Me(Name, "", Key) = Value
    End Sub
    ''' <summary>
    ''' Averages Mode channels around each end point, so Mode 3 uses c-1, c and c+1 divided by 3;
    ''' for Mode 0 or -1 the loop does not run and the divisor is 1. The ByRef list named Background
    ''' hides the member, so the spectrum background must be read as Me.Background.
    ''' </summary>
    Public Function CalcROI(ByRef Fitting As List(Of Double), ByRef Background As List(Of Double), Energy1 As Double, Energy2 As Double, Mode As Int32) As Double
        Dim Peak1 As Double
        Dim Peak2 As Double
        Dim Channel1 As Int32
        Dim Channel2 As Int32
        Channel1 = EnergyToChannel(Energy1)
        Channel2 = EnergyToChannel(Energy2)
        Peak1 = Profile(Channel1)
        Peak2 = Profile(Channel2)
        For Index As Int32 = 1 To Math.Floor(Mode / 2)
            Peak1 += Profile(Channel1 - Index)
            Peak1 += Profile(Channel1 + Index)
            Peak2 += Profile(Channel2 - Index)
            Peak2 += Profile(Channel2 + Index)
        Next
        Peak1 /= Math.Max(1, Mode)
        Peak2 /= Math.Max(1, Mode)
        Dim Net As Double
        ' Mode -1 gives a zero background, Mode 0 the stored background, and any other Mode a
        ' straight line between the two averaged end points; every channel's profile and
        ' background values are appended to the caller's lists.
        For Index = Channel1 To Channel2
            Dim bg As Double = 0
            Select Case Mode
                Case -1
                    bg = 0
                Case 0
                    bg = Me.Background(Index)
                Case Else
                    bg = CalcLine(Channel1, Peak1, Channel2, Peak2, Index)
            End Select
            Fitting.Add(Profile(Index))
            Background.Add(bg)
            Net += Profile(Index) - bg
        Next
        Return Net
    End Function

    ''' <summary>
    ''' Sums Gaussian areas for the first line's family only: Ka1 and Ka2 when the first line is
    ''' Ka1, La1 and La2 when it is La1, and 0 for any other first line.
    ''' </summary>
    Public Function CalcNet(Atom As cFPAtom) As Double
        Dim Net As Double
        Dim Transition As Line
        Transition = Atom.Line(0).Line
        For Index = 0 To Atom.Line.Count - 1
            If Transition = Line.Ka1 Then
                Select Case Atom.Line(Index).Line
                    Case Line.Ka1, Line.Ka2
                        ' ResolutionToNet gives the area under exp(-R·x²), so height times ratio
                        ' times that area is the counts of one line, in channel units through
                        ' EnergyToResolutionCh.
                        Net += Atom.Height * Atom.Line(Index).Ratio * ResolutionToNet(EnergyToResolutionCh(Atom.Line(Index).Energy))
                End Select
            End If
            If Transition = Line.La1 Then
                Select Case Atom.Line(Index).Line
                    Case Line.La1, Line.La2
                        Net += Atom.Height * Atom.Line(Index).Ratio * ResolutionToNet(EnergyToResolutionCh(Atom.Line(Index).Energy))
                End Select
            End If
        Next
        Return Net
    End Function
    ''' <summary>
    ''' Builds an energy window in keV covering each matching line, then returns its net sum when
    ''' Flag is True or its background sum otherwise.
    ''' </summary>
    Public Function CalcROI(Atom As cElement, Line As Line, Optional Flag As Boolean = True) As Double
        Dim Low As Double = -1
        Dim High As Double
        For Index = 0 To Atom.Line.Count - 1
            If Line = Line.Ka1 Then
                Select Case Atom.Line(Index).Line
                    Case Line.Ka1, Line.Ka2
                        Dim Energy As Double = Atom.Line(Index).Energy
                        ' ResolutionToFWHM works in eV, so halving and dividing by 1000 gives the
                        ' half-width in keV; doubling it makes the window one full width on each
                        ' side of the line.
                        Dim Resolution As Double = ResolutionToFWHM(EnergyToResolution(Energy)) / 2 / 1000
                        If Line = Line.Lb1 Then
                            Resolution = Resolution * 3
                        Else
                            Resolution = Resolution * 2
                        End If
                        ' Low = -1 marks that no line has been taken yet; if no line matches, the
                        ' window stays at -1 to 0 keV.
                        If Low = -1 Then
                            Low = Energy - Resolution
                            High = Energy + Resolution
                        Else
                            Low = Math.Min(Low, Energy - Resolution)
                            High = Math.Max(High, Energy + Resolution)
                        End If
                End Select
            End If
            If Line = Line.La1 Then
                Select Case Atom.Line(Index).Line
                    Case Line.La1, Line.La2
                        Dim Energy As Double = Atom.Line(Index).Energy
                        Dim Resolution As Double = ResolutionToFWHM(EnergyToResolution(Energy)) / 2 / 1000
                        If Line = Line.Lb1 Then
                            Resolution = Resolution * 3
                        Else
                            Resolution = Resolution * 2
                        End If
                        If Low = -1 Then
                            Low = Energy - Resolution
                            High = Energy + Resolution
                        Else
                            Low = Math.Min(Low, Energy - Resolution)
                            High = Math.Max(High, Energy + Resolution)
                        End If
                End Select
            End If
        Next
        If Flag Then
            Return CalcNetROI(Low, High)
        Else
            Return CalcBGROI(Low, High)
        End If
    End Function

    ''' <summary>
    ''' For each line, accumulates over the incident grid the primary term weight·μiλ·Kipλ·ωi_Rip·I0
    ''' / (μλ/sinφ + μ/sinψ) / sinψ, using only grid energies at or above the line's edge.
    ''' </summary>
    Public Sub CalcFPItem(Atom As cFPAtom, Detail As Boolean)
        Dim Ωi As Double
        Dim μ As Double
        For Each Item As cFPLine In Atom.Line
            μ = Item.μ
            Ωi = 1 / sinψ
            Item.Ratio = 0
            For Index = 0 To Energy0.Count - 1
                ' Grid points with zero attenuation are left out of the sum.
                If μλ(Index) = 0 Then Continue For
                If Item.EdgeEnergy <= Energy0(Index) Then
                    Dim B As Double = Atom.Weight * Atom.μiλ(Index) * Atom.Kipλ(Index, Item.Edge) * Item.ωi_Rip
                    Dim A As Double = Intensity0(Index) / (μλ(Index) / sinφ + μ / sinψ)
                    Item.Ratio += B * A * Ωi
                End If
            Next
            ' The optional pass adds the contribution of every line of every atom in Me.Atom whose
            ' energy reaches this line's edge; the parameter Atom hides the collection, hence
            ' Me.Atom.
            If Detail Then
                For Each Item1 As cFPAtom In Me.Atom
                    For Each Item2 As cFPLine In Item1.Line
                        If Item.EdgeEnergy <= Item2.Energy Then ' 1次線の吸収の影響
                            Dim μi2 As Double = Item2.μ
                            Dim Wi2 As Double = Atom.Weight * Item2.μi(Atom.AtomIndex) * Item2.Kip(Atom.AtomIndex, Item.Edge) * Item.ωi_Rip
                            ' S depends only on the exciting line, so it is computed once and
                            ' reused for each incident energy inside the loop below.
                            Dim S As Double = sinψ / μ * Math.Log(1 + μ / sinψ / μi2)
                            Dim T As Double = 0
                            For Index = 0 To Energy0.Count - 1
                                If Item2.EdgeEnergy <= Energy0(Index) Then
                                    Dim Wi0 As Double = Item1.Weight * Item1.μiλ(Index) * Item1.Kipλ(Index, Item2.Edge) * Item2.ωi_Rip
                                    Dim DT As Double = Wi0 * Wi2 * Intensity0(Index)
                                    Dim A As Double = μλ(Index) / sinφ + μ / sinψ
                                    Dim μL As Double = sinφ / μλ(Index) * Math.Log(1 + μλ(Index) / sinφ / μi2)
                                    T += DT / A * (S + μL)
                                End If
                            Next
                            ' The secondary sum is divided by 2·sinψ before being added to the
                            ' primary ratio.
                            Item.Ratio += T / (2 * sinψ)
                        End If
                    Next
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' Rebuilds the four correction curves from the settings on every call, keeps the raw
    ''' coefficients in the XX1 fields and stores in the XX3 fields each one multiplied by its curve
    ''' at the dead rate; the XX3 values drive all conversions.
    ''' </summary>
    Public Sub SetCalibrate(ea As Double, eb As Double, ra As Double, rb As Double, dr As Double)
        CalibrateEA0 = New cCorrectCurve(GetParameter("CalibrateEA"))
        CalibrateEB0 = New cCorrectCurve(GetParameter("CalibrateEB"))
        CalibrateRA0 = New cCorrectCurve(GetParameter("CalibrateRA"))
        CalibrateRB0 = New cCorrectCurve(GetParameter("CalibrateRB"))
        DeadRate = dr
        CalibrateEA1 = ea
        CalibrateEB1 = eb
        CalibrateRA1 = ra
        CalibrateRB1 = rb
        CalibrateEA3 = ea * CalibrateEA0(DeadRate)
        CalibrateEB3 = eb * CalibrateEB0(DeadRate)
        CalibrateRA3 = ra * CalibrateRA0(DeadRate)
        CalibrateRB3 = rb * CalibrateRB0(DeadRate)
    End Sub

    ''' <summary>
    ''' Peak value is 1 at Center; Resolution is the coefficient R in exp(-R·d²), so a larger R
    ''' gives a narrower peak.
    ''' </summary>
    Public Function SingleGauss(Pos As Double, Center As Double, Resolution As Double) As Double
        Dim A As Double
        A = Pos - Center
        Return Math.Exp(-1 * A * A * Resolution)
    End Function
    ''' <summary>
    ''' Width at half height of exp(-R·x²), computed as 2·sqrt(ConstLog2/R) in the same units as
    ''' 1/sqrt(R).
    ''' </summary>
    Public Function ResolutionToFWHM(Resolution As Double)
        Return 2 * Math.Sqrt(ConstLog2 / Resolution)
    End Function

    Public Function ResolutionToNet(Resolution As Double) As Double
        Return Math.Sqrt(Math.PI) * Math.Sqrt(1 / Resolution)
    End Function

    ''' <summary>
    ''' Energy arrives in keV and is turned into eV; the width term RA3·E²+RB3 is inverted to give R
    ''' in 1/eV².
    ''' </summary>
    Public Function EnergyToResolution(Energy As Double) As Double
        Energy = Energy * 1000
        Return 1 / (Energy * Energy * CalibrateRA3 + CalibrateRB3)
    End Function

    ''' <summary>
    ''' Since one channel spans EA3 eV, exp(-R·(EA3·d)²) needs R·EA3² for a distance d in channels.
    ''' </summary>
    Public Function EnergyToResolutionCh(Energy As Double) As Double
        Return EnergyToResolution(Energy) * CalibrateEA3 * CalibrateEA3
    End Function
    Public Function Count() As Int32
        Count = Raw.Count
    End Function

    ''' <summary>
    ''' Linear scale in eV; with EA3 = 21.89897 and EB3 = -43.34033, 5 keV gives (5000 + 43.34) /
    ''' 21.899 ≈ 230.3.
    ''' </summary>
    Public Function EnergyToChannel(Energy As Double) As Double
        EnergyToChannel = (Energy * 1000 - CalibrateEB3) / CalibrateEA3
    End Function

    ''' <summary>
    ''' Inverse of EnergyToChannel; with the same coefficients channel 230 maps back to about 4.993
    ''' keV.
    ''' </summary>
    Public Function ChannelToEnergy(Channel As Double) As Double
        ChannelToEnergy = (Channel * CalibrateEA3 + CalibrateEB3) / 1000
    End Function

    ''' <summary>
    ''' Passes the bounds 0 and Raw.Count - 1 to RangeLimit.
    ''' </summary>
    Public Function ChannelLimit(Channel As Int32) As Int32
        Return RangeLimit(0, Channel, Raw.Count - 1)
    End Function

    ''' <summary>
    ''' The Double channel bounds are rounded to Int32 by the For statement, and the function name
    ''' serves as the accumulator, starting at 0.
    ''' </summary>
    Public Function CalcNetROI(Energy1 As Double, Energy2 As Double) As Double
        Energy1 = EnergyToChannel(Energy1)
        Energy2 = EnergyToChannel(Energy2)
        For Index As Int32 = Energy1 To Energy2
            CalcNetROI += Profile(Index) - Background(Index)
        Next
    End Function
    Public Function CalcBGROI(Energy1 As Double, Energy2 As Double) As Double
        Energy1 = EnergyToChannel(Energy1)
        Energy2 = EnergyToChannel(Energy2)
        For Index As Int32 = Energy1 To Energy2
            CalcBGROI += Background(Index)
        Next
    End Function
    ''' <summary>
    ''' Must run before CalcFPItem, since it sets sinφ, sinψ and the Energy0 grid that the intensity
    ''' sums read.
    ''' </summary>
    Public Sub Make()
        EscapeRatio = New cCorrectCurve(GetParameter("EscapeRatio"))
        EscapeEnergy = New cCorrectCurve(GetParameter("EscapeEnergy"))
        SumRatio = New cCorrectCurve(GetParameter("SumRatio"))
        SumEnergy = New cCorrectCurve(GetParameter("SumEnergy"))
        EdgeCorrect(0) = New cCorrectCurve(GetParameter("KCorrect"))
        EdgeCorrect(1) = New cCorrectCurve(GetParameter("L1Correct"))
        EdgeCorrect(2) = New cCorrectCurve(GetParameter("L2Correct"))
        EdgeCorrect(3) = New cCorrectCurve(GetParameter("L3Correct"))
        Kb13Correct = New cCorrectCurve(GetParameter("Kb13Correct"))
        ZnKb1Correct = New cCorrectCurve(GetParameter("ZnKb1Correct"))
        LlCorrect = New cCorrectCurve(GetParameter("LlCorrect"))

        Dim Theta1 As Double = GetParameter("TargetAngle")
        Dim Theta2 As Double = GetParameter("DetectorAngle")
        sinφ = Math.Sin(DegToRad(Theta1))
        sinψ = Math.Sin(DegToRad(Theta2))

        ' The grid has 10000 points from 1 in steps of IncidenceVoltage/10000; with 50 the last
        ' point is 50.995.
        Dim DE As Int32 = 10000
        Dim MinEnergy As Int32 = GetParameter("IncidenceVoltage")
        ReDim Energy0(DE - 1)
        For Index = 0 To DE - 1
            Energy0(Index) = Index / DE * MinEnergy + 1
        Next

    End Sub

    ''' <summary>
    ''' Falls back to key "Peak" when the given key has an empty value.
    ''' </summary>
    Public Function GetAtomParameter(Name As String, Key As String) As String
        GetAtomParameter = GetParameter(Name, Key)
        If GetAtomParameter = "" Then GetAtomParameter = GetParameter(Name, "Peak")
    End Function
    ''' <summary>
    ''' Flushes every ordered pair of atoms, each atom with itself included, so n atoms make n²
    ''' calls.
    ''' </summary>
    Public Sub AtomFlush(Element As cXRFElement)
        For Each Item1 As cFPAtom In Atom
            For Each Item2 As cFPAtom In Atom
                Item1.Flush(Item2, Element)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Nd, Sn, Pr and Dy return True at once, whatever Normal is. Atoms up to Pm accept only the K
    ''' edge, heavier ones only L1, L2 and L3, and Normal = False inverts that answer.
    ''' </summary>
    Public Function CheckEdge(Atom As cElement, Edge As Edge, Optional Normal As Boolean = True) As Boolean
        If Atom.Index = mAtom.AtomNd.Index Then Return True
        If Atom.Index = mAtom.AtomSn.Index Then Return True
        If Atom.Index = mAtom.AtomPr.Index Then Return True
        If Atom.Index = mAtom.AtomDy.Index Then Return True
        If Atom.Index <= mAtom.AtomPm.Index Then
            CheckEdge = Edge = Edge.K
        Else
            Select Case Edge
                Case Edge.L1, Edge.L2, Edge.L3
                    CheckEdge = True
            End Select
        End If
        If Normal Then
            Return CheckEdge
        Else
            Return Not CheckEdge
        End If
    End Function
    ''' <summary>
    ''' Returns the first line's energy of the first atom with that name, or 0 when no name matches.
    ''' </summary>
    Public Function GetEnergy(Name As String) As Double
        Dim Atom As cElement
        For Each Atom In mAtom.AtomBase
            If Atom.Name = Name Then
                GetEnergy = Atom.Line(0).Energy
                Exit For
            End If
        Next
    End Function


    Public Function GetBG2(Energy As Double) As Double
        Dim Channel As Int32
        Channel = EnergyToChannel(Energy)
        Return Background(Channel)
    End Function

    ''' <summary>
    ''' Same channel rounding as CalcNetROI, but returns the net and background sums together, both
    ''' reset to 0 first.
    ''' </summary>
    Public Sub CalcROI(ByRef Net As Double, ByRef BG As Double, Low As Double, High As Double)
        Net = 0
        BG = 0
        Low = EnergyToChannel(Low)
        High = EnergyToChannel(High)
        For Index As Int32 = Low To High
            Net += Profile(Index) - Background(Index)
            BG += Background(Index)
        Next
    End Sub
    ''' <summary>
    ''' The extra factor 1000 means this is not the plain inverse of FWHMtoPR: FWHMtoPR(10) =
    ''' 0.0277, and this function turns 0.0277 into about 316.
    ''' </summary>
    Public Function PRToFWHM(Resolution As Double) As Double
        PRToFWHM = 2.0# * Math.Sqrt(Math.Log(2.0#) / Resolution * 1000)
    End Function
    Public Function FWHMtoPR(FWHM As Double) As Double
        FWHMtoPR = 4 * Math.Log(2.0#) / FWHM / FWHM
    End Function
    ''' <summary>
    ''' Turns a per-eV² coefficient into a per-channel² one; PRCToPRE reverses it and returns 0 when
    ''' EA3 is 0.
    ''' </summary>
    Public Function PREToPRC(PRE As Double) As Double
        PREToPRC = PRE * CalibrateEA3 * CalibrateEA3
    End Function
    Public Function PRCToPRE(PRC As Double) As Double
        If CalibrateEA3 <> 0 Then PRCToPRE = PRC / CalibrateEA3 / CalibrateEA3
    End Function
    ''' <summary>
    ''' Clears the derived lists, sizes Spectrum to the raw channel count and rebuilds the energy
    ''' axis from the current XX3 coefficients, so it must follow any calibration change.
    ''' </summary>
    Public Sub Start()
        Energy.Clear()
        Profile.Clear()
        Fitting.Clear()
        Background.Clear()
        ReDim Spectrum(Count() - 1)
        For Index = 0 To Count() - 1
            Energy.Add(ChannelToEnergy(Index))
        Next
        If isObject(Intensity1) Then
            Dim I1 As Double = 0
            Dim I2 As Double = 0
            Dim I3 As Double = 0
            For Index = 0 To Energy0.Count - 1
                I1 = Math.Max(I1, Intensity1(Index))
                I2 = Math.Max(I2, Intensity2(Index))
                I3 = Math.Max(I3, Intensity3(Index))
            Next
            MaxPeak = 0
            For Index = 0 To Raw.Count - 1
                MaxPeak = Math.Max(MaxPeak, Raw(Index))
            Next
            ' Scales Intensity1 and Intensity3 so their peaks equal the highest raw count, and
            ' Intensity2 so its peak is a fiftieth of it.
            For Index = 0 To Energy0.Count - 1
                Intensity1(Index) *= MaxPeak / I1
                Intensity2(Index) *= MaxPeak / 50 / I2
                Intensity3(Index) *= MaxPeak / I3
            Next
        End If
        ElementCorrect1 = GetParameter("ElementCorrect")

        StartProfile()

    End Sub

    ''' <summary>
    ''' Smoothing needs two comma fields and BackGround three; fewer fields raise an index error.
    ''' The background starts at the LowEnergy channel, clamped to the spectrum.
    ''' </summary>
    Public Sub StartProfile()
        Dim Sub1() As String
        Sub1 = Split(GetParameter("Smoothing"), ",")
        MakeSmoothing(Sub1(0), Sub1(1))
        Dim Start As Int32 = ChannelLimit(EnergyToChannel(GetParameter("LowEnergy")))
        Sub1 = Split(GetParameter("BackGround"), ",")
        MakeBackground(Start, Profile.Count - 1, Sub1(0), Sub1(1), Sub1(2))
        CalcManualBG()

        ' Spectrum is filled only after the manual segments are applied, so it reflects them.
        For Index = 0 To Raw.Count - 1
            Spectrum(Index) = Profile(Index) - Background(Index)
        Next

    End Sub
    ''' <summary>
    ''' ManualBG holds ";"-separated groups of four comma-separated numbers; groups with any other
    ''' field count are skipped, and Val reads non-numeric text as 0.
    ''' </summary>
    Public Sub CalcManualBG()
        Dim SS() As String
        If Trim(ManualBG) = "" Then Exit Sub
        SS = Split(ManualBG, ";")
        For Each Item1 As String In SS
            Dim Energy() As String
            Energy = Split(Item1, ",")
            If Energy.Length = 4 Then
                Dim Net1 As Double
                Dim Net2 As Double
                Dim BG1 As Double
                Dim BG2 As Double
                Net1 = Val(Energy(0))
                Net2 = Val(Energy(1))
                BG1 = Val(Energy(2))
                BG2 = Val(Energy(3))
                MakeManualBackground(Net1, Net2, BG1, BG2)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The "Energy" setting under key "Calibrate" names two peaks as "Element-Edge,Element-Edge";
    ''' an edge of K selects the Ka pair, any other text the La pair.
    ''' </summary>
    Public Sub Calibrate(Element As cXRFElement)
        Make()

        Dim Sub1() As String
        Sub1 = Split(GetParameter("Energy", "Calibrate"), ",")
        Dim Sub2() As String
        Sub2 = Split(Sub1(0), "-")
        Dim Atom As cElement = Element.AtomData2(Sub2(0))
        Dim Edge1 As Int32 = IIf(Sub2(1).ToUpper = "K", 0, 1)
        Sub2 = Split(Sub1(1), "-")
        Dim Atom2 As cElement = Element.AtomData2(Sub2(0))
        Dim Edge2 As Int32 = IIf(Sub2(1).ToUpper = "K", 0, 1)

        ' A 4096-channel spectrum keeps the current coefficients; any other length resets both raw
        ' and effective coefficients to fixed defaults before Start rebuilds the axis.
        If Raw.Count = 4096 Then
        Else
            CalibrateEA1 = 21.89897
            CalibrateEB1 = -43.34033
            CalibrateRA1 = -0.0002682379
            CalibrateRB1 = 426382.9
            CalibrateEA3 = 21.89897
            CalibrateEB3 = -43.34033
            CalibrateRA3 = -0.0002682379
            CalibrateRB3 = 426382.9

        End If
        Start()

        For Index = 0 To Fitting.Count - 1
            Fitting(Index) = 0
        Next

        ' If the element lacks the wanted lines, its first two lines (indices 0 and 1) are used.
        Dim Index1a As Int32 = 0
        Dim Index2a As Int32 = 1

        For Index = 0 To Atom.Line.Count - 1
            If Edge1 = 0 Then
                If Atom.Line(Index).Line = Line.Ka1 Then Index1a = Index
                If Atom.Line(Index).Line = Line.Ka2 Then Index2a = Index
            Else
                If Atom.Line(Index).Line = Line.La1 Then Index1a = Index
                If Atom.Line(Index).Line = Line.La2 Then Index2a = Index
            End If
        Next

        ' EN1 is the main line energy in eV, EN2 the second line's energy as a fraction of it, PR1
        ' their intensity ratio, and ch1 where the current scale puts the main line.
        Dim EN1 As Double = Atom.Line(Index1a).Energy * 1000
        Dim EN2 As Double = Atom.Line(Index2a).Energy * 1000 / EN1
        Dim PR1 As Double = Val(Atom.Line(Index2a).Ratio / Atom.Line(Index1a).Ratio)
        Dim ch1 As Double = EnergyToChannel(EN1 / 1000)

        For Index = 0 To Atom2.Line.Count - 1
            If Edge2 = 0 Then
                If Atom2.Line(Index).Line = Line.Ka1 Then Index1a = Index
                If Atom2.Line(Index).Line = Line.Ka2 Then Index2a = Index
            Else
                If Atom2.Line(Index).Line = Line.La1 Then Index1a = Index
                If Atom2.Line(Index).Line = Line.La2 Then Index2a = Index
            End If
        Next

        Dim EN3 As Double = Atom2.Line(Index1a).Energy * 1000
        Dim EN4 As Double = Atom2.Line(Index2a).Energy * 1000 / EN3
        Dim PR2 As Double = Val(Atom2.Line(Index2a).Ratio / Atom2.Line(Index1a).Ratio)
        Dim ch2 As Double = EnergyToChannel(EN3 / 1000)

        ' Arguments are reordered: the two main energies go to EN1 and EN2, the energy fractions
        ' to ENR1 and ENR2. On success the refined channels are kept in EnergyCh1 and EnergyCh2.
        If TwoPeakEnergyCalibrationMain(Spectrum, ch1, ch2, EN1, EN3, EN2, EN4, PR1, PR2) Then
            EnergyCh1 = ch1
            EnergyCh2 = ch2
        Else
            Throw New Exception("Energy Calibration Error")
        End If


    End Sub
    ''' <summary>
    ''' Repeats the fit-and-recalibrate step up to 20 times, stopping early when both energy
    ''' fractions are at or below 0 or both channels move less than 0.01. And binds tighter than Or,
    ''' so the first test is (ENR1 ≤ 0 And ENR2 ≤ 0) Or N = 20.
    ''' </summary>
    Public Function TwoPeakEnergyCalibrationMain(Spectrum() As Double, ByRef CH1 As Double, ByRef CH2 As Double, ByRef EN1 As Double, ByRef EN2 As Double, ByRef ENR1 As Double, ByRef ENR2 As Double, ByRef PR1 As Double, ByRef PR2 As Double) As Boolean

        Dim N As Int32 = 0
        Dim C1 As Double
        Dim C2 As Double
        Do
            C1 = CH1
            C2 = CH2

            If TwoPeakEnergyCalibrationMain1(Spectrum, CH1, CH2, EN1, EN2, ENR1, ENR2, PR1, PR2) Then
                N += 1
            Else
                Return False
            End If

            If ENR1 <= 0 And ENR2 <= 0 Or N = 20 Then
                Exit Do
            End If
            If CH1 > C1 - 0.01 And CH1 < C1 + 0.01 And CH2 > C2 - 0.01 And CH2 < C2 + 0.01 Then
                Exit Do
            End If
        Loop
        Return True
    End Function

    ''' <summary>
    ''' Fits one Gaussian at each channel, then draws the model over ±10% of the channel (230 gives
    ''' 207 to 253): background, main peak, and a second peak at ch·ENR scaled by PR.
    ''' </summary>
    Public Function TwoPeakEnergyCalibrationMain1(Spectrum() As Double, ByRef ch1 As Double, ByRef ch2 As Double, ByRef EN1 As Double, ByRef EN2 As Double, ByRef ENR1 As Double, ByRef ENR2 As Double, ByRef PR1 As Double, ByRef PR2 As Double) As Boolean

        Dim I1 As Double
        Dim I2 As Double
        Dim A1 As Double
        Dim A2 As Double
        If SingleGoussianFitting(Spectrum, ch1, ENR1, I1, A1, PR1) = False Then Return False
        If SingleGoussianFitting(Spectrum, ch2, ENR2, I2, A2, PR2) = False Then Return False
        For Index As Int32 = ch1 * 0.9 To ch1 * 1.1
            Fitting(Index) = Background(Index) + A1 * SingleGauss(Index, ch1, I1)
            Fitting(Index) = Fitting(Index) + A1 * PR1 * SingleGauss(Index, ch1 * ENR1, I1)
        Next
        For Index As Int32 = ch2 * 0.9 To ch2 * 1.1
            Fitting(Index) = Background(Index) + A2 * SingleGauss(Index, ch2, I2)
            Fitting(Index) = Fitting(Index) + A2 * PR2 * SingleGauss(Index, ch2 * ENR2, I2)
        Next
        Dim T1 As Double
        Dim T2 As Double
        Dim E1 As Double
        Dim E2 As Double
        Dim E3 As Double
        Dim E4 As Double
        ' Dividing out EA3² and inverting recovers RA·E²+RB for each peak, the quantity
        ' EnergyToResolution inverts.
        T1 = PRCToPRE(I1)
        T2 = PRCToPRE(I2)
        T1 = 1 / T1
        T2 = 1 / T2
        ' Two-point line through the peaks: for 8000 eV at channel 367 and 4000 eV at 184, the
        ' slope is about 21.86 eV per channel and the offset about -22 eV.
        E1 = (EN1 - EN2) / (ch1 - ch2)
        E2 = EN1 - ch1 * E1
        ' The same two-point fit against E² gives RA as the slope and RB as the intercept.
        E3 = (T1 - T2) / (EN1 * EN1 - EN2 * EN2)
        E4 = T1 - EN1 * EN1 * E3
        ' SetCalibrate multiplies by each curve at DeadRate again, so with unchanged curves each
        ' effective coefficient ends up as the measured value divided by the curve at 0.
        E3 = E3 / (CalibrateRA0(DeadRate) * CalibrateRA0(0))
        E4 = E4 / (CalibrateRB0(DeadRate) * CalibrateRB0(0))
        E1 = E1 / (CalibrateEA0(DeadRate) * CalibrateEA0(0))
        E2 = E2 / (CalibrateEB0(DeadRate) * CalibrateEB0(0))
        SetCalibrate(E1, E2, E3, E4, DeadRate)
        Return True
    End Function
End Class
