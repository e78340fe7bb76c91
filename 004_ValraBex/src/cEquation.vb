''' <summary>
''' Collects (x, y) samples and turns them into fitted or interpolated values. The Answer methods
''' fit least-squares polynomials of degree 1 to 3. They build normal equations, solve them with
''' calculateGaussJordan and return the sum of squared residuals. Result fits a parabola through the
''' three samples nearest z. ReadySpline fills interval arrays that Spline reads, so it must run
''' after the data last changes and before Spline is called. Result, Result2 and Spline assume DataX
''' is ascending.
''' </summary>
Public Class cEquation
    ''' <summary>
    ''' The two lists are parallel: index i of each forms one sample, so they must always change
    ''' together.
    ''' </summary>
    Public DataX As New ArrayList, DataY As New ArrayList
    Public Sub Clear()
        DataX.Clear()
        DataY.Clear()
    End Sub
    ''' <summary>
    ''' A repeated x adds no sample; the stored y becomes the mean of old and new. Adding 2, then 4,
    ''' then 6 at one x leaves ((2+4)/2+6)/2 = 4.5, so later values weigh more.
    ''' </summary>
    Public Sub Add(ByVal dx As Double, ByVal dy As Double)
        Dim i As Integer
        For i = 0 To DataX.Count - 1
            If DataX.Item(i) = dx Then
                DataY.Item(i) = (DataY.Item(i) + dy) / 2
                Exit Sub
            End If
        Next
        DataX.Add(dx)
        DataY.Add(dy)
    End Sub
    Public Function Count() As Integer
        Count = DataX.Count()
    End Function

    ''' <summary>
    ''' Chooses a centre i so that samples i-1, i and i+1 surround z, and relies on a three-point
    ''' quadratic fit passing exactly through them. It needs at least three samples. With DataX =
    ''' 0,1,2,3,4 and z = 2.3, the loop stops at i = 3. Because z is 0.3 from 2 but 0.7 from 3, it
    ''' steps back to i = 2 and uses the samples at 1, 2 and 3.
    ''' </summary>
    Public Function Result(ByVal z As Double) As Double
        Dim res As cEquation, i As Integer, n As Integer
        Dim k As Double, l As Double, m As Double
        If z <= DataX(1) Then
            i = 1
        ElseIf DataX(Count() - 2) <= z Then
            i = Count() - 2
        Else
            For i = 2 To Count() - 2
                If z < DataX(i) Then
                    If (z - DataX(i - 1)) < (DataX(i) - z) Then
                        i = i - 1
                    End If
                    Exit For
                End If
            Next
        End If

        res = New cEquation
        res.Add(DataX(i - 1), DataY(i - 1))
        res.Add(DataX(i), DataY(i))
        res.Add(DataX(i + 1), DataY(i + 1))
        res.Answer2(k, l, m)
        Result = k * z * z + l * z + m
    End Function
    Public Function Result2(ByVal z As Double) As Double
        Dim res As cEquation, i As Integer, n As Integer
        Dim k As Double, l As Double, m As Double
        If z <= DataX(1) Then
            i = 1
        ElseIf DataX(Count() - 2) <= z Then
            i = Count() - 2
        Else
            For i = 2 To Count() - 2
                If z < DataX(i) Then
                    If (z - DataX(i - 1)) < (DataX(i) - z) Then
                        i = i - 1
                    End If
                    Exit For
                End If
            Next
        End If

        res = New cEquation
        res.Add(DataX(i - 1), DataY(i - 1))
        res.Add(DataX(i), DataY(i))
        res.Add(DataX(i + 1), DataY(i + 1))
        res.Answer2(k, l, m)
        Result2 = k * z * z + l * z + m
    End Function
    ''' <summary>
    ''' Outputs are always coefficients of a*x^3 + b*x^2 + c*x + d, so a linear fit fills only c and
    ''' d. The result is NaN for an order outside 1 to 3 or when the fit throws. A NaN coefficient,
    ''' as a singular system gives, resets all four to zero.
    ''' </summary>
    Public Function Answer(ByRef a As Double, ByRef b As Double, ByRef c As Double, ByRef d As Double, ByVal Order As Integer) As Double
        Answer = Double.NaN
        Try
            a = 0
            b = 0
            c = 0
            d = 0
            Select Case Order
                Case 1
                    Answer = Answer1(c, d)
                Case 2
                    Answer = Answer2(b, c, d)
                Case 3
                    Answer = Answer3(a, b, c, d)
            End Select
        Catch ex As Exception

        End Try
        If Double.IsNaN(a) Or Double.IsNaN(b) Or Double.IsNaN(c) Or Double.IsNaN(d) Then
            a = 0
            b = 0
            c = 0
            d = 0
        End If
    End Function
    Public Function Answer0() As Double
        Dim sum As Double
        Dim i As Integer
        For i = 0 To DataX.Count - 1
            sum += DataY(i) - DataX(i)
        Next
        Answer0 = sum / DataX.Count
    End Function
    ''' <summary>
    ''' Fits y = a*x + b.
    ''' </summary>
    Public Function Answer1(ByRef a As Double, ByRef b As Double) As Double
        Dim sx As Double, sy As Double, sx2 As Double, sxy As Double, i As Integer
        ' A single sample would make the system singular, so (0,0) is permanently added to the
        ' data and the line passes through it.
        If Count() = 1 Then
            Add(0, 0)
        End If
        Dim x(1, 2) As Double, z(1) As Double
        For i = 0 To Count() - 1
            sx += DataX(i)
            sy += DataY(i)
            sx2 += DataX(i) * DataX(i)
            sxy += DataX(i) * DataY(i)
        Next
        'Equation Normal(Normal Equation)
        'y=mx+n
        'Solving n from n(normal Y)0= a1*y1+a2*y2+a3*y3 
        'Solving m from m(normal Y)1= a1*y1*x1+a2*y2*x2+a3*y3*x3 
        x(0, 0) = sx2 : x(0, 1) = sx : x(0, 2) = sxy
        x(1, 0) = sx : x(1, 1) = Count() : x(1, 2) = sy
        ' The rows are sx2*a + sx*b = sxy and sx*a + n*b = sy. Samples (1,2) and (2,4) give 5a +
        ' 3b = 10 and 3a + 2b = 6, so a = 2 and b = 0.
        z = calculateGaussJordan(2, x)
        a = z(0)
        b = z(1)
        Dim d As Double, y As Double
        For i = 0 To Count() - 1
            y = a * DataX(i) + b
            Answer1 += (DataY(i) - y) ^ 2
        Next
    End Function
    ''' <summary>
    ''' With exactly three distinct x values, the fitted parabola meets every sample and the
    ''' residual sum is zero up to rounding, which Result depends on.
    ''' </summary>
    Public Function Answer2(ByRef a As Double, ByRef b As Double, ByRef c As Double) As Double
        Dim sx As Double, sx2 As Double, sx3 As Double, sx4 As Double, sy As Double, sxy As Double, sx2y As Double
        Dim i As Integer, dx As Double, dxx As Double, dxxx As Double, dxxxx As Double
        Dim x(2, 3) As Double, z(3) As Double, vy As Double

        For i = 0 To Count() - 1
            dx = DataX(i)
            dxx = dx * DataX(i)
            dxxx = dxx * DataX(i)
            dxxxx = dxxx * DataX(i)
            sx += dx
            sx2 += dxx
            sx3 += dxxx
            sx4 += dxxxx
            sy += DataY(i)
            sxy += dx * DataY(i)
            sx2y += dxx * DataY(i)
        Next
        'Equation Normal(Normal Equation)
        'y=ax2+bx+c
        'Solving c from c(normal Y)0= a1*y1+a2*y2+a3*y3 
        'Solving b from b(normal Y)1= a1*y1*x1+a2*y2*x2+a3*y3*x3 
        'Solving a from a(normal Y)2= a1*y1*x1*x1+a2*y2*x2*x2+a3*y3*x3*x3
        x(0, 0) = sx4 : x(0, 1) = sx3 : x(0, 2) = sx2 : x(0, 3) = sx2y
        x(1, 0) = sx3 : x(1, 1) = sx2 : x(1, 2) = sx : x(1, 3) = sxy
        x(2, 0) = sx2 : x(2, 1) = sx : x(2, 2) = Count() : x(2, 3) = sy
        z = calculateGaussJordan(3, x)
        a = z(0)
        b = z(1)
        c = z(2)
        Dim dy As Double, y As Double
        For i = 0 To Count() - 1
            y = a * DataX(i) * DataX(i) + b * DataX(i) + c
            Answer2 += (DataY(i) - y) ^ 2
        Next
    End Function
    ''' <summary>
    ''' Needs at least four distinct x values for a non-singular system; row order matches a, b, c,
    ''' d, so z(0) to z(3) map to them directly.
    ''' </summary>
    Public Function Answer3(ByRef a As Double, ByRef b As Double, ByRef c As Double, ByRef d As Double) As Double
        Dim sx As Double, sx2 As Double, sx2y As Double, sx3 As Double, sx3y As Double, sx4 As Double, sx5 As Double
        Dim sx6 As Double, sy As Double, sxy As Double
        Dim i As Integer, x(3, 4) As Double, z(4) As Double, dx As Double, dxx As Double, dxxx As Double
        Dim dxxxx As Double, dxxxxx As Double, dxxxxxx As Double, vy As Double

        For i = 0 To Count() - 1
            dx = DataX(i)
            dxx = dx * DataX(i)
            dxxx = dxx * DataX(i)
            dxxxx = dxxx * DataX(i)
            dxxxxx = dxxxx * DataX(i)
            dxxxxxx = dxxxxx * DataX(i)
            sx += dx
            sx2 += dxx
            sx3 += dxxx
            sx4 += dxxxx
            sx5 += dxxxxx
            sx6 += dxxxxxx
            sy += DataY(i)
            sxy += dx * DataY(i)
            sx2y += dxx * DataY(i)
            sx3y += dxxx * DataY(i)
        Next
        'Equation Normal(Normal Equation)
        'y=ax3+bx2+cx+d
        'Solving d from d(normal Y)0= a1*y1     +a2*y2       +a3*y3 
        'Solving c from c(normal Y)1= a1*y1*x1 +a2*y2*x2    +a3*y3*x3 
        'Solving b from b(normal Y)2= a1*y1*x1*x1 +a2*y2*x2*x2 +a3*y3*x3*x3
        'Solving a from a(normal Y)3= a1*y1*x1*x1*x1+a2*y2*x2*x2*x2+a3*y3*x3*x3*x3
        x(0, 0) = sx6 : x(0, 1) = sx5 : x(0, 2) = sx4 : x(0, 3) = sx3 : x(0, 4) = sx3y
        x(1, 0) = sx5 : x(1, 1) = sx4 : x(1, 2) = sx3 : x(1, 3) = sx2 : x(1, 4) = sx2y
        x(2, 0) = sx4 : x(2, 1) = sx3 : x(2, 2) = sx2 : x(2, 3) = sx : x(2, 4) = sxy
        x(3, 0) = sx3 : x(3, 1) = sx2 : x(3, 2) = sx : x(3, 3) = Count() : x(3, 4) = sy
        z = calculateGaussJordan(4, x)
        a = z(0)
        b = z(1)
        c = z(2)
        d = z(3)
        Dim y As Double
        For i = 0 To Count() - 1
            y = a * DataX(i) * DataX(i) * DataX(i) + b * DataX(i) * DataX(i) + c * DataX(i) + d
            Answer3 += (DataY(i) - y) ^ 2
        Next
    End Function

    ''' <summary>
    ''' Index i describes the span from sample i-1 to sample i for SplineH and SplineDif1, while
    ''' SplineDif2(i) belongs to sample i.
    ''' </summary>
    Private SplineH() As Double, SplineDif1() As Double, SplineDif2() As Double
    Public Sub ReadySpline()
        ReDim SplineH(Count() - 1)
        ReDim SplineDif1(Count() - 1)
        ReDim SplineDif2(Count() - 1)
        Dim i As Integer
        For i = 1 To Count() - 1
            SplineH(i) = DataX(i) - DataX(i - 1)
            SplineDif1(i) = (DataY(i) - DataY(i - 1)) / SplineH(i)
        Next
        ' Only interior samples get a curvature term; the first and last stay zero. Slopes 1 and 3
        ' around x = 1, with neighbours at 0 and 2, give (3 - 1) / 2 = 1.
        For i = 1 To Count() - 1 - 1
            SplineDif2(i) = (SplineDif1(i + 1) - SplineDif1(i)) / (DataX(i + 1) - DataX(i - 1))
        Next
    End Sub
    ''' <summary>
    ''' Evaluates the cubic-spline interval formula, with SplineDif2 as the curvature at each end of
    ''' the interval. At x = DataX(i), A and c vanish and b + d reduce to DataY(i), so the curve
    ''' meets every sample. Beyond the data it returns the nearest end y.
    ''' </summary>
    Public Function Spline(ByVal x As Double) As Double
        Dim i As Integer
        If DataY.Count = 0 Then Return 0
        If x <= DataX(0) Then Return DataY(0)
        For i = 1 To Count() - 1
            If x <= DataX(i) Then
                Dim A = SplineDif2(i - 1) / (6 * SplineH(i)) * (DataX(i) - x) * (DataX(i) - x) * (DataX(i) - x)
                Dim b = SplineDif2(i) / (6 * SplineH(i)) * (x - DataX(i - 1)) * (x - DataX(i - 1)) * (x - DataX(i - 1))
                Dim c = (DataY(i - 1) / SplineH(i) - SplineH(i) * SplineDif2(i - 1) / 6) * (DataX(i) - x)
                Dim d = (DataY(i) / SplineH(i) - SplineH(i) * SplineDif2(i) / 6) * (x - DataX(i - 1))
                Dim y = A + b + c + d
                Return y
            End If
        Next
        Return DataY(Count() - 1)
    End Function
    ''' <summary>
    ''' Takes n equations as an n by n+1 augmented matrix whose last column is the right-hand side.
    ''' Arrays pass by reference, so the caller's matrix is overwritten.
    ''' </summary>
    Public Function calculateGaussJordan(ByVal n As Integer, ByVal aa(,) As Double) As Double()
        Dim k As Integer
        For i As Integer = 0 To n - 1
            Dim max = 0.0
            k = i
            ' Partial pivoting swaps in the row with the largest absolute entry in column i. If
            ' that column is all zero, d below is zero and the result is infinite or NaN, which
            ' Answer catches.
            For j = i To n - 1
                If Math.Abs(aa(j, i)) > max Then
                    max = Math.Abs(aa(j, i))
                    k = j
                End If
            Next
            For l = 0 To n
                Dim temp = aa(i, l)
                aa(i, l) = aa(k, l)
                aa(k, l) = temp
            Next
            Dim d = aa(i, i)
            For l = i To n
                aa(i, l) = aa(i, l) / d
            Next
            ' Clearing the pivot column above and below leaves the identity on the left, so the
            ' last column holds the solution.
            For j = 0 To n - 1
                If j <> i Then
                    Dim dd = aa(j, i)
                    For l = i To n
                        aa(j, l) = aa(j, l) - dd * aa(i, l)
                    Next
                End If
            Next
        Next
        Dim b(n - 1) As Double
        For i = 0 To n - 1
            b(i) = aa(i, n)
        Next
        Return b
    End Function
End Class
