' Fits peaks in an X-ray fluorescence spectrum with Gaussian models and turns the fitted heights
' into per-element weights. Comma-separated element lists become cFPAtom entries through the two
' AddPeak overloads, which drop lines whose count is not significant above background and
' precompute line ratios, widths, filter transmission and absorption tables. PeakFittingMain then
' runs CalcFP and the linear least-squares PeakFitting for up to three passes, dropping atoms
' whose weight turns non-positive or NaN. Calculate2 rebuilds the fitted curve from the background
' plus each atom's Gaussian profiles. Both fits build normal equations and solve them with
' GaussJordan, and SingleGoussianFitting separately refines one peak's height, width and position
' iteratively.
Imports System.Math

Partial Public Class cXRFEngine
    Inherits cParameter3

    ' アトム
    ' エネルギー
    ' フィッティング
    ' バックグラウンド

    ' 入力値
    ' カレント
    ' フィルタ
    ' エネルギー
    ' バランス

    ' ピーク分離ガウシアン

    ' フィッティング

    ' ピーク判定最小値　これ以下の場合は計算しない

    ' フィルタリスト

    ' 検出器

    ' エッジ補正

    Public Function SingleGoussianFitting(ByVal Spectrum As Double(), ByRef CH1 As Double, ByRef ENR1 As Double, _
                                          ByRef PRL As Double, ByRef PH1 As Double, ByRef PR1 As Double) As Boolean
        ' 単一ガウシアンフィッティング
        ' 最小二乗法
        ' Spectrum スペクトル
        ' CH1 ピークのチャンネル
        ' ENR1 エネルギー/チャンネル
        ' PRL ピーク半値幅
        ' PH1 ピーク高さ
        ' PR1 尾部ガウシアンの強度

        Dim k As Integer
        Dim l As Integer
        Dim hHalf As Integer
        Dim lHalf As Integer
        Dim hEnd As Integer
        Dim lEnd As Integer
        Dim x As Double
        Dim IndexMax As Integer
        Dim Count As Integer

        Dim CH1Save As Double
        Dim PH1Save As Double
        Dim PRLSave As Double

        Dim dCH, dCH2 As Double
        Dim dENR, dENR2 As Double
        Dim L1 As Double

        Dim Gauss As Double
        Dim Gauss2 As Double
        Dim dGaussCH As Double
        Dim dGaussPH As Double
        Dim dGaussPW As Double

        Dim alpha(2, 2) As Double
        Dim beta(2) As Double
        Dim gamma(2) As Double

        Dim Flag As Integer

        ' Rejects a starting channel outside the spectrum; CH1 may be fractional and is rounded
        ' with CInt wherever it is used as an index.
        IndexMax = Spectrum.Length - 1
        If CH1 < 0 Then Return False
        If CH1 > IndexMax Then Return False
        x = CH1 * ENR1		' チャンネルをエネルギーに換算
        ' ピーク高さ
        k = CInt(CH1)
        PH1 = Spectrum(k)
        ' Walks down from the start channel while within 80% of CH1 and above 10% of the running
        ' maximum, moving CH1 to any higher channel; because CH1 changes inside the loop, the 0.8
        ' bound moves with it.
        Do While k > CH1 * 0.8 And Spectrum(k) > PH1 * 0.1 And k > 0
            If Spectrum(k) > PH1 Then
                PH1 = Spectrum(k)
                CH1 = k
            End If
            k = k - 1
        Loop
        k = CInt(CH1)
        ' Same search upward, bounded by 120% of CH1 and by the last channel.
        Do While k < CH1 * 1.2 And Spectrum(k) > PH1 * 0.1 And k < IndexMax
            If Spectrum(k) > PH1 Then
                PH1 = Spectrum(k)
                CH1 = k
            End If
            k = k + 1
        Loop

        ' クロスオーバー座標
        k = CInt(CH1)
        ' Repeats both walks from the refined maximum: lHalf ends as the lowest channel still
        ' above half height and lEnd as the last channel visited, with hHalf and hEnd as the upper
        ' counterparts, so lEnd..hEnd becomes the fit window.
        Do While k > CH1 * 0.8 And Spectrum(k) > PH1 * 0.1 And k > 0
            If Spectrum(k) > PH1 * 0.5 Then lHalf = k
            lEnd = k
            k = k - 1
        Loop
        k = CInt(CH1)
        Do While k < CH1 * 1.2 And Spectrum(k) > PH1 * 0.1 And k < IndexMax
            If Spectrum(k) > PH1 * 0.5 Then hHalf = k
            hEnd = k
            k = k + 1
        Loop

        ' 半値幅
        PRL = FWHMtoPR(Abs(hHalf - lHalf))

        ' The distance between the half-height crossings, passed to FWHMtoPR, is the starting
        ' width; a window spanning fewer than four channels (e.g. lEnd 98, hEnd 100) is too short
        ' for three parameters, so the fit gives up.
        If lEnd > hEnd - 3 Then Return False

        ' ピーク比
        PH1 = PH1 / (1 + PR1)

        ' The measured top is the main Gaussian plus a tail scaled by PR1, so the height was
        ' divided by 1+PR1 (top 1100 with PR1 0.1 starts PH1 at 1000); each pass is one
        ' Gauss-Newton step on PRL, CH1 and PH1 around the saved values.
        Do
            CH1Save = CH1
            PH1Save = PH1
            PRLSave = PRL

            For l = 0 To 2
                For k = 0 To 2
                    alpha(l, k) = 0.0
                Next k
                beta(l) = 0.0
            Next l

            ' For each window channel the model is PH1*(exp(-PRL*dCH²) + PR1*exp(-PRL*dENR²)), the
            ' tail centred on CH1*ENR1; gamma holds its partial derivatives, index 0 for PRL, 1
            ' for CH1, 2 for PH1.
            For k = lEnd To hEnd
                ' ガウシアン計算
                dCH = k - CH1
                dCH2 = dCH * dCH
                dGaussPW = -1 * PRL * dCH2
                dENR = k - CH1 * ENR1
                dENR2 = dENR * dENR
                dGaussCH = -1 * PRL * dENR2

                Gauss = Exp(dGaussPW)
                gamma(2) = Gauss
                Gauss2 = PR1 * Exp(dGaussCH)
                gamma(2) = gamma(2) + Gauss2

                gamma(0) = -1 * PH1 * dCH2 * Gauss
                dGaussPH = -1 * PH1 * dENR2 * Gauss2
                gamma(0) = gamma(0) + dGaussPH

                gamma(1) = 2 * PH1 * PRL * dCH * Gauss
                gamma(1) = gamma(1) + 2 * PH1 * PRL * dENR * Gauss2 * ENR1

                L1 = PH1 * gamma(2)

                ' Only the upper triangle of the normal matrix is accumulated, while beta collects
                ' derivative times residual.
                For l = 0 To 2
                    For m As Integer = l To 2
                        alpha(l, m) = alpha(l, m) + gamma(l) * gamma(m)
                    Next
                    beta(l) = beta(l) + gamma(l) * (Spectrum(k) - L1)
                Next l
            Next k

            ' Mirrors the upper triangle so GaussJordan sees the full symmetric matrix.
            For l = 1 To 2
                For m As Integer = 0 To l - 1
                    alpha(l, m) = alpha(m, l)
                Next m
            Next l

            ' Solves in place; beta then holds the corrections in the same order as gamma.
            GaussJordan(alpha, beta, 3)

            Flag = 0
            PH1 = PH1Save + beta(2)

            ' Flag counts parameters whose step still exceeds its relative tolerance: 0.1% for
            ' height and position, 0.01% for width.
            If Abs(beta(2)) > PH1Save * 0.001 Then Flag = Flag + 1

            ' The width step is halved and held within ±20% of the previous value, which damps
            ' overshoot between passes.
            PRL = PRLSave + beta(0) * 0.5
            If PRL > PRLSave * 1.2 Then PRL = PRLSave * 1.2
            If PRL < PRLSave * 0.8 Then PRL = PRLSave * 0.8
            If Abs(beta(0)) > PRLSave * 0.0001 Then Flag = Flag + 1

            ' Position is held within ±10% of the previous channel, e.g. CH1Save 500 with beta(1)
            ' 80 gives 580, cut to 550.
            CH1 = CH1Save + beta(1)
            If CH1 > CH1Save * 1.1 Then CH1 = CH1Save * 1.1
            If CH1 < CH1Save * 0.9 Then CH1 = CH1Save * 0.9
            If Abs(beta(1)) > CH1Save * 0.001 Then Flag = Flag + 1

            ' Stops after 200 passes or once no step exceeds its tolerance; Count starts at zero
            ' by default, and True is returned either way.
            Count = Count + 1
        Loop While Count < 200 And Flag > 0

        Return True
    End Function

    ''' <summary>
    ''' Returns in x1..x2 the union of each accepted line's energy ± twice its FWHM divided by 1000,
    ''' with -1 in x1 marking no line yet; if CheckEdge accepts no line, x1 stays -1 and x2 is left
    ''' unchanged.
    ''' </summary>
    Public Sub CalcRange(ByRef x1 As Double, ByRef x2 As Double, ByVal Atom As cElement)
        ' 最大幅を計算
        Dim FWHM As Double
        Dim x As Double

        ' 最小最大
        x1 = -1
        For Each p As cLine In Atom.Line
            If CheckEdge(Atom, p.Edge, True) Then
                x = p.Energy
                FWHM = ResolutionToFWHM(EnergyToResolution(x)) / 1000 * 2
                If x1 = -1 Then
                    x1 = x - FWHM
                    x2 = x + FWHM
                Else
                    x1 = Min(x1, x - FWHM)
                    x2 = Max(x2, x + FWHM)
                End If
            End If
        Next
    End Sub


    Public Sub AutoCalc()
        ' ピークから自動推定
    End Sub

    ' 計算
    Public Sub Calculate1(ByVal Element As cXRFElement)
        ' Make, StartFP and Start run first, before any peak is added.
        Dim DV As Double
        Dim Px() As String
        Dim Sx As String

        ' Fittingのためのアイテム作成
        Make()
        ' フィッティングパラメータ作成
        StartFP(Element)
        ' Fittingのためのアイテム作成
        Start()

        ' バランス値追加
        If TrimSpace(Balance & "") <> "" Then
            ' Each balance entry is split into element name and value and added through the
            ' AddPeak function overload with Balance set, so it enters with weight DV and skips
            ' the peak-significance check; appending "" turns a Nothing Balance into an empty
            ' string.
            Px = Split(Balance, ",")
            For Each Sx In Px
                Dim s As String = Nothing
                SplitElementValue(s, DV, Sx)
                AddPeak(Element.Element(mAtom.AtomData(s).Index), DV, LineMode.Element, True)
            Next
        End If

        ' 基線計算対象
        SetElement(Element, FitElement, LineMode.Element)

        ' 分離対象
        SetElement(Element, FittingE, LineMode.FittingE)

        ' 分離対象
        SetElement(Element, FittingL, LineMode.FittingL)

        ' 分離対象
        SetElement(Element, FittingA, LineMode.FittingA)

        ' 分離対象
        SetElement(Element, FittingB, LineMode.FittingB)

        ' Fittingのためのアイテム作成
        AtomFlush(Element)

        If Atom.Count = 0 Then Exit Sub

    End Sub

    ' 計算
    Public Sub Calculate2()
        '' ピークの計算
        For k As Integer = 0 To Fitting.Count - 1
            ' The fitted curve starts as the background, then each atom adds Height times its main
            ' plus second Gaussian profile channel by channel.
            Fitting(k) = Background(k)
        Next
        For Each Atom1 As cFPAtom In Atom
            If Atom1.Line.Count <> 0 Then
                ' ROI, net and background figures use the atom's first line; FWHM is kept as text
                ' with two decimals.
                Atom1.ROI = CalcROI(Atom1.Atom, Atom1.Line(0).Line, True)
                Atom1.Net = CalcNet(Atom1)
                Atom1.BG = CalcROI(Atom1.Atom, Atom1.Line(0).Line, False)

                Atom1.FWHM = Format(ResolutionToFWHM(EnergyToResolution(Atom1.Line(0).Energy)), "0.00")
            End If
            For k As Integer = 0 To Fitting.Count - 1
                Fitting(k) += Atom1.Height * (Atom1.Gauss(k) + Atom1.Gauss2(k))
            Next
        Next
    End Sub
    Public Sub Calculate3()

        ' 係数保管
        Dim WeightFPM As Double = 0
        Dim WeightFPS As Double = 0
        ' Gathers the largest and the total WeightFP over all atoms into locals.
        For Each Atom1 As cFPAtom In Atom
            WeightFPM = Math.Max(WeightFPM, Atom1.WeightFP)
            WeightFPS += Atom1.WeightFP
        Next
    End Sub

    Public Sub SetElement(ByVal Element As cXRFElement, ByVal Text As String, ByVal Mode As LineMode)
        ' Each comma-separated name is looked up in mAtom.AtomData and passed to the Sub overload
        ' of AddPeak, so it is added only if its first line is significant; an empty list adds
        ' nothing.
        If Text <> "" Then
            Dim Px() As String = Split(Text, ",")
            For Each S As String In Px
                AddPeak(Element.Element(mAtom.AtomData(S).Index), 0, False, Mode)
            Next
        End If
    End Sub

    Public Sub PeakFittingMain(ByVal Detail As Boolean, ByVal Engine() As cXRFEngine)
        ' ピークフィッティング
        Dim Spectrum() As Double ' スペクトル一時データ
        Dim Atom2 As List(Of cFPAtom)
        Dim Loop1 As Integer

        ' Spectrum references the same array as Me.Spectrum, since assigning an array does not
        ' copy it.
        Spectrum = Me.Spectrum

        ' Each pass runs CalcFP, then a height fit over the non-balance atoms only, whose WeightFP
        ' values PeakFitting rescales.
        For Loop1 = 0 To 2
            ' エンジンの初期化
            CalcFP(Detail, Engine)

            ' ファインダムス計算
            Atom2 = New List(Of cFPAtom)
            For Each Atom1 As cFPAtom In Atom
                If Not Atom1.Balance Then Atom2.Add(Atom1)
            Next
            ' ピークフィッティング計算
            PeakFitting(Atom2, Spectrum)

            ' ファインダムス計算
RemoveCheck:
            For j As Integer = Atom.Count - 1 To 0 Step -1
                ' And binds tighter than Or, so a NaN weight removes the atom even if it is a
                ' balance atom, while a zero or negative weight removes only non-balance atoms;
                ' after each removal the scan restarts and Loop1 is reset to 0, so Next continues
                ' with passes 1 and 2 again.
                If Double.IsNaN(Atom(j).WeightFP) Or (Atom(j).WeightFP <= 0 Or Double.IsNaN(Atom(j).WeightFP)) And Not Atom(j).Balance Then
                    Atom.RemoveAt(j)
                    Loop1 = 0
                    GoTo RemoveCheck
                End If
            Next
            ' Stops early once every atom has been removed.
            If Atom.Count = 0 Then Exit For
        Next
    End Sub

    ''' <summary>
    ''' Linear least squares for one height correction per atom: each channel's basis value is the
    ''' atom's Gauss(k), the model is the sum of Height*Gauss(k), and the residual is Spectrum minus
    ''' that model; every Gauss array must be at least as long as Spectrum.
    ''' </summary>
    Public Sub PeakFitting(ByVal Atom As List(Of cFPAtom), ByRef Spectrum() As Double)
        ' ピークフィッティング　強度を求める
        ' Spectrum スペクトル
        Dim MaxAtom As Integer = Atom.Count
        Dim k As Integer
        Dim l As Integer
        Dim x As Double
        Dim IndexMax As Integer
        Dim alpha(MaxAtom - 1, MaxAtom - 1) As Double
        Dim beta(MaxAtom - 1) As Double
        Dim gamma(MaxAtom - 1) As Double

        IndexMax = Spectrum.Count - 1

        For k = 0 To IndexMax

            ' γ0j(Ei)γ0k(Ei)*αjk
            x = 0
            For l = 0 To MaxAtom - 1
                gamma(l) = Atom(l).Gauss(k)
                x += Atom(l).Height * Atom(l).Gauss(k)
            Next

            For l = 0 To MaxAtom - 1
                For m As Integer = l To MaxAtom - 1
                    alpha(l, m) = alpha(l, m) + gamma(l) * gamma(m)
                Next
                beta(l) = beta(l) + gamma(l) * (Spectrum(k) - x)
            Next l
        Next k

        ' As in the single-peak fit, only the upper triangle was built, so it is mirrored here.
        For l = 1 To MaxAtom - 1
            For m As Integer = 0 To l - 1
                alpha(l, m) = alpha(m, l)
            Next m
        Next l

        ' An empty list gives zero-sized arrays, and GaussJordan then does nothing.
        GaussJordan(alpha, beta, MaxAtom)

        ' ベータを求める
        For l = 0 To MaxAtom - 1
            ' WeightFP is scaled by the relative height change, e.g. Height 200 and beta 50
            ' multiply it by 1.25.
            Dim A1 = Atom(l)
            A1.WeightFP = A1.WeightFP * ((A1.Height + beta(l)) / A1.Height)
        Next
    End Sub

    ''' <summary>
    ''' Reduces a to the identity without pivoting, leaving the solution in b; a zero pivot throws.
    ''' Example: a = [[2,1],[1,3]], b = [3,5] ends with b = [0.8, 1.4].
    ''' </summary>
    Public Sub GaussJordan(ByRef a(,) As Double, ByRef b() As Double, ByVal k As Integer)
        Dim l As Integer
        Dim j As Integer
        Dim i As Integer

        For l = 0 To k - 1
            Dim wbtl = a(l, l)
            If wbtl = 0 Then Throw New Exception("GaussJordan a=0")
            For j = l To k - 1
                a(l, j) = a(l, j) / wbtl
            Next j
            b(l) = b(l) / wbtl
            ' Columns left of l are already zero in every other row, so elimination starts at
            ' column l.
            For i = 0 To k - 1
                If i <> l Then
                    wbtl = a(i, l)
                    For j = l To k - 1
                        a(i, j) = a(i, j) - wbtl * a(l, j)
                    Next j
                    b(i) = b(i) - wbtl * b(l)
                End If
            Next i
        Next l
    End Sub
    ''' <summary>
    ''' Keeps a line only if the spectrum at the first line's channel is positive and above
    ''' PeakJudge times the square root of the background there, e.g. background 100 with PeakJudge
    ''' 3 needs more than 30 counts; in AutoMode the net count must also reach 1% of MaxPeak.
    ''' </summary>
    Public Sub AddPeak(ByVal Atom As cElement, ByVal Value As Double, ByVal Micro As Boolean, Optional ByVal Mode As Integer = 0)
        ' ラインをスペクトルに追加する
        Dim Peak1 As Double
        Dim PeakBG1 As Double
        If Atom.Line.Count = 0 Then Exit Sub
        Peak1 = Spectrum(EnergyToChannel(Atom.Line(0).Energy))
        PeakBG1 = Background(EnergyToChannel(Atom.Line(0).Energy))
        If Peak1 > 0 And Peak1 > PeakJudge * Sqrt(PeakBG1) Then
            If AutoMode Then
                If (Peak1 - PeakBG1) / MaxPeak * 100 < 1 Then Exit Sub
            End If

            ' Calls the function overload with weight 1, then records the background, value and
            ' Micro flag on the returned atom.
            Dim Peak2 As cFPAtom = AddPeak(Atom, 1, CType(Mode, LineMode), False)
            Peak2.PeakBG = PeakBG1
            If IsObject(Peak2) Then
                Peak2.Value = Value
                Peak2.Micro = Micro
            End If
        End If
    End Sub
    ''' <summary>
    ''' An existing atom with the same index is reused, except in FittingL mode, which always adds a
    ''' new entry; Weight stores the percentage divided by 100 and WeightFP the raw value.
    ''' </summary>
    Public Function AddPeak(ByVal Atom As cElement, ByVal Weight As Double, Optional ByVal Mode As LineMode = LineMode.Element, Optional ByVal Balance As Boolean = False) As cFPAtom
        Dim ATM As cFPAtom = Nothing
        If Not (Mode = LineMode.FittingL) Then
            For Each ATM1 As cFPAtom In Me.Atom
                If ATM1.AtomIndex = Atom.Index Then ATM = ATM1
            Next
        End If

        If IsNothing(ATM) Then
            ATM = New cFPAtom(Atom, Me)
            Me.Atom.Add(ATM)
        End If

        Select Case Mode
            Case LineMode.FittingE, LineMode.FittingL
                ATM.Fitting = True
        End Select

        With ATM
            .AtomIndex = Atom.Index
            .Weight = Weight / 100
            .WeightFP = Weight
            .Balance = Balance

            ' ジャンプ比計算
            ReDim .μiλ(Energy0.Count - 1)
            ' For each excitation energy in Energy0, stores mass absorption and the jump ratio for
            ' each edge K to M3; ReDim discards earlier values of a reused atom.
            ReDim .Kipλ(Energy0.Count - 1, 3)
            For i As Integer = 0 To Energy0.Count - 1
                .μiλ(i) = Atom.MassAbsorption2(Energy0(i))
                For j As Edge = Edge.K To Edge.M3
                    .Kipλ(i, j) = Atom.JumpRatio(Energy0(i), j)
                Next
            Next

            ' 強度を生成
            ReDim .Gauss(Energy.Count - 1)
            ' Gauss and Gauss2 are sized to Energy but not filled here.
            ReDim .Gauss2(Energy.Count - 1)

            ' JumpTemp sums the corrected ratios of all lines per edge before the CheckEdge
            ' filter, so each kept line's ratio is normalized within its edge; ratios 100 and 20
            ' on K give the first 100/120.
            Dim JumpTemp(3) As Double
            For Each Pk In Atom.Line
                Dim R As Double = Pk.Ratio
                If Pk.Line = Line.Kb13 Then R *= Kb13Correct(Atom.Atom)
                If Pk.Line = Line.Ll Then R *= LlCorrect(Atom.Atom)
                If Atom.Atom = AtomZn.Atom And Pk.Line = Line.Kb1 Then R *= ZnKb1Correct(Atom.Atom)

                JumpTemp(Pk.Edge) += R
            Next
            .Line.Clear()
            For Each LineItem In Atom.Line
                ' The line list is rebuilt from the lines CheckEdge accepts; its third argument is
                ' False only in FittingL mode.
                If (CheckEdge(Atom, LineItem.Edge, (Mode = LineMode.FittingL) = False)) Then
                    Dim Line1 As New cFPLine
                    ATM.Line.Add(Line1)

                    ' In FittingA mode only La1, La2, Ll and Ln keep their Fitting flag, and in
                    ' FittingB mode only the Lb, Lg1, Lg3, Lb17, M_O and M_N lines do; every other
                    ' line gets Fitting False.
                    Select Case Mode
                        Case LineMode.FittingA
                            Select Case LineItem.Line
                                Case Line.La1, Line.La2, Line.Ll, Line.Ln
                                Case Else
                                    Line1.Fitting = False
                            End Select
                        Case LineMode.FittingB
                            ' Lb17追加
                            Select Case LineItem.Line
                                Case Line.Lb1, Line.Lb2, Line.Lb3, Line.Lb4
                                Case Line.Lb5, Line.Lg1, Line.Lg3, Line.Lb17, Line.M_O, Line.M_N
                                Case Else
                                    Line1.Fitting = False
                            End Select
                    End Select

                    With Line1
                        ' ライン
                        .Name = LineItem.Name
                        .Energy = LineItem.Energy
                        ' Width is the FWHM at the line energy divided by 1000.
                        .Width = ResolutionToFWHM(EnergyToResolution(LineItem.Energy)) / 1000
                        .Line = LineItem.Line
                        .Edge = LineItem.Edge
                        ' エッジ吸収端エネルギー
                        .EdgeEnergy = Atom.EdgeEnergy(LineItem.Edge)

                        Dim R As Double = LineItem.Ratio
                        If LineItem.Line = Line.Kb13 Then R *= Kb13Correct(Atom.Atom)
                        If LineItem.Line = Line.Ll Then R *= LlCorrect(Atom.Atom)
                        If Atom.Atom = AtomZn.Atom And LineItem.Line = Line.Kb1 Then R *= ZnKb1Correct(Atom.Atom)

                        ' The line's weight is its edge-normalized ratio times the edge
                        ' fluorescence yield, this atom's per-edge correction and the atom's
                        ' FPCorrect.
                        .ωi_Rip = R / JumpTemp(LineItem.Edge) * Atom.FluorYield(LineItem.Edge) * EdgeCorrect(LineItem.Edge)(Atom.Atom)
                        .ωi_Rip *= ATM.FPCorrect

                        ' 検出器
                        ' 検出器を含めた透過率を求める
                        .Filter2 = 1
                        ' Filter2 is the detector absorption term times the transmissivity of
                        ' every filter in FilterList2 at the line energy.
                        .Filter2 *= Detector.Absorption(.Energy)
                        For Each Filter1 As cFilter In FilterList2
                            .Filter2 *= Filter1.Transmissivity(.Energy)
                        Next

                        ' The line's per-atom absorption and jump values are cleared to NaN for
                        ' every atom index below mAtom.AtomMax.
                        For k As Integer = 0 To mAtom.AtomMax - 1
                            .μi(k) = Double.NaN
                            For l As Edge = Edge.K To Edge.M3
                                .Kip(k, l) = Double.NaN
                            Next
                        Next
                    End With
                End If
            Next
        End With
        Return ATM
    End Function

End Class
