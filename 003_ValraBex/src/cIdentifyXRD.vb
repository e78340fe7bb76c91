''' <summary>
''' Matches each listed reflection to the closest measured peak and labels it with the reflection's
''' HKL and reference angle. It then drops unlabelled peaks and fits measured against reference
''' angles to set the work line.
''' </summary>
Public Class cIdentifyXRD
    Inherits cRecipe
    Public Shared Extension As String = ".IdentifyXRD"
    Public List As List(Of cIdentifyItemXRD)
    Public Sub New()
        MyBase.New(Basic.RecipePath("*" & Extension))
        List = New List(Of cIdentifyItemXRD)
    End Sub
    Public Sub Execute(ByVal XRD As cXRD)
        'Peak⇒WorkLine
        For Each work As cIdentifyItemXRD In List
            ' The peak with the smallest gap to Theta2 wins; with no peaks the item is skipped,
            ' and a later item can relabel the same peak.
            Dim min As Double = Double.MaxValue : Dim minCh As cPeakXRD = Nothing
            For Each work2 As cPeakXRD In XRD.Peak
                Dim WorkMin As Double = Math.Abs(work2.DataX - Val(work.Theta2))
                If WorkMin < min Then
                    min = WorkMin : minCh = work2
                End If
            Next
            If isObject(minCh) Then
                minCh.Memo = work.HKL : minCh.BaseX = work.Theta2
            End If
        Next
        ' Removing during For Each breaks the enumeration, so the scan restarts after each removal
        ' and exits once a pass finds no empty memo.
        Do
            For Each work2 As cPeakXRD In XRD.Peak
                If work2.Memo = "" Then
                    Call XRD.Peak.Remove(work2) : Continue Do
                End If
            Next : Exit Do
        Loop
        '計算
        Dim Eq As New cEquation
        For Each work2 As cPeakXRD In XRD.Peak
            Eq.Add(work2.DataX, work2.BaseX)
        Next
        Dim a As Double, b As Double, c As Double
        Call Eq.Answer2(a, b, c)
        XRD.WorkLine = Eq.Answer0
    End Sub

    Public Overrides Function DataFrame() As cFrame
        Dim Frame As New cFrame("IdentifyFrameXRD", "同定条件", Nothing, 600, 400, True)
        With Frame.Page
            With .Block(0)
                With .List(List, GetType(cIdentifyItemXRD), Me, 1, True, 0)
                    .Item(spc.HKL, Nothing)
                    .Item(spc.Theta2XRD, Nothing)
                End With
            End With
        End With
        Return Frame
    End Function
End Class
Public Class cIdentifyItemXRD
    Inherits cData
    Public HKL As String
    Public Theta2 As String
End Class
