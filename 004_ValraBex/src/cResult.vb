' Stores one group recipe and turns a measured spectrum into judged result rows. The recipe is a
' list of curves and ranges plus correction, unit-style and element-list settings, and it is
' loaded and saved as XML. Execute runs Execute1, which pushes Balance and Correct onto the
' spectrum and calls Execute8, and then Execute2. Execute2 rebuilds Result from the curves and the
' spectrum's peaks, runs MakeIdentify, and judges each row against Range, which sets Judge.
' ListResult1 and ListResult2 render Result into two tables split by each row's Main flag, and
' ClearResult resets only the computed fields.
Imports System.IO

''' <summary>
''' Fields from Identify to Printout and the two ShowPanelFlag fields are recipe settings. Judge,
''' Identify2, IdentifyList and Result are computed by Execute2 and MakeIdentify, and ClearResult
''' resets them.
''' </summary>
Public Class cResult : Inherits cData

    ''' <summary>
    ''' Base name of the identification file that Execute2 passes to MakeIdentify; when it is empty,
    ''' identification is skipped and Identify2 stays empty.
    ''' </summary>
    Public Identify As String

    Public Curve As New List(Of cResultCurve)

    Public Range As New List(Of cResultRange)

    Public ShowPanel1 As String
    Public ShowPanel2 As String

    Public Balance As String
    ''' <summary>
    ''' Rows separated by ";", each written as "name,a", "name,a,b" or "name,a,b,c"; Execute2
    ''' applies them as an offset, a linear term or a quadratic term to the value of the matching
    ''' element.
    ''' </summary>
    Public Correct As String
    ''' <summary>
    ''' Comma-separated element names that Execute2 moves into Result in ppm, or as "ND" rows when
    ''' the element has no leftover peak.
    ''' </summary>
    Public PPMElement As String
    Public PercentElement As String

    Public PPMStyle As String
    Public PercentStyle As String

    Public Printout As String

    ''' <summary>
    ''' Null until some matching Range entry has a numeric limit; then True, and False as soon as
    ''' any row falls outside its limits.
    ''' </summary>
    Public Judge As Boolean3 = Boolean3.Null
    Public Identify2 As String
    Public IdentifyList As New List(Of cResultIdentify)

    Public Result As New List(Of cResultValue)

    Public ShowPanelFlag1 As Boolean = True
    Public ShowPanelFlag2 As Boolean = True

    ''' <summary>
    ''' Clears only computed output; curves, ranges and other recipe settings are kept.
    ''' </summary>
    Public Sub ClearResult()

        Judge = Boolean3.Null
        Identify2 = ""
        IdentifyList = New List(Of cResultIdentify)
        Result = New List(Of cResultValue)

    End Sub

    Public Function MakeJudge() As String

        Select Case Judge
            Case Boolean3.True : Return "OK"
            Case Boolean3.False : Return "NG"
            Case Else : Return ""
        End Select

    End Function

    ''' <summary>
    ''' Only a failed judgement is red, so both Null and True give black.
    ''' </summary>
    Public Function ColorJudge() As Color

        Return iif(Judge <> Boolean3.False, Color.Black, Color.Red)

    End Function

    ''' <summary>
    ''' When identification matched a line, this lists the candidates and their scores; otherwise it
    ''' lists the non-main rows with six columns. The second Add argument is 1 for numeric values
    ''' and 0 otherwise, and a sigma of "-" gets 0.
    ''' </summary>
    Public Function ListResult1() As cList

        Dim L As New cList
        With L

            ' MakeIdentify sets Identify2 only when at least one identification line matched.
            If Identify2 <> "" Then

                .AddX("Candidate", Resource.msg.Candidate, Nothing, Nothing, True)
                .AddX("Score", Resource.msg.Score, Nothing, Nothing, True)

                Dim I As cResultIdentify

                ' IdentifyList is already sorted by ascending score, so the closest candidate
                ' comes first.
                For Each I In IdentifyList
                    .AddY("", "", True)
                    .Add(I.Identify, Nothing, Nothing, Nothing, Nothing, Nothing, -1)
                    .Add(I.Score, Nothing, Nothing, Nothing, Nothing, Nothing, -1)
                Next

            Else

                .AddX("ResultName", Resource.msg.ResultName, Nothing, Nothing, True)
                .AddX("ResultValue", Resource.msg.ResultValue, Nothing, Nothing, True)
                .AddX("ResultUnit", Resource.msg.ResultUnit, Nothing, Nothing, True)
                .AddX("ResultSigma", Resource.msg.ResultSigma, Nothing, Nothing, True)
                .AddX("ResultJudge", Resource.msg.ResultJudge, Nothing, Nothing, True)
                .AddX("ResultJudgeStandard", Resource.msg.ResultJudgeStandard, Nothing, Nothing, True)

                Dim R As cResultValue
                For Each R In Result
                    If Not R.Main Then
                        .AddY("", "", True)
                        .Add(R.Title, Nothing, Nothing, Nothing, Nothing, Nothing, -1)
                        .Add(R.Value, iif(IsNumeric(R.Value), 1, 0), Nothing, Nothing, Nothing, Nothing, -1)
                        .Add(R.Unit, Nothing, Nothing, Nothing, Nothing, Nothing, -1)
                        .Add(R.Sigma, iif(R.Sigma = "-", 0, 1), Nothing, Nothing, Nothing, Nothing, -1)
                        .Add(R.MakeJudge(), Nothing, R.ColorJudge.Color, Nothing, Nothing, Nothing, -1)
                        .Add(R.JudgeStandard, Nothing, Nothing, Nothing, Nothing, Nothing, -1)
                    End If
                Next

            End If
        End With
        Return L

    End Function

    ''' <summary>
    ''' Lists only the Main rows, which Execute2 creates from the raw peaks when PercentElement is
    ''' empty; non-numeric values get -1 here instead of 0.
    ''' </summary>
    Public Function ListResult2() As cList

        Dim L As New cList
        With L

            .AddX("ResultName", Resource.msg.ResultName, Nothing, Nothing, True)
            .AddX("ResultValue", Resource.msg.ResultValue, Nothing, Nothing, True)
            .AddX("ResultUnit", Resource.msg.ResultUnit, Nothing, Nothing, True)

            Dim R As cResultValue
            For Each R In Result
                If R.Main Then
                    .AddY("", "", True)
                    .Add(R.Title, Nothing, Nothing, Nothing, Nothing, Nothing, -1)
                    .Add(R.Value, iif(IsNumeric(R.Value), 1, -1), Nothing, Nothing, Nothing, Nothing, -1)
                    .Add(R.Unit, Nothing, Nothing, Nothing, Nothing, Nothing, -1)
                End If
            Next

        End With
        Return L

    End Function

    Public Sub New()
        ' Sets the inherited Path to a wildcard pattern for group files in the recipe folder.
        Path = RecipePath("*" & Extension)
    End Sub

    Shared Function Load3(ByVal Path As String) As cResult
        Return LoadXML(Path, GetType(cResult))
    End Function

    Sub Save2(ByVal Path As String)
        SaveXML(Path, Me)
    End Sub

    Function Clone2() As cResult
        Return CloneXML(Me)
    End Function

    ''' <summary>
    ''' Maps each identification file's base name to itself. The first entry is the empty key, so
    ''' "no identification" is always a choice.
    ''' </summary>
    Function TableIdentify() As Dictionary(Of String, String)

        TableIdentify = New Dictionary(Of String, String)
        Dim S() As String = Directory.GetFiles(SystemPath(""), "*" & IdentifyExtension)

        TableIdentify.Add("", "")

        For Each Path As String In S
            TableIdentify.Add(System.IO.Path.GetFileNameWithoutExtension(Path), System.IO.Path.GetFileNameWithoutExtension(Path))
        Next

    End Function

    Public Shared IdentifyExtension As String = ".Identify"
    Public Shared Extension As String = ".group"

    ''' <summary>
    ''' LoadRecipe and SaveRecipe take a bare group name; Load3 and Save2 take a full path.
    ''' </summary>
    Shared Function LoadRecipe(ByVal Name As String) As cResult
        Return LoadXML(RecipePath(Name & Extension), GetType(cResult))
    End Function

    Sub SaveRecipe(ByVal Name As String)
        SaveXML(RecipePath(Name & Extension), Me)
    End Sub

    ''' <summary>
    ''' Execute1 runs first, so the spectrum carries this group's Balance and Correct and each XRF
    ''' entry has an Analysis before Execute2 reads the spectrum's Peak and XRF lists.
    ''' </summary>
    Sub Execute(ByVal DataJALRATO As cDataSPC, ByVal Sample As cSample)

        Execute1(DataJALRATO, Sample)
        Execute2(DataJALRATO.Spectrum, Sample)

    End Sub

    Sub Execute1(ByVal DataJALRATO As cDataSPC, ByVal Sample As cSample)

        With DataJALRATO.Spectrum

            For I = 0 To .XRF.Count - 1
                ' Existing Analysis objects are kept; only missing ones are created.
                If isNothing(.XRF(I).Analysis) Then .XRF(I).Analysis = New cAnalysisXRF
            Next

            .Balance = Balance
            .Correct = Correct

        End With

        DataJALRATO.Execute8()

    End Sub

    ''' <summary>
    ''' Each curve becomes one non-main row. Leftover peaks are then corrected and moved in by the
    ''' PPM and percent lists. Finally every non-main row is judged against Range and, if it falls
    ''' at or below its ND limit, replaced with ND text.
    ''' </summary>
    Sub Execute2(ByVal Lorbevio As cSpectrum, ByVal Sample As cSample)

        '  計算結果をクリア
        Judge = Boolean3.Null
        Result.Clear()

        '  このgroupに含まれるPeak項目のマスター
        Dim Peak As New List(Of cResultValue)
        ' This is a working copy of the peaks. Entries claimed by a curve or by an element list
        ' are removed, so later steps only see unclaimed peaks.
        For Each I In Lorbevio.Peak
            Peak.Add(New cResultValue(I, Lorbevio))
        Next

        '  Curveの記載された元素に対し順に
        For Each C In Me.Curve

            ' Stored as the row's Judge; the range check at the end overwrites it when a range
            ' with numeric limits applies.
            Dim Priority As Integer = 3

            Dim Title As String = C.Element

            Dim Target As cResultValue = Nothing
            For Each V In Peak
                If V.Name = C.Element Then
                    Target = V
                    ' Exiting right after the Remove keeps the loop from enumerating a list that
                    ' has just changed.
                    Peak.Remove(V)
                    Exit For
                End If
            Next
            ' A curve element with no detected peak still gets a row, built blank.
            If isNothing(Target) Then
                Target = New cResultValue
                Target.Name = C.Element
                Target.Title = C.Element
            End If
            Result.Add(Target)
            Target.Main = False

            '  検量線を用意
            Dim E As cXRFEngine = Nothing
            Dim XRFItem As cXRF = Nothing
            ' Entries without raw data are ignored. The loop does not exit early, so if several
            ' names match, the last one supplies the engine.
            For Each A In Lorbevio.XRF
                If A.Raw.Count Then
                    If A.Name = C.PeakXRF.ToString Then
                        E = A.Engine
                        XRFItem = A
                    End If
                End If
            Next

            Dim ValueText As String = ""
            Dim Weight As String = ""
            Dim UnitText As String = ""

            ' Without an engine, the whole Else branch is skipped, including the assignments after
            ' Exit_. The row keeps only what the peak wrapper or the blank entry gave it.
            If isNothing(E) Then

                ValueText = "!XRF Error!"

            Else

                Dim Atom As cFPAtom = Nothing
                ' If several atoms match, the last one wins.
                For Each I In E.Atom
                    If I.Atom.Name = C.Element Then Atom = I
                Next

                Select Case C.PeakMode
                    ' In Balance mode the row shows the atom's net intensity to three decimals, or
                    ' "0" with no unit when the atom is absent.
                    Case GroupCurveMode.Balance
                        If isNothing(Atom) Then
                            Weight = "0"
                            UnitText = ""
                        Else
                            Select Case C.PeakMode
                                Case GroupCurveMode.Balance, GroupCurveMode.Net
                                    Weight = Format(Atom.Net, "0.000")
                                    UnitText = "cps/mA"
                            End Select
                        End If
                    Case GroupCurveMode.Weight
                        If isNothing(Atom) Then Weight = "0" Else Weight = Atom.Weight
                        UnitText = "%"

                    ' Line modes ask the engine for the Ka, Kb, La or Lb energy window. Any other
                    ' mode reads the first "low,high" pair of PeakROI; an empty PeakROI leaves
                    ' both bounds at 0.
                    Case Else
                        Dim L1, L2 As Double

                        Select Case C.PeakMode
                            Case GroupCurveMode.Ka : E.CalcROIRange(L1, L2, Element.AtomData2(C.Element), MainLine.Ka)
                            Case GroupCurveMode.Kb : E.CalcROIRange(L1, L2, Element.AtomData2(C.Element), MainLine.Kb)
                            Case GroupCurveMode.La : E.CalcROIRange(L1, L2, Element.AtomData2(C.Element), MainLine.La)
                            Case GroupCurveMode.Lb : E.CalcROIRange(L1, L2, Element.AtomData2(C.Element), MainLine.Lb)
                            Case Else : GetROI(L1, L2, C.PeakROI)
                        End Select

                        ' A background mode outside this list leaves B at 0, the same as None.
                        Dim B As Integer
                        Select Case C.BGMode
                            Case GroupBGMode.BG10mm : B = 1
                            Case GroupBGMode.BG30mm : B = 3
                            Case GroupBGMode.BG50mm : B = 5
                            Case GroupBGMode.BG70mm : B = 7
                            Case GroupBGMode.BG90mm : B = 9
                            Case GroupBGMode.None : B = 0
                            Case GroupBGMode.BGAuto : B = -1
                        End Select

                        ' An L1 of -1 stores "-1" as the weight and sets no range, sigma or unit.
                        If L1 = -1 Then
                            Weight = -1
                        Else
                            Target.Range1 = CInt(E.EnergyToChannel(L1))
                            Target.Range2 = CInt(E.EnergyToChannel(L2))
                            ' Fitting and Background are cleared so the CalcROI calls below start
                            ' from empty lists.
                            Target.Fitting.Clear()
                            Target.Background.Clear()
                            Weight = Format(E.CalcROI(Target.Fitting, Target.Background, L1, L2, B), "0.00")

                            Dim VP As Double = E.CalcROI(Target.Fitting, Target.Background, L1, L2, B)
                            Dim BG As Double = E.CalcBGROI(L1, L2)

                            ' Peak and background are each divided by the live time, then squared
                            ' and summed. For example, VP 300, BG 400 and LiveTime "100" give 9 +
                            ' 16 = 25, which becomes "±5.0".
                            Dim X As Double = (VP / Val(XRFItem.LiveTime)) ^ 2 + (BG / Val(XRFItem.LiveTime)) ^ 2
                            If X > 0 Then
                                Dim PM As String = GetSpecialValue("PlusMinus", "±")
                                Target.Sigma = PM & Format(Math.Sqrt(X), "0.0")
                            Else
                                ' A "-" sigma is treated as non-numeric by ListResult1.
                                Target.Sigma = "-"
                            End If

                            UnitText = "cps/mA"
                        End If

                End Select

                ' D is the net of CorrectionROI1, multiplied by the net of CorrectionROI2 in ROI12
                ' mode. Then A·D² + B·D + C is subtracted from the weight. For example, D = 2, A =
                ' 1, B = 3 and C = 0.5 give 10.5, so a weight of 100 becomes 89.5.
                If C.CorrectionMode <> GroupCorrectionMode.None Then

                    Dim N1, N2 As Double
                    Dim D As Double

                    GetROI(N1, N2, C.CorrectionROI1)
                    D = E.CalcNetROI(N1, N2)

                    If C.CorrectionMode = GroupCorrectionMode.ROI12 Then
                        GetROI(N1, N2, C.CorrectionROI2)
                        D *= E.CalcNetROI(N1, N2)
                    End If

                    '  補正項
                    D = D * D * C.CorrectionA + D * C.CorrectionB + C.CorrectionC

                    Weight = Val(Weight) - D
                End If

                '---------------------------------------------
                '  Scatter
                '---------------------------------------------
                If C.ScatterMode <> GroupScatterMode.None Then

                    '  Scatter項
                    Dim S As Double = 1
                    Dim S1, S2 As Double
                    Dim D1, D2 As Double
                    GetROI(S1, S2, C.ScatterROI)
                    E.CalcROI(D1, D2, S1, S2)

                    Select Case C.ScatterMode
                        Case GroupScatterMode.Area
                            S = D1 + D2

                        Case GroupScatterMode.Net
                            S = D2
                    End Select

                    ' A zero S jumps past the line that copies the weight into ValueText. The row
                    ' then gets an empty Value and "!ScatterError!" as its Weight.
                    If S = 0 Then

                        Weight = "!ScatterError!"
                        GoTo Exit_

                    End If

                    Weight = Format(Val(Weight) / S, "0.0000E+00")

                End If

                ValueText = Weight

                Dim Coef1, Coef2, Coef3 As Double
                Coef1 = Val(C.CurveA)
                Coef2 = Val(C.CurveB)
                Coef3 = Val(C.CurveC)

                ' When all three coefficients are 0, the value is forced to 0. The style, unit and
                ' title overrides still apply in both branches.
                If Coef1 <> 0 Or Coef2 <> 0 Or Coef3 <> 0 Then

                    ValueText = C.CalcCurve(Weight)
                    If C.CurveStyle <> "" Then ValueText = Format(Val(ValueText), C.CurveStyle)
                    If C.CurveUnit <> "" Then UnitText = C.CurveUnit
                    If C.CurveTitle <> "" Then Title = C.CurveTitle

                Else
                    ValueText = 0
                    If C.CurveStyle <> "" Then ValueText = Format(Val(ValueText), C.CurveStyle)
                    If C.CurveUnit <> "" Then UnitText = C.CurveUnit
                    If C.CurveTitle <> "" Then Title = C.CurveTitle
                End If

' RV is the same object as Target, which is already in Result, so these assignments update the
' listed row.
Exit_:

                Dim RV As cResultValue

                RV = Target
                RV.Name = C.Element
                RV.Title = Title
                RV.Color = C.Color
                RV.Value = ValueText
                RV.Weight = Weight
                RV.Profile = C.PeakXRF.ToString
                RV.Unit = UnitText
                RV.Judge = Priority
                RV.Main = False
                RV.Graph = True

                ' Names are compared trimmed and case-insensitively, and a row with no comma
                ' matches no case. For example, "Fe,2,1" turns a value of 3 into 3·2 + 1 = 7,
                ' formatted with PercentStyle.
                If Trim(Correct) <> "" Then

                    Dim F() As String = Split(Correct, ";")
                    For Each Row In F

                        Dim Token As String() = Split(Row, ",")
                        If Trim(RV.Name.ToUpper) = Trim(Token(0).ToUpper) Then
                            Select Case Token.Length - 2
                                Case 0 : RV.Value = Format(Val(RV.Value) + Token(1), PercentStyle)
                                Case 1 : RV.Value = Format(Val(RV.Value) * Token(1) + Token(2), PercentStyle)
                                Case 2 : RV.Value = Format(Val(RV.Value) * Val(RV.Value) * Token(1) + RV.Value * Token(2) + Token(3), PercentStyle)
                            End Select
                        End If

                    Next
                End If

            End If

        Next

        ' Identification reads Lorbevio.Peak directly, so elements already used by a curve
        ' still count toward the score.
        MakeIdentify(Lorbevio, Identify, Sample)

        ' The same corrections are applied to the unclaimed peaks, using a fixed four-decimal
        ' format. These peaks only reach Result if an element list moves them below.
        If Trim(Correct) <> "" Then

            Dim F() As String = Split(Correct, ";")
            For Each Row In F

                Dim Token As String() = Split(Row, ",")

                For Each V In Peak
                    If Trim(V.Name.ToUpper) = Trim(Token(0).ToUpper) Then
                        Select Case Token.Length - 2
                            Case 0 : V.Value = Format(Val(V.Value) + Token(1), "0.0000")
                            Case 1 : V.Value = Format(Val(V.Value) * Token(1) + Token(2), "0.0000")
                            Case 2 : V.Value = Format(Val(V.Value) * Val(V.Value) * Token(1) + V.Value * Token(2) + Token(3), "0.0000")
                        End Select
                    End If
                Next

            Next
        End If

        ' Names here must match peak names exactly, with no trimming or case folding. A match is
        ' multiplied by 10000, so 0.0123 becomes 123 formatted with PPMStyle.
        If PPMElement <> "" Then

            Dim F() As String = Split(PPMElement, ",")
            For Each Row In F

                '  Plus項目移動
                For Each V In Peak
                    If V.Name = Row Then
                        V.Main = False
                        V.Value = Format(Val(V.Value) * 10000, PPMStyle)
                        V.Unit = "ppm"
                        Result.Add(V)
                        Peak.Remove(V)
                        ' Leaving with GoTo right after the Remove skips both the rest of the loop
                        ' over the modified list and the ND row.
                        GoTo End1
                    End If
                Next

                '  Plus項目がない場合undetect
                Dim RV As New cResultValue
                With RV
                    .Main = False
                    .Name = Row
                    .Title = Row
                    .Value = "ND"
                    .Unit = "ppm"
                End With
                Result.Add(RV)

End1:

            Next
        End If

        ' A listed name with no leftover peak adds no row. When the list is empty, every spectrum
        ' peak is added as a fresh Main row, including peaks already used by curves, and
        ' ListResult2 shows these rows.
        If PercentElement <> "" Then

            Dim F() As String = Split(PercentElement, ",")
            For Each Row In F

                '  Plus項目移動
                For Each V In Peak
                    If V.Name = Row Then
                        V.Value = Format(Val(V.Value), PercentStyle)
                        Result.Add(V)
                        Peak.Remove(V)
                        Exit For
                    End If
                Next

            Next
        Else
            For Each I In Lorbevio.Peak
                Dim V As New cResultValue(I, Lorbevio)
                V.Value = Format(Val(V.Value), PercentStyle)
                Result.Add(V)
                ' Main is set after Add, but it is the same object, so the listed row is Main.
                V.Main = True
            Next
        End If

        ' Only non-main rows are judged. Values go through Val, so text such as "ND" counts as 0.
        ' The high limit is checked after the low one; with limits 1 and 5, a value of 6 gets
        ' Judge 2, JudgeStandard ">5", and the overall Judge becomes False.
        For Each R In Result

            For Each RR In Range
                If R.Name = RR.Element And R.Main = False Then

                    R.Print = RR.Print

                    If IsNumeric(RR.RangeLow) Or IsNumeric(RR.RangeHigh) Then

                        R.Judge = 0

                        If Judge = Boolean3.Null Then Judge = Boolean3.True

                        If IsNumeric(RR.RangeLow) Then
                            If Val(RR.RangeLow) > Val(R.Value) Then
                                R.Judge = -2
                                Judge = Boolean3.False
                                R.JudgeStandard = "<" & RR.RangeLow
                            End If
                        End If

                        If IsNumeric(RR.RangeHigh) Then
                            If Val(RR.RangeHigh) < Val(R.Value) Then
                                R.Judge = 2
                                Judge = Boolean3.False
                                R.JudgeStandard = ">" & RR.RangeHigh
                            End If
                            ' A row within limits shows the high limit as its standard.
                            If R.Judge = 0 Then R.JudgeStandard = RR.RangeHigh
                        End If

                    End If

                    ' This runs after judging, so the judge used the number. For example, a value
                    ' of 0.02 with RangeND "0.05" becomes "ND(<0.05)" when NDComment is true.
                    If IsNumeric(RR.RangeND) Then
                        If Val(R.Value) <= Val(RR.RangeND) Then
                            Dim NDText As String = GetSpecialValue("NDText", "ND")
                            Dim NDComment As Boolean = GetSpecialValue("NDComment", "True")
                            R.Value = NDText
                            If NDComment Then R.Value &= "(<" & RR.RangeND & ")"
                        End If
                    End If

                End If
            Next

        Next

    End Sub

    ''' <summary>
    ''' Only the first ";" segment is read. For example, "5.8,6.6;7.0,7.4" gives 5.8 and 6.6. Empty
    ''' text leaves the caller's values unchanged.
    ''' </summary>
    Sub GetROI(ByRef Low As Double, ByRef High As Double, ByVal Text As String)

        If Text = "" Then Exit Sub
        Dim F1() As String = Split(Text, ";")
        Dim F2() As String = Split(F1(0), ",")

        Low = Val(F2(0))
        High = Val(F2(1))

    End Sub

    ''' <summary>
    ''' Each line that is not blank and does not start with "'" reads as a candidate name followed
    ''' by element,low,high triples. A line is accepted only if every non-empty element is found
    ''' among the peaks with its value inside low..high, widened by Delta, which is 0.
    ''' </summary>
    Sub MakeIdentify(ByVal Lorbevio As cSpectrum, ByVal Recipe As String, ByVal Sample As cSample)

        Identify2 = ""
        IdentifyList.Clear()

        If Recipe <> "" Then

            Dim Delta As Double = 0

            Dim OK As New List(Of String)
            Dim NG As New List(Of String)
            Dim ZZZ As New List(Of Double)

            Dim RecipePath As String = GetSystemPath(Recipe & cResultIdentify.Extension)

            Using Reader As New cFile(RecipePath, OpenMode.Input, False)
                For Each X In Reader
                    Dim X2 As String = Trim(X)
                    If X2 <> "" And Left(X2, 1) <> "'" Then

                        Dim R() As String = TrimDimText(Split(X2, ","))
                        Dim xx As String = ""
                        Dim zz As Double = 0

                        For I = 1 To R.Count - 1 Step 3
                            If Trim(R(I)) <> "" Then

                                ' With no peak list, every line that names an element is rejected.
                                If isNothing(Lorbevio.Peak) Then GoTo NextX

                                Dim II As Integer
                                For II = 0 To Lorbevio.Peak.Count - 1
                                    If Lorbevio.Peak(II).Name = Trim(R(I)) Then
                                        If R(I + 1) - Delta <= Lorbevio.Peak(II).Value And Lorbevio.Peak(II).Value <= R(I + 2) + Delta Then

                                            ' The score adds the squared distance from the range
                                            ' midpoint. For example, "Cu,60,70" with a peak at 63
                                            ' adds (65 − 63)² = 4.
                                            zz += (((Val(R(I + 1)) + Val(R(I + 2))) / 2 - Lorbevio.Peak(II).Value) ^ 2)

                                            '  結果を並べる
                                            xx += Lorbevio.Peak(II).Name & ":" & R(I + 1) - Delta & "<=" & _
                                                Format(Val(Lorbevio.Peak(II).Value), "0.00") & "<=" & R(I + 2) + Delta & " "

                                        Else
                                            GoTo NextX
                                        End If
                                        ' Only the first peak with the element's name is checked.
                                        GoTo NextI
                                    End If
                                Next
                                GoTo NextX
                            End If
NextI:
                        Next

                        ' An accepted line appends its name, its matched-check text and its score
                        ' at the same index in all three lists.
                        OK.Add(R(0))
                        NG.Add(xx)
                        ZZZ.Add(zz)

                    End If
NextX:
                Next
            End Using

            ' A selection sort by ascending score. The three lists are swapped together so they
            ' stay aligned.
            For I1 = 0 To ZZZ.Count - 1
                Dim Min As Double = ZZZ(I1)
                Dim M2 As Integer = I1
                For I2 = I1 + 1 To ZZZ.Count - 1
                    If Min > ZZZ(I2) Then
                        Min = ZZZ(I2)
                        M2 = I2
                    End If
                Next

                Swap(NG(I1), NG(M2))
                Swap(ZZZ(I1), ZZZ(M2))
                Swap(OK(I1), OK(M2))

            Next

            If OK.Count Then

                IdentifyList.Clear()

                For I = 0 To OK.Count - 1

                    Dim V As New cResultIdentify()
                    V.Identify = OK(I)
                    V.Judge = NG(I)
                    ' For example, a score of 4 becomes "4.00E00".
                    V.Score = Format(ZZZ(I), "0.00E00")
                    IdentifyList.Add(V)

                Next

                '  ともかく先頭の項目が合致
                If Identify2 = "" Then Identify2 = OK(0)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Prompts again while the name is already taken. An empty entry returns "". Otherwise it saves
    ''' a default recipe under the name and creates its Group data folder.
    ''' </summary>
    Shared Function CreateGroup() As String

        While True

            Dim N As String = InputBox(Resource.msg.InputGroupName, Resource.msg.CreateGroup, Nothing)

            If N = "" Then Return ""

            Dim Path As String = RecipePath(N & cResult.Extension)
            If IO.File.Exists(Path) Then
                ErrorBox(Resource.msg.ErrorGroupName, Nothing)
                Continue While

            End If

            Dim M As New cResult
            M.SaveRecipe(N)
            CreateDirectory(DataPath("Group\" & N), True)

            Return N

        End While

        Return ""

    End Function

    ''' <summary>
    ''' Returns the base names of group files in the recipe folder, skipping names that start with
    ''' "_".
    ''' </summary>
    Shared Function GetGroup() As String()

        Dim S() As String = Directory.GetFiles(RecipePath(""), "*" & Extension)
        Dim Group As New List(Of String)
        For I = 0 To S.Length - 1

            Dim XX As String = System.IO.Path.GetFileNameWithoutExtension(S(I))
            If Left(XX, 1) <> "_" Then Group.Add(XX)

        Next

        Return ListToString(Group)

    End Function

End Class
