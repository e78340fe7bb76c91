' Builds per-element X-ray line, absorption and marker data, then runs the analysis on a
' background thread. SetLineTable fills each cElement's emission lines from string tables.
' NewAbsorption splits a tabulated absorption list into log-log spline segments per edge and
' records edge energies. NewMarker combines the lines, fluorescence yields and those edge energies
' into K and L cElementMarker entries with escape, sum and averaged peaks, so it gets real edge
' values only after NewAbsorption has run. Execute hands a set of cXRFEngine objects to a thread
' that runs Calculate's phases in order, and Busy reports whether that thread is still running.
Option Strict Off
Imports System.Threading

Partial Public Class cXRFElement
    Inherits cParameter3
    ''' <summary>
    ''' Rows of edge label or atomic number, energy and absorption, read in order by NewAbsorption;
    ''' column 0 is blank on plain data rows.
    ''' </summary>
    Private AbsorptionBaseTable As Object(,)
    ''' <summary>
    ''' Each row's column 0 is an atomic number, mapped to Element(Z - 1). After two leading
    ''' columns, the row holds i1 energy columns followed by i1 matching ratio columns, and no picks
    ''' one pair: with 10 columns i1 is 4, so no = 1 reads energy from column 3 and ratio from
    ''' column 7. Lines are appended with Add, so loading the same line twice gives duplicates.
    ''' </summary>
    Private Sub SetLineTable(ByVal Table(,) As String, ByVal Edge As Edge, ByVal no As Integer, ByVal Name As String, ByVal Line As Line)
        Dim y As Integer
        Dim e As cElement
        Dim i1 As Integer
        Dim energy1, ratio1 As Double
        Dim element1 As cLine
        For y = 0 To Table.GetLength(0) - 1
            e = Element(CDbl(Table(y, 0)) - 1)
            i1 = (Table.GetLength(1) - 2) / 2
            energy1 = ValTable(Table(y, no + 2))
            ratio1 = ValTable(Table(y, no + 2 + i1))
            ' Only the energy cell decides whether the line is added.
            If energy1 <> -1 Then
                element1 = New cLine(Name, Line, Edge, energy1, ratio1)
                e.Line.Add(element1)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Blank or whitespace cells become the -1 sentinel that SetLineTable tests; other text goes
    ''' through CDbl, which throws if it is not numeric.
    ''' </summary>
    Private Function ValTable(ByVal Value As String) As Double
        If Trim(Value) = "" Then
            Return -1
        Else
            Return CDbl(Value)
        End If
    End Function
    Public Sub NewMarker()
        ' Markers are rebuilt from scratch on each call.
        Marker.Clear()
        Dim marker1 As cElementMarker
        Dim marker2 As cElementMarker
        For Each Element1 As cElement In Me.Element
            ' Elements without lines get no marker.
            If Element1.Line.Count = 0 Then Continue For
            marker1 = New cElementMarker(Element1.Name, "K")
            marker2 = New cElementMarker(Element1.Name, "L")
            For Each Element2 As cLine In Element1.Line
                Select Case Element2.Edge
                    Case Edge.K
                        ' Each copied line's ratio is weighted by the element's fluorescence yield
                        ' for that line's edge, so a table ratio of 0.5 with a yield of 0.4
                        ' becomes 0.2. Lines whose edge is neither K nor L1 to L3 go into neither
                        ' marker.
                        Dim Element3 As New cLine(Element2.Name, Element2.Line, Element2.Edge, Element2.Energy, Element1.FluorYield(Element2.Edge) * Element2.Ratio)
                        marker1.Line.Add(Element3)
                    Case Edge.L1, Edge.L2, Edge.L3
                        Dim Element3 As New cLine(Element2.Name, Element2.Line, Element2.Edge, Element2.Energy, Element1.FluorYield(Element2.Edge) * Element2.Ratio)
                        marker2.Line.Add(Element3)
                End Select
                Select Case Element2.Line
                    Case Line.Ka1, Line.Ka2
                        ' The first alpha line sets the energy and the second makes it their mean,
                        ' so Ka1 8.05 and Ka2 8.03 give 8.04, and a single line keeps its own.
                        ' Ratio sums the table ratios without the yield weighting.
                        marker1.Energy = IIf(marker1.Energy = 0, Element2.Energy, (marker1.Energy + Element2.Energy) / 2)
                        marker1.Ratio += Element2.Ratio
                    Case Line.La1, Line.La2
                        marker2.Energy = IIf(marker2.Energy = 0, Element2.Energy, (marker2.Energy + Element2.Energy) / 2)
                        marker2.Ratio += Element2.Ratio
                End Select
            Next
            If marker1.Line.Count <> 0 Then
                ' The K marker keeps one edge energy and the L marker below keeps three, both
                ' taken from EdgeEnergy.
                marker1.Edge = New Double((1 - 1)) {Element1.EdgeEnergy(Edge.K)}
                marker1.CreateEasy()
                Me.Marker.Add(marker1)
                'sub
                marker2.SubLine = True
                Dim energy As Double
                For Each a As cLine In marker1.Line
                    Select Case a.Line
                        Case Line.Ka1, Line.Ka2, Line.Kb1, Line.Lb1, Line.La1, Line.La2
                            ' Each main line gets an escape peak 1.74 below it, so a line at 8.05
                            ' gives 6.31.
                            energy = a.Energy - 1.74
                            marker1.Escape.Add(New cLine("", -1, -1, energy, 0))

                            ''エスケープと足す
                            For Each a2 As cLine In marker1.Line
                                Select Case a2.Line
                                    Case Line.Ka1, Line.Ka2, Line.Kb1, Line.Lb1, Line.La1, Line.La2
                                        energy = a.Energy + a2.Energy
                                        marker1.Sum.Add(New cLine("", -1, -1, energy, 0))
                                End Select
                            Next
                    End Select
                Next
            End If
            If marker2.Line.Count <> 0 Then
                marker2.Edge = New Double(3 - 1) {Element1.EdgeEnergy(Edge.L1), Element1.EdgeEnergy(Edge.L2), Element1.EdgeEnergy(Edge.L3)}
                marker2.CreateEasy()
                Me.Marker.Add(marker2)
                Dim energy As Double
                For Each a As cLine In marker2.Line
                    Select Case a.Line
                        Case Line.Ka1, Line.Ka2, Line.Kb1, Line.Lb1, Line.La1, Line.La2
                            ' The L marker gets the same escape and sum peaks, built from its own
                            ' lines.
                            energy = a.Energy - 1.74
                            marker2.Escape.Add(New cLine("", -1, -1, energy, 0))
                            ''エスケープと足す
                            For Each a2 As cLine In marker2.Line
                                Select Case a2.Line
                                    Case Line.Ka1, Line.Ka2, Line.Kb1, Line.Lb1, Line.La1, Line.La2
                                        energy = a.Energy + a2.Energy
                                        marker2.Sum.Add(New cLine("", -1, -1, energy, 0))
                                End Select
                            Next
                    End Select
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' Both conversions divide HC by the input, since energy and wavelength are inversely related;
    ''' a zero input gives infinity under Double division.
    ''' </summary>
    Public Function EnergyToLamda(ByVal Energy As Double) As Double
        Return HC / Energy
    End Function
    Public Function LamdaToEnergy(ByVal Lamda As Double) As Double
        Return HC / Lamda
    End Function
    ''' <summary>
    ''' A row with a non-blank column 0 starts a new segment. A number Z starts element Z at slot 0,
    ''' and an edge label (K, L1 to L3, M1 to M5, N1 to N3) starts slot 1 to 12 of the current
    ''' element. Every row adds its point to the open segment and extends its Energy2. The first row
    ''' must be labelled, because unlabelled rows use OldAbsorption2, which starts as Nothing.
    ''' </summary>
    Public Sub NewAbsorption()
        Dim Element As Integer
        Dim OldAbsorption2 As cAbsorption = Nothing
        Dim OldEquation As New cEquation
        Dim BaseAbsorption As cAbsorption = Nothing
        Dim EnergyEdgeName As Integer
        Dim EnergyEdge As Edge
        Dim i As Integer
        Dim s As String
        Dim Energy As Double
        Dim Absorption2 As Double
        Dim oldAbsorption As Double
        Dim ElementName As String
        For i = 0 To Me.AbsorptionBaseTable.GetLength(0) - 1
            ElementName = Trim(CStr(Me.AbsorptionBaseTable(i, 0)))
            Energy = CDbl(Me.AbsorptionBaseTable(i, 1))
            Absorption2 = CDbl(Me.AbsorptionBaseTable(i, 2))
            If ElementName <> "" Then
                ' The previous segment is finished before the label is parsed, so it is stored
                ' under the element and slot it was opened for. A segment is stored only when the
                ' next labelled row arrives. Answer1 fills CurveA and CurveB, and Base links each
                ' segment to the one stored just before it.
                If Basic.isObject(OldAbsorption2) Then
                    OldEquation.ReadySpline()
                    OldAbsorption2.Equation = OldEquation
                    OldEquation.Answer1(OldAbsorption2.CurveA, OldAbsorption2.CurveB)
                    OldAbsorption2.Base = BaseAbsorption
                    BaseAbsorption = OldAbsorption2
                    Me.Element(Element).Absorption(EnergyEdgeName) = OldAbsorption2
                End If
                EnergyEdge = -1
                s = ElementName
                Select Case s
                    Case "K"
                        EnergyEdgeName = 1
                        EnergyEdge = Edge.K
                    Case "L1"
                        EnergyEdgeName = 2
                        EnergyEdge = Edge.L1
                    Case "L2"
                        EnergyEdgeName = 3
                        EnergyEdge = Edge.L2
                    Case "L3"
                        EnergyEdgeName = 4
                        EnergyEdge = Edge.L3
                    Case "M1"
                        EnergyEdgeName = 5
                    Case "M2"
                        EnergyEdgeName = 6
                    Case "M3"
                        EnergyEdgeName = 7
                    Case "M4"
                        EnergyEdgeName = 8
                    Case "M5"
                        EnergyEdgeName = 9
                    Case "N1"
                        EnergyEdgeName = 10
                    Case "N2"
                        EnergyEdgeName = 11
                    Case "N3"
                        EnergyEdgeName = 12
                    Case Else
                        ' A numeric label selects Element(Z - 1). A label of 0 ends parsing after
                        ' the pending segment has been stored, so it serves as the table's
                        ' terminator.
                        Element = CDbl(ElementName) - 1
                        EnergyEdgeName = 0
                        If Element = -1 Then Exit Sub
                End Select
                OldEquation = New cEquation
                OldAbsorption2 = New cAbsorption
                OldAbsorption2.Energy1 = Energy
                OldAbsorption2.Edge = EnergyEdge
                ' Only K and L1 to L3 record an edge energy and a jump ratio. The ratio compares
                ' the last absorption before the edge with the first one at it: 50 below and 400
                ' above give (400 - 50) / 400 = 0.875.
                If EnergyEdge <> -1 Then
                    Me.Element(Element).EdgeEnergy(EnergyEdge) = Energy
                    OldAbsorption2.JumpRatio2 = (Absorption2 - oldAbsorption) / Absorption2
                End If
            End If
            OldAbsorption2.Energy2 = Energy
            ' Points are stored as logarithms, so the spline interpolates in log-log space.
            OldEquation.Add(Math.Log(Energy), Math.Log(Absorption2))
            oldAbsorption = Absorption2
        Next
    End Sub
    ''' <summary>
    ''' Linear search by name that returns the first match or Nothing; the attribute makes the
    ''' debugger step over it.
    ''' </summary>
    <Diagnostics.DebuggerStepThrough()> _
    Public Function AtomData2(ByVal Name As String) As cElement
        For Each Element As cElement In Me.Element
            If Element.Name = Name Then
                Return Element
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' The K and L markers of one element share Name, and NewMarker adds K first, so this returns
    ''' the K marker whenever the element has one.
    ''' </summary>
    Public Function SearchMarkerZ(ByVal Name As String) As cElementMarker
        For Each Marker As cElementMarker In Me.Marker
            If Marker.Name = Name Then Return Marker
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Balance is copied to every engine before the thread starts. As a background thread, it does
    ''' not keep the process alive.
    ''' </summary>
    Public Sub Execute(ByVal Engine() As cXRFEngine, ByVal Balance As String)
        Me.Engine = Engine
        For Each Engine1 As cXRFEngine In Me.Engine
            Engine1.Balance = Balance
        Next
        Thread = New Thread(AddressOf Calculate)
        Thread.IsBackground = True
        Thread.Start()
    End Sub
    ''' <summary>
    ''' Each phase is its own loop, so every engine finishes Calculate1 before any peak fitting
    ''' starts, and all fitting ends before CalcFP. Fitting runs with False and then True for each
    ''' engine, and the fitting and FP steps receive the whole engine array.
    ''' </summary>
    Public Sub Calculate()
        For Each Engine1 As cXRFEngine In Engine
            Engine1.Calculate1(Me)
        Next
        For Each Engine1 As cXRFEngine In Engine
            Engine1.PeakFittingMain(False, Engine)
            Engine1.PeakFittingMain(True, Engine)
        Next
        For Each Engine1 As cXRFEngine In Engine
            Engine1.CalcFP(True, Engine)
            Engine1.Calculate2()
            Engine1.Calculate3()
        Next
    End Sub
    Public Sub Calculate2(ByVal Element As cXRFElement)

    End Sub

    Public Sub PeakFittingLoop2(ByRef NetSpectrum() As Double)

    End Sub
    ''' <summary>
    ''' This locks on and reads Thread, which only Execute sets, so Execute must have been called
    ''' first.
    ''' </summary>
    Public Function Busy() As Boolean
        SyncLock Me.Thread
            Return Me.Thread.IsAlive
        End SyncLock
    End Function

End Class
Public Class cElement
    Inherits ValraBex.cAtom
    Public Density As Double
    Public Weight As Double
    Public EdgeEnergy As Double()
    Public FluorYield As Double()
    Public Line As List(Of cLine)
    Public Absorption As cAbsorption()
    Public Ka2H1 As Double
    Public Ka2W1 As Double
    Public Ka2H2 As Double
    Public Ka2W2 As Double
    Public Ka2H3 As Double
    Public Ka2W3 As Double
    Public Kb1H1 As Double
    Public Kb1W1 As Double
    Public Kb1H2 As Double
    Public Kb1W2 As Double
    Public EscapeEnergyK As Double
    Public EscapeRatioK As Double
    Public SumEnergyK As Double
    Public SumRatioK As Double
    Public EscapeEnergyL As Double
    Public EscapeRatioL As Double
    Public SumEnergyL As Double
    Public SumRatioL As Double
    Public Sub New(ByVal Atom As ValraBex.cAtom, ByVal Element As cXRFElement)
        MyBase.New(Atom.Atom, Atom.Name)
        ' EdgeEnergy and FluorYield hold four values each. Absorption has 13 slots: 0 for the
        ' element's first segment and 1 to 12 for the edge segments as NewAbsorption numbers them.
        ReDim Me.EdgeEnergy(4 - 1)
        ReDim Me.FluorYield(4 - 1)
        Me.Line = New List(Of cLine)
        ReDim Me.Absorption(13 - 1)
        ' The K "Peak" entry must hold exactly ten comma-separated values, read as width and
        ' height pairs: three for Ka2, then two for Kb1. Any other count leaves all ten fields at
        ' 0, and Val reads non-numeric text as 0.
        Dim fwhm() As String = Split(Element(Atom.Name + "-" + "K", "Peak", Nothing), ",")
        If fwhm.Length = 10 Then
            Me.Ka2W1 = Val(fwhm(0))
            Me.Ka2H1 = Val(fwhm(1))
            Me.Ka2W2 = Val(fwhm(2))
            Me.Ka2H2 = Val(fwhm(3))
            Me.Ka2W3 = Val(fwhm(4))
            Me.Ka2H3 = Val(fwhm(5))
            Me.Kb1W1 = Val(fwhm(6))
            Me.Kb1H1 = Val(fwhm(7))
            Me.Kb1W2 = Val(fwhm(8))
            Me.Kb1H2 = Val(fwhm(9))
        End If
        Element.Item2(Atom.Name + "-" + "K", "EscapePeak", Me.EscapeEnergyK, Me.EscapeRatioK)
        Element.Item2(Atom.Name + "-" + "L", "EscapePeak", Me.EscapeEnergyL, Me.EscapeRatioL)
        Element.Item2(Atom.Name + "-" + "K", "SumPeak", Me.SumEnergyK, Me.SumRatioK)
        Element.Item2(Atom.Name + "-" + "L", "SumPeak", Me.SumEnergyL, Me.SumRatioL)
    End Sub

    ''' <summary>
    ''' Slots are scanned in ascending order, and the first segment whose range contains Energy is
    ''' used, so an energy listed in two segments resolves to the lower slot. Outside every range,
    ''' slot 0's spline is extrapolated. With no slot 0, the function returns 0, its default.
    ''' </summary>
    Public Function MassAbsorption2(ByVal Energy As Double) As Double
        For i As Integer = 0 To Me.Absorption.Length - 1
            Dim Absorption As cAbsorption = Me.Absorption(i)
            If Basic.isObject(Absorption) Then
                If Absorption.Energy1 <= Energy And Energy <= Absorption.Energy2 Then
                    Return Absorption.Absorption(Energy)
                End If
            End If
        Next
        If Basic.isObject(Me.Absorption(0)) Then
            Return Me.Absorption(0).Absorption(Energy)
        End If
    End Function
    ''' <summary>
    ''' Slot i + 1 follows NewAbsorption's numbering, with 1 for K and 2 to 4 for L1 to L3. Earlier
    ''' edges at or below Energy subtract their jump ratio from 1, and the requested edge multiplies
    ''' what remains. Above K with a K ratio of 0.875 and an L1 ratio of 0.2, asking for L1 gives (1
    ''' - 0.875) x 0.2 = 0.025. NaN means the requested edge has no segment or lies above Energy.
    ''' </summary>
    Public Function JumpRatio(ByVal Energy As Double, ByVal Edge As Edge) As Double
        Dim ans As Double = 1
        Dim Absorption As cAbsorption
        For i As Integer = 0 To CInt(Edge)
            Absorption = Me.Absorption(i + 1)
            If Basic.isObject(Absorption) Then
                If Absorption.Energy1 <= Energy Then
                    If i = CInt(Edge) Then
                        Return ans * Absorption.JumpRatio(Energy)
                    Else
                        ans -= Absorption.JumpRatio(Energy)
                    End If
                End If
            End If
        Next
        Return Double.NaN
    End Function

End Class
''' <summary>
''' One segment of an element's absorption curve, covering Energy1 to Energy2, with its spline,
''' straight-line fit and jump ratio.
''' </summary>
Public Class cAbsorption
    Public Energy1 As Double
    Public Energy2 As Double
    Public JumpRatio2 As Double
    Public Equation As cEquation
    Public Edge As Edge
    Public CurveA As Double
    Public CurveB As Double
    Public CurveC As Double
    Public Base As cAbsorption
    ''' <summary>
    ''' The spline is evaluated on ln(Energy) and the result exponentiated, giving a power-law shape
    ''' between tabulated points; Energy must be positive.
    ''' </summary>
    Public Function Absorption(ByVal Energy As Double) As Double
        Energy = Math.Log(Energy)
        Dim Absorption2 As Double = Me.Equation.Spline(Energy)
        Return Math.Exp(Absorption2)
    End Function
    ''' <summary>
    ''' This uses the straight log-log fit from Answer1, exp(A ln E + B) = e^B E^A, so with A = -3
    ''' the value drops eightfold when energy doubles.
    ''' </summary>
    Public Function Absorption2(ByVal Energy As Double) As Double
        Energy = Math.Log(Energy)
        Dim Absorption As Double = Me.CurveA * Energy + Me.CurveB
        Return Math.Exp(Absorption)
    End Function
    ''' <summary>
    ''' Energy is ignored; the single ratio NewAbsorption stored is returned.
    ''' </summary>
    Public Function JumpRatio(ByVal Energy As Double) As Double
        Return Me.JumpRatio2
    End Function
End Class
Public Class cElementMarker
    Public Name As String
    Public KLMName As String
    Public Line As List(Of cLine)
    Public Energy As Double
    Public Ratio As Double
    Public Edge As Double()
    Public SubLine As Boolean
    Public Sum As List(Of cLine)
    Public Escape As List(Of cLine)
    Public Easy As List(Of cLine)
    ''' <summary>
    ''' Lines are grouped into families, and one entry is added per family at the family's mean
    ''' energy: Ka1 8.05 and Ka2 8.03 give a Ka entry at 8.04. If any Ka line is present, only Ka
    ''' and Kb entries are added. L families are used only when there is no Ka line, each only if it
    ''' has members.
    ''' </summary>
    Public Sub CreateEasy()
        Dim Ka As Double = 0
        Dim Kac As Integer = 0
        Dim Kb As Double = 0
        Dim Kbc As Integer = 0
        Dim La As Double = 0
        Dim Lac As Integer = 0
        Dim Lb As Double = 0
        Dim Lbc As Integer = 0
        Dim Le As Double = 0
        Dim Lec As Integer = 0
        Dim Lg As Double = 0
        Dim Lgc As Integer = 0
        Dim Ll As Double = 0
        Dim Llc As Integer = 0
        For Each Line1 As cLine In Me.Line
            Select Case Line1.Line
                Case ValraBex.Line.Ka1, ValraBex.Line.Ka2
                    Ka += Line1.Energy
                    Kac += 1
                Case ValraBex.Line.Kb1, ValraBex.Line.Kb2, ValraBex.Line.Kb3, ValraBex.Line.Kb4
                    Kb += Line1.Energy
                    Kbc += 1
                Case ValraBex.Line.La1, ValraBex.Line.La2
                    La += Line1.Energy
                    Lac += 1
                Case ValraBex.Line.Lb1, ValraBex.Line.Lb3, ValraBex.Line.Lb6, ValraBex.Line.Lb15, ValraBex.Line.Lb9, ValraBex.Line.Lb10
                    Lb += Line1.Energy
                    Lbc += 1
                Case ValraBex.Line.Le1
                    Le += Line1.Energy
                    Lec += 1
                Case ValraBex.Line.Lg1, ValraBex.Line.Lg2, ValraBex.Line.Lg3, ValraBex.Line.Lg6, ValraBex.Line.Lg8
                    Lg += Line1.Energy
                    Lgc += 1
                Case ValraBex.Line.Ll
                    Ll += Line1.Energy
                    Llc += 1
            End Select
        Next
        If Kac <> 0 Then
            Me.Easy.Add(New cLine("Ka", Ka / Kac))
            Me.Easy.Add(New cLine("Kb", Kb / Kbc))
        Else
            If Lac <> 0 Then Me.Easy.Add(New cLine("La", La / Lac))
            If Lbc <> 0 Then Me.Easy.Add(New cLine("Lb", Lb / Lbc))
            If Lec <> 0 Then Me.Easy.Add(New cLine("Le", Le / Lec))
            If Lgc <> 0 Then Me.Easy.Add(New cLine("Lg", Lg / Lgc))
            If Llc <> 0 Then Me.Easy.Add(New cLine("Ll", Ll / Llc))
        End If


    End Sub
    Public Function MarkerEnergy() As Double
        Dim ans As Double, n As Integer
        For Each Line1 As cLine In Me.Line
            ' The first line's edge picks the family, and the Ka or La lines present are averaged.
            ' An empty list returns 0.
            Select Case Me.Line(0).Edge

                Case ValraBex.Edge.K
                    Select Case Line1.Line
                        Case ValraBex.Line.Ka1, ValraBex.Line.Ka2
                            ans += Line1.Energy : n += 1
                    End Select
                Case ValraBex.Edge.L1, ValraBex.Edge.L2, ValraBex.Edge.L3
                    Select Case Line1.Line
                        Case ValraBex.Line.La1, ValraBex.Line.La2
                            ans += Line1.Energy : n += 1
                    End Select
            End Select
        Next
        ' A list with no Ka or La line, such as one holding only Kb lines, also returns 0.
        Return ans / Math.Max(n, 1)
    End Function
    ''' <summary>
    ''' KLMName joins the element name and the family, so "Cu" and "K" give "Cu-K".
    ''' </summary>
    Public Sub New(ByVal Name As String, ByVal KLM As String)
        Me.Line = New List(Of cLine)
        Me.Sum = New List(Of cLine)
        Me.Escape = New List(Of cLine)
        Me.Easy = New List(Of cLine)
        Me.Name = Name
        Me.KLMName = Name + "-" + KLM
    End Sub
    ''' <summary>
    ''' This form sets Energy directly and leaves KLMName unset.
    ''' </summary>
    Public Sub New(ByVal Name As String, ByVal energy As Double)
        Me.Line = New List(Of cLine)
        Me.Sum = New List(Of cLine)
        Me.Escape = New List(Of cLine)
        Me.Easy = New List(Of cLine)
        Me.Name = Name
        Me.Energy = energy
    End Sub
End Class
