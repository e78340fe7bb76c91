' Builds per-element X-ray data from raw string tables and runs the spectrum calculation on a
' background thread. SetLineTable and NewAbsorption fill each cElement's emission lines, edge
' energies and log-log absorption segments. NewMarker then turns the stored lines into K and L
' markers with averaged display energies, escape peaks and sum peaks. It reads FluorYield and
' EdgeEnergy, so it must run after both loaders. Execute hands a set of engines to Calculate,
' which runs each calculation phase across every engine before starting the next.
Imports System.Math
Imports System.Threading
Imports System.Xml.Serialization
Imports Ionic.Zip

Partial Class cXRFElement
    Inherits cParameter3

    ''' <summary>
    ''' Each row names an element by its 1-based atomic number in column 0, and no selects which
    ''' line column to read.
    ''' </summary>
    Private Sub SetLineTable(ByVal Table(,) As String, ByVal Edge As Edge, ByVal no As Integer, ByVal Name As String, ByVal Line As Line)
        Dim Energy As Double
        For no0 As Integer = 0 To Table.GetLength(0) - 1
            Dim Atom As cElement = Element(CInt(Table(no0, 0) - 1))
            ' The columns after the first two are split in half, energies first and ratios second,
            ' so the ratio for energy column no + 2 sits x0 columns further right.
            Dim x0 As Integer = CInt((Table.GetLength(1) - 2) / 2)
            Energy = ValTable(Table(no0, no + 2))
            Dim ratio As Double = ValTable(Table(no0, no + 2 + x0))
            ' A blank energy cell becomes -1 in ValTable, so that element simply gets no entry for
            ' this line.
            If Not Energy = -1 Then
                Dim NewLine As New cLine(Name, Line, Edge, Energy, ratio)
                Atom.Line.Add(NewLine)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Blank or whitespace-only cells map to -1 as a "missing" marker; any other text is converted
    ''' implicitly to Double.
    ''' </summary>
    Private Function ValTable(ByVal Value As String) As Double
        If Trim(Value) = "" Then
            Return -1
        Else
            Return Value
        End If
    End Function
    ''' <summary>
    ''' Rebuilds the whole Marker list from scratch, giving up to two markers (K and L) per element
    ''' that has lines.
    ''' </summary>
    Sub NewMarker()
        Marker.Clear()
        For Each Atom As cElement In Element
            If Not Atom.Line.Count = 0 Then
                Dim KMarker As New cElementMarker(Atom.Name, "K")
                Dim LMarker As New cElementMarker(Atom.Name, "L")
                For Each Line As cLine In Atom.Line
                    Select Case Line.Edge
                        Case Edge.K
                            ' The copied line's ratio is weighted by the fluorescence yield of its
                            ' own edge, while the original line in Atom.Line keeps its raw ratio.
                            Dim NewLine As New cLine(Line.Name, Line.Line, Line.Edge, Line.Energy, Atom.FluorYield(Line.Edge) * Line.Ratio)
                            KMarker.Line.Add(NewLine)
                        Case Edge.L1, Edge.L2, Edge.L3
                            Dim NewLine As New cLine(Line.Name, Line.Line, Line.Edge, Line.Energy, Atom.FluorYield(Line.Edge) * Line.Ratio)
                            LMarker.Line.Add(NewLine)
                    End Select
                    Select Case Line.Line
                        Case ValraBex.Line.a1, ValraBex.Line.a2
                            ' The first of a1 and a2 sets the energy and the second makes it their
                            ' mean, so an element with only one of them gets that line's energy.
                            KMarker.Energy = IIf(KMarker.Energy = 0, Line.Energy, (KMarker.Energy + Line.Energy) / 2)
                            ' The marker's Ratio adds up the raw, unweighted ratios of its alpha
                            ' lines.
                            KMarker.Ratio += Line.Ratio
                        Case ValraBex.Line.a11, ValraBex.Line.a12
                            LMarker.Energy = IIf(LMarker.Energy = 0, Line.Energy, (LMarker.Energy + Line.Energy) / 2)
                            LMarker.Ratio += Line.Ratio
                    End Select
                Next
                ' The K marker has a single edge energy; an element without K lines gets no K
                ' marker.
                If Not KMarker.Line.Count = 0 Then
                    KMarker.Edge = New Double(0) {}
                    KMarker.Edge(0) = Atom.EdgeEnergy(0)
                    KMarker.CreateEasy()
                    Marker.Add(KMarker)


                    ' The L marker is flagged as a sub-line only when the same element also has a
                    ' K marker.
                    LMarker.SubLine = True
                    For Each Line As cLine In KMarker.Line
                        Select Case Line.Line
                            Case ValraBex.Line.a1, ValraBex.Line.a2, ValraBex.Line.b1, ValraBex.Line.b7, ValraBex.Line.a11, ValraBex.Line.a12
                                ' Each main line yields one escape peak 1.74 below it. For
                                ' example, a line at 8.05 gives an escape at 6.31.
                                Dim energy As Double = Line.Energy - 1.74
                                KMarker.Escape.Add(New cLine("", CType(-1, ValraBex.Line), CType(-1, ValraBex.Edge), energy, 0))
                                ' Sum peaks cover every ordered pair of main lines, the line with
                                ' itself included, so n main lines add n × n entries. For example,
                                ' 8.05 and 8.03 give 16.10, 16.08, 16.08 and 16.06.
                                For Each Line2 As cLine In KMarker.Line
                                    Select Case Line2.Line
                                        Case ValraBex.Line.a1, ValraBex.Line.a2, ValraBex.Line.b1, ValraBex.Line.b7, ValraBex.Line.a11, ValraBex.Line.a12
                                            energy = Line.Energy + Line2.Energy
                                            KMarker.Sum.Add(New cLine("", CType(-1, ValraBex.Line), CType(-1, ValraBex.Edge), energy, 0))
                                    End Select
                                Next
                        End Select
                    Next
                End If
                If Not LMarker.Line.Count = 0 Then
                    ' The L marker carries the L1, L2 and L3 edge energies, taken from EdgeEnergy
                    ' slots 1 to 3.
                    LMarker.Edge = New Double(2) {}
                    LMarker.Edge(0) = Atom.EdgeEnergy(1)
                    LMarker.Edge(1) = Atom.EdgeEnergy(2)
                    LMarker.Edge(2) = Atom.EdgeEnergy(3)

                    LMarker.CreateEasy()
                    Marker.Add(LMarker)
                    For Each Line As cLine In LMarker.Line
                        Select Case Line.Line
                            Case ValraBex.Line.a1, ValraBex.Line.a2, ValraBex.Line.b1, ValraBex.Line.b7, ValraBex.Line.a11, ValraBex.Line.a12
                                Dim energy As Double = Line.Energy - 1.74
                                LMarker.Escape.Add(New cLine("", CType(-1, ValraBex.Line), CType(-1, ValraBex.Edge), energy, 0))
                                For Each Line2 As cLine In LMarker.Line
                                    Select Case Line2.Line
                                        Case ValraBex.Line.a1, ValraBex.Line.a2, ValraBex.Line.b1, ValraBex.Line.b7, ValraBex.Line.a11, ValraBex.Line.a12
                                            energy = Line.Energy + Line2.Energy
                                            LMarker.Sum.Add(New cLine("", CType(-1, ValraBex.Line), CType(-1, ValraBex.Edge), energy, 0))
                                    End Select
                                Next
                        End Select
                    Next
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' HC divided by one quantity gives the other, so both conversions share the same formula.
    ''' </summary>
    Function EnergyToLamda(ByVal Energy As Double) As Double
        Return HC / Energy
    End Function
    Function LamdaToEnergy(ByVal Lamda As Double) As Double
        Return HC / Lamda
    End Function
    ''' <summary>
    ''' Reads the absorption table row by row. A named row starts a new segment, and the rows that
    ''' follow add points to it. A name that is not an edge name is read as an atomic number, which
    ''' selects the element and segment slot 0. The table must begin with a named row, because
    ''' unnamed rows write to the current segment.
    ''' </summary>
    Sub NewAbsorption()
        Dim Atom As Integer
        Dim i As Integer
        Dim tenergy As Double
        Dim nAbsorption As cAbsorption = Nothing
        Dim nEquation As New cEquation
        Dim nBase As cAbsorption = Nothing
        For i = 0 To AbsorptionBaseTable.GetLength(0) - 1
            Dim name As String = Trim(AbsorptionBaseTable(i, 0))
            Dim energy As Double = AbsorptionBaseTable(i, 1)
            Dim Absorption As Double = AbsorptionBaseTable(i, 2)
            Dim No As Integer
            If Not name = "" Then
                ' Finishing the previous segment has to come before the Select Case below, since
                ' Atom and No still hold that segment's element and slot here.
                If isObject(nAbsorption) Then
                    nEquation.ReadySpline()
                    nAbsorption.Equation = nEquation
                    nEquation.Answer1(nAbsorption.CurveA, nAbsorption.CurveB)
                    nAbsorption.Base = nBase
                    ' Each finished segment links to the one finished before it, in table order,
                    ' even across elements.
                    nBase = nAbsorption
                    Element(Atom).Absorption(No) = nAbsorption
                End If
                Dim Edge As Edge = CType(-1, ValraBex.Edge)
                Select Case name
                    Case "K"
                        No = 1
                        Edge = Edge.K
                    Case "L1"
                        No = 2
                        Edge = Edge.L1
                    Case "L2"
                        No = 3
                        Edge = Edge.L2
                    Case "L3"
                        No = 4
                        Edge = Edge.L3
                    Case "M1"
                        No = 5
                    Case "M2"
                        No = 6
                    Case "M3"
                        No = 7
                    Case "M4"
                        No = 8
                    Case "M5"
                        No = 9
                    Case "N1"
                        No = 10
                    Case "N2"
                        No = 11
                    Case "N3"
                        No = 12
                    Case Else
                        ' An atomic number of 0 ends the load. Because the previous segment was
                        ' already stored above, a final "0" row is what saves the last real
                        ' segment.
                        Atom = CInt(name - 1)
                        No = 0
                        If Atom = -1 Then
                            Exit Sub
                        End If
                End Select
                nEquation = New cEquation
                nAbsorption = New cAbsorption
                nAbsorption.Energy1 = energy
                nAbsorption.Edge = Edge
                ' Only K through L3 rows record an edge energy and a jump fraction. tenergy holds
                ' the previous row's absorption, so the fraction is (above - below) / above. For
                ' example, 20 below and 100 above gives 0.8.
                If Not Edge = -1 Then
                    Element(Atom).EdgeEnergy(CInt(Edge)) = energy
                    nAbsorption.JumpRatio2 = (Absorption - tenergy) / Absorption
                End If
            End If
            ' Energy2 keeps moving to the latest row, so it ends as the highest energy in the
            ' segment.
            nAbsorption.Energy2 = energy
            ' Points are stored as log energy against log absorption for the spline.
            nEquation.Add(Log(energy), Log(Absorption))
            tenergy = Absorption
        Next
    End Sub
    <DebuggerStepThrough()>
    Function AtomData2(ByVal Name As String) As cElement
        ' A linear search that returns the first element with that name, or Nothing.
        For Each x As cAtom In Element
            If x.Name = Name Then
                Return x
            End If
        Next
        Return Nothing
    End Function
    Function SearchMarkerZ(ByVal Name As String) As cElementMarker
        ' K and L markers share the same Name, and the K marker is added first, so an element with
        ' both returns its K marker.
        For Each x As cElementMarker In Marker
            If x.Name = Name Then
                Return x
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns at once. Busy reports whether the background run is still going, and the thread is a
    ''' background thread, so it does not keep the process alive.
    ''' </summary>
    Public Sub Execute(ByVal Engine() As cXRFEngine, ByVal Balance As String)
        Me.Engine = Engine
        For Each x As cXRFEngine In Me.Engine
            x.Balance = Balance
        Next
        Thread = New Thread(AddressOf Calculate)
        Thread.IsBackground = True
        Thread.Start()
    End Sub
    ''' <summary>
    ''' Every engine finishes Calculate1 before any peak fitting starts, and every engine finishes
    ''' both fitting passes before CalcFP. The later phases receive the whole Engine array.
    ''' </summary>
    Sub Calculate()
        For Each y As cXRFEngine In Engine
            y.Calculate1(Me)
        Next
        For Each y As cXRFEngine In Engine
            y.PeakFittingMain(0, Engine)
            y.PeakFittingMain(1, Engine)
        Next
        For Each y As cXRFEngine In Engine
            y.CalcFP(1, Engine)
            y.Calculate2()
            y.Calculate3()
        Next
    End Sub
    Public Sub Calculate2(ByVal Element As cXRFElement)
    End Sub
    Public Sub PeakFittingLoop2(ByRef NetSpectrum() As Double)
    End Sub

    ''' <summary>
    ''' Locks on the thread object itself and reports whether Calculate is still running.
    ''' </summary>
    Public Function Busy() As Boolean
        SyncLock Thread
            Return Thread.IsAlive
        End SyncLock
    End Function

End Class
''' <summary>
''' Holds one element's line list, edge data, absorption segments and peak-shape settings.
''' </summary>
Public Class cElement
    Inherits cAtom
    Public Density As Double
    Public Weight As Double
    Public EdgeEnergy() As Double
    Public FluorYield() As Double
    Public Line As List(Of cLine)
    Public Absorption() As cAbsorption
    Public Ka2H1, Ka2W1, Ka2H2, Ka2W2, Ka2H3, Ka2W3, Kb1H1, Kb1W1, Kb1H2, Kb1W2, EscapeEnergyK, EscapeRatioK, SumEnergyK, SumRatioK, EscapeEnergyL, EscapeRatioL, SumEnergyL, SumRatioL As Double

    Public Sub New(ByVal Atom As cAtom, ByVal Element As cXRFElement)
        MyBase.New(Atom.Atom, Atom.Name)
        ' Four edge slots are used, K then L1 to L3. The 13 absorption slots follow
        ' NewAbsorption's numbering: 0 for the element-wide segment and 1 to 12 for K through N3.
        ReDim EdgeEnergy(3)
        ReDim FluorYield(3)
        Line = New List(Of cLine)
        ReDim Absorption(12)
        Dim s() As String = Split(Element(Atom.Name & "-K", "Peak"), ",")
        ' The peak setting must have exactly ten comma-separated values, read as width/height
        ' pairs. With any other count, all ten fields stay 0.
        If s.Length = 10 Then
            Ka2W1 = Val(s(0))
            Ka2H1 = Val(s(1))
            Ka2W2 = Val(s(2))
            Ka2H2 = Val(s(3))
            Ka2W3 = Val(s(4))
            Ka2H3 = Val(s(5))
            Kb1W1 = Val(s(6))
            Kb1H1 = Val(s(7))
            Kb1W2 = Val(s(8))
            Kb1H2 = Val(s(9))
        End If

        Element.Item2(Atom.Name & "-K", "EscapePeak", EscapeEnergyK, EscapeRatioK)
        Element.Item2(Atom.Name & "-L", "EscapePeak", EscapeEnergyL, EscapeRatioL)
        Element.Item2(Atom.Name & "-K", "SumPeak", SumEnergyK, SumRatioK)
        Element.Item2(Atom.Name & "-L", "SumPeak", SumEnergyL, SumRatioL)
    End Sub

    ''' <summary>
    ''' Returns the spline value from the first segment whose energy range contains Energy. Slot 0
    ''' is checked first.
    ''' </summary>
    Function MassAbsorption2(ByVal Energy As Double) As Double
        For x = 0 To Absorption.Length - 1
            Dim Absorption As cAbsorption = Me.Absorption(x)
            If isObject(Absorption) Then
                If Absorption.Energy1 <= Energy And Energy <= Absorption.Energy2 Then
                    Return Absorption.Absorption(Energy)
                End If
            End If
        Next
        ' Outside every range, slot 0 is extrapolated. If slot 0 is also empty, the function
        ' returns the default 0.
        If isObject(Me.Absorption(0)) Then
            Return Me.Absorption(0).Absorption(Energy)
        Else
        End If
    End Function
    Function JumpRatio(ByVal Energy As Double, ByVal Edge As Edge) As Double
        Dim ratio As Double = 1
        ' Slot i + 1 follows the No numbering in NewAbsorption (K = 1, L1 = 2, ...), so Edge is
        ' taken as 0 for K through 3 for L3. Each excited edge below the requested one in this
        ' order scales the ratio by one minus its jump fraction. For example, K at 0.88 leaves 0.12 for L1.
        For i = 0 To CInt(Edge)
            Dim x As cAbsorption = Absorption(i + 1)
            If isObject(x) Then
                If x.Energy1 <= Energy Then
                    If i = Edge Then
                        Return ratio * x.JumpRatio(Energy)
                    Else
                        ratio *= 1 - x.JumpRatio(Energy)
                    End If
                End If
            End If
        Next
        ' NaN means the requested edge has no segment or Energy lies below its start, so that edge
        ' is not excited.
        Return Double.NaN
    End Function
End Class
''' <summary>
''' One absorption segment between Energy1 and Energy2, fitted in log-log space.
''' </summary>
Public Class cAbsorption
    Public Energy1 As Double
    Public Energy2 As Double
    Public JumpRatio2 As Double
    Public Equation As cEquation
    Public Edge As Edge
    Public CurveA, CurveB, CurveC As Double
    Public Base As cAbsorption

    ''' <summary>
    ''' Interpolates log absorption against log energy and converts the result back, so the spline
    ''' works in log-log space.
    ''' </summary>
    Function Absorption(ByVal Energy As Double) As Double
        Energy = Log(Energy)
        Dim x As Double = Equation.Spline(Energy)
        Return Exp(x)
    End Function
    Function Absorption2(ByVal Energy As Double) As Double
        Energy = Log(Energy)
        ' A straight line in log-log space, which is the power law Exp(CurveB) × Energy ^ CurveA,
        ' using the coefficients from Answer1.
        Dim x As Double = CurveA * Energy + CurveB
        Return Exp(x)
    End Function
    ''' <summary>
    ''' The jump fraction is stored once per edge, so Energy does not change the result.
    ''' </summary>
    Function JumpRatio(ByVal Energy As Double) As Double
        Return JumpRatio2
    End Function
End Class
''' <summary>
''' A display marker for one element's K or L group, holding its weighted lines, edge energies,
''' escape peaks, sum peaks and averaged labels.
''' </summary>
Public Class cElementMarker
    Public Name As String
    Public KLMName As String
    Public Line As New List(Of cLine)
    Public Energy As Double
    Public Ratio As Double
    Public Edge() As Double
    Public SubLine As Boolean
    Public Sum As New List(Of cLine)
    Public Escape As New List(Of cLine)
    Public Easy As New List(Of cLine)

    ''' <summary>
    ''' Averages line energies per family into Easy. The list is never cleared, so calling this
    ''' again appends a second copy.
    ''' </summary>
    Public Sub CreateEasy()
        Dim ka As Double = 0
        Dim ka_no As Integer = 0
        Dim kb As Double = 0
        Dim kb_no As Integer = 0

        Dim la As Double = 0
        Dim la_no As Integer = 0
        Dim lb As Double = 0
        Dim lb_no As Integer = 0
        Dim le As Double = 0
        Dim le_no As Integer = 0
        Dim lg As Double = 0
        Dim lg_no As Integer = 0
        Dim ll As Double = 0
        Dim ll_no As Integer = 0
        Dim Line As cLine
        For Each Line In Me.Line
            Select Case Line.Line
                Case ValraBex.Line.a1, ValraBex.Line.a2
                    ka += Line.Energy
                    ka_no += 1
                Case ValraBex.Line.b1, ValraBex.Line.b2,
                     ValraBex.Line.b3, ValraBex.Line.b4
                    kb += Line.Energy
                    kb_no += 1
                Case ValraBex.Line.a11, ValraBex.Line.a12
                    la += Line.Energy
                    la_no += 1
                Case ValraBex.Line.b6, ValraBex.Line.b9,
                     ValraBex.Line.b7, ValraBex.Line.b5a,
                     ValraBex.Line.b15, ValraBex.Line.b5
                    lb += Line.Energy
                    lb_no += 1
                Case ValraBex.Line.ee
                    le += Line.Energy
                    le_no += 1
                Case ValraBex.Line.g1, ValraBex.Line.g2,
                     ValraBex.Line.g3, ValraBex.Line.g4,
                     ValraBex.Line.g5
                    lg += Line.Energy
                    lg_no += 1
                Case ValraBex.Line.l
                    ll += Line.Energy
                    ll_no += 1

            End Select
        Next
        ' Kb is added when Ka exists and Kb lines exist. L groups are used only for markers without Ka lines.
        If Not ka_no = 0 Then
            ' For example, a1 at 8.05 and a2 at 8.03 give a Ka label at 8.04.
            Easy.Add(New cLine("Ka", ka / ka_no))
            If Not kb_no = 0 Then
                Easy.Add(New cLine("Kb", kb / kb_no))
            End If
        Else
            If Not la_no = 0 Then
                Easy.Add(New cLine("La", la / la_no))
            End If
            If Not lb_no = 0 Then
                Easy.Add(New cLine("Lb", lb / lb_no))
            End If
            If Not le_no = 0 Then
                Easy.Add(New cLine("Le", le / le_no))
            End If
            If Not lg_no = 0 Then
                Easy.Add(New cLine("Lg", lg / lg_no))
            End If
            If Not ll_no = 0 Then
                Easy.Add(New cLine("Ll", ll / ll_no))
            End If
        End If

    End Sub
    ''' <summary>
    ''' The edge of the first line decides whether the K or the L alpha lines are averaged. An empty
    ''' list skips the loop and returns 0.
    ''' </summary>
    Function MarkerEnergy() As Double
        Dim x As Double, n As Integer
        For Each Line As cLine In Me.Line
            Select Case Me.Line(0).Edge
                Case ValraBex.Edge.K
                    Select Case Line.Line
                        Case ValraBex.Line.a1, ValraBex.Line.a2
                            x += Line.Energy : n += 1
                    End Select
                Case ValraBex.Edge.L1, ValraBex.Edge.L2, ValraBex.Edge.L3
                    Select Case Line.Line
                        Case ValraBex.Line.a11, ValraBex.Line.a12
                            x += Line.Energy : n += 1
                    End Select
            End Select
        Next
        ' The sum covers the alpha lines present, so dividing by their count gives their mean.
        Return x / Math.Max(n, 1)
    End Function
    ''' <summary>
    ''' KLMName combines the element name and shell, for example "Fe" and "K" give "Fe-K".
    ''' </summary>
    Sub New(ByVal Name As String, ByVal KLM As String)
        Me.Name = Name
        Me.KLMName = Name & "-" & KLM
    End Sub
    Sub New(ByVal Name As String, ByVal energy As Double)
        Me.Name = Name
        Me.Energy = energy
    End Sub
End Class
