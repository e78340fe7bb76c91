' Provides the analysis window for one spectrum data set, with a sample tab, one tab per XRF and
' XRD measurement, and a set of actions that mostly work in batch over folders of spectrum files.
' The constructor keeps the cDataSPC it receives and that data set's current cSpectrum, and every
' handler reads or replaces one of these two references. Interactive handlers validate, run
' DataSPC.Execute or Execute8 and refresh the controls. Batch handlers walk a folder, load each
' file with cDataSPC.Load3, process it, and gather results into CSV reports that are then opened
' with the shell. Analysis4 fills a list of cElementItem rows, and Excel turns that list into one
' summary CSV.
Imports System.IO
Imports System.Threading.Thread
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports System.Runtime.InteropServices
Imports Ionic.Zip
Imports ValraBex.Print
Imports eXMLS
Imports mEXM
Imports mSpectrum
Imports mAtom '20130611

''' <summary>
''' A frame derived from cFrame; the base constructor gets the frame key "FrameSPC" and its caption,
''' and this class adds the tabs, command bar and tool menu on top of that.
''' </summary>
Public Class cFrameSPC
    Inherits cFrame
    ''' <summary>
    ''' The data set this frame was built for; Execute, Execute8, LoadRecipe, EDFLoad and Build are
    ''' all called on it.
    ''' </summary>
    Public DataSPC As cDataSPC
    ''' <summary>
    ''' Taken from DataSPC.Spectrum once, at construction. Handlers that replace DataSPC.Spectrum,
    ''' such as the EDF and DAT loaders, do not reassign this field, and NextDataButton reassigns
    ''' only this field, so the two can refer to different spectra afterwards.
    ''' </summary>
    Public Spectrum As cSpectrum

    ''' <summary>
    ''' Declared WithEvents so that the Handles clauses below can bind each cAction's Action, Click
    ''' or Update event to its handler.
    ''' </summary>
    Public WithEvents StartButton As cAction
    Public WithEvents NextDataButton As cAction
    Public WithEvents NextData2Button As cAction
    Public WithEvents NextData3Button As cAction
    Public WithEvents RecipeButton As cAction
    Public WithEvents SaveRecipeButton As cAction
    Public WithEvents LoadRecipeButton As cAction
    Public WithEvents PreviewButton As cAction
    Public WithEvents LoadXRDCSVButton As cAction
    Public WithEvents EDFLoadButton As cAction
    Public WithEvents DATLoadButton As cAction
    Public WithEvents RawSaveButton As cAction
    Public WithEvents AddXRFButton As cAction
    Public WithEvents AutoAnalysisButton As cAction
    Public WithEvents AutoAnalysisButton2 As cAction
    Public WithEvents AutoCalibrationButton As cAction
    Public WithEvents AutoSetCalibrationButton As cAction
    Public WithEvents AutoMakeRecipeButton As cAction
    Public WithEvents AutoResultCorrectButton As cAction
    Public WithEvents AutoPileButton As cAction
    Public WithEvents AutoConvButton As cAction
    Public WithEvents AutoCurveButton As cAction
    Public WithEvents AutoZipButton As cAction
    Public WithEvents AutoAnalysisButton3 As cAction
    Public WithEvents AutoAnalysisButton4 As cAction
    Public WithEvents AutoAnalysisButton5 As cAction
    Public WithEvents AutoAnalysisButton6 As cAction
    Public WithEvents AutoAnalysisButton7 As cAction
    ''' <summary>
    ''' Creates every action before the data set is stored, then sets which actions are active,
    ''' fills the tool menu, builds the tabs and finally refreshes the profile. The tab and menu
    ''' code reads Me.DataSPC, so the assignment on the line after the actions must come before it.
    ''' </summary>
    Public Sub New(ByVal DataSPC As cDataSPC)
        MyBase.New(Nothing, "FrameSPC", "通常解析", 500, 500)
        'スタート
        StartButton = New cAction(New cAccess(Basic.MsgX("解析", "Analysis"), Resource.img.Start, Basic.MsgX("解析計算を行います。"),,,,,,, True, True, True, AccessType.String), Nothing, True,)
        '次データ
        NextDataButton = New cAction(New cAccess(Basic.MsgX("次データ", "Next Data"), Resource.img.Start, Basic.MsgX("次のデータを表示します。"),,,,,,, True, False, False, AccessType.String), Nothing, True,)
        ' NextData2Button and NextData3Button get the same caption and tooltip. Their cAccess
        ' arguments differ only in the second of the three trailing booleans.
        NextData2Button = New cAction(New cAccess(Basic.MsgX("保存次", "Save Next"), Resource.img.Start, Basic.MsgX("このデータを保存してから、次のデータを表示します。"),,,,,,, True, False, False, AccessType.String), Nothing, True,)
        NextData3Button = New cAction(New cAccess(Basic.MsgX("保存次", "Save Next"), Resource.img.Start, Basic.MsgX("このデータを保存してから、次のデータを表示します。"),,,,,,, True, True, False, AccessType.String), Nothing, True,)
        RecipeButton = New cAction(New cAccess(Basic.MsgX("レシピ表示", "Edit Recipe"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String), Nothing, True,)
        SaveRecipeButton = New cAction(New cAccess(Basic.MsgX("レシピセーブ", "Save Recipe")), Nothing, True,)
        LoadRecipeButton = New cAction(New cAccess(Basic.MsgX("レシピロード", "Load Recipe")), Nothing, True,)
        PreviewButton = New cAction(New cAccess(Basic.MsgX("印刷プレビュー", "Print Preview")), Nothing, True,)
        LoadXRDCSVButton = New cAction(New cAccess(Basic.MsgX("CSVロード", "Load CSV")), Nothing, True,)
        EDFLoadButton = New cAction(New cAccess(Basic.MsgX("EDFデータロード", "Load EDF Data")), Nothing, True,)
        DATLoadButton = New cAction(New cAccess(Basic.MsgX("DATデータロード", "Load DAT Data")), Nothing, True,)
        RawSaveButton = New cAction(New cAccess(Basic.MsgX("生データセーブ", "Save Raw Data")), Nothing, True,)
        AddXRFButton = New cAction(New cAccess(Basic.MsgX("XRFタブの追加", "Add XRF")), Nothing, True,)
        AutoAnalysisButton = New cAction(New cAccess(Basic.MsgX("連続解析", "AutoAnalysis")), Nothing, True,)
        AutoAnalysisButton2 = New cAction(New cAccess(Basic.MsgX("連続解析(Recipe)", "AutoAnalysis")), Nothing, True,)
        AutoCalibrationButton = New cAction(New cAccess(Basic.MsgX("連続エネルギー校正", "AutoEnergyCalibration")), Nothing, True,)
        AutoSetCalibrationButton = New cAction(New cAccess(Basic.MsgX("連続校正値セット", "")), Nothing, True,)
        AutoMakeRecipeButton = New cAction(New cAccess(Basic.MsgX("自動レシピ作成", "")), Nothing, True,)
        AutoResultCorrectButton = New cAction(New cAccess(Basic.MsgX("自動Result補正値作成", "")), Nothing, True,)
        AutoPileButton = New cAction(New cAccess(Basic.MsgX("連続重ね合わせ", "")), Nothing, True,)
        AutoConvButton = New cAction(New cAccess(Basic.MsgX("連続EDFコンバート", "")), Nothing, True,)
        AutoCurveButton = New cAction(New cAccess(Basic.MsgX("自動検量線", "")), Nothing, True,)
        AutoZipButton = New cAction(New cAccess(Basic.MsgX("ZIPデータ解凍", "")), Nothing, True,)
        AutoAnalysisButton3 = New cAction(New cAccess(Basic.MsgX("表作成", "")), Nothing, True,)
        AutoAnalysisButton4 = New cAction(New cAccess(Basic.MsgX("クロスロード", "")), Nothing, True,)
        AutoAnalysisButton5 = New cAction(New cAccess(Basic.MsgX("マトリックスの表", "AutoAnalysis")), Nothing, True,)
        AutoAnalysisButton6 = New cAction(New cAccess(Basic.MsgX("その他", "")), Nothing, True,)
        AutoAnalysisButton7 = New cAction(New cAccess(Basic.MsgX("zaldefen->spc", "")), Nothing, True,)
        ' Registry is declared further down but has to be created here, before the tool menu adds
        ' it. It stays inactive until an analysis run produces an XRD work line (see
        ' StartButton_Click).
        Registry = New cAction(New cAccess("軸校正値登録"), Nothing, True, Ralvinor.prg.Engineer,)
        Me.DataSPC = DataSPC
        Spectrum = DataSPC.Spectrum
        '有効無効
        Dim Enable As Boolean = Not DataSPC.XRF.Count = 0 Or Not DataSPC.XRD.Count = 0
        ' Analysis and print preview are only offered when there is at least one measurement;
        ' print preview in particular reads DataSPC.XRD(0).
        StartButton.Active = Enable
        PreviewButton.Active = Enable
        Registry.Active = False
        'ToolMenu
        With ToolMenu
            .Add(PreviewButton)
            .Add(Nothing)
            .Add(LoadXRDCSVButton)
            .Add(Nothing)
            .Add(Registry)
        End With
        'Page
        With FrameX()
            ' Tabs are added in a fixed order: the sample tab first, then one tab per XRF entry,
            ' then one tab per XRD entry, each in list order.
            With .TabPanel
                .Frame(NewSampleFrame)
                'XRF
                For i As Integer = 0 To Me.DataSPC.Spectrum.XRF.Count - 1
                    .Frame(New cFrameXRF(Me.DataSPC.Spectrum.XRF(i), Me.DataSPC.Spectrum, Me.DataSPC))
                Next
                'XRD
                For i As Integer = 0 To Me.DataSPC.Spectrum.XRD.Count - 1
                    ' Every XRD tab receives the same spectrum and data set objects, so edits made
                    ' in any tab act on shared data; the last argument is always False here.
                    .Frame(New cFrameXRD(Me.DataSPC.Spectrum.XRD(i), Me.DataSPC.Spectrum, Me.DataSPC, False))
                Next
            End With
            'Command
            With .CommandBar()
                .Item(StartButton)
            End With
        End With

        ' Called once after the layout is built. StartButton_Click calls it again after each
        ' analysis so that the profile reflects new results.
        ControlProfile()
    End Sub
    ''' <summary>
    ''' Builds the sample tab from DataSPC.Sample. It passes two extra access items, the recipe and
    ''' the date-time, which Sample.NewFrame receives alongside its own fields.
    ''' </summary>
    Public Function NewSampleFrame() As cFrame
        Dim Access As New List(Of cAccess)
        Access.Add(New cAccess(spc.Recipe))
        Access.Add(spc.DateTime)
        Return DataSPC.Sample.NewFrame(Access)
    End Function
    ''' <summary>
    ''' Opens a context menu that holds only the Registry action, shown on this frame's control
    ''' form.
    ''' </summary>
    Public Sub ShowToolMenu()
        With New cMenu
            .Item(Registry)
            .Show(ControlForm)
        End With
    End Sub
    ''' <summary>
    ''' Runs only when DataSPC.Validate succeeds. The work happens inside a cWait scope, and the
    ''' controls are refreshed before the scope ends. AndAlso keeps XRD(0) from being indexed when
    ''' there is no XRD entry. Registry becomes active only when the first XRD engine has a WorkLine
    ''' object.
    ''' </summary>
    Private Sub StartButton_Click() Handles StartButton.Action
        If DataSPC.Validate Then
            Using New cWait()
                DataSPC.Execute()
                ControlTouch()
                ControlProfile()
                Registry.Active = DataSPC.Spectrum.XRD.Count <> 0 AndAlso isObject(DataSPC.Spectrum.XRD(0).Engine.WorkLine)
            End Using
        End If
    End Sub
    Public WithEvents Registry As cAction
    ''' <summary>
    ''' Adds the first XRD engine's WorkLine to the stored 2θ axis value and offers the sum as the
    ''' new axis value. For example, a WorkLine of 0.05 and an AxisTheta2 of "0.10" give 0.15,
    ''' formatted by Theta2XRD.ValueToText. The prompt shows "(new&lt;=old)". Val reads only a
    ''' leading number, so a stored value that is not numeric counts as 0.
    ''' </summary>
    Private Sub Registry_Click(ByVal button As MouseButtons, ByVal Control As Control, ByVal Form As Form, ByVal Tag As Object) Handles Registry.Click
        Dim SampleTheta2 As String = spc.Theta2XRD.ValueToText(CDbl(DataSPC.Spectrum.XRD(0).Engine.WorkLine) + Val(mSpectrum.str.AxisTheta2))
        Dim DefaultTheta2 As String = "(" + SampleTheta2 + "<=" + mSpectrum.str.AxisTheta2 + ")"
        If YesNoBox(Resource.msg.askRegistry + vbCrLf + DefaultTheta2) Then
            ' Changes the shared setting only after the user confirms; SaveStoreValue then writes
            ' the stored values out so the change is kept.
            mSpectrum.str.AxisTheta2 = SampleTheta2
            SaveStoreValue()
        End If
    End Sub
    Private Sub RecipeButton_Click(ByVal Button As MouseButtons, ByVal Control As Control, ByVal Form As Form, ByVal Tag As Object) Handles RecipeButton.Click
    End Sub
    Private Sub AddXRFButton_Action() Handles AddXRFButton.Action
        DataSPC.AddXRF()
    End Sub
    ''' <summary>
    ''' Asks for a path only when the spectrum validates. An empty path means the dialog was
    ''' cancelled, and nothing is written.
    ''' </summary>
    Private Sub SaveRecipeButton_Action() Handles SaveRecipeButton.Action
        If Spectrum.Validate Then
            Dim newPath As String = SaveDialog(RecipePath("*" + cSpectrum.Extension), "cZaldefenFrame.SaveRecipe")
            If Not newPath = "" Then
                DataSPC.SaveRecipe(newPath)
            End If
        End If
    End Sub
    Private Sub LoadRecipeButton_Action() Handles LoadRecipeButton.Action
        Dim LoadPath As String = OpenDialog(RecipePath("*" + cSpectrum.Extension), "cZaldefenFrame.LoadRecipe")
        If Not LoadPath = "" Then
            'XRDデータまで読み込んでいる（カーブ係数まで、同じ装置のはず）
            DataSPC.LoadRecipe(LoadPath)
        End If
    End Sub
    ''' <summary>
    ''' Reads the chosen CSV through EDFLoad into a new spectrum for DataSPC. The spectrum must be
    ''' built before the data set, because DataSPC.Build makes the frames from the tabs that
    ''' Spectrum.Build creates.
    ''' </summary>
    Private Sub EDFLoadButton_Action() Handles EDFLoadButton.Action
        Dim Path As String = OpenDialog(DataPath("*.csv"), "XRFFrame.CSVLoad")
        If Not Path = "" Then
            DataSPC.Spectrum = DataSPC.EDFLoad(Path)
            DataSPC.Spectrum.Build()         '必要なタブを作る
            DataSPC.Build()                 'Frameを作る
        End If
    End Sub
    ''' <summary>
    ''' MakeRawData runs on every XRF engine before Save, so the saved file holds the raw data
    ''' current at the moment of saving.
    ''' </summary>
    Private Sub RawSaveButton_Action() Handles RawSaveButton.Action
        Dim NewPath As String = SaveDialog(DataPath("*.zaldefen"), "XRFFrame.RawSave")
        If Not NewPath = "" Then
            For Each XRF As cXRF In Spectrum.XRF
                XRF.Engine.MakeRawData()
            Next
            Spectrum.Save(NewPath)
        End If
    End Sub
    ''' <summary>
    ''' Moves to the spectrum file that follows the current one in the same folder, in Array.Sort
    ''' order, which is culture-aware string order. The last file wraps to the first; for files a,
    ''' b, c with c loaded, i = 2 = Count - 1, so i becomes 0 and a is loaded. If the current path
    ''' is not found exactly as GetFiles spells it, nothing is loaded.
    ''' </summary>
    Private Sub NextDataButton_Action() Handles NextDataButton.Action
        Dim Dir As String = Path.GetDirectoryName(Spectrum.Path)
        Dim Files() As String = Directory.GetFiles(Dir, "*" + cSpectrum.Extension)
        Array.Sort(Files)
        For i As Integer = 0 To Files.Count - 1
            If Files(i) = Spectrum.Path Then
                '最後だったら最初のデータへ
                If i = Files.Count - 1 Then
                    i = 0
                Else
                    i += 1
                End If
                ' Changing i inside the For loop is safe only because Exit For follows straight
                ' after; Spectrum is replaced by the loaded file and built.
                Spectrum = Spectrum.Load(Files(i))
                Spectrum.Build()
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Saves over the current file first, so that values typed into the form are kept before the
    ''' next file replaces Spectrum. The result of Validate is not checked, so Save runs either way.
    ''' </summary>
    Private Sub NextData2Button_Action() Handles NextData2Button.Action
        Spectrum.Validate()                                             '保存する前に保存せよ＾＾
        Spectrum.Save(Spectrum.Path)                '上書き保存。入力値の確定
        NextDataButton_Action()
    End Sub
    ''' <summary>
    ''' Runs the batch analysis over the folder of the chosen file without loading recipes
    ''' (RecipeFlag False), then writes the summary CSV.
    ''' </summary>
    Private Sub AutoAnalysisButton_Action() Handles AutoAnalysisButton.Action
        Dim Path As String = OpenDialog(DataPath("*" + cSpectrum.Extension), "cLorbevioFrame.AutoAnalysis")
        If Not Path = "" Then
            Dim Items As New List(Of cElementItem)
            Analysis4(Items, Path, False)
            Excel(Path, Items)
        End If
    End Sub
    ''' <summary>
    ''' Handles AutoAnalysisButton2: the same batch as AutoAnalysisButton, but RecipeFlag True, so
    ''' each sample's recipe is loaded into DataSPC before Execute8.
    ''' </summary>
    Private Sub AutoAnalysisButton22_Action() Handles AutoAnalysisButton2.Action
        Dim Path As String = OpenDialog(DataPath("*" + cSpectrum.Extension), "cLorbevioFrame.AutoAnalysis")
        If Not Path = "" Then
            Dim Items As New List(Of cElementItem)
            Analysis4(Items, Path, True)
            Excel(Path, Items)
        End If
    End Sub
    ''' <summary>
    ''' Processes every spectrum file in the folder of Path and appends one cElementItem per file to
    ''' Items, which the caller owns and passes on to Excel. Wait.Status returning True stops the
    ''' loop at the current file. The For Each reuses the parameter Path as its loop variable, so
    ''' within the loop Path is always the current file.
    ''' </summary>
    Public Sub Analysis4(ByVal Items As List(Of cElementItem), ByVal Path As String, ByVal RecipeFlag As Boolean)
        Using Wait As New cWait("Auto Analysis")
            Dim paths() As String
            paths = Directory.GetFiles(IO.Path.GetDirectoryName(Path), "*" + cSpectrum.Extension)
            For Each Path In paths
                If Wait.Status(IO.Path.GetFileName(Path)) Then Exit For
                Dim Sample As cSpectrum = cDataSPC.Load3(Path)
                ' A non-empty Comment is turned into analysis settings, then cleared, so on a
                ' later run this block is skipped for the same file. The comment has the form
                ' main;elements[;balance] and is split on semicolons.
                If Not Sample.Comment = "" Then
                    Sample.XRF(0).Analysis = New cAnalysisXRF
                    Sample.XRF(0).Analysis.isRecipeEdit = True
                    Dim sumValue As Double = 0
                    Dim Values As String() = Split(Sample.Comment, ";")
                    Dim men As String = Sample.Comment
                    Dim maf As String = ""
                    Dim mcf As String = ""
                    ' Values.Count - 2 selects the layout: two parts give the main element and the
                    ' element list, three parts also give the balance list. Any other count leaves
                    ' men as the whole comment with no main element. For example, "Fe;Cr18,Ni8"
                    ' gives maf "Fe" and men "Cr18,Ni8".
                    Select Case Values.Count - 2
                        Case 0
                            maf = Values(0)
                            men = Values(1)
                        Case 1
                            maf = Values(0)
                            men = Values(1)
                            mcf = Values(2)
                    End Select
                    Sample.XRF(0).Analysis.Element = ""
                    Dim mp As String() = Split(men, ",")
                    For Each p In mp
                        Dim pName As String = ""
                        Dim pValue As String = ""
                        ' SplitElementValue fills the name and value from each token. The name
                        ' joins Analysis.Element and the value is added to sumValue. CDbl throws
                        ' on a value that is not numeric, which ends the whole batch.
                        SplitElementValue(pName, pValue, p)
                        Sample.XRF(0).Analysis.Element = CSV(Sample.XRF(0).Analysis.Element, pName)
                        sumValue += CDbl(pValue)
                    Next
                    Sample.Balance = ""
                    ' Balance values count towards the 100 percent total but are not added to the
                    ' element list. The raw balance text is stored as Sample.Balance.
                    If Not mcf = "" Then
                        Dim cp As String() = Split(mcf, ",")
                        For Each p In cp
                            Dim cName As String = ""
                            Dim cValue As String = ""
                            SplitElementValue(cName, cValue, p)
                            sumValue += CDbl(cValue)
                        Next
                        Sample.Balance = mcf
                    End If
                    ' The main element receives whatever remains of 100. With "Cr18,Ni8" summing
                    ' to 26, men becomes "Fe74.0000" joined with "Cr18,Ni8", and Fe is added to
                    ' the element list after the listed elements.
                    If Not maf = "" Then
                        Sample.XRF(0).Analysis.Element = CSV(Sample.XRF(0).Analysis.Element, maf)
                        men = CSV(maf + Format(100.0 - sumValue, "0.0000"), men)
                    End If
                    If Not men = "" Then Sample.Certify = men
                    Sample.Comment = ""
                    ' The recipe name is the file's folder name: a file in a folder named Steel
                    ' gets Recipe "Steel", which is the name the recipe branch below looks up.
                    Sample.Recipe = IO.Path.GetFileName(IO.Path.GetDirectoryName(Path))
                End If
                ' With RecipeFlag the recipe file named after Sample.Recipe is loaded into
                ' DataSPC. Without it, the sample's Correct string is cleared so that no
                ' correction factors apply.
                If RecipeFlag Then
                    DataSPC.LoadRecipe(RecipePath(Sample.Recipe + cSpectrum.Extension))
                Else
                    Sample.Correct = ""
                End If
                DataSPC.Execute8()
                ' After Execute8 the sample is saved over its own file, and the first XRF engine's
                ' tab-separated table is written next to it as a .csv with tabs replaced by
                ' commas.
                Sample.Save(Path)
                SaveText(IO.Path.ChangeExtension(Path, ".csv"), Sample.XRF(0).Engine.TABText.ToString.Replace(vbTab, ","))
                Dim Item As New cElementItem : With Item
                    .Sum = Sample.XRF(0).Engine.sum
                    .Comment = Sample.Certify
                    .Voltage = Sample.XRF(0).Voltage
                    .Current = Sample.XRF(0).Current
                    .Filter1 = Sample.XRF(0).Filter1
                    .Filter2 = Sample.XRF(0).Filter2
                    .Time = Sample.XRF(0).MeasureTime
                    .maValue = 0
                    Dim ScorePer As Double = 0
                    Dim ScorePPM As Double = 0
                    If Not Sample.Certify = "" Then
                        Dim Values As String() = Split(Sample.Certify, ",")
                        Dim maNameList As New List(Of String)
                        For Each v In Values
                            Dim myName As String
                            Dim myValue As Double
                            ' A certified token is a one- or two-letter symbol followed by its
                            ' value: "C0.05" has a digit second, giving C and 0.05, while
                            ' "Fe74.0000" gives Fe and 74. A one-character token makes
                            ' Substring(1, 1) throw.
                            If IsNumeric(v.Substring(1, 1)) Then
                                myName = v.Substring(0, 1)
                                myValue = CDbl(v.Substring(1))
                            Else
                                myName = v.Substring(0, 2)
                                myValue = CDbl(v.Substring(2))
                            End If
                            ' Only peaks whose Name equals the certified symbol are scored. A
                            ' certified element with no matching peak adds nothing to the row or
                            ' to the scores.
                            For i As Integer = 0 To Sample.Peak.Count - 1
                                Dim Peak As cPeakXRF = Sample.Peak(i)
                                If myName = Peak.Name Then
                                    ' ElementX is measured over certified in percent; a Value of
                                    ' 73.5 against a Certify of 74 gives "99.32432". ElementA
                                    ' holds the measured value, and ElementB holds the certified
                                    ' value from the Certify text.
                                    .ElementX(AtomData(myName).Index) = Format(Math.Abs(CDbl(Peak.Value) / CDbl(Peak.Certify)) * 100, "0.00000")
                                    .ElementA(AtomData(myName).Index) = Peak.Value
                                    .ElementB(AtomData(myName).Index) = Format(myValue, "0.00000")
                                    With Sample.XRF(0)
                                        ' Net and ROI come from the engine atom with the same atom
                                        ' index. If several atoms match, the last one wins.
                                        For j As Integer = 0 To .Engine.Atom.Count - 1
                                            If .Engine.Atom(j).AtomIndex = AtomData(myName).Index Then
                                                Item.ElementC(AtomData(myName).Index) = .Engine.Atom(j).Net
                                                Item.ElementD(AtomData(myName).Index) = .Engine.Atom(j).ROI
                                            End If
                                        Next
                                    End With
                                    ' ScorePer sums squared differences between certified and
                                    ' measured values. It is later reported as the square root of
                                    ' that sum, not as a mean: differences of 0.5 and 0.3 give
                                    ' sqrt(0.34) = 0.58310.
                                    ScorePer += (CDbl(myValue) - Val(Peak.Value)) ^ 2
                                    Dim myName2 As String = myName & "(" & Format(myValue, "0.00") & ")"
                                    Dim maValue As Double = Math.Abs(myValue - CDbl(Peak.Value))
                                    ' maValue keeps the largest absolute difference across all
                                    ' elements. mrValue keeps the largest difference relative to
                                    ' Peak.Certify, in percent.
                                    .maValue = Math.Max(.maValue, maValue)
                                    .mrValue = Math.Max(.mrValue, Math.Abs(myValue - CDbl(Peak.Value)) / CDbl(Peak.Certify) * 100)
                                End If
                            Next
                        Next
                    Else
                        ' Without certified values, every peak still fills its measured value, net
                        ' and ROI columns, but no scores are computed and maValue stays 0.
                        For i As Integer = 0 To Sample.Peak.Count - 1
                            Dim Peak As cPeakXRF = Sample.Peak(i)
                            Dim myName As String = Peak.Name
                            .ElementA(AtomData(myName).Index) = Peak.Value
                            With Sample.XRF(0)
                                For j As Integer = 0 To .Engine.Atom.Count - 1
                                    If .Engine.Atom(j).AtomIndex = AtomData(myName).Index Then
                                        Item.ElementC(AtomData(myName).Index) = .Engine.Atom(j).Net
                                        Item.ElementD(AtomData(myName).Index) = .Engine.Atom(j).ROI
                                    End If
                                Next
                            End With
                        Next
                    End If
                    .Name = IO.Path.GetFileNameWithoutExtension(Path)
                    .ScorePer = Format(Math.Sqrt(ScorePer), "0.00000")
                    ' ScorePPM is never increased in this method, so it is always written as
                    ' "0.00".
                    .ScorePPM = Format(ScorePPM, "0.00")
                    .DeadTime = Sample.XRF(0).DeadRate
                    ' A non-empty DeadRate5 takes the place of DeadRate in the report.
                    If Not Sample.XRF(0).DeadRate5 = "" Then .DeadTime = Sample.XRF(0).DeadRate5
                    .ICR = Val(Sample.XRF(0).ICR)
                    .OCR = Val(Sample.XRF(0).OCR)
                End With
                Items.Add(Item)
            Next
        End Using
    End Sub
    ''' <summary>
    ''' Writes one summary CSV named after the folder of Path and placed inside it: for files in a
    ''' folder named Steel, the output is Steel.csv in that folder. The file is then opened with the
    ''' program the shell associates with .csv files.
    ''' </summary>
    Public Sub Excel(ByVal Path As String, ByVal Items As List(Of cElementItem))
        Path = IO.Path.GetDirectoryName(Path)
        Path = IO.Path.Combine(Path, IO.Path.GetFileName(Path) + ".csv")
        Using File As New cFile(Path, OpenMode.Output)
            'サマリーの抽出
            Dim fi() As Boolean
            ReDim fi(mAtom.AtomMax - 1)
            ' Marks each atom index that has a measured value in at least one item. Only marked
            ' elements get columns, so every row has the same column layout as the header.
            For i As Integer = 0 To mAtom.AtomMax - 1
                For Each Item As cElementItem In Items
                    If Not Item.ElementA(i) = "" Then fi(i) = True
                Next
            Next
            ' Fourteen fixed columns come first, followed by five per marked element: certified
            ' value, measured value, their difference, net and ROI.
            Dim txt As String = CSV("sub(abs)", "sub(rel)", "Name", "Certify", "Score", "DeadRate(%)", "ICR", "OCR", "Voltage", "Current", "Filter1", "Filter2", "Time", "Sum")
            For i As Integer = 0 To mAtom.AtomMax - 1
                If fi(i) Then
                    txt = CSV(txt, mAtom.AtomBase(i).Name + "-Certify," + mAtom.AtomBase(i).Name + "-Value,sub,Net,ROI")
                End If
            Next
            File.Write(txt)
            For Each Item As cElementItem In Items
                If Basic.isNothing(Item.Comment) Then Item.Comment = ""
                ' Commas in the comment become spaces so that the certified list stays in a single
                ' cell.
                txt = CSV(Item.maValue, Item.mrValue, Item.Name, Item.Comment.Replace(",", " "), Item.ScorePer, Item.DeadTime, Item.ICR, Item.OCR, Item.Voltage, Item.Current, Item.Filter1, Item.Filter2, Item.Time, Item.Sum)
                For i As Integer = 0 To mAtom.AtomMax - 1
                    If fi(i) Then
                        ' The difference column is certified minus measured, and is empty when
                        ' there is no certified value for that element.
                        txt = CSV(txt, Item.ElementB(i), Item.ElementA(i), Basic.iif(Not Item.ElementB(i) = "", CDbl(Item.ElementB(i)) - CDbl(Item.ElementA(i)), ""), Item.ElementC(i), Item.ElementD(i))
                    End If
                Next
                File.Write(txt)
            Next
        End Using
        System.Diagnostics.Process.Start("""" + Path + """")    'ExcelStart
    End Sub
    ''' <summary>
    ''' For each spectrum file in the chosen file's folder, runs Calibrate against DataSPC and
    ''' writes one row of calibration results to EneCalib.csv in the work folder, which is opened at
    ''' the end. Wait.Status returning True stops at the current file.
    ''' </summary>
    Private Sub AutoCalibrationButton_Action() Handles AutoCalibrationButton.Action
        Dim Path As String = OpenDialog(DataPath("*" + cSpectrum.Extension), "Auto Calibration")
        If Not Path = "" Then
            Using Wait As New cWait("Auto Calibration")
                Path = IO.Path.GetDirectoryName(Path)
                Dim Files() As String = IO.Directory.GetFiles(Path, "*" + cSpectrum.Extension)
                Using File As cFile = New cFile(WorkPath("EneCalib.csv"), OpenMode.Output)
                    File.Write("Name,DeadRate,ICR,OCR,Ch1,Ch2,EA,EB,RA,RB,DateTime,FWHM(Fe)")
                    For Each dir As String In Files
                        '条件チェック
                        Path = dir
                        If Wait.Status(IO.Path.GetFileName(Path)) Then Exit For
                        Dim Sample As cSpectrum
                        If IO.Path.GetExtension(Path).ToUpper = ".csv".ToUpper Then
                            Sample = New cSpectrum
                            DataSPC.EDFLoad(Path)
                        Else
                            Sample = cDataSPC.Load3(Path)
                        End If
                        ' Any exception from calibration or from building the row skips that
                        ' file's row without a message, so the report can have fewer rows than
                        ' there are files.
                        Try
                            '計算
                            Sample.XRF(0).Engine.Calibrate(DataSPC)
                            Dim XRF As cXRF = Sample.XRF(0)                 'EngineにはCalibrate()用の値がある
                            Dim Element As cXRFElement = DataSPC.NewElement
                            '結果の出力
                            Dim Engine As cXRFEngine = Sample.XRF(0).Engine
                            ' The Fe marker's first line energy is turned into a resolution and
                            ' then into a FWHM for the last column. With no Fe marker, Line stays
                            ' Nothing, the row throws and is skipped.
                            Dim Line As cElementMarker = Nothing : For Each L As cElementMarker In Element.Marker
                                If L.Name = "Fe" Then Line = L : Exit For
                            Next
                            File.Write(CSV(IO.Path.GetFileNameWithoutExtension(Path), XRF.DeadRate, XRF.ICR, XRF.OCR, basEngine.EnergyCh1, basEngine.EnergyCh2, XRF.CalibrateEA, XRF.CalibrateEB, XRF.CalibrateRA, XRF.CalibrateRB, CStr(Engine.ResolutionToFWHM(Engine.EnergyToResolution(Line.Line(0).Energy)))))
                            XRF = Nothing
                        Catch ex As Exception
                        End Try
                    Next
                End Using
                System.Diagnostics.Process.Start("""" + WorkPath("EneCalib.csv") + """")    'ExcelStart
            End Using
        End If
    End Sub
    ''' <summary>
    ''' Goes up two levels from the chosen file and treats each subfolder as one sample holding a
    ''' file with the folder's own name. For a file in Root\A, every folder under Root is visited,
    ''' and Root\B reads B plus the spectrum extension. Each XRF engine takes system calibration
    ''' values, then the file is saved over.
    ''' </summary>
    Private Sub AutoSetCalibrationButton_Action() Handles AutoSetCalibrationButton.Action
        Dim Path As String = OpenDialog(DataPath("*.zaldefen"), "AutoAnalysis")
        If Not Path = "" Then
            Using Wait As New cWait("Auto Set Calibration")
                Dim paths() As String
                paths = Directory.GetDirectories(IO.Path.GetDirectoryName(IO.Path.GetDirectoryName(Path)))
                For Each dir As String In paths
                    If Wait.Status(IO.Path.GetFileName(dir)) Then Exit For
                    Dim p As String = IO.Path.Combine(dir, IO.Path.GetFileName(dir) + cSpectrum.Extension)
                    Dim Sample As cSpectrum = cDataSPC.Load3(p)
                    For Each xrf As cXRF In Sample.XRF
                        xrf.Engine.GetSystemCalibrate(Sample)
                    Next
                    Sample.Save(p)
                Next
            End Using
        End If
    End Sub
    ''' <summary>
    ''' Loads each spectrum file in the chosen file's folder and calls ShowPile for its first XRF
    ''' entry, with the file name as the name. Wait.Status returning True stops the loop.
    ''' </summary>
    Private Sub AutoPileButton_Action() Handles AutoPileButton.Action
        Dim Path As String = OpenDialog(DataPath("*" + cSpectrum.Extension), "AutoAnalysis")
        If Not Path = "" Then
            Using Wait As New cWait("Auto Pile")
                Dim paths() As String
                paths = Directory.GetFiles(IO.Path.GetDirectoryName(Path), "*" + cSpectrum.Extension)
                For Each p In paths
                    If Wait.Status(IO.Path.GetFileName(p)) Then Exit For
                    Dim Sample As cSpectrum = cDataSPC.Load3(p)
                    Dim XRF As cXRF = Sample.XRF(0)
                    ShowPile(XRF, IO.Path.GetFileNameWithoutExtension(p))
                Next
            End Using
        End If
    End Sub
    ''' <summary>
    ''' Creates the shared pile dialog the first time, then shows it. Setting TopMost to True and
    ''' straight back to False raises the window to the front without leaving it always on top.
    ''' </summary>
    Public Sub ShowPile(ByVal XRF As cXRF, ByVal Name As String)
        Dim Spectrum As New cPile()
        If Basic.isNothing(Ralvinor.prg.PileForm) Then Ralvinor.prg.PileForm = New cPileDialog
        Ralvinor.prg.PileForm.Show()
        Ralvinor.prg.PileForm.Form.TopMost = True
        Ralvinor.prg.PileForm.Form.TopMost = False
    End Sub
    ''' <summary>
    ''' Goes up two levels from the chosen CSV. For each subfolder, reads the CSV named after that
    ''' folder through EDFLoad, then saves WorkSpectrum with its comment cleared to the folder path
    ''' plus the spectrum extension, which places the file beside the folder, for example Root\A
    ''' plus the extension.
    ''' </summary>
    Private Sub AutoConvButton_Action() Handles AutoConvButton.Action
        Dim WorkSpectrum As New cSpectrum
        Dim Path As String = OpenDialog(DataPath("*.csv"), "AutoConvButton")
        If Not Path = "" Then
            Using Wait As New cWait("Auto EDF Conv")
                Dim paths() As String
                paths = Directory.GetDirectories(IO.Path.GetDirectoryName(IO.Path.GetDirectoryName(Path)))
                For Each dir As String In paths
                    If Wait.Status(IO.Path.GetFileName(dir)) Then Exit For
                    Dim p As String = IO.Path.Combine(dir, IO.Path.GetFileName(dir) + ".csv")
                    DataSPC.EDFLoad(p)
                    WorkSpectrum.Comment = ""
                    WorkSpectrum.Save(IO.Path.GetDirectoryName(p) + cSpectrum.Extension)
                Next
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Handles AutoAnalysisButton5. Asks for a composition as symbol-and-percent pairs, defaulting
    ''' to a four-element example, and turns each percent into a weight fraction: Fe71.33 becomes
    ''' 0.7133. The fraction is passed to AddPeak and also set as the new atom's WeightFP.
    ''' </summary>
    Private Sub AutoAnalysisButton2_Action() Handles AutoAnalysisButton5.Action
        Dim str As String = Common.InputBox("例: Ag71,Cu29", "Fe71.33,Cr17.34,Ni9.52,Mn1.81")
        If Not str = "" Then
            Dim Element As cXRFElement = DataSPC.NewElement
            Dim n1 As cXRFEngine = Spectrum.XRF(0).Engine
            Dim n2 As cXRFEngine = Spectrum.XRF(0).Engine
            n1.Make4()
            n1.StartFP(Element)
            n1.Start()
            n2.Make4()
            n2.StartFP(Element)
            n2.Start()

            For Each sampname In Split(str, ",")
                Dim name As String = ""
                Dim value As String = ""
                SplitElementValue(name, value, sampname)
                n1.AddPeak(Element.AtomData2(name), CDbl(value) / 100, cXRFEngine.LineMode.Element, False)
                n1.Atom(n1.Atom.Count - 1).WeightFP = CDbl(value) / 100
                n2.AddPeak(Element.AtomData2(name), CDbl(value) / 100, cXRFEngine.LineMode.Element, False)
                n2.Atom(n2.Atom.Count - 1).WeightFP = CDbl(value) / 100
            Next
            ' Both engines are flushed before CalcFP, and they are passed together as one array;
            ' the first call uses True and the second False.
            n1.AtomFlush(Element)
            n2.AtomFlush(Element)
            Dim Engines() As cXRFEngine = New cXRFEngine() {n1, n2}
            n1.CalcFP(True, Engines)
            n2.CalcFP(False, Engines)
            Dim Path As String = WorkPath("Matrix.csv")
            Using File As cFile = New cFile(Path, OpenMode.Output)
                str = "Name"
                ' The header has a Name column, then three columns for each of the 21 line indices
                ' 0 to 20: the n2 value, the n1 minus n2 difference, and the n1 value.
                For i As Integer = 0 To 20
                    str = CSV(str, mAtom.LineName(i) + "-1", mAtom.LineName(i) + "-2", mAtom.LineName(i))
                Next
                File.Write(str)
                For x As Integer = 0 To n1.Atom.Count - 1
                    str = AtomBase(n1.Atom(x).AtomIndex).Name
                    For i As Integer = 0 To 20
                        For j As Integer = 0 To n1.Atom(x).Line.Count - 1
                            ' For each line index, the first line of the atom whose Line equals
                            ' that index writes its three values. GoTo Noline then skips the three
                            ' empty cells, so an index with no line still takes exactly three
                            ' columns and stays aligned with the header.
                            If i = CInt(n1.Atom(x).Line(j).Line) Then
                                str = CSV(str, n2.Atom(x).Line(j).Ratio * n2.Atom(x).Height, n1.Atom(x).Line(j).Ratio * n1.Atom(x).Height - n2.Atom(x).Line(j).Ratio * n2.Atom(x).Height, n1.Atom(x).Line(j).Ratio * n1.Atom(x).Height)
                                GoTo Noline
                            End If
                        Next
                        str += ",,,"
Noline:
                    Next
                    File.Write(str)
                Next
            End Using
            System.Diagnostics.Process.Start("""" + Path + """")    'ExcelStart
        End If
    End Sub
    ''' <summary>
    ''' Builds a second engine from the current spectrum and loads it with each atom of the first
    ''' XRF engine, using that atom's Weight as both peak weight and WeightFP. CalcFP then runs on
    ''' that engine alone. The table written to Matrix2.csv in the work folder compares FP
    ''' intensities with net intensities from the original engine.
    ''' </summary>
    Private Sub AutoAnalysisButton3_Action() Handles AutoAnalysisButton3.Action
        Dim Element As cXRFElement = DataSPC.NewElement
        Dim n1 As cXRFEngine = Spectrum.XRF(0).Engine.NewEngine2(Spectrum)
        n1.Make4()
        n1.StartFP(Element)
        n1.Start()

        For Each ato In Spectrum.XRF(0).Engine.Atom
            n1.AddPeak(Element.Element(ato.AtomIndex), ato.Weight, cXRFEngine.LineMode.Element, False)
            n1.Atom(n1.Atom.Count - 1).WeightFP = ato.Weight
        Next

        n1.AtomFlush(Element)
        n1.CalcFP(True, New cXRFEngine() {n1})
        Dim Path As String = WorkPath("Matrix2.csv")
        Using File As cFile = New cFile(Path, OpenMode.Output)
            ' The columns are Name, then 21 FP columns, then 21 NET columns for line indices 0 to
            ' 20, then six ROI columns.
            Dim str As String = "Name"
            For i As Integer = 0 To 20
                str = CSV(str, mAtom.LineName(i) + "-FP")
            Next
            For i As Integer = 0 To 20
                str = CSV(str, mAtom.LineName(i) + "-NET")
            Next
            str = CSV(str, "Ka-ROI,Kb-ROI,La-ROI,Lb-ROI,Ll-ROI,Le-ROI")
            File.Write(str)

            With Spectrum.XRF(0).Engine
                For x As Integer = 0 To .Atom.Count - 1
                    str = AtomBase(.Atom(x).AtomIndex).Name
                    For i As Integer = 0 To 20
                        ' Pairs n1.Atom(x) with the original engine's Atom(x) by position x. A
                        ' missing line index writes one empty cell, so each block stays 21 columns
                        ' wide.
                        For j As Integer = 0 To n1.Atom(x).Line.Count - 1
                            If i = CInt(n1.Atom(x).Line(j).Line) Then
                                str = CSV(str, n1.Atom(x).Line(j).Ratio * n1.Atom(x).Height)
                                GoTo Noline
                            End If
                        Next
                        str += ","
Noline:
                    Next
                    For i As Integer = 0 To 20
                        For j As Integer = 0 To .Atom(x).Line.Count - 1
                            If i = CInt(.Atom(x).Line(j).Line) Then
                                ' The NET value scales the line's ratio times the atom's height by
                                ' ResolutionToNet for the resolution at that line's energy
                                ' channel.
                                str = CSV(str, .Atom(x).Line(j).Ratio * .Atom(x).Height * .ResolutionToNet(.EnergyToResolutionCh(.Atom(x).Line(j).Energy)))
                                GoTo Noline2
                            End If
                        Next
                        str += ","
Noline2:
                    Next

                    ' The six ROI columns follow the header order Ka, Kb, La, Lb, Ll, Le and use
                    ' the Ka1, Kb1, La1, Lb1, Ll and Le lines.
                    str = CSV(str, .CalcROI(Element.Element(.Atom(x).AtomIndex), Line.Ka1))
                    str = CSV(str, .CalcROI(Element.Element(.Atom(x).AtomIndex), Line.Kb1))
                    str = CSV(str, .CalcROI(Element.Element(.Atom(x).AtomIndex), Line.La1))
                    str = CSV(str, .CalcROI(Element.Element(.Atom(x).AtomIndex), Line.Lb1))
                    str = CSV(str, .CalcROI(Element.Element(.Atom(x).AtomIndex), Line.Ll))
                    str = CSV(str, .CalcROI(Element.Element(.Atom(x).AtomIndex), Line.Le))
                    File.Write(str)
                Next
            End With
        End Using
        System.Diagnostics.Process.Start("""" + Path + """")    'ExcelStart
    End Sub
    ''' <summary>
    ''' Collects (Value, Certify) pairs per element over every spectrum file in the folder, one
    ''' cEquation per atom index, which is created on first use. Val turns text that is not numeric
    ''' into 0, so such peaks add a (0, 0)-style pair.
    ''' </summary>
    Private Sub AutoResultCorrectButton_Action() Handles AutoResultCorrectButton.Action
        Dim Path As String = OpenDialog(DataPath("*" + cSpectrum.Extension), "AutoAnalysis")
        Dim Custom(mAtom.AtomMax - 1) As cEquation
        If Not Path = "" Then
            Using Wait As New cWait("Auto Result Correct")
                Dim paths() As String
                paths = Directory.GetFiles(IO.Path.GetDirectoryName(Path), "*" + cSpectrum.Extension)
                For Each p In paths
                    If Wait.Status(IO.Path.GetFileName(p)) Then Exit For
                    Dim Sample As cSpectrum = cDataSPC.Load3(p)
                    For Each Peak In Sample.Peak
                        Dim i As Integer = mAtom.AtomData(Peak.Name).Index
                        If Basic.isNothing(Custom(i)) Then Custom(i) = New cEquation
                        Custom(i).Add(Val(Peak.Value), Val(Peak.Certify))
                    Next
                Next
            End Using
            Dim str As String = ""
            For i As Integer = 0 To mAtom.AtomMax - 1
                Dim a, b As Double
                If isObject(Custom(i)) Then
                    Custom(i).Answer1(a, b)
                    ' Elements with a = 1 and b = 0 are left out. Each other element adds
                    ' "Name,a,b" in scientific notation, with entries separated by semicolons; for
                    ' example, Fe with 1.012 and -0.3 gives "Fe,1.012000E+00,-3.000000E-01".
                    If Not (a = 1 And b = 0) Then str &= Basic.iif(Not str = "", ";", "") & CSV(mAtom.AtomBase(i).Name, Format(a, "0.000000E+00"), Format(b, "0.000000E+00"))
                End If
            Next

            ' The result is put on the clipboard and also stored as the current spectrum's Curve,
            ' and Update refreshes it.
            SetClipboardText(str)
            Spectrum.Curve = str
            Spectrum.Update()
        End If
    End Sub
    ''' <summary>
    ''' Handles AutoMakeRecipeButton. Loads every spectrum file in the folder into SampleList and
    ''' marks each element named in any sample's first Analysis.Element. It then refines one shared
    ''' correction string, vrr, by stepping per-element factors. Only peaks above CorrectLevel,
    ''' which defaults to 0.1 when the system value is missing, are adjusted.
    ''' </summary>
    Private Sub AutoElementCorrectButton_Action() Handles AutoMakeRecipeButton.Action
        Dim level As Double = CDbl(GetSystemValue("CorrectLevel", "0.1"))
        Dim Path As String = OpenDialog(DataPath("*" + cSpectrum.Extension), "AutoAnalysis")
        Dim SampleList As New List(Of cSpectrum)
        Dim isElement() As Boolean

        If Not Path = "" Then
            Using Wait As New cWait("Auto MakeRecipe")

                ReDim isElement(mAtom.AtomMax - 1)
                For Each dir As String In Directory.GetFiles(IO.Path.GetDirectoryName(Path), "*" + cSpectrum.Extension)
                    ' The result of Wait.Status is not checked here, so the file-gathering loop
                    ' cannot be cut short.
                    Wait.Status(IO.Path.GetFileName(dir))
                    Dim Sample As cSpectrum = cDataSPC.Load3(dir)
                    SampleList.Add(Sample)
                    For Each e In Split(Sample.XRF(0).Analysis.Element, ",")
                        If Not e = "" Then isElement(mAtom.AtomData(e).Index) = True
                    Next
                Next

                Dim vxx As String = ""
                Dim vrr As String = ""
                Dim myValue As Double = 1
                For e As Integer = 0 To mAtom.AtomMax - 1
                    If isElement(e) Then
                        vxx = CSV(vxx, mAtom.AtomBase(e).Name)
                    End If
                Next

                ' Three passes with step sizes 0.1, 0.01 and 0.001, because myValue starts at 1
                ' and is multiplied by 0.1 before each pass. The inner count loop runs exactly
                ' once. A cancel from Wait.Status ends only the current pass.
                For n As Integer = 0 To 2
                    myValue *= 0.1
                    For count As Integer = 0 To 0
                        Dim Sample As cSpectrum
                        For i As Integer = 0 To SampleList.Count - 1
                            Sample = SampleList(i)
                            If Wait.Status(CSV(CStr(myValue), CStr(count), Sample.DataName)) Then Exit For
                            ' Each sample is run with the correction string as it stands, and vrr
                            ' is rebuilt after that sample, so later samples in a pass see the
                            ' factors changed by earlier ones.
                            Sample.Correct = vrr
                            Sample.Curve = "" 'カーブは保存しない
                            DataSPC.Execute8()
                            Dim d As String() = mElement2.SeparateDimAtomValue(vrr)
                            For Each peak In Sample.Peak
                                Dim e As Integer = mAtom.AtomData(peak.Name).Index
                                If Val(peak.Value) > level Then
                                    If Not Val(peak.Certify) = Val(peak.Value) Then
                                        ' A missing factor starts at 1. It moves up by the step
                                        ' when Certify is below Value and down when Certify is
                                        ' above it: in the first pass, 1 becomes 1.1 or 0.9. Peaks
                                        ' whose Certify equals Value are left alone.
                                        If d(e) = "" Then d(e) = "1"
                                        d(e) = Val(d(e)) + Basic.iif(Val(peak.Certify) < Val(peak.Value), 1, -1) * myValue
                                        If peak.Name = "Mo" Then
                                            Trace.WriteLine(d(e) & "," & peak.Certify & "," & peak.Value)
                                        End If
                                    End If
                                End If
                            Next
                            vrr = mElement2.MakeDimAtomValue(d)
                        Next
                    Next
                Next
                ' The element list and the final correction string are written into the current
                ' spectrum, adding an XRF entry and an analysis object if they do not exist yet.
                If Basic.isNothing(Spectrum.XRF) Then DataSPC.AddXRF()
                If Basic.isNothing(Spectrum.XRF(0).Analysis) Then
                    Spectrum.XRF(0).Analysis = New cAnalysisXRF
                End If
                Spectrum.XRF(0).Analysis.Element = vxx
                Spectrum.Correct = vrr
                Spectrum.Update()
            End Using
        End If
    End Sub
    Private Sub AutoAnalysisButton4_Action() Handles AutoAnalysisButton4.Action
    End Sub
    ''' <summary>
    ''' Writes one row per atom index from 0 to AtomMax - 1 with fluorescence yields, edge energies
    ''' and jump ratios for the K, L1, L2 and L3 edges. CSV2 turns 0, -1 and NaN into empty cells.
    ''' The output path is fixed.
    ''' </summary>
    Private Sub AutoAnalysisButton6_Action() Handles AutoAnalysisButton6.Action '元素表の作成
        Dim Element As cXRFElement = DataSPC.NewElement
        Dim XRF As cXRF = Spectrum.XRF(0)
        With XRF.Engine
            'Element
            Using File As New cFile("C:\Data\Element.csv", OpenMode.Output)
                File.Write(CSV("No,Atom,FluorYieldK,FluorYieldL1,FluorYieldL2,FluorYieldL3,EdgeEnergyK,EdgeEnergyL1,EdgeEnergyL2,EdgeEnergyL3,JumpRatioK,JumpRatioL1,JumpRatio2,JumpRatio3"))
                For i As Integer = 0 To mAtom.AtomMax - 1
                    Dim ele As cElement = Element.Element(i)
                    Dim txt As String = CSV(ele.Atom, ele.Name) _
                                       + "," + CSV2(ele.FluorYield(0), ele.FluorYield(1), ele.FluorYield(2), ele.FluorYield(3)) _
                                       + "," + CSV2(ele.EdgeEnergy(0), ele.EdgeEnergy(1), ele.EdgeEnergy(2), ele.EdgeEnergy(3)) _
                                       + "," + CSV2(ele.JumpRatio(ele.EdgeEnergy(0), Edge.K), ele.JumpRatio(ele.EdgeEnergy(1), Edge.L1), ele.JumpRatio(ele.EdgeEnergy(2), Edge.L2), ele.JumpRatio(ele.EdgeEnergy(3), Edge.L3))
                    File.Write(txt)
                Next
            End Using
        End With
    End Sub
    ''' <summary>
    ''' Writes each value as one cell, leaving the cell empty for 0, -1 or NaN. The number of cells
    ''' does not depend on which values are present, so columns stay aligned with a fixed header.
    ''' </summary>
    Public Function CSV2(ByVal ParamArray Value() As Double) As String
        Dim s As String = ""
        For Each i In Value
            If Not i = 0 And Not i = -1 And Not Double.IsNaN(i) Then
                s = CSV(s, i)
            Else
                s += ","
            End If
        Next
        Return s
    End Function
    Private Sub AutoAnalysisButton7_Action() Handles AutoAnalysisButton7.Action '拡張子をtecからspcへ変更
        ' Collects the matching files from the data folder and, through GetSubDir, from all of its
        ' subfolders, and renames each one to the spectrum extension.
        Dim List As List(Of String) = GetSubDir(DataPath("*.zaldefen"))
        For Each item As String In List
            ' A "*.zaldefen" search pattern also returns ".tecx" files, because three-letter extension
            ' patterns match longer extensions. Those files are skipped here, in any letter case.
            ' File.Move throws if the target name already exists.
            If Not IO.Path.GetExtension(item).ToUpper = ".zaldefenX".ToUpper Then IO.File.Move(item, IO.Path.ChangeExtension(item, cSpectrum.Extension))
        Next
    End Sub
    ''' <summary>
    ''' Recursively gathers files that match the pattern part of Path: first the files of that
    ''' folder, then those of each subfolder, depth first, all into one shared list. For example,
    ''' Root\*.zaldefen gives Root's matches before Root\A's matches.
    ''' </summary>
    Public Function GetSubDir(ByVal Path As String, Optional ByVal List As List(Of String) = Nothing) As List(Of String)
        Dim Name As String
        If Basic.isNothing(List) Then List = New List(Of String)
        Dim Paths() As String
        Paths = Directory.GetFiles(IO.Path.GetDirectoryName(Path), IO.Path.GetFileName(Path))
        For Each Name In Paths
            List.Add(Name)
        Next
        Paths = Directory.GetDirectories(IO.Path.GetDirectoryName(Path))
        For Each Name In Paths
            GetSubDir(IO.Path.Combine(Name, IO.Path.GetFileName(Path)), List)
        Next
        Return List
    End Function
    Private Sub NextData3Button_Update() Handles NextData3Button.Update
    End Sub
    ''' <summary>
    ''' Reads a tab-separated file with the angle in column 0 and the intensity in column 1. The
    ''' intensity seeds Raw, Smoothing and Profile, and Background starts at 0. A line without a tab
    ''' makes str(1) throw. DataSPC.Build runs only after the profile has been calculated.
    ''' </summary>
    Private Sub DATLoadButton_Action() Handles DATLoadButton.Action
        Dim Path As String = OpenDialog(DataPath("*.dat"), "FrameSPC.DatLoad")
        If Not Path = "" Then
            DataSPC.Spectrum = New cSpectrum
            With DataSPC.Spectrum
                DataSPC.SingleXRD()
                With .XRD(0)
                    Using File As cFile = New cFile(Path, OpenMode.Input)
                        While Not File.Eof
                            Dim str() As String = Split(File.Read, vbTab)
                            .Angle.Add(str(0))
                            .Raw.Add(str(1))
                            .Smoothing.Add(str(1))
                            .Profile.Add(str(1))
                            .Background.Add(0)
                        End While
                    End Using
                    .Graph.CalcProfile(.Angle, .Raw, 1.2)
                End With
            End With
            DataSPC.Build()
        End If
    End Sub
    ''' <summary>
    ''' Loads the CSV into a separate cDataSPC and shows it in the control dialog rather than in
    ''' this frame. Touch is turned off before LoadFrame, and any failure is shown through ErrorBox
    ''' instead of being thrown.
    ''' </summary>
    Private Sub LoadXRDCSVButton_Action(ByVal Tag As Object) Handles LoadXRDCSVButton.Action
        Dim Path As String = OpenDialog(DataPath("*.csv"), "LoadXRDCSV")
        If Not Path = "" Then
            Try
                Dim d As cDataSPC = cDataSPC.LoadXRD(Path)
                With ControlDialog()
                    .BaseData = d
                    .SetTouch(False)
                    .LoadFrame()
                End With
            Catch ex As Exception
                ErrorBox(ex)
            End Try
        End If
    End Sub
    Private Sub PreviewButton_Action(ByVal Tag As Object) Handles PreviewButton.Action
        ' PrintPage draws each page and PrintMargin is passed as the margin callback; Preview
        ' opens the preview, not a direct print.
        With New cPrinter("Data", AddressOf PrintPage, AddressOf PrintMargin, False)
            .Preview(True)
        End With
    End Sub
    ''' <summary>
    ''' Lays out the page from top to bottom: the data path, then sample and comment at 0 to 0.6 of
    ''' the width beside recipe and date at 0.6 to 1.0, then five bands of measurement settings,
    ''' then the diffraction graph with blue peak markers, then the peak table. The canvases
    ''' requested with 1 and left undrawn sit between these sections.
    ''' </summary>
    Public Sub PrintPage(ByVal Paper As cPaper)
        Paper.Start()

        '点 試料名称
        With Paper.GetCanvas(1, 0.0, True)
            Dim Frame As New List(Of cValueItem)
            Frame.Add(New cValueItem("", DataSPC.Path))
            .FrameBox(, Style.String)
            .DrawItem(Frame)
        End With

        '点 データ項目
        With Paper.GetCanvas(2, 0.0, True)
            With .NewCanvas2(0.0, 0.6)
                Dim Frame As New List(Of cValueItem)
                Frame.Add(New cValueItem(DataSPC.Sample.Sample, spc.Sample))
                Frame.Add(New cValueItem(DataSPC.Sample.Comment, spc.Comment))
                .FrameBox(, Style.String)
                .DrawItem(Frame)
            End With
            With .NewCanvas2(0.6, 1.0)
                Dim Frame As New List(Of cValueItem)
                Frame.Add(New cValueItem(DataSPC.Sample.Recipe, spc.Recipe))
                Frame.Add(New cValueItem(DataSPC.Sample.DateTime, spc.DateTime))
                .FrameBox(, Style.String)
                .DrawItem(Frame)
            End With
        End With

        Paper.GetCanvas(1, 0.0, True)

        ' Only the first XRD entry and its first measurement are printed; with no XRD entry this
        ' line throws.
        Dim XRD As cXRD = DataSPC.XRD(0)
        Dim Measure As cMeasureXRD = XRD.Measure(0)
        With Paper.GetCanvas(3, 0.0, True)
            Dim Frame As List(Of cValueItem)
            With .NewCanvas2(0.0, 0.2)
                Frame = New List(Of cValueItem)
                Frame.Add(New cValueItem(Measure.Start, spc.StartThetaXRD))
                Frame.Add(New cValueItem(Measure.Stop, spc.StopThetaXRD))
                Frame.Add(New cValueItem(Measure.Step, spc.StepThetaXRD))
                .FrameBox(, Style.String)
                .DrawItem(Frame)
            End With
            With .NewCanvas2(0.2, 0.4)
                Frame = New List(Of cValueItem)
                Frame.Add(New cValueItem(Measure.Voltage, spc.VoltageXRD))
                Frame.Add(New cValueItem(Measure.Current, spc.CurrentXRD))
                .FrameBox(, Style.String)
                .DrawItem(Frame)
            End With
            With .NewCanvas2(0.4, 0.6)
                Frame = New List(Of cValueItem)
                Frame.Add(New cValueItem(Measure.Move.ToString, spc.MoveModeXRD))
                ' Scan mode prints the speed with its unit cleared; any other mode prints the
                ' fixed time and the fixed count instead.
                If Measure.Move = MoveModeXRDEnum.Scan Then
                    Frame.Add(New cValueItem(Measure.Speed, spc.MoveSpeedXRD))
                    Frame(Frame.Count - 1).Unit = Nothing
                Else
                    Frame.Add(New cValueItem(Measure.FixTime, spc.FixTimeXRD))
                    Frame.Add(New cValueItem(Measure.FixCount, spc.FixCountXRD))
                End If
                .FrameBox(, Style.String)
                .DrawItem(Frame)
            End With
            With .NewCanvas2(0.6, 0.8)
                Frame = New List(Of cValueItem)
                Frame.Add(New cValueItem(Measure.DSlit, spc.DSlitXRD))
                Frame.Add(New cValueItem(Measure.SSlit, spc.RSlitXRD))
                Frame.Add(New cValueItem(Measure.RSlit, spc.SSlitXRD))
                .FrameBox(, Style.String)
                .DrawItem(Frame)
            End With
            With .NewCanvas2(0.8, 1.0)
                Frame = New List(Of cValueItem)
                Frame.Add(New cValueItem(Measure.HighVoltage, spc.HighVoltage))
                Frame.Add(New cValueItem(Measure.PHALower, spc.PHALower))
                Frame.Add(New cValueItem(Measure.PHAWindow, spc.PHAWindow))
                .FrameBox(, Style.String)
                .DrawItem(Frame)
            End With
        End With

        Paper.GetCanvas(1, 0.0, True)

        'Graph

        Dim c As cCanvas = Paper.GetCanvas(15, 0.0, True)
        ' The profile is printed first, and the peak markers are then drawn onto the same canvas
        ' and graph so that they overlay it.
        Dim cp As New cProfileXRD(XRD.Graph, Nothing)
        cp.XRD = XRD
        cp.Print(c)
        For Each Peak In XRD.Peak
            cp.DrawMarker2(Peak, cp.Canvas, cp.Graph, Color.Blue)
        Next
        Paper.GetCanvas(1, 0.0, True)
        '表
        Dim Table As New cList
        With Table
            .AddX("", Basic.MsgX("HKL"))
            .AddX("", Basic.MsgX("2Θ"))
            .AddX("", Basic.MsgX("d値", "d"))
            .AddX("", Basic.MsgX("I/I0"))
            .AddX("", Basic.MsgX("FWHM"))
        End With
        ' Each peak becomes one row with a 1-based row number. Memo fills the HKL column, and
        ' DataX is shown as 2θ through Theta2XRD.ValueToText.
        With DataSPC.XRD(0).Peak
            For i As Integer = 0 To .Count - 1
                Table.AddY("", CStr(i + 1))
                Table.Add(.Item(i).Memo, -1)
                Table.Add(spc.Theta2XRD.ValueToText(.Item(i).DataX), 1)
                Table.Add(.Item(i).Value, 1)
                Table.Add(.Item(i).Ratio, 1)
                Table.Add(.Item(i).Width, 1)
            Next
        End With
        Paper.DrawList(Table)
    End Sub
    Public Sub PrintMargin(ByVal Paper As cPaper)
    End Sub

    ''' <summary>
    ''' One row of the batch summary that Analysis4 fills and Excel writes out. The Element arrays
    ''' are indexed by atom index and sized AtomMax: A holds the measured value, B the certified
    ''' value, C the net, D the ROI, and X measured over certified in percent. maValue is the
    ''' largest absolute difference and mrValue the largest relative difference in percent.
    ''' </summary>
    Public Class cElementItem
        Public Sum As Double
        Public Name, Comment As String
        Public ScorePer, ScorePPM As String
        Public Voltage, Current, Filter1, Filter2, Time As String
        Public DeadTime, ICR, OCR As Double
        Public paValue As Double
        Public paName As String
        Public prValue As Double
        Public prName As String
        Public maValue As Double
        Public maName As String
        Public mrValue As Double
        Public mrName As String
        Public ElementA(mAtom.AtomMax - 1) As String
        Public ElementB(mAtom.AtomMax - 1) As String
        Public ElementC(mAtom.AtomMax - 1) As String
        Public ElementD(mAtom.AtomMax - 1) As String
        Public ElementX(mAtom.AtomMax - 1) As String
    End Class

    Public Delegate Sub FileAction(ByVal Path As String)

End Class
