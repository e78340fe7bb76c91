' Holds a set of (x, y) sample points in two parallel lists and derives functions from them:
' least-squares polynomial fits of degree one to three, a local quadratic through the three
' samples nearest a query, and a natural cubic spline. Each fit builds its normal-equation matrix
' from power sums over the points and solves it with calculateGaussJordan. The spline needs
' ReadySpline to run after the last Add, so that its cached interval widths, slopes and second
' derivatives match the data. Spline and the Result functions also expect X in ascending order.
Imports System.Math

Public Class cEquation


    ''' <summary>
    ''' Parallel lists: entry k of each forms one point, and Add keeps them the same length.
    ''' </summary>
    Public DataX As New ArrayList
    Public DataY As New ArrayList

    ''' <summary>
    ''' Filled by ReadySpline; entry i of SplineH and SplineDif1 is the width and slope of the
    ''' interval ending at point i, and SplineDif2 holds the second derivative at each point.
    ''' </summary>
    Dim SplineH() As Double
    Dim SplineDif1() As Double
    Dim SplineDif2() As Double

    ''' <summary>
    ''' The spline arrays are not cleared, so ReadySpline must run again before Spline.
    ''' </summary>
    Sub Clear()
        DataX.Clear()
        DataY.Clear()
    End Sub

    Sub Add(ByVal dx As Double, ByVal dy As Double)
        ' A repeated x is not stored twice; its y becomes the mean of the stored and new values.
        ' Adding y = 2, 4, then 6 at one x leaves 3, then (3+6)/2 = 4.5.
        For c = 0 To DataX.Count - 1
            If DataX(c) = dx Then
                DataY(c) = (DataY(c) + dy) / 2
                Exit Sub
            End If
        Next

        DataX.Add(dx)
        DataY.Add(dy)
    End Sub

    Function Count() As Integer
        Return DataX.Count
    End Function

    ''' <summary>
    ''' Evaluates the parabola through three neighbouring samples centred on index i, so it needs at
    ''' least three points. Below DataX(1) the first three are used, and at or beyond DataX(Count-2)
    ''' the last three.
    ''' </summary>
    Function Result(ByVal z As Double) As Double
        'returns f(z)
        Dim i As Integer
        If z <= DataX(1) Then
            i = 1
        ElseIf DataX(Count() - 2) <= z Then
            i = Count() - 2
        Else
            ' The Else branch means z < DataX(Count-2), so in ascending data the loop exits early.
            ' With X = 0..4 and z = 2.3, i reaches 3; since 2.3 - 2 < 3 - 2.3, i becomes 2 and
            ' points 1, 2 and 3 are used.
            For i = 2 To Count() - 2
                If z < DataX(i) Then
                    If z - DataX(i - 1) < DataX(i) - z Then i -= 1
                    Exit For
                End If
            Next
        End If

        ' With three distinct x values, the least-squares quadratic passes through all three
        ' points, so Answer2 here is plain interpolation.
        Dim eq As New cEquation
        eq.Add(DataX(i - 1), DataY(i - 1))
        eq.Add(DataX(i), DataY(i))
        eq.Add(DataX(i + 1), DataY(i + 1))

        'y = ax^2 + bx + c
        Dim a, b, c As Double
        eq.Answer2(a, b, c)

        Return a * z * z + b * z + c


    End Function

    ''' <summary>
    ''' Same neighbour selection and local quadratic as Result.
    ''' </summary>
    Function Result2(ByVal z As Double) As Double
        'returns f(z)
        Dim i As Integer
        If z <= DataX(1) Then
            i = 1
        ElseIf DataX(Count() - 2) <= z Then
            i = Count() - 2
        Else
            For i = 2 To Count() - 2
                If z < DataX(i) Then
                    If z - DataX(i - 1) < DataX(i) - z Then i -= 1
                    Exit For
                End If
            Next
        End If

        Dim eq As New cEquation
        eq.Add(DataX(i - 1), DataY(i - 1))
        eq.Add(DataX(i), DataY(i))
        eq.Add(DataX(i + 1), DataY(i + 1))

        'y = ax^2 + bx + c
        Dim a, b, c As Double
        eq.Answer2(a, b, c)

        Return a * z * z + b * z + c
    End Function


    ''' <summary>
    ''' Returns the chosen fit's sum of squared residuals, and the constant term always lands in d:
    ''' order 1 fills c and d, order 2 fills b, c and d. Any other Order, or an exception inside a
    ''' fit, returns NaN. A NaN coefficient resets all four coefficients to 0.
    ''' </summary>
    Function Answer(ByRef a As Double, ByRef b As Double, ByRef c As Double, ByRef d As Double, ByVal Order As Integer) As Double
        'returns LMS error
        Dim LMS As Double = Double.NaN
        Try
            a = 0 : b = 0 : c = 0 : d = 0
            Select Case Order
                Case 1
                    LMS = Me.Answer1(c, d)
                Case 2
                    LMS = Me.Answer2(b, c, d)
                Case 3
                    LMS = Me.Answer3(a, b, c, d)
            End Select
        Catch ex As Exception

        End Try

        If Double.IsNaN(a) Or Double.IsNaN(b) Or Double.IsNaN(c) Or Double.IsNaN(d) Then
            a = 0
            b = 0
            c = 0
            d = 0
        End If

        Return LMS
    End Function

    ''' <summary>
    ''' Returns the mean of y - x, the offset for a line of slope 1; with no points this is 0/0,
    ''' which gives NaN.
    ''' </summary>
    Function Answer0() As Double
        'y=ax+b
        Dim a As Double
        For i = 0 To DataX.Count - 1
            a += DataY(i) - DataX(i)
        Next

        Return a / DataX.Count
    End Function

    Function Answer1(ByRef a As Double, ByRef b As Double) As Double
        'y=ax+b
        Dim LMS As Double
        ' A single point gives a singular system, so (0,0) is added and stays in the data. If that
        ' point already has x = 0, Add averages its y with 0 instead and the count stays 1.
        If Count() = 1 Then Add(0, 0)

        Dim data(1, 2) As Double
        Dim answer(1) As Double
        Dim n As Double
        Dim i As Integer
        Dim j As Double

        Dim sumXY As Double
        ' Here n sums x, j sums y, sumXY sums x squared, and LMS temporarily sums x*y; together
        ' they form the line's normal equations.
        For i = 0 To Count() - 1
            n += DataX(i)
            j += DataY(i)
            sumXY += DataX(i) * DataX(i)
            LMS += DataX(i) * DataY(i)
        Next

        data(0, 0) = sumXY
        data(0, 1) = n
        data(0, 2) = LMS

        data(1, 0) = n
        data(1, 1) = Count()
        data(1, 2) = j

        ' For the points (0,1) and (1,3), the equations are a + b = 3 and a + 2b = 4, giving a = 2
        ' and b = 1.
        answer = calculateGaussJordan(2, data)

        a = answer(0)
        b = answer(1)

        ' LMS is reused as the sum of squared residuals of the fitted line.
        LMS = 0
        For i = 0 To Count() - 1
            Dim tmp As Double
            tmp = a * DataX(i) + b
            LMS += (DataY(i) - tmp) ^ 2
        Next

        Return LMS

    End Function


    Function Answer2(ByRef a As Double, ByRef b As Double, ByRef c As Double) As Double
        'y=ax2+bx+c
        Dim LMS As Double


        Dim data(2, 3) As Double
        Dim answer(3) As Double
        Dim x As Double
        Dim x2 As Double, x3 As Double, x4 As Double
        Dim sumX1 As Double, sumX2 As Double, sumX3 As Double, sumX4 As Double
        Dim x1y As Double, x2y As Double
        Dim y As Double
        Dim i As Integer

        For i = 0 To Count() - 1
            x = DataX(i)
            x2 = x * DataX(i)
            x3 = x2 * DataX(i)
            x4 = x3 * DataX(i)

            sumX1 += x
            sumX2 += x2
            sumX3 += x3
            sumX4 += x4

            y += DataY(i)
            x1y += x * DataY(i)
            x2y += x2 * DataY(i)
        Next

        ' Rows are the normal equations weighted by x^2, x and 1; each cell is a power sum of x,
        ' and the last column is the matching sum of x^k*y.
        data(0, 0) = sumX4
        data(0, 1) = sumX3
        data(0, 2) = sumX2
        data(0, 3) = x2y

        data(1, 0) = sumX3
        data(1, 1) = sumX2
        data(1, 2) = sumX1
        data(1, 3) = x1y

        data(2, 0) = sumX2
        data(2, 1) = sumX1
        data(2, 2) = Count()
        data(2, 3) = y

        ' answer is replaced by the three-element array that is returned.
        answer = calculateGaussJordan(3, data)

        a = answer(0)
        b = answer(1)
        c = answer(2)

        For i = 0 To Count() - 1
            Dim tmp As Double
            tmp = a * DataX(i) * DataX(i) + b * DataX(i) + c
            LMS += (DataY(i) - tmp) ^ 2

        Next
        Return LMS

    End Function
    Function Answer3(ByRef a As Double, ByRef b As Double, ByRef c As Double, ByRef d As Double) As Double
        'y=ax3+bx2+cx+d
        Dim LMS As Double


        Dim data(3, 4) As Double
        Dim answer(4) As Double
        Dim x As Double
        Dim x2 As Double, x3 As Double, x4 As Double, x5 As Double, x6 As Double
        Dim sumX1 As Double, sumX2 As Double, sumX3 As Double, sumX4 As Double, sumX5 As Double, sumX6 As Double
        Dim x1y As Double, x2y As Double, x3y As Double
        Dim y As Double
        Dim i As Integer

        For i = 0 To Count() - 1
            x = DataX(i)
            x2 = x * DataX(i)
            x3 = x2 * DataX(i)
            x4 = x3 * DataX(i)
            x5 = x4 * DataX(i)
            x6 = x5 * DataX(i)

            sumX1 += x
            sumX2 += x2
            sumX3 += x3
            sumX4 += x4
            sumX5 += x5
            sumX6 += x6

            y += DataY(i)
            x1y += x * DataY(i)
            x2y += x2 * DataY(i)
            x3y += x3 * DataY(i)
        Next

        ' Same layout as Answer2, extended to a 4x4 system weighted by x^3, x^2, x and 1, which
        ' needs sums up to x^6.
        data(0, 0) = sumX6
        data(0, 1) = sumX5
        data(0, 2) = sumX4
        data(0, 3) = sumX3
        data(0, 4) = x3y

        data(1, 0) = sumX5
        data(1, 1) = sumX4
        data(1, 2) = sumX3
        data(1, 3) = sumX2
        data(1, 4) = x2y

        data(2, 0) = sumX4
        data(2, 1) = sumX3
        data(2, 2) = sumX2
        data(2, 3) = sumX1
        data(2, 4) = x1y

        data(3, 0) = sumX3
        data(3, 1) = sumX2
        data(3, 2) = sumX1
        data(3, 3) = Count()
        data(3, 4) = y

        answer = calculateGaussJordan(4, data)

        a = answer(0)
        b = answer(1)
        c = answer(2)
        d = answer(3)

        For i = 0 To Count() - 1
            Dim tmp As Double
            tmp = a * DataX(i) * DataX(i) * DataX(i) + b * DataX(i) * DataX(i) + c * DataX(i) + d
            LMS += (DataY(i) - tmp) ^ 2

        Next
        Return LMS

    End Function

    ''' <summary>
    ''' Dif2 ends stay 0, giving natural ends. For (0,0),(1,1),(2,4): H = 1,1, Dif1 = 1,3, Dif2(1) =
    ''' 6*(3-1)/4 = 3.
    ''' </summary>
    Sub ReadySpline()
        'X values must be evenly distributed
        'call this function after the last value is added
        ReDim SplineH(Count() - 1)
        ' Index 0 of SplineH and SplineDif1 is never written; entry i covers the interval from
        ' point i-1 to point i.
        ReDim SplineDif1(Count() - 1)
        ReDim SplineDif2(Count() - 1)

        For i = 1 To Count() - 1
            SplineH(i) = DataX(i) - DataX(i - 1)
            SplineDif1(i) = (DataY(i) - DataY(i - 1)) / SplineH(i)
        Next

        Dim diag(Count() - 1), rhs(Count() - 1) As Double
        ' Forward elimination of the tridiagonal system for interior second derivatives: row i has
        ' H(i), 2(H(i)+H(i+1)) and H(i+1), with 6 times the slope change on the right. With fewer
        ' than three points no row runs, and the spline is linear.
        For i = 1 To Count() - 1 - 1
            diag(i) = 2 * (SplineH(i) + SplineH(i + 1))
            rhs(i) = 6 * (SplineDif1(i + 1) - SplineDif1(i))
            If i > 1 Then
                Dim m As Double = SplineH(i) / diag(i - 1)
                diag(i) -= m * SplineH(i)
                rhs(i) -= m * rhs(i - 1)
            End If
        Next
        ' Back substitution starts from the last interior point and reads SplineDif2(Count-1),
        ' which is still 0.
        For i = Count() - 1 - 1 To 1 Step -1
            SplineDif2(i) = (rhs(i) - SplineH(i + 1) * SplineDif2(i + 1)) / diag(i)
        Next
    End Sub

    ''' <summary>
    ''' Evaluates the cubic on the first interval whose right end is at or above x. Values of x
    ''' outside the data range are clamped to the end y values, and no data returns 0.
    ''' </summary>
    Function Spline(ByVal x As Double) As Double
        Dim i As Integer

        If DataY.Count = 0 Then
            Return Nothing
        ElseIf x <= DataX(0) Then
            Return DataY(0)
        Else
            For i = 1 To Count() - 1
                If x <= DataX(i) Then
                    Dim tmp1, tmp2, tmp3, tmp4 As Object
                    ' With the summary's example and x = 0.5 on interval 1: tmp1 = 0, tmp2 =
                    ' 3/6*0.125 = 0.0625, tmp3 = 0, and tmp4 = (1 - 3/6)*0.5 = 0.25, so the result
                    ' is 0.3125.
                    tmp1 = ((SplineDif2(i - 1) / (6 * SplineH(i))) * (DataX(i) - x) * (DataX(i) - x) * (DataX(i) - x))
                    tmp2 = (SplineDif2(i) / (6 * SplineH(i))) * (x - DataX(i - 1)) * (x - DataX(i - 1)) * (x - DataX(i - 1))
                    tmp3 = ((DataY(i - 1) / SplineH(i) - (SplineH(i) * SplineDif2(i - 1) / 6))) * (DataX(i) - x)
                    tmp4 = ((DataY(i) / SplineH(i) - (SplineH(i) * SplineDif2(i) / 6))) * (x - DataX(i - 1))
                    Dim tmp As Object
                    tmp = tmp1 + tmp2 + tmp3 + tmp4
                    Return tmp
                End If
            Next

            'not found!
            Return DataY(Count() - 1)
        End If

    End Function


    ''' <summary>
    ''' Solves the n x (n+1) augmented matrix by Gauss-Jordan elimination, pivoting on the largest
    ''' absolute entry in each column, and returns the last column. Arrays are reference types, so
    ''' the caller's matrix is reduced in place despite ByVal. A zero pivot gives Infinity or NaN
    ''' rather than an exception.
    ''' </summary>
    Function calculateGaussJordan(ByVal n As Integer, ByVal aa(,) As Double) As Double()
        Dim r, c, max_r As Integer
        Dim max As Double, tmp As Double
        Dim d, f As Double

        For i = 0 To (n - 1)
            max = 0
            For r = i To (n - 1)
                If (Abs(aa(r, i)) > max) Then
                    max = Abs(aa(r, i))
                    max_r = r
                End If
            Next
            For k = 0 To n
                tmp = aa(i, k)
                aa(i, k) = aa(max_r, k)
                aa(max_r, k) = tmp
            Next
            ' Scales the pivot row so the pivot becomes 1; columns before i are already 0 and are
            ' skipped.
            d = aa(i, i)
            For c = i To n
                aa(i, c) = aa(i, c) / d
            Next
            ' Clears column i in every other row, above as well as below, so the left block ends
            ' as the identity.
            For r = 0 To n - 1
                If r <> i Then
                    f = aa(r, i)
                    For c = i To n
                        aa(r, c) = aa(r, c) - f * aa(i, c)
                    Next
                End If
            Next
        Next

        Dim jwbha(n - 1) As Double
        For i = 0 To (n - 1)
            jwbha(i) = aa(i, n)
        Next

        Return jwbha
    End Function
End Class
