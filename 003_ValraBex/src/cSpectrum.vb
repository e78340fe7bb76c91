' Holds the data behind an XRF/XRD spectrum document, together with the small serializable records
' for identification results, reported values, calibration curves and concentration ranges.
' cSpectrum keeps ordered lists of XRF and XRD entries and renumbers them as "XRF1", "XRF2"… or
' "XRD1"… whenever entries are added or removed, then rebuilds. The analysis runs in a fixed
' order. Execute creates one engine per XRF entry that has raw data and runs the element
' calculation until it is no longer busy. ResultExecute then writes each engine back to its entry,
' computes peaks and certification, and updates the display. Recipes reuse the same XML format:
' SaveRecipe writes a cleaned clone, and LoadRecipe merges analysis settings into the current
' entries by index.
Option Strict Off
Option Explicit On

Imports System.Xml.Serialization

Public Class cResultIdentify
    Public Identify As String
    Public Judge As String
    Public Score As String
    ''' <summary>
    ''' Shared, so every instance reads and writes the same extension value.
    ''' </summary>
    Public Shared Extension As String = ".identify"
End Class

Public Class cResultValue
    Public Name As String
    Public Title As String
    Public Value As String
    Public Unit As String
    Public Profile As String
    Public Print As Boolean = True
    Public Weight As String
    Public Color As String
    Public Range1 As Integer
    Public Range2 As Integer
    Public Fitting As New List(Of Double)
    Public Background As New List(Of Double)
    Public Net As String
    Public BG As String
    Public Main As Boolean = True
    Public Graph As Boolean
    Public Sigma As String
    ''' <summary>
    ''' The default of 3 means no judgement. MakeJudge then returns an empty string and ColorJudge
    ''' returns black; 0 gives "OK" in black, and any other value gives "NG" in red.
    ''' </summary>
    Public Judge As Integer = 3
    Public JudgeStandard As String

    ''' <summary>
    ''' XmlSerializer needs this parameterless constructor to create instances when loading.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Finds the XRF entry whose Name equals Result.Profile and converts that element's energy
    ''' window to a channel range. It then copies the fitted line and background for each channel in
    ''' the range, inclusive. For example, channels 100 to 104 add five values to each list. If two
    ''' entries share the name, both append to the same lists.
    ''' </summary>
    Public Sub New(Result As cPeakXRF, Lorbevio As cSpectrum)
        Dim Low, High As Double

        For Each Data As cXRF In Lorbevio.XRF
            If Result.Profile = Data.Name Then
                Profile = Data.Name

                Dim Engine As cXRFEngine = Data.Engine

                ' CInt on a Double rounds to the nearest integer, with halves going to the even
                ' one, so an energy that falls between channels maps to the closer channel.
                Engine.CalcRange(Low, High, mSpectrum.Element.AtomData2(Result.Name))
                Range1 = CInt(Engine.EnergyToChannel(Low))
                Range2 = CInt(Engine.EnergyToChannel(High))

                Dim Atom As cFPAtom = Nothing

                ' Exit For leaves Atom on the engine atom whose index matches the result's
                ' element.
                For Each Atom In Engine.Atom
                    If Atom.AtomIndex = mAtom.AtomData(Result.Name).Index Then
                        Exit For
                    End If
                Next
                For i = Range1 To Range2
                    Fitting.Add(Atom.LineData(i))
                    Background.Add(Engine.Background(i))
                Next
            End If
        Next
        ' These fields are set even when no XRF entry matched. In that case Range1 and Range2 stay
        ' 0 and both lists stay empty. Value and Weight both receive Result.Value.
        Me.Title = Result.Title
        Me.Name = Result.Title
        Me.Value = Result.Value
        Me.Weight = Result.Value
        Me.Unit = Result.Unit
    End Sub

    Public Function MakeJudge() As String
        If Judge = 3 Then
            Return ""
        End If
        ' IIf returns Object, and Option Strict Off lets it convert to String implicitly.
        Return IIf(Judge = 0, "OK", "NG")
    End Function

    Public Function ColorJudge() As cColor
        Return IIf(Judge = 0 Or Judge = 3, basColor.ColorBlack, basColor.ColorRed)
    End Function
End Class

''' <summary>
''' Holds one element's calibration curve settings. The Visible* methods say which fields apply
''' under the current modes. Each Check* method validates its field only when it is visible and
''' returns Nothing otherwise, so hidden fields never produce a message.
''' </summary>
Public Class cResultCurve
    Public Element As String
    Public PeakXRF As GroupXRF
    Public PeakMode As GroupCurveMode
    Public PeakROI As String
    Public BGMode As GroupBGMode
    Public Color As String
    Public CurveA As String
    Public CurveB As String
    Public CurveC As String
    Public CurveTitle As String
    Public CurveStyle As String = "0"
    Public CurveUnit As String = "ppm"
    Public ScatterMode As GroupScatterMode
    Public ScatterROI As String
    Public CorrectionMode As GroupCorrectionMode
    Public CorrectionROI1 As String
    Public CorrectionROI2 As String
    Public CorrectionA As String
    Public CorrectionB As String
    Public CorrectionC As String

    Public Function CheckElement() As String
        Return mSetup.CheckString(Element, False)
    End Function

    ''' <summary>
    ''' Maps stored keys to display labels. Each call builds a new dictionary, so callers can change
    ''' it freely.
    ''' </summary>
    Public Function TablePeakMode() As Dictionary(Of String, String)
        Dim Temp As New Dictionary(Of String, String)

        Temp.Add("ROI", "ROI")
        Temp.Add("Ka", "ROI-Ka")
        Temp.Add("Kb", "ROI-Kb")
        Temp.Add("La", "ROI-La")
        Temp.Add("Lb", "ROI-Lb")
        Temp.Add("Net", "Net")
        Temp.Add("FP", "%(FP)")
        Return Temp
    End Function

    Public Function TablePeakXRF() As Dictionary(Of String, String)
        Dim Temp As New Dictionary(Of String, String)

        Temp.Add("XRF1", "XRF1")
        Temp.Add("XRF2", "XRF2")
        Temp.Add("XRF3", "XRF3")
        Temp.Add("XRF4", "XRF4")
        Return Temp
    End Function

    Public Function TableBGMode() As Dictionary(Of String, String)
        Dim Temp As New Dictionary(Of String, String)

        Temp.Add("Normal", "Normal")
        Temp.Add("Line1", "Line1")
        Temp.Add("Line3", "Line3")
        Temp.Add("Line5", "Line5")
        Temp.Add("Line7", "Line7")
        Temp.Add("Line9", "Line9")
        Temp.Add("None", "None")
        Return Temp
    End Function

    ''' <summary>
    ''' Background mode applies to ROI and the four single-line modes, but not to Net or FP.
    ''' </summary>
    Public Function VisibleBGMode() As Boolean
        Select Case PeakMode
            Case GroupCurveMode.ROI, GroupCurveMode.Ka, GroupCurveMode.Kb, GroupCurveMode.La, GroupCurveMode.Lb
                Return True
            Case Else
                Return False
        End Select
    End Function

    Public Function TableScatterMode() As Dictionary(Of String, String)
        Dim Temp As New Dictionary(Of String, String)

        Temp.Add("None", "None")
        Temp.Add("BG", "BG")
        Temp.Add("NetBG", "NetBG")
        Return Temp
    End Function

    Public Function TableCorrectionMode() As Dictionary(Of String, String)
        Dim Temp As New Dictionary(Of String, String)

        Temp.Add("None", "None")
        Temp.Add("ROI1", "ROI1")
        Temp.Add("ROI12", "ROI12")
        Return Temp
    End Function

    Public Function VisiblePeakROI() As Boolean
        Return PeakMode = GroupCurveMode.ROI
    End Function

    ''' <summary>
    ''' Passes PeakROI to the supplied delegate and returns whatever string it produces.
    ''' </summary>
    Public Function ActionPeakROI(Action As InputAction) As String
        Return Action.Invoke(PeakROI)
    End Function

    Public Function CheckPeakROI() As String
        If VisiblePeakROI() Then
            Return mSetup.CheckString(PeakROI, False)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Unlike VisibleBGMode, this is true only for the plain ROI mode.
    ''' </summary>
    Public Function VisiblePeakBGMode() As Boolean
        Return PeakMode = GroupCurveMode.ROI
    End Function

    Public Function VisibleScatterROI() As Boolean
        Return ScatterMode <> GroupScatterMode.None
    End Function

    Public Function CheckScatterROI() As String
        If VisibleScatterROI() Then
            Return mSetup.CheckString(ScatterROI, False)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' ROI1 is needed by both ROI1 and ROI12, while ROI2 is needed only by ROI12.
    ''' </summary>
    Public Function VisibleCorrectionROI1() As Boolean
        Return CorrectionMode <> GroupCorrectionMode.None
    End Function

    Public Function CheckCorrectionROI1() As String
        If VisibleCorrectionROI1() Then
            Return mSetup.CheckString(CorrectionROI1, False)
        Else
            Return Nothing
        End If
    End Function

    Public Function VisibleCorrectionROI2() As Boolean
        Return CorrectionMode = GroupCorrectionMode.ROI12
    End Function

    Public Function CheckCorrectionROI2() As String
        If VisibleCorrectionROI2() Then
            Return mSetup.CheckString(CorrectionROI2, False)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' All three correction coefficients apply for any mode other than None.
    ''' </summary>
    Public Function VisibleCorrectionA() As Boolean
        Return CorrectionMode <> GroupCorrectionMode.None
    End Function
    Public Function VisibleCorrectionB() As Boolean
        Return CorrectionMode <> GroupCorrectionMode.None
    End Function
    Public Function VisibleCorrectionC() As Boolean
        Return CorrectionMode <> GroupCorrectionMode.None
    End Function

    ''' <summary>
    ''' Evaluates A·x² + B·x + C. Val reads the leading number of each string and gives 0 when there
    ''' is none. Negative results are clamped to 0. For example, with A="0", B="2" and C="-5", x=2
    ''' gives -1, which becomes 0, and x=4 gives 3.
    ''' </summary>
    Public Function CalcCurve(value As Double) As Double
        value = Val(CurveA) * value * value + Val(CurveB) * value + Val(CurveC)
        Return Math.Max(0, value)
    End Function
End Class

''' <summary>
''' Per-element low, high and not-detected limits; all three are validated with the same CheckNumber
''' arguments.
''' </summary>
Public Class cResultRange
    Public Element As String
    Public RangeLow As String
    Public RangeHigh As String
    Public RangeND As String
    Public Print As Boolean = True

    Public Function CheckElement() As String
        Return mSetup.CheckString(Element, False)
    End Function

    Public Function CheckRangeLow() As String
        Return mSetup.CheckNumber(RangeLow, "", 0, Double.NaN, True)
    End Function
    Public Function CheckRangeHigh() As String
        Return mSetup.CheckNumber(RangeHigh, "", 0, Double.NaN, True)
    End Function
    Public Function CheckRangeND() As String
        Return mSetup.CheckNumber(RangeND, "", 0, Double.NaN, True)
    End Function

End Class

''' <summary>
''' Measurement document; persistence and the Path, Build, Update and Check base behaviour come from
''' cData.
''' </summary>
Public Class cSpectrum
    Inherits cData

    Public Comment As String
    Public Recipe As String
    Public Control As String
    Public Machine As String
    Public Balance As String
    Public Curve As String
    Public Correct As String
    Public Certify As String
    ''' <summary>
    ''' XmlIgnore keeps these lists out of XML serialization. Peak is filled by cPeakXRF.Execute
    ''' during ResultExecute.
    ''' </summary>
    <XmlIgnore()> Public Peak As New List(Of cPeakXRF)
    <XmlIgnore()> Public XRF As New List(Of cXRF)
    Public XRD As New List(Of cXRD)

    Public Shared Extension As String = ".spectrum"
    Public Shared RecipeExtension As String = ".jalratoRecipe"

    Sub CheckMeasure(Progress As cProgressXRD)
        For Each Data As cXRD In XRD
            Data.CheckMeasure(Progress)
        Next
    End Sub

    ''' <summary>
    ''' Stops at the first entry for which MeasureXRD returns True and reports True. It returns
    ''' False when none do, including when the list is empty.
    ''' </summary>
    Public Function ActionMeasure(progress As cProgressXRD) As Boolean
        For Each Data As cXRD In XRD
            If progress.MeasureXRD(Data, progress) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' The new measure goes to XRD(0), which is the entry just added only when the list was empty
    ''' beforehand.
    ''' </summary>
    Public Sub SingleXRD()
        XRD.Add(New cXRD)
        XRD(0).Measure.Add(New cMeasureXRD)
        RenameXRD()
    End Sub

    Public Sub New()
        MyBase.New(mTool.DataPath("*" & Extension))
    End Sub

    ''' <summary>
    ''' Renumbers the XRF names just before writing, as RenameXRF does, but without triggering a
    ''' Build.
    ''' </summary>
    Public Overrides Sub Save(Path As String)
        For i = 0 To XRF.Count - 1
            XRF(i).Name = "XRF" & (i + 1)
        Next
        MyBase.Save(Path)
    End Sub

    ''' <summary>
    ''' The deserialized object does not carry its file location, so Path is set to the file it was
    ''' read from.
    ''' </summary>
    Shared Function Load3(Path As String) As cSpectrum
        Dim Data As cSpectrum = mCore.LoadXML(Path, GetType(cSpectrum))
        Data.Path = Path
        Return Data
    End Function

    Public Event DrawXRFEvent(Canvas As cCanvas, Graph As cGraph, XRF As cXRF)

    Public Sub DrawXRF(Canvas As cCanvas, Graph As cGraph, XRF As cXRF)
        RaiseEvent DrawXRFEvent(Canvas, Graph, XRF)
    End Sub

    ''' <summary>
    ''' Pairs entries by index, so Data needs at least as many XRF entries as this spectrum.
    ''' </summary>
    Public Sub AddLorbevio(Data As cSpectrum)
        For i = 0 To XRF.Count - 1
            XRF(i).AddXRF(Data.XRF(i))
        Next
    End Sub

    Overridable Sub CalcBuild()
        For Each Data As cXRF In XRF
            Data.CalcBuild()
        Next
        For Each Item In XRD
            Item.CalcBuild()
        Next
    End Sub

    ''' <summary>
    ''' Returns the first message found, checking in this order: the base class, both lists empty,
    ''' each XRF entry, then each XRD entry. Nothing means every check passed.
    ''' </summary>
    Public Overrides Function Check() As String
        Dim Text As String

        Text = MyBase.Check()
        If isObject(Text) Then
            Return Text
        End If
        If ListCount(Me.XRF) = 0 And ListCount(Me.XRD) = 0 Then
            Return Resource.msg.errNothingTab
        End If
        For Each Data As cXRF In XRF
            Text = Data.Check()
            If isObject(Text) Then
                Return Text
            End If
        Next
        For Each Data As cXRD In XRD
            Text = Data.Check()
            If isObject(Text) Then
                Return Text
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Recreates the list if ClearXRF set it to Nothing. After the rename, a third entry becomes
    ''' "XRF3".
    ''' </summary>
    Public Function AddXRF() As cXRF
        If IsNothing(XRF) Then
            XRF = New List(Of cXRF)
        End If

        Dim Data As New cXRF

        XRF.Add(Data)
        RenameXRF()
        Return Data
    End Function

    ''' <summary>
    ''' Matches by reference, not by value. Renaming and rebuilding happen even when the entry is
    ''' not found.
    ''' </summary>
    Public Sub DeleteXRF(XRF As cXRF)
        With Me
            For i = 0 To .XRF.Count - 1
                If .XRF(i) Is XRF Then
                    .XRF.Remove(XRF)
                    Exit For
                End If
            Next
        End With
        RenameXRF()
    End Sub

    Public Sub RenameXRF()
        Dim i As Integer

        For Each Data As cXRF In XRF
            i += 1
            Data.Name = "XRF" & i
        Next
        Build()
    End Sub

    ''' <summary>
    ''' Removes entries one at a time, and each removal renames and rebuilds; then the list itself
    ''' is set to Nothing. AddXRF, Build and LoadRecipe test for Nothing before using it.
    ''' </summary>
    Public Sub ClearXRF()
        If isObject(XRF) Then
            Do While XRF.Count
                DeleteXRF(XRF(0))
            Loop
            XRF = Nothing
        End If
    End Sub

    Public Sub RenameXRD()
        Dim i As Integer

        For Each Data As cXRD In XRD
            i += 1
            Data.Name = "XRD" & i
        Next
        Build()
    End Sub

    ''' <summary>
    ''' Waits by polling Busy and pumping UI messages with DoEvents, so UI events can run, and
    ''' re-enter this object, before the results are applied.
    ''' </summary>
    Public Sub Execute()
        Dim Element As cXRFElement = NewElement()
        Dim Engine() As cXRFEngine = NewEngine()

        Element.Execute(Engine, Balance)
        While Element.Busy
            Application.DoEvents()
        End While
        ResultExecute(Element, Engine)
    End Sub

    Public Function NewElement() As cXRFElement
        Dim Element As New cXRFElement(ProgramPath(""), "")

        Element.Correct = Correct
        Return Element
    End Function

    ''' <summary>
    ''' Makes two passes: the first counts entries with raw data and sizes the array, and the second
    ''' fills it in list order. For example, if XRF1 and XRF3 have data and XRF2 does not, the
    ''' result is a two-element array {XRF1 engine, XRF3 engine}. With no data, ReDim Temp(-1) gives
    ''' an empty array.
    ''' </summary>
    Public Function NewEngine() As cXRFEngine()
        Dim Count As Integer
        Dim Temp() As cXRFEngine

        For i = 0 To XRF.Count - 1
            ' Under Option Strict Off, a nonzero Count counts as True.
            If XRF(i).Raw.Count Then
                Count += 1
            End If
        Next
        ReDim Temp(Count - 1)
        Count = 0
        For i = 0 To XRF.Count - 1
            If XRF(i).Raw.Count Then
                Temp(Count) = XRF(i).NewEngine()
                Count += 1
            End If
        Next
        Return Temp
    End Function

    Public Sub ResultExecute(Element As cXRFElement, Engine() As cXRFEngine)
        ' Each engine is written back into the next XRF entry holding raw data, so engines must be
        ' in the same order as those entries. Peak
        ' values are then computed, then certification, then the display update, in that order.
        Dim j As Integer
        For i = 0 To XRF.Count - 1
            ' The j bound stops assigning once the engines run out, so later entries with raw data
            ' keep their previous results.
            If j < Engine.Count AndAlso XRF(i).Raw.Count Then
                XRF(i).ResultEngine(Engine(j))
                j += 1
            End If
        Next
        cPeakXRF.Execute(Me)
        cPeakXRF.MakeCertify(Me)
        Update()
    End Sub

    ''' <summary>
    ''' Rebuilds the base first, then each XRF entry (item and engine, given this spectrum), then
    ''' each XRD entry. Lists set to Nothing are skipped.
    ''' </summary>
    Public Overrides Sub Build()
        MyBase.Build()
        If isObject(XRF) Then
            For Each Data As cXRF In XRF
                Data.Build()
                Data.BuildEngine(Me)
            Next
        End If
        If isObject(XRD) Then
            For Each Data As cXRD In XRD
                Data.Build()
            Next
        End If
    End Sub

    Public Overrides Sub Update()
        MyBase.Update()
        For Each Data As cXRF In XRF
            Data.Update()
        Next
    End Sub

    ''' <summary>
    ''' Takes the recipe name from the file name, so "steel.jalratoRecipe" gives "steel", and copies
    ''' Balance and Curve. At indexes this spectrum already has, only Analysis is copied, which
    ''' keeps the measured data. Extra entries are moved across whole, and the source slot is
    ''' cleared so only this spectrum refers to them.
    ''' </summary>
    Overridable Sub LoadRecipe(Path As String)
        Dim Source As cSpectrum = Load3(Path)

        With Source
            Recipe = System.IO.Path.GetFileNameWithoutExtension(Path)
            Balance = .Balance
            Curve = .Curve

            If IsNothing(XRF) Then
                XRF = New List(Of cXRF)
            End If
            For i = 0 To .XRF.Count - 1
                If i < XRF.Count Then
                    XRF(i).Analysis = .XRF(i).Analysis
                Else
                    XRF.Add(.XRF(i))
                    .XRF(i) = Nothing
                End If
            Next
        End With
        Build()
    End Sub

    ''' <summary>
    ''' Every change is made to the clone: Control and peaks are stripped and each XRF entry is
    ''' reduced to recipe form. The current spectrum keeps its data.
    ''' </summary>
    Overridable Sub SaveRecipe(Path As String)
        Dim Data As cSpectrum = TryCast(Me.Clone, cSpectrum)

        Data.Control = Nothing
        Data.Peak.Clear()

        For Each Item In Data.XRF
            Item.MakeRecipe()
        Next

        Data.Save(Path)
        Data = Nothing
    End Sub

    ''' <summary>測定済みのデータから計算する</summary>
    Public Sub Make()
        For Each Data As cXRF In XRF
            Data.Make()
        Next
    End Sub

    ''' <summary>
    ''' Applies only when Text begins with the given label; the trimmed remainder is then assigned.
    ''' With DateFlag set, "dd/mm/yyyy hh:mm" is reordered to "yyyy/mm/dd hh:mm", but only when the
    ''' year part has four characters.
    ''' </summary>
    Private Sub SetLegacy(Text As String, ByRef Access As String, Name As String, DateFlag As Boolean)
        If Left(Text, Len(Name)) = Name Then
            Text = Trim(Mid(Text, Len(Name) + 1))
            If DateFlag Then
                Dim Data1 = Split(Text, " ")
                Dim Data2 = Split(Data1(0), "/")
                If Len(Data2(2)) = 4 Then
                    Text = Data2(2) & "/" & Data2(1) & "/" & Data2(0) & " " & Data1(1)
                End If
            End If
            Access = Text
        End If
    End Sub

    ''' <summary>
    ''' Builds and returns a new spectrum; the instance it is called on is not changed. It reads the
    ''' comment from the ".txt" file beside the input, loads the spectrum and system calibration
    ''' into a single XRF entry, computes it, and rebuilds.
    ''' </summary>
    Public Function EDFLoad(Path As String) As cSpectrum
        Dim Data As New cSpectrum

        With Data
            Using Source As New cFile(System.IO.Path.ChangeExtension(Path, ".txt"), OpenMode.Input, False)
                .Machine = "EDF01"
                For Each Text As String In Source
                    ' Only lines that start with the comment label set Comment.
                    .SetLegacy(Text, .Comment, "コメント", False)
                Next
            End Using

            'リクエストデータの読み込み
            Using Request As New cFile(System.IO.Path.ChangeExtension(Path, ".xml"), OpenMode.Input, True)
                For Each Line In Request
                    Dim Text As String = Trim(Line)
                    Dim Index As Integer = InStr(Text, ">")
                    Dim Tag As String

                    If Index <> -1 Then
                        Tag = Left(Text, Index)
                        Text = Mid(Text, Index + 1)
                        Index = InStr(Text, "<")
                        If Index Then
                            Text = Left(Text, Index - 1)
                        End If
                    End If
                Next
            End Using

            'スペクトルの読み込み
            .AddXRF()
            ' The new spectrum starts with an empty XRF list, so XRF(0) is the entry AddXRF just
            ' created.
            .XRF(0).CSVLoad(Path, Data)
            .XRF(0).GetSystemCalibrate(Data)
            .Make()
            ' "sample.csv" becomes "sample.spectrum", in the same folder as the source.
            .Path = System.IO.Path.ChangeExtension(Path, Extension)
            .Build()
        End With
        Return Data
    End Function

End Class
