' Holds a measurement group's settings and turns a processed spectrum into display rows, pass/fail
' judgements and an identification ranking. Execute runs Execute1, which prepares each XRF
' spectrum and runs the spectrum's own processing, then Execute2, which builds one row per
' calibration curve, applies the text-based corrections, adds ppm, percent or peak rows, and
' judges rows against Range limits. MakeIdentify scores the spectrum's peaks against the lines of
' an identification file, and ListResult1 and ListResult2 then read Result, IdentifyList and
' Identify2 to build tables. The object is stored as XML under the recipe path through mCore, and
' the shared helpers create and list group recipes.
Imports System.IO

Public Class cResult : Inherits cData
    <Obsolete()> Public Identify As String
    ''' <summary>
    ''' Although marked obsolete, Curve, Range, Balance, Correct, PPMElement, PercentElement,
    ''' PPMStyle and PercentStyle are still read by Execute1 and Execute2, so they still control the
    ''' calculation.
    ''' </summary>
    <Obsolete()> Public Curve As New List(Of cResultCurve)
    <Obsolete()> Public Range As New List(Of cResultRange)
    <Obsolete()> Public ShowPanel1 As String
    <Obsolete()> Public ShowPanel2 As String
    <Obsolete()> Public Balance As String
    <Obsolete()> Public Correct As String
    <Obsolete()> Public PPMElement As String
    <Obsolete()> Public PercentElement As String
    <Obsolete()> Public PPMStyle As String
    <Obsolete()> Public PercentStyle As String
    <Obsolete()> Public Printout As String

    ''' <summary>
    ''' Overall judgement. It stays Null until Execute2 meets a Range entry with a numeric limit,
    ''' becomes True at the first such entry, and becomes False on any limit violation, after which
    ''' it never returns to True.
    ''' </summary>
    Public Judge As Boolean3 = Boolean3.Null
    ''' <summary> 不合格（NG）の判定 </summary>
    Public Const JudgeNG As Boolean3 = Boolean3.False

    ''' <summary>
    ''' Name of the best-scoring identification candidate, or empty. When it is not empty,
    ''' ListResult1 shows the candidate table instead of the result rows.
    ''' </summary>
    Public Identify2 As String
    Public IdentifyList As New List(Of cResultIdentify)
    Public Result As New List(Of cResultValue)

    Public ShowPanelFlag1 As Boolean = True
    Public ShowPanelFlag2 As Boolean = True


    Public Shared IdentifyExtension As String = ".Identify"
    Public Shared Extension As String = ".group"

    ''' <summary>
    ''' Resets only the computed outputs. The recipe settings (curves, ranges, styles) are kept, so
    ''' Execute can be run again on the same object.
    ''' </summary>
    Public Sub ClearResult()
        Judge = Boolean3.Null
        Identify2 = ""

        IdentifyList = New List(Of cResultIdentify)
        Result = New List(Of cResultValue)
    End Sub

    Public Function MakeJudge() As String
        Select Case Judge
            Case Boolean3.True
                Return "OK"
            Case Boolean3.False
                Return "NG"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Gives Black for any Judge whose underlying value is nonzero and Red otherwise. IIf returns
    ''' Object, so the Color comes back through late conversion.
    ''' </summary>
    Public Function ColorJudge() As Color
        Return IIf(Judge <> 0, Color.Black, Color.Red)
    End Function

    ''' <summary>
    ''' Builds the detail table. It lists candidates and scores when an identification was made;
    ''' otherwise it lists every non-Main row in Result with name, value, unit, sigma, a coloured
    ''' judge text and the judge standard.
    ''' </summary>
    Public Function ListResult1() As cList
        Dim List As New cList

        With List
            If Identify2 <> "" Then
                .AddX("Candidate", Resource.msg.Candidate, Nothing, Nothing, True)
                .AddX("Score", Resource.msg.Score, Nothing, Nothing, True)

                For Each IdentifyItem In IdentifyList
                    .AddY("", "", True)

                    .Add(IdentifyItem.Identify, Nothing, Nothing, Nothing, Nothing, Nothing, -1)
                    .Add(IdentifyItem.Score, Nothing, Nothing, Nothing, Nothing, Nothing, -1)
                Next
            Else
                .AddX("ResultName", Resource.msg.ResultName, Nothing, Nothing, True)
                .AddX("ResultValue", Resource.msg.ResultValue, Nothing, Nothing, True)
                .AddX("ResultUnit", Resource.msg.ResultUnit, Nothing, Nothing, True)
                .AddX("ResultSigma", Resource.msg.ResultSigma, Nothing, Nothing, True)
                .AddX("ResultJudge", Resource.msg.ResultJudge, Nothing, Nothing, True)
                .AddX("ResultJudgeStandard", Resource.msg.ResultJudgeStandard, Nothing, Nothing, True)

                For Each Item In Result
                    If Not Item.Main Then
                        .AddY("", "", True)

                        .Add(Item.Title, Nothing, Nothing, Nothing, Nothing, Nothing, -1)
                        .Add(Item.Value, IIf(IsNumeric(Item.Value), 1, 0), Nothing, Nothing, Nothing, Nothing, -1)
                        .Add(Item.Unit, Nothing, Nothing, Nothing, Nothing, Nothing, -1)
                        .Add(Item.Sigma, IIf(Item.Sigma = "-", 0, 1), Nothing, Nothing, Nothing, Nothing, -1)
                        .Add(Item.MakeJudge, Nothing, Item.ColorJudge.Color, Nothing, Nothing, Nothing, -1)
                        .Add(Item.JudgeStandard, Nothing, Nothing, Nothing, Nothing, Nothing, -1)
                    End If
                Next
            End If
        End With

        Return List
    End Function

    ''' <summary>
    ''' Builds the summary table from the Main rows only. These are the rows Execute2 creates from
    ''' the spectrum's peaks when PercentElement is empty.
    ''' </summary>
    Public Function ListResult2() As cList
        Dim List As New cList

        With List
            .AddX("ResultName", Resource.msg.ResultName, Nothing, Nothing, True)
            .AddX("ResultValue", Resource.msg.ResultValue, Nothing, Nothing, True)
            .AddX("ResultUnit", Resource.msg.ResultUnit, Nothing, Nothing, True)

            For Each Item In Result
                If Item.Main Then
                    .AddY("", "", True)

                    .Add(Item.Title, Nothing, Nothing, Nothing, Nothing, Nothing, -1)
                    .Add(Item.Value, IIf(IsNumeric(Item.Value), 1, -1), Nothing, Nothing, Nothing, Nothing, -1)
                    .Add(Item.Unit, Nothing, Nothing, Nothing, Nothing, Nothing, -1)
                End If
            Next
        End With

        Return List
    End Function

    ''' <summary>
    ''' Starts the inherited Path as a wildcard pattern in the recipe folder, not as a concrete
    ''' file; SaveRecipe and LoadRecipe build their own names from Name &amp; Extension.
    ''' </summary>
    Public Sub New()
        Path = Basic.RecipePath("*" & Extension)
    End Sub

    Public Shared Function Load3(Path As String) As cResult
        Return mCore.LoadXML(Path, GetType(cResult))
    End Function
    Public Sub Save2(Path As String)
        mCore.SaveXML(Path, Me)
    End Sub
    Public Function Clone2() As cResult
        Return mCore.CloneXML(Me)
    End Function

    ''' <summary>
    ''' Maps each identification file's base name in the system folder to itself, with an empty
    ''' entry added first so that "no identification" is also a choice. Names are unique because
    ''' they all come from one folder with one extension.
    ''' </summary>
    Public Function TableIdentify() As Dictionary(Of String, String)
        Dim Table As New Dictionary(Of String, String)
        Dim Files() = Directory.GetFiles(Basic.SystemPath(""), "*" & IdentifyExtension)

        Table.Add("", "")

        For Each File In Files
            Table.Add(IO.Path.GetFileNameWithoutExtension(File), IO.Path.GetFileNameWithoutExtension(File))
        Next

        Return Table
    End Function

    Public Shared Function LoadRecipe(Name As String) As cResult
        Return mCore.LoadXML(Basic.RecipePath(Name & Extension), GetType(cResult))
    End Function
    Public Sub SaveRecipe(Name As String)
        mCore.SaveXML(Basic.RecipePath(Name & Extension), Me)
    End Sub

    ''' <summary>
    ''' The order matters: Execute2 reads the spectrum's Peak and XRF data only after Execute1 has
    ''' run the spectrum's own Execute.
    ''' </summary>
    Public Sub Execute(Lorbevio As cSpectrum, Sample As cSample)
        Execute1(Lorbevio, Sample)
        Execute2(Lorbevio, Sample)
    End Sub
    Public Sub Execute1(Lorbevio As cSpectrum, Sample As cSample)
        ' Any spectrum whose Analysis is Nothing gets a fresh cAnalysisXRF, and Balance and
        ' Correct are copied onto the spectrum, before Lorbevio.Execute runs.
        For cnt = 0 To Lorbevio.XRF.Count - 1
            ' Spectra without an analysis object get a new one before Lorbevio.Execute runs.
            If IsNothing(Lorbevio.XRF(cnt).Analysis) Then
                Lorbevio.XRF(cnt).Analysis = New cAnalysisXRF
            End If
        Next

        Lorbevio.Balance = Balance
        Lorbevio.Correct = Correct

        Lorbevio.Execute()
    End Sub
    ''' <summary>
    ''' Result is rebuilt from scratch. Curve rows come first, in the order of Curve; ppm rows,
    ''' percent rows or Main peak rows follow; Range judging runs last over everything.
    ''' </summary>
    Public Sub Execute2(Lorbevio As cSpectrum, Sample As cSample)
        Judge = Boolean3.Null

        Result.Clear()

        ' One candidate row per spectrum peak. Curve, ppm and percent processing each take rows
        ' out of this list, so a peak row is placed in Result at most once by those steps.
        Dim ResultList As New List(Of cResultValue)

        For Each Peak In Lorbevio.Peak
            ResultList.Add(New cResultValue(Peak, Lorbevio))
        Next

        For Each CurveItem In Curve
            ' Every curve row gets Judge 3 here. Range judging later overwrites it with 0, -2 or 2
            ' only when that element has a numeric limit.
            Dim JudgeValue = 3

            Dim ElementName = CurveItem.Element

            Dim ResultFix As cResultValue = Nothing

            ' Removing the item and leaving the loop at once keeps the For Each enumerator valid;
            ' going on after Remove would throw on the next iteration.
            For Each Item In ResultList
                If Item.Name = CurveItem.Element Then
                    ResultFix = Item
                    ResultList.Remove(Item)
                    Exit For
                End If
            Next

            ' A curve element with no matching peak still gets a row, so every curve appears in
            ' Result.
            If IsNothing(ResultFix) Then
                ResultFix = New cResultValue
                ResultFix.Name = CurveItem.Element
                ResultFix.Title = CurveItem.Element
            End If

            Result.Add(ResultFix)

            ResultFix.Main = False

            Dim XRFEngine As cXRFEngine = Nothing
            Dim XRF As cXRF = Nothing

            ' Picks the spectrum whose name matches the curve's PeakXRF and that has raw data. If
            ' several match, the last one wins.
            For Each XRFItem In Lorbevio.XRF
                If XRFItem.Raw.Count <> 0 Then
                    If XRFItem.Name = CurveItem.PeakXRF.ToString Then
                        XRFEngine = XRFItem.Engine
                        XRF = XRFItem
                    End If
                End If
            Next

            Dim vValue = ""
            Dim vCounts = ""
            Dim vUnit = ""

            ' Without an engine, the SetResult block below is never reached, so the row keeps only
            ' its name and title.
            If IsNothing(XRFEngine) Then
                vValue = "!XRF Error!"
            Else
                Dim Atom As cFPAtom = Nothing

                ' No Exit For here, so if several atoms share the element name, the last one is
                ' used.
                For Each AtomItem In XRFEngine.Atom
                    If AtomItem.Atom.Name = CurveItem.Element Then Atom = AtomItem
                Next

                Select Case CurveItem.PeakMode
                    Case GroupCurveMode.Net
                        If IsNothing(Atom) Then
                            vCounts = 0
                            vUnit = ""
                        Else
                            Select Case CurveItem.PeakMode
                                Case GroupCurveMode.Net
                                    vCounts = Format(Atom.Net, "0.000")
                                    vUnit = "cps/mA"
                            End Select
                        End If
                    Case GroupCurveMode.Weight
                        If IsNothing(Atom) Then
                            vCounts = 0
                            vUnit = ""
                        Else
                            vCounts = Atom.Weight
                            vUnit = "%"
                        End If
                    ' Ka, Kb, La and Lb take their energy window from the engine's line data for
                    ' the element; any other mode reads "low,high" from PeakROI through GetROI.
                    Case Else
                        Dim Low As Double
                        Dim High As Double

                        Dim iBGMode As Integer

                        Select Case CurveItem.PeakMode
                            Case GroupCurveMode.Ka
                                XRFEngine.CalcROIRange(Low, High, mSpectrum.Element.AtomData2(CurveItem.Element), MainLine.Ka)
                            Case GroupCurveMode.Kb
                                XRFEngine.CalcROIRange(Low, High, mSpectrum.Element.AtomData2(CurveItem.Element), MainLine.Kb)
                            Case GroupCurveMode.La
                                XRFEngine.CalcROIRange(Low, High, mSpectrum.Element.AtomData2(CurveItem.Element), MainLine.La)
                            Case GroupCurveMode.Lb
                                XRFEngine.CalcROIRange(Low, High, mSpectrum.Element.AtomData2(CurveItem.Element), MainLine.Lb)
                            Case Else
                                GetROI(Low, High, CurveItem.PeakROI)
                        End Select

                        ' Translates the background mode into the integer code that CalcROI takes.
                        ' Any mode not listed leaves iBGMode at 0, the same code as None.
                        Select Case CurveItem.BGMode
                            Case GroupBGMode.Exponential
                                iBGMode = 1
                            Case GroupBGMode.Square
                                iBGMode = 3

                            Case GroupBGMode.Ten
                                iBGMode = 5
                            Case GroupBGMode.MicroXRF_Fit_Background
                                iBGMode = 7
                            Case GroupBGMode.MicroXRF_Software_Background
                                iBGMode = 9

                            Case GroupBGMode.None
                                iBGMode = 0
                            Case GroupBGMode.FP
                                iBGMode = -1
                        End Select
                        ' A Low of -1 gives counts of -1 and leaves Range1, Range2, Fitting,
                        ' Background and Sigma unchanged for this row.
                        If Low = -1 Then
                            vCounts = -1
                        Else
                            ResultFix.Range1 = XRFEngine.EnergyToChannel(Low)
                            ResultFix.Range2 = XRFEngine.EnergyToChannel(High)

                            '--------------
                            'Cps/mA

                            ResultFix.Fitting.Clear()
                            ResultFix.Background.Clear()

                            vCounts = Format(XRFEngine.CalcROI(ResultFix.Fitting, ResultFix.Background, Low, High, iBGMode), "0.00")

                            Dim Counts = XRFEngine.CalcROI(ResultFix.Fitting, ResultFix.Background, Low, High, iBGMode)
                            Dim BGCounts = XRFEngine.CalcBGROI(Low, High)
                            ' The variance is the sum of the squared net and background rates over
                            ' live time. For example, net 300, background 400 and live time 100
                            ' give 3^2 + 4^2 = 25, shown as "±5.0". A zero sum shows "-".
                            Dim Sigma = (Counts / Val(XRF.LiveTime)) ^ 2 + (BGCounts / Val(XRF.LiveTime)) ^ 2

                            If Sigma > 0 Then
                                Dim PM = Common2.GetSpecialValue("PlusMinus", "±")
                                ResultFix.Sigma = PM & Format(Math.Sqrt(Sigma), "0.0")
                            Else
                                ResultFix.Sigma = "-"
                            End If

                            vUnit = "cps/mA"
                        End If
                End Select

                ' Takes the net counts in CorrectionROI1 (multiplied by the net counts in
                ' CorrectionROI2 for ROI12), maps them through A·x² + B·x + C and subtracts the
                ' result. For example, x = 2, A = 0.5, B = 2, C = 1 gives 2 + 4 + 1 = 7 subtracted
                ' from the counts.
                If CurveItem.CorrectionMode <> GroupCorrectionMode.None Then
                    Dim CorrectLow As Double
                    Dim CorrectHigh As Double

                    GetROI(CorrectLow, CorrectHigh, CurveItem.CorrectionROI1)
                    Dim Correction As Double = XRFEngine.CalcNetROI(CorrectLow, CorrectHigh)

                    If CurveItem.CorrectionMode = GroupCorrectionMode.ROI12 Then
                        GetROI(CorrectLow, CorrectHigh, CurveItem.CorrectionROI2)
                        Correction *= XRFEngine.CalcNetROI(CorrectLow, CorrectHigh)
                    End If

                    Correction = Correction * Correction * CDbl(CurveItem.CorrectionA) + Correction * CDbl(CurveItem.CorrectionB) + CDbl(CurveItem.CorrectionC)
                    vCounts = Val(vCounts) - Correction
                End If

                ' Divides the counts by the total or the background counts in ScatterROI. A mode
                ' other than Total or Background keeps Scatter at 1, which leaves the counts
                ' unchanged except for the scientific-notation format.
                If CurveItem.ScatterMode <> GroupScatterMode.None Then
                    Dim Scatter As Double = 1
                    Dim ScatterLow As Double
                    Dim ScatterHigh As Double
                    Dim ScatterNet As Double
                    Dim ScatterBG As Double

                    GetROI(ScatterLow, ScatterHigh, CurveItem.ScatterROI)
                    XRFEngine.CalcROI(ScatterNet, ScatterBG, ScatterLow, ScatterHigh)

                    Select Case CurveItem.ScatterMode
                        Case GroupScatterMode.Total
                            Scatter = ScatterNet + ScatterBG
                        Case GroupScatterMode.Background
                            Scatter = ScatterBG
                    End Select

                    ' A zero divisor writes an error text into the counts and skips the curve
                    ' step, so both Value and Weight of the row carry the error text.
                    If Scatter = 0 Then
                        vCounts = "!ScatterError!"
                        GoTo SetResult
                    End If

                    vCounts = Format(Val(vCounts) / Scatter, "0.0000E+00")
                End If

                vValue = vCounts

                Dim CurveA As Double = Val(CurveItem.CurveA)
                Dim CurveB As Double = Val(CurveItem.CurveB)
                Dim CurveC As Double = Val(CurveItem.CurveC)

                ' The curve is applied only when at least one coefficient is nonzero. With all
                ' three zero, the displayed value is 0 whatever the counts, while Weight still
                ' keeps the counts.
                If CurveA <> 0 Or CurveB <> 0 Or CurveC <> 0 Then
                    vValue = CurveItem.CalcCurve(CDbl(vCounts))

                    If CurveItem.CurveStyle <> "" Then vValue = Format(Val(vValue), CurveItem.CurveStyle)
                    If CurveItem.CurveUnit <> "" Then vUnit = CurveItem.CurveUnit
                    If CurveItem.CurveTitle <> "" Then ElementName = CurveItem.CurveTitle
                Else
                    vValue = 0

                    If CurveItem.CurveStyle <> "" Then vValue = Format(Val(vValue), CurveItem.CurveStyle)
                    If CurveItem.CurveUnit <> "" Then vUnit = CurveItem.CurveUnit
                    If CurveItem.CurveTitle <> "" Then ElementName = CurveItem.CurveTitle
                End If

SetResult:
                With ResultFix
                    .Name = CurveItem.Element
                    .Title = ElementName
                    .Color = CurveItem.Color
                    .Value = vValue
                    .Weight = vCounts
                    .Profile = CurveItem.PeakXRF.ToString
                    .Unit = vUnit
                    .Judge = JudgeValue
                    .Main = False
                    .Graph = True

                    ' Correct holds entries separated by ";", each "element,p1[,p2[,p3]]", matched
                    ' case-insensitively on the name. Two parts add p1, three give v·p1 + p2, and
                    ' four give v²·p1 + v·p2 + p3. For example, value 2 with "Fe,1.5,0.2" becomes
                    ' 3.2, formatted with PercentStyle.
                    If Trim(Correct) <> "" Then
                        Dim Lines = Split(Correct, ";")

                        For Each Line In Lines
                            Dim Part = Split(Line, ",")

                            If Trim(.Name.ToUpper) = Trim(Part(0).ToUpper) Then
                                Select Case Part.Length
                                    Case 2
                                        .Value = Format(Val(.Value) + CDbl(Part(1)), PercentStyle)
                                    Case 3
                                        .Value = Format(Val(.Value) * CDbl(Part(1)) + CDbl(Part(2)), PercentStyle)
                                    Case 4
                                        .Value = Format(Val(.Value) * Val(.Value) * CDbl(Part(1)) + CDbl(.Value) * CDbl(Part(2)) + CDbl(Part(3)), PercentStyle)
                                End Select
                            End If
                        Next
                    End If
                End With
            End If
        Next

        ' Identification runs on the peak values and is not affected by the curve rows built
        ' above.
        MakeIdentify(Lorbevio, Identify, Sample)

        ' The same Correct rules are applied to the peak rows still left in ResultList, formatted
        ' to four decimals here instead of PercentStyle.
        If Trim(Correct) <> "" Then
            Dim Lines = Split(Correct, ";")

            For Each Line In Lines
                Dim Part = Split(Line, ",")

                For Each Item In ResultList
                    If Trim(Item.Name.ToUpper) = Trim(Part(0).ToUpper) Then
                        Select Case Part.Length
                            Case 2
                                Item.Value = Format(Val(Item.Value) + CDbl(Part(1)), "0.0000")
                            Case 3
                                Item.Value = Format(Val(Item.Value) * CDbl(Part(1)) + CDbl(Part(2)), "0.0000")
                            Case 4
                                Item.Value = Format(Val(Item.Value) * Val(Item.Value) * CDbl(Part(1)) + CDbl(Item.Value) * CDbl(Part(2)) + CDbl(Part(3)), "0.0000")
                        End Select
                    End If
                Next
            Next
        End If

        ' Each name in the comma-separated list takes its peak row, multiplies the value by 10000
        ' (0.05 becomes 500) and marks it ppm. A name with no peak row gets an "ND" row, so every
        ' listed name appears.
        If PPMElement <> "" Then
            Dim Elements = Split(PPMElement, ",")

            For Each PPMName In Elements
                For Each Item In ResultList
                    If Item.Name = PPMName Then
                        Item.Main = False
                        Item.Value = Format(Val(Item.Value) * 10000, PPMStyle)
                        Item.Unit = "ppm"
                        Result.Add(Item)
                        ResultList.Remove(Item)
                        ' Leaving both loops right after Remove keeps the enumeration valid and
                        ' skips the ND row for an element that was found.
                        GoTo NextPPM
                    End If
                Next

                Dim NDValue As New cResultValue
                NDValue.Main = False
                NDValue.Name = PPMName
                NDValue.Title = PPMName
                NDValue.Value = "ND"
                NDValue.Unit = "ppm"
                Result.Add(NDValue)
NextPPM:
            Next
        End If

        ' When percent elements are listed, only those peaks that were found are added, and
        ' missing ones are silently left out. When the list is empty, a fresh Main row is created
        ' for every peak, and only these rows appear in ListResult2.
        If PercentElement <> "" Then
            Dim Elements = Split(PercentElement, ",")

            For Each PercentName In Elements
                For Each Item In ResultList
                    If Item.Name = PercentName Then
                        Item.Value = Format(Val(Item.Value), PercentStyle)
                        Result.Add(Item)
                        ResultList.Remove(Item)
                        Exit For
                    End If
                Next
            Next
        Else
            For Each Peak In Lorbevio.Peak
                Dim PeakValue As New cResultValue(Peak, Lorbevio)
                PeakValue.Value = Format(Val(PeakValue.Value), PercentStyle)
                Result.Add(PeakValue)
                PeakValue.Main = True
            Next
        End If

        ' Range judging applies only to non-Main rows whose name matches a Range element. For
        ' example, with low 1, high 5 and value 6, the row gets Judge 2 and JudgeStandard ">5",
        ' and the overall Judge becomes False. A value inside the range with a numeric high limit
        ' shows that high limit as its standard.
        For Each Item In Result
            For Each RangeItem In Range
                If Item.Name = RangeItem.Element And Not Item.Main Then
                    Item.Print = RangeItem.Print

                    If IsNumeric(RangeItem.RangeLow) Or IsNumeric(RangeItem.RangeHigh) Then
                        Item.Judge = 0

                        If Judge = Boolean3.Null Then Judge = Boolean3.True

                        If IsNumeric(RangeItem.RangeLow) Then
                            If Val(RangeItem.RangeLow) > Val(Item.Value) Then
                                Item.Judge = -2
                                Judge = Boolean3.False
                                Item.JudgeStandard = "<" & RangeItem.RangeLow
                            End If
                        End If

                        If IsNumeric(RangeItem.RangeHigh) Then
                            If Val(RangeItem.RangeHigh) < Val(Item.Value) Then
                                Item.Judge = 2
                                Judge = Boolean3.False
                                Item.JudgeStandard = ">" & RangeItem.RangeHigh
                            End If

                            If Item.Judge = 0 Then Item.JudgeStandard = RangeItem.RangeHigh
                        End If
                    End If

                    ' The ND replacement runs after judging, so the limits are compared with the
                    ' numeric value. Any value at or below RangeND becomes the ND text, followed
                    ' by "(<limit)" unless the NDComment special value is False.
                    If IsNumeric(RangeItem.RangeND) Then
                        If Val(Item.Value) <= Val(RangeItem.RangeND) Then
                            Dim NDText = Common2.GetSpecialValue("NDText", "ND")
                            Dim NDComment As Boolean = CBool(Common2.GetSpecialValue("NDComment", "True"))

                            Item.Value = NDText

                            If NDComment Then
                                Item.Value &= "(<" & RangeItem.RangeND & ")"
                            End If
                        End If
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Reads the first ";"-separated entry as "low,high". For example, "1.2,3.4;9,10" gives 1.2 and
    ''' 3.4. Empty text leaves both ByRef values unchanged, so callers get whatever the variables
    ''' already held.
    ''' </summary>
    Public Sub GetROI(ByRef Low As Double, ByRef High As Double, Text As String)
        If Text <> "" Then
            Dim Line() = Split(Text, ";")
            Dim ROI() = Split(Line(0), ",")

            Low = Val(ROI(0))
            High = Val(ROI(1))
        End If
    End Sub


    ''' <summary>
    ''' Each non-blank line of the identification file that does not start with an apostrophe is a
    ''' candidate name followed by triples of element, low and high. A candidate is kept only if
    ''' every non-blank element is among the peaks and inside its window. Its score is the sum of
    ''' squared distances from the window midpoints, so for a window of 1 to 3 and a value of 2.5
    ''' the score adds 0.25. Lower scores rank first.
    ''' </summary>
    Public Sub MakeIdentify(Lorbevio As cSpectrum, Recipe As String, Sample As cSample)
        Identify2 = ""
        IdentifyList.Clear()

        If Recipe <> "" Then
            ' CntCh widens every window on both sides. It is fixed at 0 here, so the windows are
            ' used exactly as written.
            Dim CntCh As Double = 0

            Dim List1 = New List(Of String)
            Dim List2 = New List(Of String)
            Dim List3 = New List(Of Double)

            Dim Path = Basic.GetSystemPath(Recipe & cResultIdentify.Extension)

            Using Text = New cFile(Path, OpenMode.Input, False)
                For Each Line In Text
                    Dim Line2 = Trim(Line)

                    If Line2 <> "" And Left(Line2, 1) <> "'" Then
                        Dim Line3 = mTool.TrimDimText(Split(Line2, ","))

                        Dim Result = ""
                        Dim Score As Double = 0

                        For i = 1 To Line3.Count - 1 Step 3
                            If Trim(Line3(i)) <> "" Then
                                ' A missing peak list, an element absent from the peaks or a value
                                ' outside its window all jump to NextLine, which drops the whole
                                ' candidate line without adding it to the lists.
                                If IsNothing(Lorbevio.Peak) Then GoTo NextLine

                                For j = 0 To Lorbevio.Peak.Count - 1
                                    If Lorbevio.Peak(j).Name = Trim(Line3(i)) Then
                                        If CDbl(Line3(i + 1)) - CntCh <= CDbl(Lorbevio.Peak(j).Value) And CDbl(Lorbevio.Peak(j).Value) <= CDbl(Line3(i + 2)) + CntCh Then
                                            Score += ((Val(Line3(i + 1)) + Val(Line3(i + 2))) / 2 - Lorbevio.Peak(j).Value) ^ 2

                                            Result &= Lorbevio.Peak(j).Name & ":" & _
                                                (Line3(i + 1) - CntCh) & "<=" & _
                                                Format(Val(Lorbevio.Peak(j).Value), "0.00") & "<=" & _
                                                (Line3(i + 2) + CntCh) & " "
                                            GoTo NextPeak
                                        End If

                                        GoTo NextLine
                                    End If
                                Next

                                GoTo NextLine
NextPeak:
                            End If
                        Next

                        List1.Add(Line3(0))
                        List2.Add(Result)
                        List3.Add(Score)
                    End If
NextLine:
                Next
            End Using

            ' Selection sort by ascending score. The name, text and score lists are swapped
            ' together so their entries stay aligned.
            For cnt1 = 0 To List3.Count - 1
                Dim Min = List3(cnt1)
                Dim MinN = cnt1

                For cnt2 = cnt1 + 1 To List3.Count - 1
                    If Min > List3(cnt2) Then
                        Min = List3(cnt2)
                        MinN = cnt2
                    End If
                Next

                Basic.Swap(List2(cnt1), List2(MinN))
                Basic.Swap(List3(cnt1), List3(MinN))
                Basic.Swap(List1(cnt1), List1(MinN))
            Next

            If List1.Count <> 0 Then
                IdentifyList.Clear()

                For cnt = 0 To List1.Count - 1
                    Dim IdentifyResult = New cResultIdentify()

                    IdentifyResult.Identify = List1(cnt)
                    IdentifyResult.Judge = List2(cnt)
                    IdentifyResult.Score = Format(List3(cnt), "0.00E00")

                    IdentifyList.Add(IdentifyResult)
                Next

                ' Identify2 was cleared at the start, so it always becomes the lowest-scoring
                ' candidate whenever at least one candidate survived.
                If Identify2 = "" Then Identify2 = List1(0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keeps asking until the user cancels with an empty name, which returns "", or enters a name
    ''' with no existing recipe file. For a new name, it saves a default recipe under that name,
    ''' creates the matching Group data folder and returns the name.
    ''' </summary>
    Public Shared Function CreateGroup() As String
        Do
            Dim Name = Basic.InputBox2(Resource.msg.InputGroupName, Resource.msg.CreateGroup, Nothing)

            If Name = "" Then Return ""

            Dim Path = Basic.RecipePath(Name & Extension)

            If File.Exists(Path) Then
                Basic.MsgBox(Resource.msg.ErrorGroupName, MsgBoxStyle.OkOnly, Resource.msg.CreateGroup)
            Else
                Dim Recipe As New cResult

                Recipe.SaveRecipe(Name)

                Basic.CreateDirectory(mTool.DataPath("Group\" & Name), True)

                Return Name
            End If
        Loop While True

        Return ""
    End Function

    ''' <summary>
    ''' Lists the recipe base names with the group extension, leaving out any that start with "_".
    ''' </summary>
    Public Shared Function GetGroup() As String()
        Dim Files() = Directory.GetFiles(Basic.RecipePath(""), "*" & Extension)
        Dim List As New List(Of String)

        For cnt = 0 To Files.Length - 1
            Dim Name = IO.Path.GetFileNameWithoutExtension(Files(cnt))

            If Left(Name, 1) <> "_" Then List.Add(Name)
        Next

        Return mTool.ListToString(List)
    End Function
End Class
