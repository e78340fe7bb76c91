' Holds one measurement record made of a Spectrum, a Sample, an optional Result and an optional
' Picture, and moves it between memory and a single archive file. Save writes each part into the
' shared Data work folder under the base name "Data", calls MakeZipFile on that folder and copies
' the work Data.zip to the target, then writes CSV output per XRD entry. Load and Load2 copy an
' archive to the same Data.zip, call MakeZipFile on it and read the parts back from the Data
' folder, so these calls reuse and overwrite one work area. Save2 and AutoSave build the target
' name from the sample's date and name. The rest builds edit frames and printed pages from the
' same objects and relays Spectrum's drawing event.
Imports System.IO
Imports System.IO.Path


Public Class cDataSPC
    Inherits cData
    ''' <summary>
    ''' Shared file extension: it forms the wildcard data path in the constructor and the recipe
    ''' file name in RecipeLoad.
    ''' </summary>
    Public Shared Extension As String = ".spc"

    Public Sub SaveCSVItem(File As cFile)
        Sample.SaveCSVItem(File)
    End Sub
    ''' <summary>
    ''' Looks up Name plus ".spc" in the recipe folder; Load returns Nothing when that file does not
    ''' exist.
    ''' </summary>
    Public Function RecipeLoad(Name As String) As cDataSPC
        Return Load(RecipePath(Name & Extension))
    End Function

    Public WithEvents Sample As cSample
    Public WithEvents Result As cResult

#Region "cSpectrum"
    ''' <summary>
    ''' Declared WithEvents so Lorbevio_DrawXRFEvent stays hooked whenever a new spectrum is
    ''' assigned, as Load2 does.
    ''' </summary>
    Public WithEvents Spectrum As cSpectrum
#End Region
    ''' <summary>
    ''' Optional photo; Save writes it as Data.jpg only when it is set, and PrintMeasure draws it
    ''' only when it is set.
    ''' </summary>
    Public Picture As Bitmap

    Public Sub New()
        ' The base path is a wildcard pattern in the data folder, so Load later takes its folder
        ' and its extension when it resolves bare names.
        MyBase.New(DataPath("*" & Extension))

        Sample = New cSample
        Result = New cResult
        Spectrum = New cSpectrum
    End Sub
    Public Overrides Function DataFrame() As cFrame
        Return New cFrameSPC(Me)
    End Function
    ''' <summary>
    ''' Builds a 600 by 400 container holding one cFrameXRD child for each XRD entry of the current
    ''' spectrum, in list order; with no entries the container is empty.
    ''' </summary>
    Public Function NewProfileFrame() As cFrame
        Dim Frame As New cFrame("", "", Nothing, 600, 400, True)

        Dim Xrd As cXRD
        For Each Xrd In Spectrum.XRD
            Call Frame.Frame(New cFrameXRD(Xrd, Spectrum, Me, False))
        Next

        Return Frame
    End Function

    Public Overrides Function Load(Path As String) As cCore
        ' Returns Nothing for a name with no file part or for a missing file. A name with no slash
        ' or backslash is treated as relative: with Me.Path "C:\d\*.spc", "A01" becomes
        ' "C:\d\A01.spc".
        If GetFileNameWithoutExtension(Path) = "" Then Return Nothing

        '相対パスの可能性
        If Path.IndexOfAny("\/".ToCharArray) = -1 Then Path = IO.Path.Combine(GetDirectoryName(Me.Path), Path & GetExtension(Me.Path))

        If Not IO.File.Exists(Path) Then Return Nothing

        ' Creates a fresh instance of the runtime type, so a subclass loads into its own type, and
        ' leaves this object untouched.
        Dim Work As cDataSPC = NewObject(Me.GetType(), "")
        With Work
            .Path = Path

            '圧縮ファイルより読み込み
            Path = WorkPath("Data.zip")
            ' The archive is copied into the work area before MakeZipFile is called, and the parts
            ' are then read from the Data folder, so the source file itself is never opened in
            ' place.
            FileCopy(.Path, Path)
            Call MakeZipFile(Path)

            'スペクトルを読み込む
            Path = WorkPath("Data\" & "Data" & cSpectrum.Extension)
            ' The spectrum is loaded through this object's Spectrum but stored on the new
            ' instance, then built before use.
            .Spectrum = Spectrum.Load(Path)
            .Spectrum.Build()

            'PCTを読み込む
            Path = IO.Path.ChangeExtension(Path, ".jpg")
            If IO.File.Exists(Path) Then
                ' Copying into a second Bitmap and disposing the file-backed one releases the lock
                ' GDI+ keeps on Data.jpg, so a later Save or Load can overwrite the work folder.
                Dim Bitmap As New Bitmap(Path)
                .Picture = New Bitmap(Bitmap)
                Bitmap.Dispose()
            End If

            ' Sample and Result files share the base name "Data" and differ only by extension,
            ' matching the names Save writes.
            .Sample = LoadXML(IO.Path.ChangeExtension(Path, cSample.Extension), GetType(cSample))
            .Result = LoadXML(IO.Path.ChangeExtension(Path, cResult.Extension), GetType(cResult))
        End With

        Return Work
    End Function
    Public Overrides Sub Save(Path As String)
        ' An empty Path saves back to the current file.
        If Path = "" Then Path = Me.Path

        '圧縮ファイルに保存
        Call CreateDirectory(WorkPath("Data"), True)
        ' Every part is named from this base by changing the extension, so Load finds them by the
        ' same rule.
        Dim Base = WorkPath("Data\" & "Data" & cSpectrum.Extension)
        Call Spectrum.Save(Base)

        Call mCore.SaveXML(IO.Path.ChangeExtension(Base, cSample.Extension), Sample)
        ' Without a Result the stale result file is deleted, so a result left in the work folder
        ' by an earlier save or load is not packed again.
        If isObject(Result) Then
            Call mCore.SaveXML(IO.Path.ChangeExtension(Base, cResult.Extension), Result)
        Else
            IO.File.Delete(IO.Path.ChangeExtension(Base, cResult.Extension))
        End If

        If isObject(Picture) Then
            Call Picture.Save(IO.Path.ChangeExtension(Base, ".jpg"), System.Drawing.Imaging.ImageFormat.Jpeg)
        End If

        ' MakeZipFile is called on the filled folder, and the work Data.zip is then copied to the
        ' target.
        Call MakeZipFile(WorkPath("Data"))

        CreateDirectory(GetDirectoryName(Path), False)
        ' Me.Path changes only after the copy succeeds; any copy failure is rethrown as the
        ' localized file-name error, without the original exception.
        Try
            FileCopy(WorkPath("Data.zip"), Path)
            Me.Path = Path
        Catch ex As Exception
            Throw New Exception(Resource.msg.errFileName)
        End Try

        'CSVファイル出力
        Call SaveCSV(Path)
    End Sub
    ''' <summary>
    ''' Writes one CSV output per XRD entry, each passed this object and the same Path.
    ''' </summary>
    Public Sub SaveCSV(Path As String)
        Dim Xrd As cXRD
        For Each Xrd In Spectrum.XRD
            Call Xrd.SaveCSV(Path, Me)
        Next
    End Sub
    ''' <summary>
    ''' Lays out the sample page as blocks of panels whose width fractions add up to about one per
    ''' row: 0.6/0.4, one full panel, four quarters, two halves, then three thirds. In the half and
    ''' third blocks the custom fields alternate across the panels, so 11 and 12 sit side by side
    ''' above 13 and 14.
    ''' </summary>
    Public Sub SampleFrame(Frame As cFrame, Optional Active As Boolean = False)
        'サンプル
        Dim Page = Frame.Page("Sample", MsgX("サンプル", "Sample"))
        Dim B = Page.Block(0)
        Dim V As cPanelView = B.Panel(0.6) 'サンプル名
        Call V.Item(Me.Sample, spc.Sample, ItemBoxStyle.Normal, False, False)
        Call V.Item(Me.Sample, spc.Comment, ItemBoxStyle.Normal, False, False)
        V = B.Panel(0.4)
        Call V.Item(Me.Sample, spc.Recipe, ItemBoxStyle.Normal, False, False)
        Call V.Item(Me.Sample, spc.DateTime, ItemBoxStyle.Normal, False, False)
        B = Page.Block(0)
        V = B.Panel(1.0)
        Call V.Item(Me.Sample, spc.Custom01, ItemBoxStyle.Normal, False, False)
        Call V.Item(Me.Sample, spc.Custom02, ItemBoxStyle.Normal, False, False)
        Call V.Item(Me.Sample, spc.Custom03, ItemBoxStyle.Normal, False, False)
        Call V.Item(Me.Sample, spc.Custom04, ItemBoxStyle.Normal, False, False)
        Call V.Item(Me.Sample, spc.Custom05, ItemBoxStyle.Normal, False, False)
        Call V.Item(Me.Sample, spc.Custom06, ItemBoxStyle.Normal, False, False)

        B = Page.Block(0)
        V = B.Panel(0.25)
        Call V.Item(Me.Sample, spc.Custom07, ItemBoxStyle.Normal, False, False)
        V = B.Panel(0.25)
        Call V.Item(Me.Sample, spc.Custom08, ItemBoxStyle.Normal, False, False)
        V = B.Panel(0.25)
        Call V.Item(Me.Sample, spc.Custom09, ItemBoxStyle.Normal, False, False)
        V = B.Panel(0.25)
        Call V.Item(Me.Sample, spc.Custom10, ItemBoxStyle.Normal, False, False)

        B = Page.Block(0)
        V = B.Panel(0.5)
        Call V.Item(Me.Sample, spc.Custom11, ItemBoxStyle.Normal, False, False)
        Call V.Item(Me.Sample, spc.Custom13, ItemBoxStyle.Normal, False, False)
        V = B.Panel(0.5)
        Call V.Item(Me.Sample, spc.Custom12, ItemBoxStyle.Normal, False, False)
        Call V.Item(Me.Sample, spc.Custom14, ItemBoxStyle.Normal, False, False)

        B = Page.Block(0)
        V = B.Panel(0.33)
        Call V.Item(Me.Sample, spc.Custom15, ItemBoxStyle.Normal, False, False)
        Call V.Item(Me.Sample, spc.Custom18, ItemBoxStyle.Normal, False, False)
        V = B.Panel(0.33)
        Call V.Item(Me.Sample, spc.Custom16, ItemBoxStyle.Normal, False, False)
        Call V.Item(Me.Sample, spc.Custom19, ItemBoxStyle.Normal, False, False)
        V = B.Panel(0.33)
        Call V.Item(Me.Sample, spc.Custom17, ItemBoxStyle.Normal, False, False)
        Call V.Item(Me.Sample, spc.Custom20, ItemBoxStyle.Normal, False, False)
    End Sub

    ''' <summary>
    ''' Reloads into this object rather than a new one. Unlike Load, it does not resolve relative
    ''' names or check that the file exists, and it sets Me.Path before reading.
    ''' </summary>
    Public Sub Load2(Path As String)
        Me.Path = Path

        '一時プロジェクトへコピー
        Path = WorkPath("Data.zip")
        FileCopy(Me.Path, Path)
        Call MakeZipFile(Path)

        Path = WorkPath("Data\" & "Data" & cSpectrum.Extension)
        ' Assigning the WithEvents field rewires the DrawXRFEvent handler to the new spectrum.
        Spectrum = Spectrum.Load(Path)
        Spectrum.Build()

        ' The old picture is disposed first so that a file without Data.jpg leaves Picture empty
        ' instead of keeping the previous photo.
        If isObject(Picture) Then
            Picture.Dispose()
            Picture = Nothing
        End If
        Path = IO.Path.ChangeExtension(Path, ".jpg")
        If IO.File.Exists(Path) Then
            Dim Bitmap As New Bitmap(Path)
            Picture = New Bitmap(Bitmap)
            Bitmap.Dispose()
        End If
        Sample = LoadXML(IO.Path.ChangeExtension(Path, cSample.Extension), GetType(cSample))
        Result = LoadXML(IO.Path.ChangeExtension(Path, cResult.Extension), GetType(cResult))
    End Sub
    Public Sub Save2()
        Dim Name = ActiveFileName(Sample.Sample)
        ' Sample.DateTime must convert with CDate. The name becomes a month folder "yyyy_MM"
        ' holding "yyyyMMdd_HHmmss", followed by "_" and the sample name only when that name is
        ' not empty.
        Name = Format(CDate(Sample.DateTime), "yyyyMMdd_HHmmss") & IIf(Name <> "", "_" & Name, "")
        Name = Format(CDate(Sample.DateTime), "yyyy_MM") & "\" & Name

        Name = DataPath(Name)
        ' The extension comes from the current Path, which is ".spc" for an object that has only
        ' been constructed.
        Name = Name & GetExtension(Path)
        Call Save(Name)
    End Sub
    Public Sub AutoSave(Optional Index As Integer = -1)
        Dim Name = ActiveFileName(Sample.Sample)
        Name = Format(CDate(Sample.DateTime), "yyyyMMdd_HHmmss") & IIf(Name <> "", "_" & Name, "")
        Name = Format(CDate(Sample.DateTime), "yyyy_MM") & "\" & Name

        Name = DataPath(Name)
        ' A zero-based Index gives a one-based suffix: Index 0 adds "_1", Index 2 adds "_3". The
        ' default -1 adds nothing.
        If Index <> -1 Then Name = Name & "_" & (Index + 1)
        Name = Name & GetExtension(Path)

        Call Save(Name)
        ' SaveDataBase does nothing here and exists for subclasses to override; the program
        ' database is refreshed after the file is saved.
        Call SaveDataBase(False)
        Call Program.UpdateDatabase()
    End Sub
    Public Sub GroupSave()
        ' Stores the result under the recipe folder, named after Sample.Recipe, so all samples
        ' sharing a recipe write the same file.
        Call Result.Save(RecipePath(Sample.Recipe & cResult.Extension))
    End Sub
    ''' <summary>
    ''' Returns the edited ROI text only when the dialog closes with OK; otherwise the input comes
    ''' back unchanged.
    ''' </summary>
    Public Function InputROI(Text As String) As String
        Dim frmMeasureRemainROI As New frmProfileROI
        frmMeasureRemainROI.ROI = Text

        frmMeasureRemainROI.XRFData = Me
        If frmMeasureRemainROI.ShowDialog = Windows.Forms.DialogResult.OK Then
            Return frmMeasureRemainROI.ROI
        End If
        Return Text
    End Function

#Region "グラフの描画"
    Public Sub MakeLorbevio()
    End Sub
    Public Event DrawXRFEvent(Canvas As cCanvas, Graph As cGraph, XRF As cXRF)

    ''' <summary>
    ''' Relays the spectrum's drawing event so callers can subscribe on this object without reaching
    ''' into Spectrum.
    ''' </summary>
    Private Sub Lorbevio_DrawXRFEvent(Canvas As cCanvas, Graph As cGraph, XRF As cXRF) Handles Spectrum.DrawXRFEvent
        RaiseEvent DrawXRFEvent(Canvas, Graph, XRF)
    End Sub
#End Region

#Region "印刷"
    Public Sub Print()
        With NewPrinter()
            Call .Printout()
        End With
    End Sub
    Public Sub Preview()
        With NewPrinter()
            Call .Preview(True)
        End With
    End Sub
    ''' <summary>
    ''' The print job takes its name from the file name, and PrintPage and PrintMargin are passed in
    ''' as the page and margin callbacks.
    ''' </summary>
    Public Function NewPrinter() As cPrinter
        Return New cPrinter(GetFileNameWithoutExtension(Path), AddressOf PrintPage, AddressOf PrintMargin)
    End Function
    Public Sub PrintPage(Paper As mPrint.cPaper)
        Call Paper.Start(True)

        ' Takes a canvas 10 units tall from the paper and draws inside a full-size sub-canvas.
        Dim Canvas As cCanvas = Paper.GetCanvas(10, 0.0, True)
        Dim CalcCanvas = Canvas.NewCanvas(0, 0, Canvas.SizeX, Canvas.SizeY)

        ' Only the first XRD entry is printed; with no entries the graph is left out.
        If Spectrum.XRD.Count = 0 Then Exit Sub
        Dim Xrd = Spectrum.XRD(0)
        ' The profile scales use the Theta2XRD and IntensityXRD accessors; the curve is drawn from
        ' Angle against Profile before the frame and scales go on top.
        Dim Profile As New cProfile(Xrd.Graph)
        Profile.ScaleXAccess = spc.Theta2XRD
        Profile.ScaleYAccess = spc.IntensityXRD
        Dim SetupCanvas = Profile.Setup(CalcCanvas)

        Call Profile.Graph.DrawLine(SetupCanvas, Xrd.Angle, Xrd.Profile, Nothing, False)
        Call Profile.DrawFrame(SetupCanvas, ScaleStyle.Scale, ScaleStyle.Scale)
    End Sub
    ''' <summary>
    ''' Prints the sample block and then the custom block, followed by one blank line.
    ''' </summary>
    Public Sub PrintPageXRF(Paper As mPrint.cPaper)
        Call PrintSample(Paper)
        Call PrintCustom(Paper)
        Call Paper.LineFeed(1)
    End Sub
    Private Sub PrintTitle(Paper As mPrint.cPaper)
        Dim Canvas As cCanvas = Paper.GetCanvas(3, 0.0, True)

        Call Canvas.FrameText2(Resource.msg.PrintTitle, ContentAlignment.TopLeft, basColor.ColorBlack.NewColor(3.0, ContentAlignment.TopLeft, 0.0, True, True))

        Dim Path = GetSystemPath("Logo.png")
        If IO.File.Exists(Path) Then
            Using Bitmap As New Bitmap(Path)
                Dim W As Integer, H As Integer
                H = Canvas.SizeY
                ' Scales the logo to the canvas height while keeping its aspect ratio: a 400x100
                ' logo on a 50-unit-high canvas becomes 200 wide.
                W = Bitmap.Width * H / Bitmap.Height
                Using B As New mCanvas.cBitmap(Bitmap, Imaging.ImageFormat.Jpeg, W, H)
                    Call Canvas.FrameImage(B, ContentAlignment.TopRight, 0, 0)
                End Using
            End Using
        End If
    End Sub
    ''' <summary>
    ''' Prints a two-column table with a narrow title column and a value column. It has one row per
    ''' configured title, with surrounding spaces trimmed so that it matches the labels.
    ''' </summary>
    Private Sub PrintSample(Paper As mPrint.cPaper)
        Dim List As New cList

        List.AddX("", "", Nothing, 5, True)
        List.AddX("", "", Nothing, Nothing, True)
        '差し込み
        Dim Custom() = CustomList("Custom", "SampleList")
        Dim I As Integer
        Dim Title As String
        Dim Value As String
        For I = 0 To Custom.Length - 1
            Title = Custom(I)
            Title = Trim(Title) '右スペース対応
            Value = ""
            With Spectrum
                ' RecipeName and GroupName both show Sample.Recipe; a title matching no label
                ' leaves Value empty unless a user field matches below.
                Select Case Title
                Case Resource.msg.Sample : Value = Sample.Sample
                Case Resource.msg.Comment : Value = Sample.Comment
                Case Resource.msg.IndexNumber : Value = Sample.Number
                Case Resource.msg.DateTime : Value = Sample.DateTime
                Case Resource.msg.RecipeName : Value = Sample.Recipe
                Case Resource.msg.GroupName : Value = Sample.Recipe
                Case Resource.msg.MachineName : Value = Resource.msg.MachineValue
                End Select

                'ユーザー項目
                For Each Access In spc.CustomList
                    ' A user field whose title matches overrides the value chosen above; if
                    ' several match, the last one wins.
                    If Access.Title = Title Then
                        Value = GetMember(Sample, Access.Name)
                    End If
                Next
            End With

            List.AddY("", "", True)
            List.Add(Title, Nothing, Nothing, Nothing, Nothing, Nothing, -1)
            List.Add("  " & Value, -1, Nothing, Nothing, Nothing, Nothing, -1)
        Next

        Call Paper.BlockList(List, Resource.msg.PrintGroupTitle, 0.0, True)
    End Sub
    Private Sub PrintMeasure(Paper As mPrint.cPaper)
        'サンプル情報
        Dim List As New cList
        With List
            .AddX("", "", Nothing, 5, True)
            Dim I As Integer
            For I = 0 To Spectrum.XRF.Count - 1
                .AddX("", Spectrum.XRF(I).Name, Nothing, 5, True)
            Next

            .AddY("", "", True)
            .Add(Resource.msg.PrintVoltage, Nothing, Nothing, Nothing, Nothing, Nothing, -1)
            For I = 0 To Spectrum.XRF.Count - 1
                .Add(Spectrum.XRF(I).Voltage, 1, Nothing, "kV", Nothing, Nothing, -1)
            Next
            .AddY("", "", True)
            .Add(Resource.msg.PrintCurrent, Nothing, Nothing, Nothing, Nothing, Nothing, -1)
            For I = 0 To Spectrum.XRF.Count - 1
                .Add(Spectrum.XRF(I).Current, 1, Nothing, "mA", Nothing, Nothing, -1)
            Next
            .AddY("", "", True)
            .Add(Resource.msg.PrintTime, Nothing, Nothing, Nothing, Nothing, Nothing, -1)
            For I = 0 To Spectrum.XRF.Count - 1
                .Add(Spectrum.XRF(I).MeasureTime, 1, Nothing, "sec", Nothing, Nothing, -1)
            Next
            .AddY("", "", True)
            .Add(Resource.msg.PrintDeadRate, Nothing, Nothing, Nothing, Nothing, Nothing, -1)
            For I = 0 To Spectrum.XRF.Count - 1
                .Add(Spectrum.XRF(I).DeadRate, 1, Nothing, "%", Nothing, Nothing, -1)
            Next
        End With
        '写真印刷欄
        If isObject(Picture) Then
            ' The photo goes in a square on the right edge of the canvas. CLine is the height of
            ' the list rows plus two, Row is one row for the caption, and the image side is CLine
            ' minus Row.
            Dim Canvas As cCanvas = Paper.GetCanvas(List.CountY, 0.0, False)
            Dim Row As Integer = Paper.CalcScaleY(1)
            Dim CLine As Integer = Paper.CalcScaleY(List.CountY + 2)
            Dim Margin As Integer = 30
            Canvas = Canvas.NewCanvas(Canvas.SizeX - CLine - 1, 0, Canvas.SizeX - 1, Canvas.SizeY - 1)
            Dim TitleCanvas As cCanvas = Canvas.NewCanvas(0, 0, Canvas.SizeX - 1, Row)
            TitleCanvas.FrameText2(Resource.msg.PrintPictureTitle, ContentAlignment.MiddleLeft, Nothing)
            Using PictureBitmap As New Bitmap(Picture)
                Canvas.Image(New mCanvas.cBitmap(PictureBitmap, Imaging.ImageFormat.Jpeg, CLine - Row, CLine - Row), 0, Row)
            End Using
        End If
        Call Paper.BlockList(List, Resource.msg.PrintMeasureTitle, 0.0, False)
    End Sub

    Private Sub PrintCustom(Paper As mPrint.cPaper)
        Dim List As New cList
        List.AddX("", "", Nothing, 5, True)
        List.AddX("", "", Nothing, Nothing, True)

        '差し込み
        Dim Custom() = CustomList("Custom", "CustomList")
        Dim I As Integer
        Dim Title As String
        Dim Value As String
        For I = 0 To Custom.Length - 1
            Title = Custom(I)
            Title = Trim(Title) '右スペース対応
            Value = ""
            With Spectrum
                For Each Access In spc.CustomList
                    If Access.Title = Title Then
                        Value = GetMember(Sample, Access.Name)
                    End If
                Next
            End With

            List.AddY("", "", True)
            List.Add(Title, Nothing, Nothing, Nothing, Nothing, Nothing, -1)
            List.Add("    " & Value, -1, Nothing, Nothing, Nothing, Nothing, -1)
        Next

        Call Paper.BlockList(List, Resource.msg.PrintCustomTitle, 0.0, True)
    End Sub
    ''' <summary>
    ''' Prints one row per non-main result value with seven columns, then a separate one-row block
    ''' with the overall judgement.
    ''' </summary>
    Private Sub PrintResult(Paper As mPrint.cPaper)
        Dim List As New cList

        With List
            .AddX("", Resource.msg.ResultName, Nothing, 3, True)
            .AddX("", Resource.msg.ResultValue, Nothing, 3, True)
            .AddX("", Resource.msg.ResultUnit, Nothing, 3, True)
            .AddX("", Resource.msg.ResultSigma, Nothing, 3, True)
            .AddX("", Resource.msg.ResultJudge, Nothing, 3, True)
            .AddX("", Resource.msg.ResultJudgeStandard, Nothing, 3, True)
            .AddX("", Resource.msg.ResultComment, Nothing, 3, True)

            If isObject(Result) Then
                Dim Unit As cResultValue
                For Each Unit In Result.Result
                    If Not Unit.Main Then

                        .AddY("", "", True)
                        .Add(Unit.Title, Nothing, Nothing, Nothing, Nothing, Nothing, -1)
                        ' The second argument is 1 for numeric values and 0 for text; Sigma gets 0
                        ' when it is "-".
                        .Add(Unit.Value, IIf(IsNumeric(Unit.Value), 1, 0), Nothing, Nothing, Nothing, Nothing, -1)
                        .Add(Unit.Unit, Nothing, Nothing, Nothing, Nothing, Nothing, -1)
                        .Add(Unit.Sigma, IIf(Unit.Sigma = "-", 0, 1), Nothing, Nothing, Nothing, Nothing, -1)
                        .Add(Unit.MakeJudge, Nothing, Nothing, Nothing, Unit.ColorJudge.Color, Nothing, -1)
                        .Add(Unit.JudgeStandard, Nothing, Nothing, Nothing, Nothing, Nothing, -1)
                        .Add("", Nothing, Nothing, Nothing, Nothing, Nothing, -1)
                    End If
                Next
            End If
        End With

        Call Paper.BlockList(List, Resource.msg.PrintResultTitle, 0.0, True)
        Call Paper.LineFeed(1)

        '判定結果
        Dim List2 As New cList
        With List2
            .AddX("", "", Nothing, 5, True)
            .AddX("", "", Nothing, 5, True)
            .AddX("", "", Nothing, Nothing, True)
            .AddY("", "", True)
            .Add(Resource.msg.TotalResult, Nothing, Nothing, Nothing, Nothing, Nothing, -1)
            ' The overall judgement is coloured from Result.ColorJudge through ConvColor.
            .Add(Result.MakeJudge, Nothing, Nothing, Nothing, ConvColor(Result.ColorJudge), Nothing, -1)
            .Add("", Nothing, Nothing, Nothing, Nothing, Nothing, -1)
        End With
        Call Paper.BlockList(List2, Nothing, 0.0, True)
    End Sub
    ''' <summary>
    ''' Adds the page number and the print date to the footer of each page.
    ''' </summary>
    Public Sub PrintMargin(Paper As mPrint.cPaper)
        Call Paper.FooterPage()
        Call Paper.FooterDate()
    End Sub

#End Region
    Public Sub CheckMeasure(Progress As cProgressXRD)
        Call Spectrum.CheckMeasure(Progress)
    End Sub

    Public Sub Execute()
        With Me
            ' XRF processing runs only when there are entries. Each XRD entry is then executed,
            ' after which the calculated build and Update run even when both lists are empty.
            If .Spectrum.XRF.Count <> 0 Then Call .Spectrum.Execute()  'データがある場合

            If .Spectrum.XRD.Count <> 0 Then
                Dim Xrd As cXRD
                For Each Xrd In .Spectrum.XRD
                    Call Xrd.Execute(Nothing)
                Next
            End If

            Call .Spectrum.CalcBuild()
            Call .Update()
        End With
    End Sub
    ''' <summary>
    ''' Measures, builds and processes the spectrum, then lets Result evaluate it against Sample
    ''' when a Result exists; it returns True whenever no exception is thrown.
    ''' </summary>
    Public Function Execute(progress As cProgressXRD) As Boolean
        Call Spectrum.ActionMeasure(progress)
        Call Spectrum.Build()
        Call Execute()

        If isObject(Result) Then Call Result.Execute(Spectrum, Sample)

        Return True
    End Function
    Public Overloads Overrides Function WorkLoad() As cData
        Return Me
    End Function
    ''' <summary>
    ''' The spectrum is built before the base class build runs.
    ''' </summary>
    Public Overrides Sub Build()
        Call Spectrum.Build()
        Call MyBase.Build()

    End Sub
    ''' <summary>
    ''' Returns whatever message the spectrum check produces.
    ''' </summary>
    Public Overrides Function Check() As String
        Return Spectrum.Check()
    End Function
    ''' <summary>
    ''' Empty here; AutoSave calls it with False, so overriding it is how a subclass writes to a
    ''' database.
    ''' </summary>
    Public Overridable Sub SaveDataBase(Optional Replace As Boolean = False)
    End Sub
End Class
