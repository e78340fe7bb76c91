Imports System.Collections.Generic
Imports System.Linq
Imports System.Xml.Serialization

''' <summary>
''' Piecewise-cubic interpolation over stored points. Build precomputes interval widths, slopes and
''' second divided differences, leaving the end ones at zero. Item uses these values as the
''' second-derivative terms in the cubic for the interval that holds dx. DataZ is only stored.
''' </summary>
<Serializable()> Public Class cSpline
    Inherits cCore

    Public DataX(), DataY(), DataZ As Double
    ''' <summary>
    ''' These arrays are not serialized, so after loading, Build must run before Item is read.
    ''' </summary>
    <NonSerialized(), XmlIgnore()> Private SplineH(), SplineDif1(), SplineDif2() As Double
    Public Sub New()
    End Sub
    ''' <summary>
    ''' The X values are expected in ascending order, and DataY_ needs at least as many items as
    ''' DataX_.
    ''' </summary>
    Public Sub New(ByVal DataX_ As List(Of Double), ByVal DataY_ As List(Of Double), Optional ByVal DataZ_ As Double = 0)
        DataZ = DataZ_
        Dim Point As Integer = DataX_.Count
        ReDim DataX(Point - 1)
        ReDim DataY(Point - 1)
        For I As Integer = 0 To Point - 1
            DataX(I) = DataX_(I)
            DataY(I) = DataY_(I)
        Next
        Build()
    End Sub
    Public Overrides Sub Build()
        Dim n As Integer = DataX.Count
        ReDim SplineH(n - 1)
        ReDim SplineDif1(n - 1)
        ReDim SplineDif2(n - 1)
        For k As Integer = 1 To n - 1
            SplineH(k) = DataX(k) - DataX(k - 1)
            SplineDif1(k) = (DataY(k) - DataY(k - 1)) / SplineH(k)
        Next
        For k As Integer = 1 To n - 1 - 1
            SplineDif2(k) = (SplineDif1(k + 1) - SplineDif1(k)) / (DataX(k + 1) - DataX(k - 1))
        Next
        MyBase.Build()
    End Sub
    ''' <summary>
    ''' Outside the data range, the end Y values are returned. At a knot dx=DataX(k), p1 and p3
    ''' vanish and p2+p4 reduce to DataY(k), so the curve passes through every point.
    ''' </summary>
    <XmlIgnore()> Default Public ReadOnly Property Item(ByVal dx As Double) As Double
        Get
            Dim p1, p2, p3, p4 As Double
            If DataY.Count = 0 Then Return 0
            If (dx <= DataX(0)) Then Return DataY(0)
            For k As Integer = 1 To DataX.Count - 1
                If (dx <= DataX(k)) Then
                    p1 = SplineDif2(k - 1) / (6 * SplineH(k)) * (DataX(k) - dx) * (DataX(k) - dx) * (DataX(k) - dx)
                    p2 = SplineDif2(k) / (6 * SplineH(k)) * (dx - DataX(k - 1)) * (dx - DataX(k - 1)) * (dx - DataX(k - 1))
                    p3 = (DataY(k - 1) / SplineH(k) - SplineH(k) * SplineDif2(k - 1) / 6) * (DataX(k) - dx)
                    p4 = (DataY(k) / SplineH(k) - SplineH(k) * SplineDif2(k) / 6) * (dx - DataX(k - 1))
                    Return p1 + p2 + p3 + p4
                End If
            Next
            Return DataY(DataX.Count - 1)
        End Get
    End Property

End Class
