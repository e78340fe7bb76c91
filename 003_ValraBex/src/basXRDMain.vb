''' <summary>
''' Shared XRD helpers cover file write-lock probing, the cached X-ray wavelength, Bragg-law
''' conversion between 2θ and d, repeated polynomial smoothing, correlation coefficients and
''' peak-height ratios. The wavelength is read once from system settings into Lamda_, and both
''' conversion functions reuse it until ResetXRD clears it. CalcSmoothing draws its weights from
''' Matrix.CalcSmoothNorm and edits the caller's list in place. MakeCorrelationCoefficient may drop
''' low points before passing both series to CorrelationCoefficient2.
''' </summary>
Public Module basXRDMain
#Region "Member"
    ''タイトルパターンマーカ
    Public MarkerTitle As Boolean = True
    ''数値パターンマーカ
    Public MarkerValue As Boolean = True
    ''idメモ設定パターンマーカ
    Public MarkerMemo As Boolean = True

    ''入力ファイルの書き込みをチェック
    ''このチェックは排他チェックも兼ねる
    Public Function FileWriteLock(ByVal Path As String) As Boolean
        ' Opening for append with a write lock fails if the file cannot be written or another
        ' holder blocks it. An empty path or a failure returns the Boolean default False, and only
        ' a failure shows a message.
        If Not Path = "" Then
            Dim cLib As Integer = FreeFile()

            On Error GoTo ErrLabel
            FileOpen(cLib, Path, OpenMode.Append, OpenAccess.Write, OpenShare.LockWrite)
            FileClose(cLib)
            Return True
ErrLabel:

            Common.MsgBox(Resource.msg.ErrorFileLock, MsgBoxStyle.OkOnly, "Message")
        End If
    End Function
#End Region

#Region "波長γ[Å]の取得"
    Public Sub ResetXRD()
        ' NaN marks the cache as empty, so the next Lamda call reloads the setting.
        Lamda_ = Double.NaN
    End Sub

    Public Lamda_ As Double = Double.NaN
    Public Function Lamda() As Double
        If Double.IsNaN(Lamda_) Then
            Lamda_ = Common.GetSystemValue("Machine.XRD.WaveLength", "1")
        End If
        Return Lamda_
    End Function
#End Region
    'end region

#Region "単位相互変換[2θ<->d]"
    ''2θ→d
    Public Function Theta2ToD(ByVal Angle As Double) As String
        ' Bragg's law d = λ / (2 sin θ), with θ half of the 2θ angle in degrees. With λ = 1 and 2θ
        ' = 60, sin 30° = 0.5 gives 1.0000.
        Return Format(Lamda() / (2 * Math.Sin(Basic.DegToRad(Angle / 2))), "0.0000")
    End Function

    ''d→2θ
    Public Function DToTheta2(ByVal d As Double) As String
        ' This is the inverse of Theta2ToD: d = 1 with λ = 1 gives 2·asin(0.5) = 60.0000. When d
        ' is below λ/2, the Asin argument exceeds 1 and the result is NaN.
        Return Format(Basic.RadToDeg(2 * Math.Asin(Lamda() / (2 * d))), "0.0000")
    End Function
#End Region
    'end region

#Region "平滑化関数"
    Public Sub CalcSmoothing(ByVal Smoothing As List(Of Double), ByVal SMPoint As Integer, ByVal SMNumber As Integer)
        ' Forces an odd window so the weights centre on one point: 4 and 5 both become 5, and 6
        ' becomes 7.
        SMPoint = (Math.Floor(SMPoint / 2) * 2 + 1)

        Dim dSMPoint As Integer
        Dim Yorg(), Ynorm As Double

        Dim Smoothing_Norm() As Double = CalcSmoothNorm(SMPoint)

        Dim SMPointNum As Integer = (Smoothing.Count)
        ReDim Yorg(SMPointNum - 1)

        For k As Integer = 0 To SMNumber - 1
            For smk As Integer = 0 To SMPointNum - 1
                ' Each pass convolves a snapshot, so every output uses only the previous pass's
                ' values and not ones already replaced in this pass.
                Yorg(smk) = Smoothing(smk)
            Next

            dSMPoint = (Math.Floor(SMPoint / 2))
            ' The first and last dSMPoint values are left unchanged, and a list shorter than the
            ' window is not altered at all.
            For smk As Integer = dSMPoint To SMPointNum - 1 - dSMPoint
                Ynorm = 0
                For smi As Integer = -dSMPoint To dSMPoint
                    Ynorm = Ynorm + Yorg(smk + smi) * Smoothing_Norm(smi + dSMPoint)
                Next
                Smoothing(smk) = Ynorm
            Next

        Next
    End Sub
#End Region

#Region "相関係数"
    Public Function MakeCorrelationCoefficient(ByVal Data1 As List(Of Double), ByVal Data2 As List(Of Double), Optional ByVal Flag As Boolean = False) As String
        ''除外領域
        Dim Ratio_ As Double = Common.GetSpecialValue("CorrelationCoefficientRatio", 0)
        If Flag Then Ratio_ = 0

        ' When a ratio percentage is set and Flag is False, only pairs whose Data2 value reaches
        ' that percentage of Data2's maximum are kept. For a maximum of 200 and a ratio of 10, the
        ' cutoff is 20.
        If Not Ratio_ = 0 Then
            Dim DataX As New List(Of Double)
            Dim DataY As New List(Of Double)

            Dim my As Double = 0.0
            For Each y As Double In Data2
                ' The maximum starts at 0, so an all-negative Data2 gives a cutoff of 0.
                my = Math.Max(my, y)
            Next
            my *= (Ratio_ / 100.0)

            For i As Integer = Data2.Count - 1 To 0 Step -1
                If (Data2(i) >= my) Then
                    DataX.Add(Data1(i))
                    DataY.Add(Data2(i))
                End If
            Next
            ' The kept pairs are in reverse order, which does not change the coefficient.
            ' Reassigning the ByVal parameters leaves the caller's lists untouched.
            Data1 = DataX
            Data2 = DataY
        End If

        Return Format(CorrelationCoefficient2(Data1, Data2), "0.0000")
    End Function

    Public Function CorrelationCoefficient2(ByVal Data1 As List(Of Double), ByVal Data2 As List(Of Double)) As Double
        Dim mx As Double = Average(Data1)
        Dim my As Double = Average(Data2)

        Dim s1 As Double
        Dim s2 As Double
        Dim s3 As Double
        Dim x As Double
        Dim y As Double

        ' Computes the Pearson correlation. Data2 needs at least as many items as Data1, and a
        ' constant series gives 0/0, which is NaN.
        For i As Integer = 0 To Data1.Count - 1
            x = (Data1(i) - mx)
            y = (Data2(i) - my)
            s1 = s1 + (x * y)
            s2 = s2 + (x * x)
            s3 = s3 + (y * y)
        Next
        Return (s1 / (Math.Sqrt(s2) * Math.Sqrt(s3)))
    End Function
    Public Function Average(ByVal Data As List(Of Double)) As Double
        ' An empty list gives 0/0, which is NaN.
        Return SumTotal(Data) / Data.Count
    End Function
    Public Function SumTotal(ByVal Data As List(Of Double)) As Double
        Dim d As Double
        For Each y As Double In Data
            d = d + y
        Next
        Return d
    End Function
#End Region

#Region "相対比率計算"

    '====================================================================================================
    '-using psc
    '====================================================================================================
    Public Function CalcXRDRatioYA(ByVal Data1 As List(Of Double), ByVal Data2 As List(Of Double)) As String
        Dim ch As Integer = 0
        Dim my1 As Double = Data1(0)
        Dim my2 As Double = Data2(0)

        ' Only the first Data2.Count positions are scanned, so Data1 must be at least that long.
        ' Both lists need an element at index 0.
        For k As Integer = 0 To Data2.Count - 1
            my1 = Math.Max(my1, Data1(k))
            my2 = Math.Max(my2, Data2(k))
        Next k
        Return Format((my1 / my2), "0.0000")
    End Function

    Public Function CalcXRDRatioYB(ByVal Data1 As List(Of Double), ByVal Data2 As List(Of Double)) As String
        Dim ch As Integer = 0
        Dim my1 As Double = Data1(0)
        Dim my2 As Double = Data2(0)

        For k As Integer = 0 To Data2.Count - 1
            ' The strict comparison keeps the first position of Data2's maximum. The result is
            ' Data1's value at that position divided by the maximum.
            If (my2 < Data2(k)) Then
                ch = k
                my2 = Data2(k)
            End If
            my1 = Math.Max(my1, Data1(k))
        Next k
        Return Format((Data1(ch) / my2), "0.0000")
    End Function

#End Region

End Module
