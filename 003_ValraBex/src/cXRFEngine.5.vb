' Smooths a channel range of a spectrum by low-pass filtering in the frequency domain, and
' provides the mean, deviation, correlation and straight-line fit helpers that the filter relies
' on. FFT_smoothing fits lines to CutOff channels at each end of the range through reg1I, which
' calls statCorrI, statAveStdIndex and statAveStd. It pads the range with those lines into a
' power-of-two buffer, tapers it, transforms it with calcFFT, attenuates high frequencies,
' transforms back and takes magnitudes with calcAbs. The taper table, and the range length it was
' built for, persist in static locals between calls on the same object. BGSmoothing is a separate
' moving-average smoother.
Partial Public Class cXRFEngine
    Inherits cParameter3

#Region "スムージングと作業用関数"
    Enum LineMode
        Element
        FittingE
        FittingL
        FittingA
        FittingB
    End Enum
    'FFT法によるスムージングカーネル
    Public Sub FFT_smoothing(ByRef x() As Double, _
                             ByRef y() As Double, _
                             ByVal ChL As Integer, _
                             ByVal ChH As Integer, _
                             ByVal CutOff As Double)

        ' Taper weights and the range length they were built for. The table is rebuilt only when
        ' ChH - ChL + 1 changes, and because roi2 follows from that length alone, the cached table
        ' always fits the buffer.
        Static f(18191) As Double
        Static zch As Integer

        'フィルタへの入力 
        Dim InputR(8191) As Double
        Dim InputI(8191) As Double
        'フィルタの出力
        Dim outputAbs(8191) As Double
        '処理範囲
        Dim roiCh As Integer
        Dim roi2 As Integer
        Dim roi As Integer
        'FFT処理用の変数
        Dim Nk As Integer
        Dim Np As Integer
        Dim Nq As Integer
        Dim nz As Integer
        'ローパスフィルタの傾き
        Dim Hk As Integer
        Dim i, j As Integer
        Dim da, db As Double
        'FFTポイント数  
        Dim n As Integer

        ' An empty or reversed range leaves y untouched.
        If ChH <= ChL Then Exit Sub

        ' roi2 is the smallest power of two from 32 to 4096 that is not below the range length,
        ' and the transform uses 2 * roi2 points; e.g. ChL = 100, ChH = 299 gives roiCh = 200,
        ' roi2 = 256 and 512 points.
        roiCh = ChH - ChL + 1

        ''''' チャンネル番号の設定　始め''''
        '32～4096のいずれか、roi2>=roiCh
        If roiCh > 2048 Then
            roi2 = 4096
        ElseIf roiCh > 1024 Then
            roi2 = 2048
        ElseIf roiCh > 512 Then
            roi2 = 1024
        ElseIf roiCh > 256 Then
            roi2 = 512
        ElseIf roiCh > 128 Then
            roi2 = 256
        ElseIf roiCh > 64 Then
            roi2 = 128
        ElseIf roiCh > 32 Then
            roi2 = 64
        Else
            roi2 = 32
        End If

        'ローパスのカットオフ効果の重み付け関数をつくる
        'roiCh = ChH - ChL + 1が変わったときのみ、テーブルを作る
        If roiCh <> zch Then
            For i = 0 To roi2 - roiCh
                f(i) = 0
            Next
            For i = roi2 - roiCh To roi2 + roiCh
                ' The weight is 1 at index roi2 and 0 at roi2 ± roiCh. The range covers about roi2
                ' ± roiCh / 2, where the weights stay between about 0.5 and 1, so the final
                ' division by f stays away from zero.
                f(i) = 0.5 * (1.0 + Math.Cos((Math.PI * (i - roi2)) / roiCh))
            Next
            If (roiCh < roi2) Then
                For i = roi2 + roiCh To roi2 * 2 - 1
                    f(i) = 0
                Next
            End If
        End If

        zch = roiCh      '次回呼び出し時の比較用

        ' Centres the range on index roi2; in the example above nz = 56, which maps channels 100
        ' to 299 onto indices 156 to 355.
        nz = CInt((roi2 * 2 - ChL - ChH - 1) / 2)
        Nk = ChL + nz    '始点のチャンネル番号
        Np = ChH + nz    '終点のチャンネル番号

        'スペクトルのRoi部分をFFT処理用の配列に移す
        '配列の前半に移す、ChLの直前で、傾きを求め、のりしろを作る
        Call reg1I(x, ChL, CInt(CutOff), da, db)

        ' Padding before the range follows the straight line fitted to its first CutOff channels,
        ' taken against channel number i - nz, so the buffer has no jump before the taper; the
        ' loop from Np does the same with the last CutOff channels.
        For i = 0 To Nk - 1
            InputR(i) = (da * (i - nz) + db) * f(i)
        Next i
        'ConvolutionのフィルタAのRoi部分を配列InputR()に移す
        For i = Nk To Np
            InputR(i) = x(i - nz) * f(i)
        Next i
        '配列の後半に移す、ChHの直前で、傾きを求め、のりしろを作る
        Call reg1I(x, ChH - CutOff + 1, CInt(CutOff), da, db)
        For i = Np To roi2 * 2 - 1
            InputR(i) = (da * (i - nz) + db) * f(i)
        Next i
        'Convolutionのフィルタ配列の虚数部
        For i = 0 To roi2 * 2 - 1
            InputI(i) = 0
        Next i

        ' Forward transform; calcFFT scales it by 1/N, so the inverse below needs no further
        ' scaling.
        Call calcFFT(InputR, InputI, roi2 * 2, -1)    'FFT
        'パスフィルタ
        'cutoffを下回ると(cutoff/2)のcos^2で減衰する。また、周波数が
        '配列のサイズの半分でカットする。
        Hk = (roi2 * 2 / CutOff)
        ' Bin i and its mirror 2 * roi2 - i are both multiplied by (cos(pi * i / (2 * Hk)) + 1) /
        ' 2, which is 0.5 at bin Hk and 0 from bin 2 * Hk on; bin 0, the mean level, is kept.
        ' Scaling mirrored pairs alike keeps the result real. E.g. 512 points with CutOff = 8
        ' gives Hk = 64 and Nq = 128.
        Nq = Hk * 2
        For i = 1 To roi2
            If i > Nq Then
                da = 0
            Else
                '減衰因子
                da = (Math.Cos(Math.PI * i / Hk * 0.5) + 1) / 2
            End If
            InputR(i) = InputR(i) * da
            InputI(i) = InputI(i) * da
            InputR(roi2 * 2 - i) = InputR(roi2 * 2 - i) * da
            InputI(roi2 * 2 - i) = InputI(roi2 * 2 - i) * da
        Next i
        'Convolの実行、フィルタ後のスペクトルのFFT
        Call calcFFT(InputR, InputI, roi2 * 2, 1)
        '絶対値をとる
        Call calcAbs(InputR, InputI, outputAbs, roi2 * 2)

        ' Dividing by the taper weight restores the amplitude; since these are magnitudes, outputs
        ' inside the range are never negative.
        For i = ChL To ChH
            y(i) = outputAbs(i + nz) / f(i + nz)
        Next
    End Sub

    '高速フーリエ変換
    Public Sub calcFFT(ByRef x() As Double, ByRef y() As Double, _
                       ByVal N As Integer, ByVal id As Integer)
        ' In-place radix-2 transform of x (real parts) and y (imaginary parts); N must be a power
        ' of two. Each pass pairs points L apart, with L halving from N / 2, uses the twiddle
        ' angle 2 * pi * ip / N and takes the sine's sign from id. ix tracks where each value
        ' belongs: the pair's index is halved, plus N / 2 for the upper partner.
        Dim i As Integer, j As Integer, k As Integer, ip As Integer, L As Integer, p As Integer
        Dim w1 As Double
        Dim s2 As Double, c2 As Double, xw1 As Double, yw1 As Double
        Dim ix() As Double

        '=============準備===================
        ReDim ix(N)
        For i = 0 To N - 1 '配列ixの初期化
            ix(i) = 0
        Next
        '変倍率の逆数の初期化
        L = N / 2
        '角速度の定義
        w1 = 2 * Math.PI / N
        '================計算開始========================
        While L >= 1 '計算ループの開始
            For j = 0 To N - 1 Step 2 * L
                '配列ixの定義（現在のLに対して）
                ip = CInt(ix(j) / 2)
                c2 = Math.Cos(w1 * ip)
                s2 = Math.Sin(id * w1 * ip)
                For p = j To j + L - 1 '計算ループの開始
                    k = p + L
                    xw1 = x(k) * c2 - y(k) * s2
                    yw1 = y(k) * c2 + x(k) * s2
                    x(k) = x(p) - xw1
                    y(k) = y(p) - yw1
                    x(p) = x(p) + xw1
                    y(p) = y(p) + yw1
                    ix(p) = ip
                    ix(k) = ip + N / 2
                Next
            Next
            '変倍率の変更
            L = L / 2
        End While
        If id < 0 Then
            For i = 0 To N - 1
                x(i) = x(i) / N
                y(i) = y(i) / N
            Next
        End If
        ' Swapping only when i < j keeps a pair that appears from both ends from being swapped
        ' back.
        For i = 0 To N - 1
            j = ix(i)
            If i < j Then
                xw1 = x(i) : x(i) = x(j) : x(j) = xw1
                yw1 = y(i) : y(i) = y(j) : y(j) = yw1
            End If
        Next i
    End Sub

    '複素数の絶対値をとる座標変換
    Public Sub calcAbs(ByRef x() As Double, ByRef y() As Double, ByRef z() As Double, ByVal N As Integer)
        Dim i As Integer
        For i = 0 To N - 1
            z(i) = Math.Sqrt((x(i) ^ 2) + (y(i) ^ 2))
        Next
    End Sub

    ''' <summary>
    ''' Mean and population deviation (divided by n) of x(Offset) to x(Offset + n - 1), computed
    ''' from the sum of squares. A slightly negative difference from rounding gives sd = 0, and n =
    ''' 0 gives a NaN mean with sd = 0.
    ''' </summary>
    Public Sub statAveStd(ByRef x() As Double, ByVal Offset As Integer, ByRef n As Integer, _
                      ByRef ave As Double, ByRef sd As Double)

        Dim sdd As Double
        Dim i As Integer
        Dim x2 As Double

        ave = 0
        x2 = 0
        For i = Offset To Offset + n - 1
            ave = ave + x(i)
            x2 = x2 + x(i) * x(i)
        Next i
        ave = ave / n

        sdd = (x2 - n * ave * ave) / n
        If sdd > 0 Then
            sd = Math.Sqrt(sdd)
        Else
            sd = 0
        End If

    End Sub

    ''' <summary>
    ''' The same statistics for the indices themselves, which serve as the x axis when fitting
    ''' against channel number: Offset = 10, n = 3 gives ave = 11 and sd = sqrt((365 - 363) / 3) ≈
    ''' 0.816.
    ''' </summary>
    Public Sub statAveStdIndex(ByVal Offset As Integer, ByRef n As Integer, _
                      ByRef ave As Double, ByRef sd As Double)

        Dim i As Integer
        Dim x, x2 As Double

        ave = 0
        x2 = 0
        For i = Offset To Offset + n - 1
            ave = ave + i
            x2 = x2 + i * i
        Next i
        ave = ave / n
        sd = Math.Sqrt((x2 - n * ave * ave) / n)

    End Sub


    ''' <summary>
    ''' Pearson r: the mean of x * y less the product of the means, divided by both deviations; a
    ''' constant slice makes the divisor zero.
    ''' </summary>
    Public Sub statCorr(ByRef x() As Double, ByRef y() As Double, _
                        ByVal Offset As Integer, ByRef n As Integer, _
                        ByRef r As Double, ByRef avx As Double, _
                        ByRef avy As Double, ByRef sdx As Double, _
                        ByRef sdy As Double)
        Dim xy As Double
        Dim i As Integer

        Call statAveStd(x, Offset, n, avx, sdx)
        Call statAveStd(y, Offset, n, avy, sdy)
        xy = 0
        For i = Offset To Offset + n - 1
            xy = xy + x(i) * y(i)
        Next i

        r = (xy - n * avx * avy) / n / (sdx * sdy)

    End Sub
    ''' <summary>
    ''' Works as statCorr does with x(i) = i, but r is set to 0 when either deviation is 0.
    ''' </summary>
    Public Sub statCorrI(ByRef y() As Double, _
                        ByVal Offset As Integer, ByRef n As Integer, _
                        ByRef r As Double, ByRef avx As Double, _
                        ByRef avy As Double, ByRef sdx As Double, _
                        ByRef sdy As Double)
        Dim xy As Double
        Dim i As Integer

        Call statAveStdIndex(Offset, n, avx, sdx)
        Call statAveStd(y, Offset, n, avy, sdy)
        xy = 0
        For i = Offset To Offset + n - 1
            xy = xy + i * y(i)
        Next i
        If sdx * sdy <> 0 Then
            r = (xy - n * avx * avy) / n / (sdx * sdy)
        Else
            r = 0
        End If
    End Sub
    ''' <summary>
    ''' Least-squares line y = a * x + b through both means, with slope r * sdy / sdx; a zero
    ''' deviation gives slope 0 and b equal to the mean of y.
    ''' </summary>
    Public Sub reg1(ByRef x() As Double, ByRef y() As Double, _
                     ByVal Offset As Integer, ByRef n As Integer, _
                     ByRef a As Double, ByRef b As Double)

        Dim avx As Double
        Dim avy As Double
        Dim sdx As Double
        Dim sdy As Double
        Dim r As Double

        Call statCorr(x, y, Offset, n, r, avx, avy, sdx, sdy)
        If sdx <> 0 AndAlso sdy <> 0 Then
            a = r * sdy / sdx
        Else
            a = 0
        End If
        b = avy - a * avx

    End Sub
    ''' <summary>
    ''' Example: y(10..12) = 2, 4, 6 gives avx = 11, avy = 4, r = 1, a = 2 and b = 4 - 22 = -18, so
    ''' 2 * 10 - 18 = 2. With n = 1 the slope is 0 and b = y(Offset).
    ''' </summary>
    Public Sub reg1I(ByRef y() As Double, _
                     ByVal Offset As Integer, ByVal n As Integer, _
                     ByRef a As Double, ByRef b As Double)

        Dim avx As Double
        Dim avy As Double
        Dim sdx As Double
        Dim sdy As Double
        Dim r As Double

        Call statCorrI(y, Offset, n, r, avx, avy, sdx, sdy)
        If sdx <> 0 Then
            a = r * sdy / sdx
        Else
            a = 0
        End If
        b = avy - a * avx


    End Sub
#End Region
    ''' <summary>
    ''' Each output is the smaller of the channel and the mean of the 2 * ofs + 1 channels around it
    ''' (CutOff = 5 gives 5 channels). Peaks therefore fall to the local mean, valleys are kept, and
    ''' y never exceeds x. The first and last ofs entries of y are not written, which keeps the
    ''' window inside x.
    ''' </summary>
    Public Sub BGSmoothing(ByRef x() As Double, ByRef y() As Double, ByVal ChL As Integer, ByVal ChH As Integer, ByVal CutOff As Double)
        Dim ofs As Integer

        ofs = Math.Floor(CutOff / 2)
        For i As Integer = 0 + ofs To x.Count - ofs - 1
            Dim a As Double = 0
            For j As Integer = -ofs To ofs
                a = a + x(i + j)
            Next
            y(i) = Math.Min(x(i), a / (2 * ofs + 1))
        Next i
    End Sub
End Class
