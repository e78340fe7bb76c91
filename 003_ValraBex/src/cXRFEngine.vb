' Holds spectrum lists, acquisition readings and correction curves as public shared state, and
' sizes energy windows (ROI) around an element's lines. CalcROIRange walks the given element's
' lines and keeps those that isMainLine places in the requested group. It merges a window around
' each kept line into one lower and upper bound. isMainLine is the fixed table of which individual
' lines make up each group.
Imports System.Math, System.IO

Partial Public Class cXRFEngine
    Inherits cParameter3

    Public Atom As List(Of cFPAtom)
    Public MaxData As Double
    Public ElementCorrect1 As String
    Public ElementCorrect2 As String
    Private ConstLog2 As Double
    Private ConstSqrt2 As Double
    Private ConstSqrtPI As Double
    Public Energy As List(Of Double)
    Public Raw As List(Of Integer)
    Public Profile As List(Of Double)
    Public Fitting As List(Of Double)
    Public Background As List(Of Double)
    Public Voltage As String
    Public Current As String
    Public Filter1 As String
    Public Filter2 As String
    Public LiveTime As String
    Public RealTime As String
    Public DeadRate As String
    Public ICR As String
    Public OCR As String
    Public CalibrateEA1 As Double
    Public CalibrateEB1 As Double
    Public CalibrateRA1 As Double
    Public CalibrateRB1 As Double
    Public CalibrateEA3 As Double
    Public CalibrateEB3 As Double
    Public CalibrateRA3 As Double
    Public CalibrateRB3 As Double
    Public CalibrateEA0 As cCorrectCurve
    Public CalibrateEB0 As cCorrectCurve
    Public CalibrateRA0 As cCorrectCurve
    Public CalibrateRB0 As cCorrectCurve
    Public Coefficient As String
    Public CoefficientDate As DateTime
    Public sinφ As Double
    Public sinψ As Double
    Public Energy0 As Double()
    Public Balance As String
    Public FitElement As String
    Public FittingE As String
    Public FittingL As String
    Public FittingA As String
    Public FittingB As String
    Public ManualBG As String
    Public DeadTime As Double
    Public sum As Double
    Public PeakJudge As Double
    Public ValueJudge As Double
    Public Target As cAtom
    Public Intensity0 As Double()
    Public Intensity1 As Double()
    Public Intensity2 As Double()
    Public Intensity3 As Double()
    Public μλ As Double()
    Public FilterList1 As List(Of cFilter)
    Public FilterList2 As List(Of cFilter)
    Public Detector As cFilter
    Public EscapeRatio As cCorrectCurve
    Public EscapeEnergy As cCorrectCurve
    Public SumRatio As cCorrectCurve
    Public SumEnergy As cCorrectCurve
    Public EdgeCorrect As cCorrectCurve()
    Public Kb13Correct As cCorrectCurve
    Public ZnKb1Correct As cCorrectCurve
    Public LlCorrect As cCorrectCurve
    Public BaseI02 As Object(,)
    Public AutoMode As Boolean
    Public MaxPeak As Double
    Public Spectrum As Double()

    '----------------------------------------------------------------------------------------------------
    'Name:          CalcROIRange
    'Purpose:       计算该元素的指定谱线的ROI范围
    'Var(output):   Range1  ROI下限
    '               Range2  ROI上限
    'Var(input):    Atom    该元素
    '               Line    指定谱线
    'Revision:      1       2013/4/15
    '----------------------------------------------------------------------------------------------------
    Public Sub CalcROIRange(ByRef Range1 As Double, ByRef Range2 As Double, ByVal Atom As cElement, ByVal Line As MainLine)
        ' The Atom parameter shadows the public Atom field, so every Atom here is the element
        ' passed in, not the list of cFPAtom.
        Dim E0, R As Double
        ' -1 means no matching line has been seen yet. If the element has no line in the requested
        ' group, Range1 comes back as -1 and Range2 keeps the value the caller passed in.
        Range1 = -1
        For i = 0 To Atom.Line.Count - 1
            If isMainLine(Atom.Line(i).Line, Line) Then
                E0 = Atom.Line(i).Energy
                ' Half the peak width comes from the resolution helpers for this line's energy and
                ' is scaled by 1/1000 so it can be added to and subtracted from E0.
                R = ResolutionToFWHM(EnergyToResolution(E0)) / 2 / 1000
                ' Lines in the broad Kb group get three half-widths on each side, all others two.
                ' For example, E0 = 6.4 with a half-width of 0.08 gives 6.24 to 6.56 for a non-Kb
                ' line and 6.16 to 6.64 for a Kb line.
                If isMainLine(Atom.Line(i).Line, MainLine.Kb) Then
                    R *= 3
                Else
                    R *= 2
                End If
                If Range1 = -1 Then
                    Range1 = E0 - R
                    Range2 = E0 + R
                Else
                    ' Later matches can only widen the window, so the result is the envelope of
                    ' all matching windows, including any gaps between them.
                    Range1 = Min(Range1, E0 - R)
                    Range2 = Max(Range2, E0 + R)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Tells whether one specific line belongs to a main-line group. An empty Case branch counts as
    ''' a match and falls through to Return True, while Case Else returns False.
    ''' </summary>
    Public Function isMainLine(ByVal Line As Line, ByVal Main As MainLine) As Boolean
        Select Case Main
            Case MainLine.I03
                Select Case Line
                    ' I03 accepts exactly the lines of Km3 and Km5 together.
                    Case Line.Ka1, Line.Ka2, Line.Ka3, Line.Ka4, Line.Ma1, Line.Mz3
                    Case Else
                        Return False
                End Select
            Case MainLine.Km3
                Select Case Line
                    Case Line.Ka1, Line.Ka2
                    Case Else
                        Return False
                End Select
            Case MainLine.Km5
                Select Case Line
                    Case Line.Ka3, Line.Ka4, Line.Ma1, Line.Mz3
                    Case Else
                        Return False
                End Select
            Case MainLine.Kb
                Select Case Line
                    ' Kb accepts every line of Lb12, Kb13 and Lg, plus Ln and Mb, which is why
                    ' CalcROIRange uses it to choose the wider window.
                    Case Line.Lb1, Line.Lb2, Line.Kb5, Line.Kb2, Line.Kb4, Line.Kb1, Line.Kb, Line.Kb3, Line.Lr, Line.Lg2, Line.Lg3, Line.Lb3, Line.Lb4, Line.Ln, Line.Mb
                    Case Else
                        Return False
                End Select
            Case MainLine.Lb12
                Select Case Line
                    Case Line.Lb1, Line.Lb2
                    Case Else
                        Return False
                End Select
            Case MainLine.Kb13
                Select Case Line
                    Case Line.Kb5, Line.Kb2, Line.Kb4, Line.Kb1, Line.Kb, Line.Kb3
                    Case Else
                        Return False
                End Select
            Case MainLine.Le
                Select Case Line
                    Case Line.Le
                    Case Else
                        Return False
                End Select
            Case MainLine.Ll
                Select Case Line
                    Case Line.Ll
                    Case Else
                        Return False
                End Select
            Case MainLine.Lg
                Select Case Line
                    Case Line.Lr, Line.Lg2, Line.Lg3, Line.Lb3, Line.Lb4
                    Case Else
                        Return False
                End Select
            Case MainLine.I02
                ' I02 and None never match any line, so CalcROIRange leaves Range1 at -1 for them.
                Return False
            Case MainLine.None
                Return False
        End Select
        ' Reached only when an inner Select matched a listed line, or when Main equals none of the
        ' cases above.
        Return True
    End Function


End Class
