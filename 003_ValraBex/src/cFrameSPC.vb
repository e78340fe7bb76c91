''' <summary>
''' Hosts the profile-analysis screen for one spectrum held by a cDataSPC, and adds batch tools that
''' walk folders of saved spectra. SetDialog builds one child frame per XRF and XRD entry of the
''' current spectrum, and the single-file handlers (analyse, recipe, load, save, next file) act on
''' that spectrum. The batch handlers each load every matching file into a local spectrum, process
''' it, and write a CSV report that is opened afterwards. The Spectrum field is a cached copy of
''' DataSPC.Spectrum, so handlers that load a different file must reassign both and call Build
''' before the screen matches the data. Analysis4 fills a list of cElementItem rows, and Excel turns
''' that list into a table.
''' </summary>
Public Class cFrameSPC
    Inherits cFrame
    ''' <summary>
    ''' Owner of the spectrum shown on this screen; loading handlers replace its Spectrum and then
    ''' call Build so the child frames are recreated.
    ''' </summary>
    Public DataSPC As cDataSPC
    ''' <summary>
    ''' Taken from DataSPC.Spectrum in the constructor, and reassigned only by
    ''' NextDataButton_Action, which keeps the two in step when moving to another file.
    ''' </summary>
    Public Spectrum As cSpectrum
    
    Public WithEvents StartButton As cAction
    Public WithEvents NextDataButton As cAction
    Public WithEvents NextData2Button As cAction
    Public WithEvents NextData3Button As cAction
    Public WithEvents RecipeButton As cAction
    Public WithEvents SaveRecipeButton As cAction
    Public WithEvents LoadRecipeButton As cAction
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
    ''' Creates every toolbar action up front, so the WithEvents handlers below are wired before
    ''' SetDialog places any of them. It then caches the data object's spectrum.
    ''' </summary>
    Sub New(ByVal DataSPC As cDataSPC)
        MyBase.New("FrameSPC", "プロファイル解析")

        StartButton = New cAction(MsgX("解析開始", "Analysis"), Resource.img.Start, MsgX("解析計算を行います。"), , False)
        NextDataButton = New cAction(MsgX("次データ", "Next Data"), Resource.img.Start, MsgX("次のデータを表示します。"), , False, False)
        NextData2Button = New cAction(MsgX("保存次", "Save Next"), Resource.img.Start, MsgX("このデータを保存してから、次のデータを表示します。"), , False, False)
        NextData3Button = New cAction(MsgX("保存次", "Save Next"), Resource.img.Start, MsgX("このデータを保存してから、次のデータを表示します。"), , , False)
        RecipeButton = New cAction(MsgX("レシピ表示", "Edit Recipe"))
        SaveRecipeButton = New cAction(MsgX("レシピセーブ", "Save Recipe"))
        LoadRecipeButton = New cAction(MsgX("レシピロード", "Load Recipe"))
        EDFLoadButton = New cAction(MsgX("EDFデータロード", "Load EDF Data"))
        DATLoadButton = New cAction(MsgX("DATデータロード", "Load DAT Data"))
        RawSaveButton = New cAction(MsgX("生データセーブ", "Save Raw Data"))
        AddXRFButton = New cAction(MsgX("XRFタブの追加", "Add XRF"))


        AutoAnalysisButton = New cAction(MsgX("連続解析", "AutoAnalysis"))
        AutoAnalysisButton2 = New cAction(MsgX("連続解析(Recipe)", "AutoAnalysis"))
        AutoCalibrationButton = New cAction(MsgX("連続エネルギー校正", "AutoEnergyCalibration"))
        AutoSetCalibrationButton = New cAction(MsgX("連続校正値セット", ""))
        AutoMakeRecipeButton = New cAction(MsgX("自動レシピ作成", ""))
        AutoResultCorrectButton = New cAction(MsgX("自動Result補正値作成", ""))
        AutoPileButton = New cAction(MsgX("連続重ね合わせ", ""))
        AutoConvButton = New cAction(MsgX("連続EDFコンバート", ""))
        AutoCurveButton = New cAction(MsgX("自動検量線", ""))
        AutoZipButton = New cAction(MsgX("ZIPデータ解凍", ""))

        AutoAnalysisButton3 = New cAction(MsgX("表作成", ""))
        AutoAnalysisButton4 = New cAction(MsgX("クロスロード", ""))
        AutoAnalysisButton5 = New cAction(MsgX("マトリックスの表", "AutoAnalysis"))
        AutoAnalysisButton6 = New cAction(MsgX("その他", ""))

        AutoAnalysisButton7 = New cAction(MsgX("zaldefen->spc", ""))

        ' Stored after the actions are created, since SetDialog and the handlers read DataSPC and
        ' Spectrum only once the frame is shown.
        Me.DataSPC = DataSPC
        Spectrum = DataSPC.Spectrum

        Me.Flush = True
    End Sub

    ''' <summary>
    ''' Rebuilds the frame contents from the current spectrum each time the dialog is set up. Only
    ''' the Start action is placed on the command bar here, and DataSPC.SampleFrame adds its own
    ''' part before the child frames.
    ''' </summary>
    Public Overrides Sub SetDialog(ByVal Dialog As cDialog)
        Dim FEnabled As Boolean

        Dialog.SetFileMenu(False, False)
        Using Bar As cBar = Dialog.MenuBar(False)
            With Bar
            End With
        End Using


        Using Bar As cBar = Dialog.CommandBar
            With Bar
                .Item(StartButton, True, True, ToolStripItemAlignment.Left)
            End With
        End Using

        DataSPC.SampleFrame(Me)


        ' One cFrameXRF per XRF entry, in list order, each sharing the same spectrum and data
        ' object so that edits in a tab reach the saved file.
        For i = 0 To Spectrum.XRF.Count - 1
            Frame(New cFrameXRF(Spectrum.XRF(i), Spectrum, DataSPC))
        Next i
        For i = 0 To Spectrum.XRD.Count - 1
            Frame(New cFrameXRD(Spectrum.XRD(i), Spectrum, DataSPC))
        Next
        ' Analysis and Next need something to compute. With no XRF and no XRD entries both stay
        ' inactive, and the Save-Next action is hidden.
        FEnabled = Basic.ListCount(Spectrum.XRF) <> 0 Or Basic.ListCount(Spectrum.XRD) <> 0
        StartButton.Active = FEnabled
        NextDataButton.Active = FEnabled
        NextData2Button.Visible = FEnabled
        ' Adding a tab is blocked once exactly four XRF entries exist.
        AddXRFButton.Active = (Basic.ListCount(Spectrum.XRF) <> 4)
    End Sub

    ''' <summary>
    ''' Runs nothing unless DataSPC.Validate passes. XRF work goes through one Spectrum.Execute call
    ''' for all tabs, while each XRD entry is executed on its own. CalcBuild runs after both so that
    ''' combined results use the fresh values. The three refresh calls then push the results to the
    ''' screen.
    ''' </summary>
    Private Sub StartButton_Action() Handles StartButton.Action
        If DataSPC.Validate Then
            Using W As cWait = New cWait
                If DataSPC.Spectrum.XRF.Count <> 0 Then
                    Spectrum.Execute()
                End If

                If DataSPC.Spectrum.XRD.Count <> 0 Then
                    For Each X As cXRD In DataSPC.Spectrum.XRD
                        X.Execute(Nothing)
                    Next
                End If
                DataSPC.Spectrum.CalcBuild()

                DataSPC.Update()
                ControlTouch()
                ControlTopProfile()

            End Using
        End If

    End Sub


    Private Sub RecipeButton_Click(ByVal Button As System.Windows.Forms.MouseButtons, ByVal Control As System.Windows.Forms.Control, ByVal Form As System.Windows.Forms.Form, ByVal Tag As Object) Handles RecipeButton.Click
        Spectrum.ShowDialog()
    End Sub

    Private Sub AddXRFButton_Action() Handles AddXRFButton.Action
        Spectrum.AddXRF()
    End Sub

    Private Sub SaveRecipeButton_Action() Handles SaveRecipeButton.Action
        Dim FileName As String

        ' The recipe is saved only when the spectrum validates, and an empty file name from the
        ' dialog means the user cancelled.
        If Spectrum.Validate Then
            FileName = Basic.SaveDialog(Basic.RecipePath("*" & cSpectrum.RecipeExtension), "cZaldefenFrame.SaveRecipe")
            If FileName <> "" Then
                Spectrum.SaveRecipe(FileName)
            End If
        End If

    End Sub

    Private Sub LoadRecipeButton_Action() Handles LoadRecipeButton.Action
        Dim FileName As String

        FileName = Basic.OpenDialog(Basic.RecipePath("*" & cSpectrum.RecipeExtension), "cZaldefenFrame.LoadRecipe")
        If FileName <> "" Then
            Spectrum.LoadRecipe(FileName)
        End If
    End Sub

    ''' <summary>
    ''' Picks a CSV export, replaces the data object's spectrum with the one EDFLoad returns, and
    ''' rebuilds the spectrum first and then the frame data so the new tabs can be shown.
    ''' </summary>
    Private Sub EDFLoadButton_Action() Handles EDFLoadButton.Action
        Dim FileName As String

        FileName = Basic.OpenDialog(DataPath("*.csv"), "XRFFrame.CSVLoad")
        If FileName <> "" Then
            DataSPC.Spectrum = Spectrum.EDFLoad(FileName)
            DataSPC.Spectrum.Build()
            DataSPC.Build()
        End If
    End Sub

    ''' <summary>
    ''' Each XRF tab rebuilds its raw data before the spectrum is written, so the saved file carries
    ''' the current raw counts.
    ''' </summary>
    Private Sub RawSaveButton_Action() Handles RawSaveButton.Action
        Dim FileName As String

        FileName = Basic.SaveDialog(DataPath("*.zaldefen"), "XRFFrame.RawSave")
        If FileName <> "" Then
            For Each X As cXRF In Spectrum.XRF
                X.MakeRawData()
            Next
            Spectrum.Save(FileName)
        End If
    End Sub

    ''' <summary>
    ''' Steps to the next file with the spectrum extension in the same folder, in sorted order,
    ''' wrapping from the last file to the first. Example: with files A, B and C and C open, the
    ''' match is at the last index, so A is loaded. When the current path is not in the listing,
    ''' nothing changes.
    ''' </summary>
    Private Sub NextDataButton_Action() Handles NextDataButton.Action
        Dim Filenames() As String
        Dim Path As String

        Path = System.IO.Path.GetDirectoryName(Spectrum.Path)
        Filenames = System.IO.Directory.GetFiles(Path, "*" & cSpectrum.Extension)
        System.Array.Sort(Filenames)
        For i As Integer = 0 To Filenames.Count - 1
            If Filenames(i) = Spectrum.Path Then
                ' The loop index is reused as the target index; the Exit For right after the load
                ' keeps that from disturbing the search.
                If i = Filenames.Count - 1 Then
                    i = 0
                Else
                    i = i + 1
                End If
                ' Both the cached field and DataSPC.Spectrum are pointed at the loaded spectrum
                ' before building, so later handlers see the same object.
                Spectrum = Spectrum.Load(Filenames(i))
                DataSPC.Spectrum = Spectrum
                Spectrum.Build()
                DataSPC.Build()
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Stops on a failed validation without saving or moving, and otherwise overwrites the current
    ''' file in place before stepping to the next one.
    ''' </summary>
    Private Sub NextData2Button_Action() Handles NextData2Button.Action
        If Not Spectrum.Validate() Then Exit Sub
        Spectrum.Save(Spectrum.Path)
        NextDataButton_Action()
    End Sub

    '********************************************************************************
    ' 自動分析
    '********************************************************************************
    Private Sub AutoAnalysisButton_Action() Handles AutoAnalysisButton.Action
        Dim FileName As String

        ' The chosen file only identifies a folder; Analysis4 processes every spectrum file in
        ' that folder.
        FileName = OpenDialog(DataPath("*" & cSpectrum.Extension), "cLorbevioFrame.AutoAnalysis")
        If FileName <> "" Then
            Dim Items As New List(Of cElementItem)

            ' False means recipes are not loaded and each spectrum's correction string is cleared
            ' before it is executed.
            Analysis4(Items, FileName, False)
            Excel(FileName, Items)
        End If
    End Sub

    Private Sub AutoAnalysisButton22_Action() Handles AutoAnalysisButton2.Action
        Dim FileName As String

        FileName = OpenDialog(DataPath("*" & cSpectrum.Extension), "cLorbevioFrame.AutoAnalysis")
        If FileName <> "" Then
            Dim Items As New List(Of cElementItem)

            ' True makes each spectrum load the recipe named by its Recipe property before it is
            ' executed.
            Analysis4(Items, FileName, True)
            Excel(FileName, Items)
        End If
    End Sub

    ''' <summary>
    ''' Re-analyses every spectrum file in the folder of Path, saves each one back, writes a CSV of
    ''' its XRF table beside it, and appends one cElementItem per file to Items. The parameter Path
    ''' is reused as the loop variable, so after the first pass it names the current file.
    ''' Cancelling the wait dialog stops the loop, but rows added so far stay in Items.
    ''' </summary>
    Public Sub Analysis4(ByVal Items As List(Of cElementItem), ByVal Path As String, ByVal RecipeFlag As Boolean)
        Using Wait As cWait = New cWait("Auto Analysis")
            Dim Files() As String
            Dim Spectrum As cSpectrum
            Dim aItem As cElementItem

            Files = System.IO.Directory.GetFiles(System.IO.Path.GetDirectoryName(Path), "*" & cSpectrum.Extension)
            For Each Path In Files
                If Wait.Status(System.IO.Path.GetFileName(Path)) Then Exit For
                Spectrum = cSpectrum.Load3(Path)

                ' A non-empty Comment is taken as a certified composition and converted into
                ' analysis settings. The forms accepted are "E1;Matrix" and "E1;Matrix;E2"; with
                ' any other number of ";" parts the whole comment is the matrix list. Each list
                ' entry holds an element name and a value.
                If Spectrum.Comment <> "" Then
                    Spectrum.XRF(0).Analysis = New cAnalysisXRF()
                    Spectrum.XRF(0).Analysis.RecipeEdit = True
                    Dim Sum As Double = 0
                    Dim aText() As String = Split(Spectrum.Comment, ";")
                    Dim Matrix As String = Spectrum.Comment
                    Dim E1 As String = ""
                    Dim E2 As String = ""
                    ' The part count minus two picks the layout. Example: "Fe;Cr18,Ni8" splits
                    ' into 2 parts, so Case 0 gives E1 = "Fe" and Matrix = "Cr18,Ni8".
                    Select Case aText.Count - 2
                        Case 0
                            E1 = aText(0)
                            Matrix = aText(1)
                        Case 1
                            E1 = aText(0)
                            Matrix = aText(1)
                            E2 = aText(2)
                    End Select
                    Spectrum.XRF(0).Analysis.Element = ""
                    ' Every matrix element is added to the analysis element list, and its value is
                    ' added to Sum, which is later used to derive the balance element.
                    For Each Pair As String In Split(Matrix, ",")
                        Dim sElm As String = ""
                        Dim sVal As String = ""
                        SplitElementValue(sElm, sVal, Pair)
                        Spectrum.XRF(0).Analysis.Element = CSV(Spectrum.XRF(0).Analysis.Element, sElm)
                        Sum = Sum + sVal
                    Next
                    Spectrum.Balance = ""
                    If E2 <> "" Then
                        ' E2 values count toward Sum, but their elements are not added to the
                        ' analysis list; the raw E2 text is stored as the Balance instead.
                        For Each Pair As String In Split(E2, ",")
                            Dim sElm As String = ""
                            Dim sVal As String = ""
                            SplitElementValue(sElm, sVal, Pair)
                            Sum = Sum + sVal
                        Next
                        Spectrum.Balance = E2
                    End If
                    ' E1 is the balance element, given 100 minus all other values. Example:
                    ' "Fe;Cr18,Ni8" gives Sum 26, so "Fe74.0000" is placed in front of the matrix
                    ' list.
                    If E1 <> "" Then
                        Spectrum.XRF(0).Analysis.Element = CSV(Spectrum.XRF(0).Analysis.Element, E1)
                        Matrix = CSV(E1 & Format(100 - Sum, "0.0000"), Matrix)
                    End If
                    If Matrix <> "" Then
                        Spectrum.Certify = Matrix
                    End If
                    ' The comment is cleared and the recipe is named after the containing folder,
                    ' so the saved file is not converted again on a later run and recipe mode
                    ' finds a recipe named after the folder.
                    Spectrum.Comment = ""
                    Spectrum.Recipe = System.IO.Path.GetFileName(System.IO.Path.GetDirectoryName(Path))
                End If
                If RecipeFlag Then
                    Spectrum.LoadRecipe(RecipePath(Spectrum.Recipe & cSpectrum.RecipeExtension))
                Else
                    Spectrum.Correct = ""
                End If
                ' Execute runs before saving, so the saved file and the CSV beside it hold the
                ' newly computed results.
                Spectrum.Execute()
                Spectrum.Save(Path)
                SaveText(System.IO.Path.ChangeExtension(Path, ".csv"), Spectrum.XRF(0).TABText().ToString.Replace(vbTab, ","))

                aItem = New cElementItem
                aItem.Sum = Spectrum.XRF(0).Engine.sum
                aItem.Comment = Spectrum.Certify
                aItem.Voltage = Spectrum.XRF(0).Voltage
                aItem.Current = Spectrum.XRF(0).Current
                aItem.Filter1 = Spectrum.XRF(0).Filter1
                aItem.Filter2 = Spectrum.XRF(0).Filter2
                aItem.Time = Spectrum.XRF(0).MeasureTime
                aItem.maValue = 0
                Dim Score As Double = 0
                Dim ScorePPM As Double = 0
                ' With certified values, each entry is split into symbol and number, and peaks
                ' with that symbol produce the comparison columns. An entry whose second character
                ' is a digit has a one-letter symbol ("C0.5" gives C, 0.5); otherwise the first
                ' two characters are the symbol ("Cr17.34" gives Cr, 17.34).
                If Spectrum.Certify <> "" Then
                    Dim M() As String = Split(Spectrum.Certify, ",")
                    Dim Elm As New List(Of String)

                    For Each Value As String In M
                        Dim aName As String
                        Dim ePPM As Double
                        If IsNumeric(Value.Substring(1, 1)) Then
                            aName = Value.Substring(0, 1)
                            ePPM = CDbl(Value.Substring(1))
                        Else
                            aName = Value.Substring(0, 2)
                            ePPM = CDbl(Value.Substring(2))
                        End If

                        For i = 0 To Spectrum.Peak.Count - 1
                            Dim bPeak = Spectrum.Peak(i)
                            If aName = bPeak.Name Then
                                ' ElementX is the measured value as a percentage of the peak's
                                ' certified value, and the per-element arrays are indexed by the
                                ' atom table index, not by peak order.
                                aItem.ElementX(mAtom.AtomData(aName).Index) = Format(Math.Abs(CDbl(bPeak.Value) / CDbl(bPeak.Certify)) * 100, "0.00000")
                                aItem.ElementA(mAtom.AtomData(aName).Index) = bPeak.Value
                                aItem.ElementB(mAtom.AtomData(aName).Index) = Format(ePPM, "0.00000")
                                With Spectrum.XRF(0)
                                    ' Net and ROI come from the first XRF engine's atom whose
                                    ' AtomIndex matches; with no match, those columns stay empty.
                                    For n = 0 To .Engine.Atom.Count - 1
                                        If .Engine.Atom(n).AtomIndex = mAtom.AtomData(aName).Index Then
                                            aItem.ElementC(mAtom.AtomData(aName).Index) = .Engine.Atom(n).Net
                                            aItem.ElementD(mAtom.AtomData(aName).Index) = .Engine.Atom(n).ROI
                                        End If
                                    Next
                                End With

                                ' Squared differences from the certified values are summed over
                                ' all matched peaks; their square root becomes ScorePer.
                                Score = Score + Math.Pow(ePPM - Val(bPeak.Value), 2)

                                Dim Text1 As String = aName & "(" & Format(ePPM, "0.00") & ")"
                                Dim Text2 As Double = Math.Abs(ePPM - CDbl(bPeak.Value))
                                ' maValue keeps the largest absolute difference, and mrValue the
                                ' largest difference relative to the peak's own Certify value.
                                ' Example: certified 17.34 and measured 17.0 give 0.34 absolute
                                ' and about 1.96 percent.
                                aItem.maValue = Math.Max(aItem.maValue, Text2)
                                aItem.mrValue = Math.Max(aItem.mrValue, Math.Abs(ePPM - CDbl(bPeak.Value)) / CDbl(bPeak.Certify) * 100)
                            End If
                        Next i
                    Next
                Else

                    ' Without certified values, only the measured value, net and ROI are filled
                    ' for each peak.
                    For i = 0 To Spectrum.Peak.Count - 1
                        Dim bPeak = Spectrum.Peak(i)

                        Dim ElementName = bPeak.Name

                        aItem.ElementA(mAtom.AtomData(ElementName).Index) = bPeak.Value
                        With Spectrum.XRF(0)
                            For n = 0 To .Engine.Atom.Count - 1
                                If .Engine.Atom(n).AtomIndex = mAtom.AtomData(ElementName).Index Then
                                    aItem.ElementC(mAtom.AtomData(ElementName).Index) = .Engine.Atom(n).Net
                                    aItem.ElementD(mAtom.AtomData(ElementName).Index) = .Engine.Atom(n).ROI
                                End If
                            Next
                        End With
                    Next i
                End If
                aItem.Name = System.IO.Path.GetFileNameWithoutExtension(Path)
                aItem.ScorePer = Format(Math.Sqrt(Score), "0.00000")
                aItem.ScorePPM = Format(ScorePPM, "0.00")

                aItem.DeadTime = Spectrum.XRF(0).DeadRate
                ' A non-empty DeadRate5 replaces the plain DeadRate in the report.
                If Spectrum.XRF(0).DeadRate5 <> "" Then aItem.DeadTime = CDbl(Spectrum.XRF(0).DeadRate5)
                aItem.ICR = Val(Spectrum.XRF(0).ICR)
                aItem.OCR = Val(Spectrum.XRF(0).OCR)
                Items.Add(aItem)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Writes one table for the whole batch into the folder of Path, named after that folder.
    ''' Example: a file in folder Run1 gives Run1.csv inside Run1. The file is then opened with the
    ''' program the system associates with CSV.
    ''' </summary>
    Public Sub Excel(ByVal Path As String, ByVal Items As List(Of cElementItem))
        Dim aText As String
        Dim I2 As Boolean()

        Path = System.IO.Path.GetDirectoryName(Path)
        Path = System.IO.Path.Combine(Path, System.IO.Path.GetFileName(Path) & ".csv")

        Using File As cFile = New cFile(Path, OpenMode.Output)
            aText = CSV("sub(abs)", "sub(rel)", "Name", "Certify", "Score", "DeadRate(%)", "ICR", "OCR", "Voltage", "Current", "Filter1", "Filter2", "Time", "Sum")
            ' I2 marks each atom index that has a measured value in at least one item, so the
            ' table only gets column groups for elements that occur somewhere in the batch.
            ReDim I2(AtomMax - 1)

            For a As Integer = 0 To AtomMax - 1
                For Each Item In Items
                    If Item.ElementA(a) <> "" Then
                        I2(a) = True
                    End If
                Next
                If I2(a) Then
                    ' Each marked element adds five columns in this order: certified, measured,
                    ' certified minus measured, net and ROI.
                    aText = CSV(aText, AtomBase(a).Name & "-Certify," & AtomBase(a).Name & "-Value" & ",sub" & ",Net" & ",ROI")
                End If
            Next
            File.Write(aText)
            For Each Item In Items
                ' Commas in the certified list are replaced by spaces so the list stays in a
                ' single CSV column.
                If IsNothing(Item.Comment) Then Item.Comment = ""
                aText = CSV(Item.maValue, Item.mrValue, Item.Name, Item.Comment.Replace(",", " "), Item.ScorePer, Item.DeadTime, Item.ICR, Item.OCR, Item.Voltage, Item.Current, Item.Filter1, Item.Filter2, Item.Time, Item.Sum)
                For i = 0 To AtomMax - 1
                    If I2(i) Then
                        ' The difference column is filled only when a certified value exists for
                        ' that element.
                        aText = CSV(aText, Item.ElementB(i), Item.ElementA(i), IIf(Item.ElementB(i) <> "", CDbl(Item.ElementB(i)) - CDbl(Item.ElementA(i)), ""), Item.ElementC(i), Item.ElementD(i))
                    End If
                Next
                File.Write(aText)
            Next Item
        End Using

        Process.Start(""""c & Path & """"c)

    End Sub

    ''' <summary>
    ''' Calibrates the first XRF of every spectrum file in the chosen folder and writes one row per
    ''' file to EneCalib.csv in the work folder, which is then opened. Any exception while
    ''' calibrating a file or writing its row is caught, so that file gets no row and the loop
    ''' continues.
    ''' </summary>
    Private Sub AutoCalibrationButton_Action() Handles AutoCalibrationButton.Action
        Dim FileName As String

        FileName = OpenDialog(DataPath("*" & cSpectrum.Extension), "Auto Calibration")
        If FileName <> "" Then
            Using Wait As cWait = New cWait("Auto Calibration")
                Dim Dirs() As String

                FileName = IO.Path.GetDirectoryName(FileName)

                Dirs = System.IO.Directory.GetFiles(FileName, "*" & cSpectrum.Extension)
                Using File As cFile = New cFile(WorkPath("EneCalib.csv"), OpenMode.Output)
                    File.Write("Name,DeadRate,ICR,OCR,Ch1,Ch2,EA,EB,RA,RB,DateTime,FWHM(Fe)")
                    For Each D In Dirs
                        FileName = D
                        If Wait.Status(System.IO.Path.GetFileName(FileName)) Then Exit For

                        Dim Spectrum As cSpectrum

                        ' CSV exports are read with EDFLoad into a new spectrum; other files are
                        ' read with Load3.
                        If IO.Path.GetExtension(FileName).ToUpper = ".csv".ToUpper Then
                            Spectrum = New cSpectrum
                            Spectrum.EDFLoad(FileName)
                        Else
                            Spectrum = cSpectrum.Load3(FileName)
                        End If


                        Try
                            Spectrum.XRF(0).Calibrate(Spectrum)
                            With Spectrum.XRF(0)
                                ' The element table comes from the screen's spectrum, not from the
                                ' file being calibrated, and is searched only for the Fe marker.
                                Dim E As cXRFElement = Me.Spectrum.NewElement
                                Dim P As cXRFEngine = Spectrum.XRF(0).Engine
                                Dim ELine As cElementMarker = Nothing

                                For Each EC In E.Marker
                                    If EC.Name = "Fe" Then
                                        ELine = EC
                                        Exit For
                                    End If
                                Next
                                ' The last column converts the Fe Ka1 energy to a resolution and
                                ' then to a FWHM with the calibrated file's own engine.
                                File.Write(CSV(IO.Path.GetFileNameWithoutExtension(FileName), .DeadRate, .ICR, .OCR, EnergyCh1, EnergyCh2, .CalibrateEA, .CalibrateEB, .CalibrateRA, .CalibrateRB, P.ResolutionToFWHM(P.EnergyToResolution(ELine.Line(Line.Ka1).Energy))))
                            End With
                            If IO.Path.GetExtension(FileName).ToUpper = ".csv".ToUpper Then
                            Else
                            End If
                        Catch ex As Exception
                        End Try
                    Next
                End Using
                Process.Start(""""c & WorkPath("EneCalib.csv") & """"c)
            End Using
        End If

    End Sub

    ''' <summary>
    ''' The chosen file fixes a root two directory levels above it. Every subfolder D of that root
    ''' is expected to hold a spectrum named after D. Example: picking Root\S1\x.zaldefen gives
    ''' Root, and subfolder Root\S2 is read from Root\S2\S2 plus the spectrum extension.
    ''' </summary>
    Private Sub AutoSetCalibrationButton_Action() Handles AutoSetCalibrationButton.Action
        Dim Path As String

        Path = OpenDialog(DataPath("*.zaldefen"), "AutoAnalysis")
        If Path <> "" Then
            Using Wait As cWait = New cWait("Auto Set Calibration")
                Dim Dirs() As String

                Path = IO.Path.GetDirectoryName(IO.Path.GetDirectoryName(Path))

                Dirs = System.IO.Directory.GetDirectories(Path)
                For Each D In Dirs
                    Path = D
                    If Wait.Status(System.IO.Path.GetFileName(Path)) Then Exit For

                    Dim F As String = System.IO.Path.Combine(Path, System.IO.Path.GetFileName(Path) & cSpectrum.Extension)
                    Dim Spectrum As cSpectrum = cSpectrum.Load3(F)

                    ' Each XRF entry takes the system calibration, and the spectrum is then saved
                    ' back to the same file.
                    For Each x In Spectrum.XRF
                        x.GetSystemCalibrate(Spectrum)
                    Next
                    Spectrum.Save(F)
                Next
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Loads every spectrum file in the chosen folder and passes its first XRF entry and file name
    ''' to ShowPile.
    ''' </summary>
    Private Sub AutoPileButton_Action() Handles AutoPileButton.Action
        Dim FileName As String

        FileName = OpenDialog(DataPath("*" & cSpectrum.Extension), "AutoAnalysis")
        If FileName <> "" Then
            Using Wait As cWait = New cWait("Auto Pile")
                Dim Filenames() As String
                Dim Spectrum As cSpectrum

                Filenames = System.IO.Directory.GetFiles(System.IO.Path.GetDirectoryName(FileName), "*" & cSpectrum.Extension)
                For Each FileName In Filenames
                    If Wait.Status(System.IO.Path.GetFileName(FileName)) Then Exit For
                    Spectrum = cSpectrum.Load3(FileName)
                    ShowPile(Spectrum.XRF(0), System.IO.Path.GetFileNameWithoutExtension(FileName))
                Next
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Creates the shared pile window on first use and reuses it afterwards. Setting TopMost on and
    ''' then off brings the window to the front without keeping it above other windows.
    ''' </summary>
    Public Sub ShowPile(ByVal XRF As cXRF, ByVal Name As String)
        Dim PD As cPile

        PD = New cPile()

        If IsNothing(mProgram.Program.PileForm) Then
            mProgram.Program.PileForm = New PileForm()
        End If
        mProgram.Program.PileForm.Show()
        mProgram.Program.PileForm.TopMost = True
        mProgram.Program.PileForm.TopMost = False
    End Sub

    ''' <summary>
    ''' Converts CSV exports in bulk. The root is the parent of the folder holding the chosen CSV,
    ''' and each subfolder D must contain D.csv. Example: Root\S1\S1.csv is saved as Root\S1 plus
    ''' the spectrum extension, beside the folder rather than inside it.
    ''' </summary>
    Private Sub AutoConvButton_Action() Handles AutoConvButton.Action
        Dim Spectrum As cSpectrum = New cSpectrum
        Dim Path = OpenDialog(DataPath("*.csv"), "AutoConvButton")

        If Path <> "" Then
            Using Wait As cWait = New cWait("Auto EDF Conv")
                Dim Dirs() As String
                Dirs = System.IO.Directory.GetDirectories(System.IO.Path.GetDirectoryName(System.IO.Path.GetDirectoryName(Path)))
                For Each D In Dirs
                    Path = D
                    If Wait.Status(System.IO.Path.GetFileName(Path)) Then Exit For
                    Dim F As String = System.IO.Path.Combine(Path, System.IO.Path.GetFileName(Path) & ".csv")

                    ' One spectrum object is reused for every folder; each EDFLoad call reloads it
                    ' and its comment is cleared before saving.
                    Spectrum.EDFLoad(F)
                    Spectrum.Comment = ""
                    Spectrum.Save(System.IO.Path.GetDirectoryName(F) & cSpectrum.Extension)
                Next
            End Using
        End If
    End Sub

    '非標準
    Private Sub AutoAnalysisButton2_Action() Handles AutoAnalysisButton5.Action
        ' Builds a matrix table for a composition typed by the user, with element names and mass
        ' percentages, such as the default Fe71.33,Cr17.34,Ni9.52,Mn1.81. An empty input does
        ' nothing.
        Dim FileName As String

        FileName = InputBox2("例: Ag71,Cu29", "Fe71.33,Cr17.34,Ni9.52,Mn1.81")
        If FileName <> "" Then
            Dim E As cXRFElement = Spectrum.NewElement
            Dim P1 As cXRFEngine = Spectrum.XRF(0).NewEngine()
            Dim P2 As cXRFEngine = Spectrum.XRF(0).NewEngine()
            Dim Text As String
            Dim aE As String()
            Dim aV As String
            Dim ElementName As String
            Dim ElementValue As String

            ' Both engines go through the same Make, StartFP and Start steps and receive the same
            ' peaks, so their atom and line lists line up index for index, which the table loop
            ' below relies on.
            P1.Make()
            P1.StartFP(E)
            P1.Start()

            P2.Make()
            P2.StartFP(E)
            P2.Start()

            aE = Split(FileName, ",")
            For Each aV In aE
                ElementName = ""
                ElementValue = ""
                SplitElementValue(ElementName, ElementValue, aV)
                ' Percentages are stored as fractions. Example: Fe71.33 adds Fe with 0.7133 as
                ' both peak weight and FP weight.
                P1.AddPeak(E.AtomData2(ElementName), CDbl(ElementValue) / 100)
                P1.Atom(P1.Atom.Count - 1).WeightFP = CDbl(ElementValue) / 100
                P2.AddPeak(E.AtomData2(ElementName), CDbl(ElementValue) / 100)
                P2.Atom(P2.Atom.Count - 1).WeightFP = CDbl(ElementValue) / 100
            Next

            P1.AtomFlush(E)
            P2.AtomFlush(E)
            ' The two engines run the FP calculation with opposite flags, and each is given both
            ' engines.
            P1.CalcFP(True, P1, P2)
            P2.CalcFP(False, P1, P2)

            Text = WorkPath("Matrix.csv")
            Using File As cFile = New cFile(Text, OpenMode.Output)

                FileName = "Name"
                ' Line codes 0 to 20 each get three columns: second engine, first engine minus
                ' second engine, and first engine.
                For a As Integer = 0 To 20
                    FileName = CSV(FileName, LineName(a) & "-1", LineName(a) & "-2", LineName(a))
                Next
                File.Write(FileName)

                For Atom As Integer = 0 To P1.Atom.Count - 1
                    FileName = AtomBase(P1.Atom(Atom).AtomIndex).Name
                    Dim aL1 As Integer
                    For aL1 = 0 To 20
                        ' A line the atom actually has fills its three columns and jumps past the
                        ' blanks. A line it lacks gets three empty columns, so every row keeps the
                        ' header's width.
                        For aL2 As Integer = 0 To P1.Atom(Atom).Line.Count - 1
                            If aL1 = P1.Atom(Atom).Line(aL2).Line Then
                                FileName = CSV(FileName, P2.Atom(Atom).Line(aL2).Ratio * P2.Atom(Atom).Height, (P1.Atom(Atom).Line(aL2).Ratio * P1.Atom(Atom).Height) - (P2.Atom(Atom).Line(aL2).Ratio * P2.Atom(Atom).Height), P1.Atom(Atom).Line(aL2).Ratio * P1.Atom(Atom).Height)
                                GoTo NextLine
                            End If
                        Next aL2
                        FileName = FileName & ",,,"
NextLine:
                    Next aL1
                    File.Write(FileName)
                Next Atom
            End Using
            Process.Start(""""c & Text & """"c)
        End If
    End Sub

    '非標準
    Private Sub AutoAnalysisButton3_Action() Handles AutoAnalysisButton3.Action
        ' Writes Matrix2.csv for the current spectrum: FP intensities from a new engine seeded
        ' with the current first-XRF atom weights, then net intensities and ROI values from the
        ' existing engine. Rows follow the existing engine's atom order, and the new engine's
        ' atoms line up with them because they are added in that same order.
        Dim E As cXRFElement
        Dim P1 As cXRFEngine
        Dim aText As String
        Dim ExPath As String

        E = Spectrum.NewElement

        P1 = Spectrum.XRF(0).NewEngine2(Spectrum)
        P1.Make()

        P1.StartFP(E)
        P1.Start()
        For Each P In Spectrum.XRF(0).Engine.Atom
            P1.AddPeak(E.Element(P.AtomIndex), P.Weight)
            P1.Atom(P1.Atom.Count - 1).WeightFP = P.Weight
        Next
        P1.AtomFlush(E)

        ' Only the first engine is passed, unlike the two-engine matrix table.
        P1.CalcFP(True, P1)

        ExPath = WorkPath("Matrix2.csv")
        Using Ex As cFile = New cFile(ExPath, OpenMode.Output)
            aText = "Name"
            For aL1 As Integer = 0 To 20
                aText = CSV(aText, LineName(aL1) & "-FP")
            Next
            For aL1 As Integer = 0 To 20
                aText = CSV(aText, LineName(aL1) & "-NET")
            Next
            aText = CSV(aText, "Ka-ROI,Kb-ROI,La-ROI,Lb-ROI,Ll-ROI,Le-ROI")
            Ex.Write(aText)

            With Spectrum.XRF(0).Engine
                For Atom As Integer = 0 To .Atom.Count - 1
                    aText = AtomBase(.Atom(Atom).AtomIndex).Name
                    ' There are 21 FP columns, one per line code; a missing line leaves an empty
                    ' column.
                    For aL1 As Integer = 0 To 20
                        For aL2 As Integer = 0 To P1.Atom(Atom).Line.Count - 1
                            If aL1 = P1.Atom(Atom).Line(aL2).Line Then
                                aText = CSV(aText, P1.Atom(Atom).Line(aL2).Ratio * P1.Atom(Atom).Height)
                                GoTo NextLine
                            End If
                        Next aL2
                        aText = aText & ","
NextLine:
                    Next aL1
                    For aL1 As Integer = 0 To 20
                        For aL2 As Integer = 0 To .Atom(Atom).Line.Count - 1
                            If aL1 = .Atom(Atom).Line(aL2).Line Then
                                ' The net value is ratio times height times the net factor for the
                                ' line's resolution at its energy.
                                aText = CSV(aText, .Atom(Atom).Line(aL2).Ratio * .Atom(Atom).Height * .ResolutionToNet(.EnergyToResolutionCh(.Atom(Atom).Line(aL2).Energy)))
                                GoTo NextLine2
                            End If
                        Next aL2
                        aText = aText & ","
NextLine2:
                    Next aL1

                    ' There are six ROI columns, one each for Ka1, Kb1, La1, Lb1, Ll and Le,
                    ' matching the header.
                    aText = CSV(aText, .CalcROI(E.Element(.Atom(Atom).AtomIndex), Line.Ka1))
                    aText = CSV(aText, .CalcROI(E.Element(.Atom(Atom).AtomIndex), Line.Kb1))
                    aText = CSV(aText, .CalcROI(E.Element(.Atom(Atom).AtomIndex), Line.La1))
                    aText = CSV(aText, .CalcROI(E.Element(.Atom(Atom).AtomIndex), Line.Lb1))
                    aText = CSV(aText, .CalcROI(E.Element(.Atom(Atom).AtomIndex), Line.Ll))
                    aText = CSV(aText, .CalcROI(E.Element(.Atom(Atom).AtomIndex), Line.Le))

                    Ex.Write(aText)
                Next Atom
            End With
        End Using
        Process.Start(""""c & ExPath & """"c)

    End Sub

    ''' <summary>
    ''' Fits one equation per element from the (measured, certified) pairs of every peak across the
    ''' folder's spectra. The coefficient pair from Answer1 is collected as "Name,r,x" entries
    ''' joined by ";", skipping elements where r is 1 and x is 0. The result goes to the clipboard
    ''' and to the Curve of the screen's spectrum.
    ''' </summary>
    Private Sub AutoResultCorrectButton_Action() Handles AutoResultCorrectButton.Action
        Dim FileName As String

        FileName = OpenDialog(DataPath("*" & cSpectrum.Extension), "AutoAnalysis")
        Dim aEq(AtomMax - 1) As cEquation
        If FileName <> "" Then
            Using Wait As cWait = New cWait("Auto Result Correct")
                Dim Filenames() As String
                Dim Spectrum As cSpectrum
                Dim Index As Integer

                Filenames = System.IO.Directory.GetFiles(System.IO.Path.GetDirectoryName(FileName), "*" & cSpectrum.Extension)
                For Each FileName In Filenames
                    If Wait.Status(System.IO.Path.GetFileName(FileName)) Then Exit For
                    Spectrum = cSpectrum.Load3(FileName)
                    For Each Peak In Spectrum.Peak
                        Index = mAtom.AtomData(Peak.Name).Index
                        ' An equation is created the first time an element appears, and then it
                        ' collects pairs from every file that has that element.
                        If IsNothing(aEq(Index)) Then aEq(Index) = New cEquation
                        aEq(Index).Add(Val(Peak.Value), Val(Peak.Certify))
                    Next
                Next
            End Using

            Dim A As String = ""
            Dim r As Double
            Dim x As Double

            For i = 0 To AtomMax - 1
                If IsObject(aEq(i)) Then
                    aEq(i).Answer1(r, x)
                    If Not (r = 1 And x = 0) Then
                        A &= IIf(A <> "", ";", "") & CSV(AtomBase(i).Name, Format(r, "0.000000E+00"), Format(x, "0.000000E+00"))
                    End If
                End If
            Next
            SetClipboardText(A)

            ' The loop's local spectrum exists only inside the Using block, so this refers to the
            ' frame's own spectrum.
            With Spectrum
                .Curve = A
                .Update()
            End With
        End If
    End Sub


    ''' <summary>
    ''' Builds a correction recipe by trial. Every spectrum in the folder is analysed with the
    ''' current correction string, and each element's factor is nudged toward agreement with the
    ''' certified value. Only elements listed in the files' analysis settings are gathered into the
    ''' final element list. The result is stored on the screen's spectrum.
    ''' </summary>
    Private Sub AutoElementCorrectButton_Action() Handles AutoMakeRecipeButton.Action
        ' Peaks whose measured value is at or below this level, 0.1 by default, are not adjusted.
        Dim CorrectLevel As Double = Basic.GetSystemValue("CorrectLevel", "0.1")
        Dim FileName As String

        FileName = OpenDialog(DataPath("*" & cSpectrum.Extension), "AutoAnalysis")
        If FileName <> "" Then
            Dim Spectrums As New List(Of cSpectrum)

            Using Wait As cWait = New cWait("Auto MakeRecipe")
                Dim SampleMark(AtomMax - 1) As Boolean
                Dim Files() As String
                Dim Spectrum As cSpectrum

                Files = System.IO.Directory.GetFiles(System.IO.Path.GetDirectoryName(FileName), "*" & cSpectrum.Extension)
                For Each FileName In Files
                    ' Only the status text is updated; the return value is ignored, so cancelling
                    ' while files load does not stop loading.
                    Wait.Status(System.IO.Path.GetFileName(FileName))
                    Spectrum = cSpectrum.Load3(FileName)
                    Spectrums.Add(Spectrum)
                    For Each Item In Split(Spectrum.XRF(0).Analysis.Element, ",")
                        If Item <> "" Then SampleMark(AtomData(Item).Index) = True
                    Next
                Next

                Dim Element As String = ""
                ' This local string shadows the CSV helper, which is why the helper is called as
                ' Basic.CSV inside this method.
                Dim CSV As String = ""
                For i = 0 To AtomMax - 1
                    If SampleMark(i) Then
                        Element = Basic.CSV(Element, AtomBase(i).Name)
                    End If
                Next

                Dim LevelFactor As Double = 1
                ' Three passes with step sizes 0.1, 0.01 and 0.001, so the factors are adjusted
                ' coarsely first and finely later.
                For n = 0 To 2
                    LevelFactor = LevelFactor * 0.1
                    For s = 0 To 0
                        ' The correction string is carried from one spectrum to the next, so each
                        ' file's adjustment feeds into how the next file is executed.
                        For Each Spectrum In Spectrums
                            ' Cancel leaves the method; no later pass runs and nothing is applied
                            ' to the screen's spectrum.
                            If Wait.Status(Basic.CSV(LevelFactor, s, Spectrum.DataName)) Then Exit Sub
                            Spectrum.Correct = CSV
                            Spectrum.Curve = ""
                            Spectrum.Execute()
                            Dim Text As String() = SeparateDimAtomValue(CSV)
                            For Each Item In Spectrum.Peak
                                Dim Index As Integer = mAtom.AtomData(Item.Name).Index
                                If Val(Item.Value) > CorrectLevel Then
                                    If Val(Item.Certify) <> Val(Item.Value) Then
                                        If Text(Index) = "" Then
                                            Text(Index) = "1"
                                        End If
                                        ' An element without a factor starts at 1. It goes down by
                                        ' the step when measured exceeds certified and up
                                        ' otherwise. Example: measured 10.5 against certified 10.0
                                        ' in the first pass gives 0.9.
                                        Text(Index) = Val(Text(Index)) + IIf(Val(Item.Certify) < Val(Item.Value), 1, -1) * LevelFactor
                                        If Item.Name = "Mo" Then
                                            Trace.WriteLine(Text(Index) & "," & Item.Certify & "," & Item.Value)
                                        End If
                                    End If
                                End If
                            Next
                            CSV = MakeDimAtomValue(Text)

                        Next
ExitSub:
                    Next
                Next

                ' An XRF entry and an analysis object are created when missing, so the element
                ' list and correction can be assigned.
                If IsNothing(Me.Spectrum.XRF) Then Me.Spectrum.AddXRF()
                If IsNothing(Me.Spectrum.XRF(0).Analysis) Then Me.Spectrum.XRF(0).Analysis = New cAnalysisXRF
                Me.Spectrum.XRF(0).Analysis.Element = Element
                Me.Spectrum.Correct = CSV
                Me.Spectrum.Update()
            End Using
        End If

    End Sub

    Private Sub AutoAnalysisButton4_Action() Handles AutoAnalysisButton4.Action

    End Sub


    '非標準
    Private Sub AutoAnalysisButton6_Action() Handles AutoAnalysisButton6.Action
        ' Writes one row per entry in the atom table: fluorescence yields, edge energies for K,
        ' L1, L2 and L3, and the jump ratio at each of those edges.
        Dim Element As cXRFElement = Spectrum.NewElement
        Dim E As cXRFEngine = Spectrum.XRF(0).Engine


        Using File As cFile = New cFile("C:\Data\Element.csv", OpenMode.Output)
            Dim Text As String
            File.Write(CSV("No,Atom,FluorYieldK,FluorYieldL1,FluorYieldL2,FluorYieldL3,EdgeEnergyK,EdgeEnergyL1,EdgeEnergyL2,EdgeEnergyL3,JumpRatioK,JumpRatioL1,JumpRatio2,JumpRatio3"))
            For i As Integer = 0 To AtomMax - 1
                With Element.Element(i)
                    Text = CSV(.Atom, .Name)
                    Text = Text & "," & CSV2(.FluorYield(0), .FluorYield(1), .FluorYield(2), .FluorYield(3))
                    Text = Text & "," & CSV2(.EdgeEnergy(0), .EdgeEnergy(1), .EdgeEnergy(2), .EdgeEnergy(3))
                    Text = Text & "," & CSV2(.JumpRatio(.EdgeEnergy(0), Edge.K), .JumpRatio(.EdgeEnergy(1), Edge.L1), .JumpRatio(.EdgeEnergy(2), Edge.L2), .JumpRatio(.EdgeEnergy(3), Edge.L3))
                    File.Write(Text)
                End With
            Next
        End Using

    End Sub
    ''' <summary>
    ''' Joins values with commas but leaves a field empty for 0, -1 or NaN. Example: values 1.5, 0,
    ''' -1 and NaN give the formatted 1.5 followed by three empty fields. The field count always
    ''' equals the number of values.
    ''' </summary>
    Function CSV2(ByVal ParamArray Value() As Double) As String
        Dim aText As String = ""
        Dim Sep As String = ""

        For Each D As Double In Value
            If D <> 0 And D <> -1 And Not Double.IsNaN(D) Then
                aText = aText & Sep & CSV(D)
            Else
                aText = aText & Sep
            End If
            Sep = ","
        Next

        Return aText
    End Function

    Private Sub AutoAnalysisButton7_Action() Handles AutoAnalysisButton7.Action
        ' Gathers every .zaldefen file under the data folder, including subfolders, and renames
        ' each one to the spectrum extension. IO.File.Move raises an error if a file with the
        ' target name already exists.
        Dim GS As List(Of String) = GetSubDir(DataPath("*.zaldefen"))

        For Each fF As String In GS
            ' A "*.zaldefen" search pattern also matches longer extensions that start with ".zaldefen", so
            ' ".zaldefenX" files are excluded here. The comparison ignores case.
            If IO.Path.GetExtension(fF).ToUpper <> ".zaldefenX".ToUpper Then
                IO.File.Move(fF, IO.Path.ChangeExtension(fF, cSpectrum.Extension))
            End If
        Next

    End Sub
    '部分的にファイル一覧作成するメソッド
    Function GetSubDir(ByVal Path As String, Optional ByVal List As List(Of String) = Nothing) As List(Of String)
        If IsNothing(List) Then
            List = New List(Of String)
        End If

        For Each D As String In System.IO.Directory.GetFiles(System.IO.Path.GetDirectoryName(Path), System.IO.Path.GetFileName(Path))
            List.Add(D)
        Next

        For Each D As String In System.IO.Directory.GetDirectories(System.IO.Path.GetDirectoryName(Path))
            GetSubDir(System.IO.Path.Combine(D, System.IO.Path.GetFileName(Path)), List)
        Next
        Return List

    End Function
    Private Sub NextData3Button_Update() Handles NextData3Button.Update

    End Sub

    ''' <summary>
    ''' Reads a tab-separated text file of angle and intensity into a new spectrum that has a single
    ''' XRD entry. Each line must hold two numbers, otherwise CDbl throws.
    ''' </summary>
    Private Sub DATLoadButton_Action() Handles DATLoadButton.Action
        Dim FileName As String

        FileName = Basic.OpenDialog(DataPath("*.dat"), "FrameSPC.DatLoad")
        If FileName <> "" Then
            DataSPC.Spectrum = New cSpectrum()
            With DataSPC.Spectrum
                .SingleXRD()
                With .XRD(0)
                    Using File As cFile = New cFile(FileName, OpenMode.Input)
                        Do While Not File.Eof
                            Dim aText = Split(File.Read, vbTab)
                            ' Raw, smoothing and profile start as the same intensity and
                            ' background as zero, so all per-point lists keep the angle list's
                            ' length.
                            .Angle.Add(CDbl(aText(0)))
                            .Raw.Add(CDbl(aText(1)))
                            .Smoothing.Add(CDbl(aText(1)))
                            .Profile.Add(CDbl(aText(1)))
                            .Background.Add(0)
                        Loop
                    End Using
                    .Graph.CalcProfile(.Angle, .Raw, 1.2)
                End With

            End With
            ' Only the data object is rebuilt here; the new spectrum already has its XRD data in
            ' place.
            DataSPC.Build()
        End If

    End Sub

    ''' <summary>
    ''' One report row for Analysis4 and Excel. The element arrays are indexed by atom table index:
    ''' A holds the measured value, B the certified value, C the net, D the ROI and X the
    ''' measured-to-certified percentage.
    ''' </summary>
    Public Class cElementItem
        Public Sum As Double
        Public Name As String
        Public Comment As String
        Public ScorePer As String
        Public ScorePPM As String
        Public Voltage As String
        Public Current As String
        Public Filter1 As String
        Public Filter2 As String
        Public Time As String
        Public DeadTime As Double
        Public ICR As Double
        Public OCR As Double
        Public paValue As Double
        Public paName As String
        Public prValue As Double
        Public prName As String
        ''' <summary>
        ''' Largest absolute difference between certified and measured values over all matched
        ''' elements of the spectrum.
        ''' </summary>
        Public maValue As Double
        Public maName As String
        ''' <summary>
        ''' Largest relative difference, as a percentage of each peak's certified value.
        ''' </summary>
        Public mrValue As Double
        Public mrName As String
        Public ElementA(AtomMax - 1) As String
        Public ElementB(AtomMax - 1) As String
        Public ElementC(AtomMax - 1) As String
        Public ElementD(AtomMax - 1) As String
        Public ElementX(AtomMax - 1) As String

    End Class

    Public Delegate Sub FileAction(ByVal Path As String)
End Class
