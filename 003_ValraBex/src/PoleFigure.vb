''' <summary>
''' Runs X-ray diffraction pole-figure measurements: it sets up a recipe editor and a live profile
''' graph, checks the list of reflections, then drives the goniometer, X-ray generator and pole
''' stage to scan beta at each alpha step for each reflection's peak and background angles. Load
''' creates the master and name bar, and Master_Build lays out the editor and graph. StartMeasure
''' opens a progress session and hands it to Measure1, which positions the goniometer and calls
''' Measure2 for each item. Measure2 fills PoleData and ShowData, which the profile Build and Draw
''' handlers read to redraw, and SavePole writes them out. Measure2 clears PoleData each time, so
''' each saved file holds one reflection in one mode.
''' </summary>
Public Class PoleFigure
    Public WithEvents Master As cMaster
    Public WithEvents Data As cPoleFigureRecipe
    Public WithEvents Profile As cProfile
    Public PoleData As New List(Of cPoleData)
    Public PoleGraph As New cGraph
    Public ShowData As cPoleData
    Public MainFrame As cFrame
    Public ProfileFrame As cFrame

    Private Sub PoleFigure_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Master = Program.NewMaster(Me, GetType(PoleFigure))
        Me.Master.SetNameBar(NameStrip, New cPoleFigureRecipe, Nothing, False, False, True)
        ' The start buttons can only be used while the XRD device reports active, so measuring
        ' cannot begin without hardware.
        StartSampleButton.Enabled = Ralvinor.DeviceXRD.Active
        StartRandomButton.Enabled = Ralvinor.DeviceXRD.Active
    End Sub

    Private Sub Master_Build(ByVal Data As cData) Handles Master.Build
        ' Me.Data is assigned first because the HKL check, the measuring routines and the profile
        ' handlers all read the recipe through this field.
        Me.Data = Data
        'Base
        MainFrame = Master.NewFrame(MainFrame, MainPanel)
        With MainFrame.Page
            With .Block(0).Panel(1)
                .Item(Data, mSpectrum.spc.Sample, ItemBoxStyle.Normal, True, False)
                .Item(Data, New cAccess(mSpectrum.spc.PoleA, MsgX("開始α", Nothing), "StartA", 0, Nothing, Nothing, Nothing, Nothing), ItemBoxStyle.Normal, True, False)
                .Item(Data, New cAccess(mSpectrum.spc.PoleA, MsgX("終了α", Nothing), "StopA", 60, Nothing, Nothing, Nothing, Nothing), ItemBoxStyle.Normal, True, False)
                .Item(Data, New cAccess(mSpectrum.spc.PoleA, MsgX("間隔α", Nothing), "StepA", 15, Nothing, Nothing, Nothing, Nothing), ItemBoxStyle.Normal, True, False)
                .Item(Data, New cAccess(mSpectrum.spc.PoleB, MsgX("開始β", Nothing), "StartB", 0, Nothing, Nothing, Nothing, Nothing), ItemBoxStyle.Normal, True, False)
                .Item(Data, New cAccess(mSpectrum.spc.PoleB, MsgX("終了β", Nothing), "StopB", 180, Nothing, Nothing, Nothing, Nothing), ItemBoxStyle.Normal, True, False)
                .Item(Data, New cAccess(mSpectrum.spc.PoleB, MsgX("間隔β", Nothing), "StepB", 0.1, Nothing, Nothing, Nothing, Nothing), ItemBoxStyle.Normal, True, False)
                .Item(Data, New cAccess(mSpectrum.spc.MoveSpeedXRD, MsgX("スピードβ", Nothing), "SpeedB", 360, Nothing, Nothing, Nothing, Nothing), ItemBoxStyle.Normal, True, False)
                .Item(Data, mSpectrum.spc.VoltageXRD, ItemBoxStyle.Normal, True, False)
                .Item(Data, mSpectrum.spc.CurrentXRD, ItemBoxStyle.Normal, True, False)
                .Item(Data, mSpectrum.spc.MachineXRD, ItemBoxStyle.Normal, True, False)
            End With
            ' Binds the recipe's item collection as cPoleItem rows. ItemHKL is kept so that its
            ' Check event runs the HKL validation below.
            With .Block(0).List(Me.Data.Item, GetType(cPoleItem), Nothing, 1, True, 0)
                ItemHKL = .Item(mSpectrum.spc.HKL, Nothing)
                .Item(mSpectrum.spc.PeakTheta2, Nothing)
                .Item(mSpectrum.spc.BGTheta2, Nothing)
            End With
        End With
        ProfileFrame = Master.NewFrame(ProfileFrame, ProfilePanel)
        With ProfileFrame.Page.Block(0)
            ' Profile is declared WithEvents, so this assignment connects the Build and Draw
            ' handlers further down.
            Profile = NewProfile(.Graph(PoleGraph, 1), Data)
            Profile.ScaleXAccess = mSpectrum.spc.AngleXRD
            Profile.ScaleYAccess = mSpectrum.spc.IntensityXRD
        End With
    End Sub

    Public WithEvents ItemHKL As cAction
    ''' <summary>
    ''' Rejects an empty list and trims each HKL in place. It raises an error with the index of a
    ''' blank row or of the later duplicate. Example: " 111", "200", "111" makes row 0 "111", which
    ''' matches trimmed row 2, so the error reports j = 2.
    ''' </summary>
    Private Sub ItemHKL_Check() Handles ItemHKL.Check
        ThrowListZero(Data.Item)
        For i As Integer = 0 To Data.Item.Count - 1
            With Data.Item(i)
                .HKL = Trim(.HKL)
                If .HKL = "" Then ThrowError(Resource.msg.errNullItem, i)
                For j As Integer = i + 1 To Data.Item.Count - 1
                    ' Row j is trimmed only for this comparison. Its stored value is trimmed when
                    ' the outer loop reaches it.
                    If .HKL = Trim(Data.Item(j).HKL) Then
                        ThrowError(Resource.msg.errDuplicateItem, j)
                    End If
                Next
            End With
        Next
    End Sub

    Private Sub StartSampleButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StartSampleButton.Click
        StartMeasure(False, StartSampleButton)
    End Sub

    Private Sub StartRandomButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StartRandomButton.Click
        StartMeasure(True, StartRandomButton)
    End Sub

    ''' <summary>
    ''' Randam picks the random-sample file extensions in Measure2. Errors are caught and shown
    ''' inside the Using block, so the buttons are re-enabled after both success and failure.
    ''' </summary>
    Public Sub StartMeasure(ByVal Randam As Boolean, ByVal StartButton As Button)
        If Data.Validate Then
            StartSampleButton.Enabled = False
            StartRandomButton.Enabled = False
            Using Progress As New cProgressXRD(Master, StartButton, StopButton)
                With Progress
                    Dim Path As String

                    Try
                        ' The timestamp is stored on the recipe because SavePole writes it into
                        ' every file header.
                        Data.DateTime = .MakeNowDate
                        .InitGonio()
                        Dim Recipe As cRecipePHA
                        .AskStart = True
                        .AskStop = True
                        .Ready()
                        ' The PHA recipe named "Master" supplies the high voltage and PHA window
                        ' that Measure1 applies.
                        Recipe = .LoadRecipePHA("Master")
                        .CheckXG(Data.Voltage, Data.Current, -1)
                        .Start()
                        ' This is the base folder only. Measure2 appends "\HKL\HKL.ext" for each
                        ' reflection and mode.
                        Path = DataPath("PoleFigure\" + .MakeAutoPath(Data.Sample, -1))
                        Measure1(Progress, Randam, Recipe, Path)
                        ' The buzzer is reached only when every measurement finished without an
                        ' exception.
                        .ActiveBuzzer = True
                    Catch ex As Exception
                        Progress.ErrorBox(ex)
                    End Try
                End With
            End Using
            StartSampleButton.Enabled = True
            StartRandomButton.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Moves to the first peak before setting the X-ray generator and PHA from the first XRD
    ''' measure entry. It then measures every peak, followed by the backgrounds of items whose BG is
    ''' not blank. It relies on Data.Item having at least one row.
    ''' </summary>
    Public Sub Measure1(ByVal Progress As cProgressXRD, ByVal Randam As Boolean, ByVal Recipe As cRecipePHA, ByVal Path As String)
        With Progress
            .MoveGonio(Data.Item(0).Peak, Nothing, Nothing, False)
            .WaitGonio()
            Progress.SetXG(Val(Data.Voltage), Val(Data.Current), False)
            With Recipe.Spectrum.XRD(0).Measure(0)
                Progress.SetPHA(.HighVoltage, .PHALower, .PHAWindow)
            End With
            For Each Item As cPoleItem In Data.Item
                .MoveGonio(Item.Peak, Nothing, Nothing, False)
                .WaitGonio()
                Measure2(Progress, Path, Randam, Item, True)
            Next
            For Each Item As cPoleItem In Data.Item
                If Trim(Item.BG) <> "" Then
                    .MoveGonio(Item.BG, Nothing, Nothing, False)
                    .WaitGonio()
                    Measure2(Progress, Path, Randam, Item, False)
                End If
            Next
        End With
    End Sub

    Public Sub Measure2(ByVal Progress As cProgressXRD, ByVal Path As String, ByVal Random As Boolean, ByVal Item2 As cPoleItem, ByVal PeakMode As Boolean)
        With Progress
            ' HKL and Theta2 are copied into the recipe so the header written by SavePole
            ' describes the current reflection and mode.
            Data.HKL = Item2.HKL
            If PeakMode Then
                Data.Theta2 = Item2.Peak
            Else
                Data.Theta2 = Item2.BG
            End If

            'Measure Alpha
            PoleData.Clear()
            ' Gives one row per alpha position, with alpha = StartA + StepA × iAlpha. For example,
            ' StartA 0 and StepA 15 give 30 for iAlpha 2.
            For iAlpha As Integer = 0 To .MakeMeasureDataCount(Data.StartA, Data.StopA, Data.StepA) - 1
                Dim Pole As New cPoleData
                PoleData.Add(Pole)
                ' ShowData points at the row being filled, so the graph handlers draw the scan
                ' while it runs.
                ShowData = Pole
                Pole.PoleA = mSpectrum.spc.PoleA.ValueToText(Data.StepA * iAlpha + Data.StartA)
                'Measure Beta
                Dim BFrom As Double = Data.StartB
                Dim BTo As Double = Data.StopB
                Dim BStep As Double = Data.StepB

                ' Shrinks the beta range by half a step at each end so each point sits at the
                ' centre of its step interval. For example, 0 to 180 with step 0.1 becomes 0.05 to
                ' 179.95.
                BFrom += BStep / 2
                BTo -= BStep / 2
                Progress.MakeMeasureData(Pole.DataX, Pole.DataY, BFrom, BTo, BStep, True)
                Profile.FixX1 = BFrom
                Profile.FixX2 = BTo

                ' Moves to the alpha position and the starting beta with no speed given, and waits
                ' there before the counter baseline is read.
                Progress.MovePole(Pole.PoleA, BFrom, "0", Nothing)
                .WaitPole()
                Dim SC As New cSC(0, 0, SimulationSC.MeasureCalib, 0)
                .ReadCounter(SC)
                .StartScanSC(BStep, Data.SpeedB)
                ' Only peak mode rotates beta continuously to BTo. Background mode stays at BFrom
                ' and takes a single reading.
                If PeakMode Then
                    .MovePole(Pole.PoleA, BTo, "0", Data.SpeedB)
                End If
                .StartCounter()
                For I As Integer = 0 To Pole.DataX.Count - 1
                    Do
                        .BusyPole()
                        Dim AngleB As Double = Pole.DataX(I)
                        SC.SimAngle = AngleB
                        Dim CPS As Double = .GetScanSC(I, SC)
                        If CPS <> -1 Then
                            Dim BRead As Double = Ralvinor.DeviceXRD.PoleB
                            AngleB = mSpectrum.spc.PoleB.ValueToText(AngleB)
                            Pole.DataY(I) = CPS
                            Master.Status = CSV(IIf(Random, "Random ", "Sample ") & "HKL:" & Item2.HKL, mSpectrum.spc.PoleA.Title + ":" + Pole.PoleA, mSpectrum.spc.PoleB.Title + ":" & AngleB, Format(CPS, "0.000") + "cps")
                            Exit Do
                        End If
                        Profile.SetLimit()
                        Profile.Graph.Build()
                        .DoSleep(0.001)
                    Loop
                    .DoSleep(0.001)
                    ' In background mode the first reading is copied to every beta point. The jump
                    ' then leaves the point loop, so the background is one count spread flat
                    ' across beta.
                    If Not PeakMode Then
                        For I2 As Integer = 1 To Pole.DataY.Count - 1
                            Pole.DataY(I2) = Pole.DataY(0)
                        Next
                        GoTo SkipBG
                    End If
                Next
SkipBG:
                ' Waits for any beta motion to finish before the next alpha row starts.
                .WaitPole()
            Next
            Profile.SetLimit()
            Profile.Graph.Build()
            .DoSleep(0.001)
            ' Example: base "...\S" with HKL "111" in random peak mode gives "...\S\111\111.rpk".
            ' The r/s prefix marks random or sample, and pk/bg marks peak or background.
            Path += "\" + Data.HKL + "\" + Data.HKL
            If Random Then
                If PeakMode Then
                    Path += ".rpk"
                Else
                    Path += ".rbg"
                End If
            Else
                If PeakMode Then
                    Path += ".spk"
                Else
                    Path += ".sbg"
                End If
            End If
            SavePole(Path)
        End With
    End Sub

    ''' <summary>
    ''' The Data argument is not used. The profile is built on the given view alone.
    ''' </summary>
    Public Function NewProfile(ByVal View As cGraphView, ByVal Data As cPoleFigureRecipe) As cProfile
        Dim Result As New cProfile(View, Nothing)
        Return Result
    End Function

    Private Sub Profile_BuildEvent() Handles Profile.Build
        ' Before the first measurement ShowData is Nothing, so no limits are calculated and
        ' nothing is drawn.
        If isObject(ShowData) Then
            Profile.CalcLimit(ShowData.DataX, ShowData.DataY, 1, 1.2)
        End If
    End Sub

    Private Sub Profile_DrawBuild(ByVal Canvas As cCanvas, ByVal Graph As cGraph) Handles Profile.Draw
        If isObject(ShowData) Then
            With Profile
                .DataName = "XRD:" + System.IO.Path.GetFileNameWithoutExtension(Data.Path)
                .DataX = ShowData.DataX
                .DataY = ShowData.DataY
                .DrawFrame(Canvas, ScaleStyle.Scale, ScaleStyle.Scale)
                .Graph.DrawLine(Canvas, ShowData.DataX, ShowData.DataY, Nothing, False)
            End With
        End If
    End Sub

    ''' <summary>
    ''' An empty path from the dialog means it was cancelled, and nothing is written. Otherwise the
    ''' save holds whatever rows the last Measure2 call left in PoleData.
    ''' </summary>
    Public Sub SaveAction(ByVal Ext As String)
        Dim Path As String = SaveDialog(DataPath("*." + Ext), "PoleFigurePath")
        If Path <> "" Then
            SavePole(Path)
        End If
    End Sub

    Public Sub SavePole(ByVal Path As String)
        Using PoleFile As New cFile(Path, OpenMode.Output, False)
            With PoleFile
                .Write("[CONDITION]")
                .Write("file name =" + Path)
                .Write("Date =" + Data.DateTime)
                .Write("Sample Name =" + Data.Sample)
                .Write("X-Ray Tube Voltage =" + Data.Voltage)
                .Write("X-Ray Tube Current =" + Data.Current)
                .Write("Divergence Slit =")
                .Write("Receiving Slit =")
                .Write("Index of Reflection Plane =" + Data.HKL)
                .Write("Reflection Angle 2Theta =" + Data.Theta2)
                ' CDbl throws if Theta2 is not numeric. A 2Theta of "38.2" is written as 19.1.
                .Write("Reflection Angle Theta =" & (CDbl(Data.Theta2) / 2))
                .Write("Alpha axis start position =" + Data.StartA)
                .Write("Alpha axis stop position =" + Data.StopA)
                .Write("Alpha axis step =" + Data.StepA)
                .Write("Beta axis start position =" + Data.StartB)
                .Write("Beta axis stop position =" + Data.StopB)
                .Write("Beta axis step =" + Data.StepB)
                .Write("Beta axis rotation speed =" + Data.SpeedB)
                .Write("Beta axis scanning method = continuous")
                .Write("FT counting time =---")
                .Write("")
                .Write("[MESUREDATA]")
                ' Each alpha block starts with a header line, followed by one CSV line per beta
                ' point. The angle is padded as 000.000, the count is rounded into six digits
                ' (123.456 becomes 000123), and each line ends with a constant "00" field.
                For Each PoleData As cPoleData In Me.PoleData
                    .Write("Alpha＝" + PoleData.PoleA)
                    For I As Integer = 0 To PoleData.DataX.Count - 1
                        .Write(CSV(Format(Val(PoleData.DataX(I)), "000.000"), Format(Val(PoleData.DataY(I)), "000000"), "00"))
                    Next
                Next
            End With
        End Using
    End Sub

End Class
