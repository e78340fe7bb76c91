''' <summary>
''' Builds quadratic least-squares smoothing weights and provides the small dense matrix helpers
''' they need. CalcSmoothNorm forms a 3×Point design matrix A of dX², dX and 1 over offsets centred
''' on zero, then computes Aᵀ(AAᵀ)⁻¹ with TransposedMatrix, MultiplyMatrix and InverseMatrix. Column
''' 2 of that product holds the weights for the fitted constant term, which is the smoothed value at
''' the centre point. The weights are rescaled to sum to one and returned for convolution.
''' </summary>
Public Module Matrix
    Public Function CalcSmoothNorm(ByVal Point As Integer) As Double()
        Dim sSum As Double
        Dim mat0a(,) As Double
        Dim mat0c(,) As Double
        Dim mat1a(,) As Double
        Dim mat1b(,) As Double
        Dim mat1c(,) As Double
        Dim Norm() As Double
        Dim sNrm As Double

        ReDim mat1a(2, Point - 1)
        For i As Integer = 0 To Point - 1
            ' Offsets are symmetric only for odd Point; for Point = 5, floor(2.5) = 2 gives dX =
            ' -2..2.
            Dim dX As Integer = i - Math.Floor(Point / 2)
            mat1a(0, i) = dX ^ 2
            mat1a(1, i) = dX
            mat1a(2, i) = 1
        Next

        mat1c = TransposedMatrix(mat1a)
        mat1b = MultiplyMatrix(mat1a, mat1c)
        mat0a = InverseMatrix(mat1b)
        mat0c = MultiplyMatrix(mat1c, mat0a)

        ReDim Norm(Point - 1)

        ' Dividing by sNrm cancels out in the later division by sSum, sign included. The
        ' (Point-1)/2 index is whole only for odd Point. For Point = 5 the final weights are (-3,
        ' 12, 17, 12, -3)/35.
        sNrm = -mat0c((Point - 1) / 2, 0)
        For i As Integer = 0 To Point - 1
            Norm(i) = mat0c(i, 2) / sNrm
            sSum += Norm(i)
        Next

        For i As Integer = 0 To Point - 1
            Norm(i) = Norm(i) / sSum
        Next

        Return Norm
    End Function

    Public Function TransposedMatrix(ByVal Data As Double(,)) As Double(,)
        Dim R1 As Integer = Data.GetLength(0)
        Dim R2 As Integer = Data.GetLength(1)
        Dim cData(R2 - 1, R1 - 1) As Double

        For m As Integer = 0 To R1 - 1
            For n As Integer = 0 To R2 - 1
                cData(n, m) = Data(m, n)
            Next
        Next

        Return cData
    End Function

    Public Function MultiplyMatrix(ByVal Data1 As Double(,), ByVal Data2 As Double(,)) As Double(,)
        Dim R1 As Integer = Data1.GetLength(0)
        Dim R3 As Integer = Data2.GetLength(1)
        Dim R2 As Integer = Data1.GetLength(1)
        ' cData starts at zero, so the inner loop can accumulate into it. Data1's column count
        ' must equal Data2's row count.
        Dim cData(R1 - 1, R3 - 1) As Double

        For i As Integer = 0 To R1 - 1
            For k As Integer = 0 To R3 - 1
                For j As Integer = 0 To R2 - 1
                    cData(i, k) = cData(i, k) + Data1(i, j) * Data2(j, k)
                Next
            Next
        Next

        Return cData
    End Function

    Public Function InverseMatrix(ByVal Data As Double(,)) As Double(,)
        Dim R As Integer = Data.GetLength(0)
        Dim Z As Double
        Dim cData1(R - 1, R - 1) As Double
        Dim cData2(R - 1, R - 1) As Double

        For i As Integer = 0 To R - 1
            For j As Integer = 0 To R - 1
                cData1(i, j) = Data(i, j)
                cData2(i, j) = IIf(i = j, 1, 0)
            Next
        Next

        For k As Integer = 0 To R - 1
            ' Gauss–Jordan elimination scales each pivot row so its diagonal becomes 1, then
            ' clears the pivot column from every other row. cData2 receives the same operations
            ' and ends as the inverse. The diagonal reached at each step must be non-zero.
            Z = 1 / cData1(k, k)
            For j As Integer = 0 To R - 1
                cData1(k, j) *= Z
                cData2(k, j) *= Z
            Next
            For i As Integer = 0 To R - 1
                If (i <> k) Then
                    Z = cData1(i, k)
                    For j As Integer = 0 To R - 1
                        cData1(i, j) -= (cData1(k, j) * Z)
                        cData2(i, j) -= (cData2(k, j) * Z)
                    Next
                End If
            Next
        Next

        Return cData2
    End Function
End Module
