' Builds the XRF tab for one spectrum: a profile graph, a peak list, a measurement conditions
' panel and an analysis recipe, all bound to the cXRF held in the WithEvents field XRF. The tool
' menu buttons load, save or delete the XRF recipe, run energy calibration, or copy measured data
' from another SPC file into the current cXRF object. When the cXRF raises BuildEvent, the profile
' buffer is cleared and the graph limits are reset from the voltage and the profile maximum. The
' Profile.Draw handlers then draw the raw, profile, fitting and background curves, the calculated
' lines and the peak labels. With peak analysis on, the element marker nearest the cursor energy
' is drawn with its lines, and clicked markers are kept per atomic index so they are redrawn.
Imports System.Windows.Forms
Imports System.IO

Public Class cFrameXRF
    Inherits cFrame

    ''' <summary>
    ''' Each of these buttons appears in the menu built by Profile_ToolMenu and is handled by its
    ''' own Action handler below.
    ''' </summary>
    Public WithEvents LoadXRFButton As cAction
    Public WithEvents SaveXRFButton As cAction
    Public WithEvents DeleteXRFButton As cAction
    Public WithEvents EnergyCalibButton As cAction
    Public WithEvents LoadButton As cAction

    ''' <summary>
    ''' DataSPC owns the list of XRF objects that LoadXRFButton replaces an entry in and that
    ''' DeleteXRFButton removes from.
    ''' </summary>
    Public WithEvents DataSPC As cDataSPC
    Public WithEvents Spectrum As cSpectrum
    ''' <summary>
    ''' Every drawing, click and button handler reads this field, so after it is reassigned they all
    ''' work on the new object.
    ''' </summary>
    Public WithEvents XRF As cXRF
    Public WithEvents Profile As cProfileXRF
    Public WithEvents PeakAnalysis As cAction
    ''' <summary>
    ''' Reassigned on every marker draw while peak analysis is on, to the marker nearest the cursor
    ''' energy; Graph_ClickL reads it to decide what a click toggles.
    ''' </summary>
    Public SearchMarker As cElementMarker          'CTRLを押しながらクリックされたマーカー
    ''' <summary>
    ''' Indexed by the atomic index from mAtom.AtomData(...).Index; an entry is Nothing when that
    ''' element is not pinned.
    ''' </summary>
    Public SearchMarker2() As cElementMarker       '計算に使用に選択されたマーカー
    ''' <summary>
    ''' Holds the cursor height at the moment the marker was pinned, which DrawCursor uses as that
    ''' marker's drawing height.
    ''' </summary>
    Public SearchMarker2Y() As Double              '選択されたマーカーの位置

    ''' <summary>
    ''' Flags read by DrawGraph: gray draws raw data, black the profile, blue the fitting, red the
    ''' background, green the calculated curves, and FlatBG subtracts the background from every
    ''' curve.
    ''' </summary>
    Public WithEvents GrayLine As cAction
    Public WithEvents BlackLine As cAction
    Public WithEvents BlueLine As cAction
    Public WithEvents RedLine As cAction
    Public WithEvents GreenLine As cAction
    Public WithEvents FlatBG As cAction

    Public Sub New(ByVal XRF As cXRF, ByVal Spectrum As cSpectrum, ByVal DataSPC As cDataSPC)
        ' The base frame gets no parent, the key "FrameXRF" and the XRF name as its title.
        MyBase.New(Nothing, "FrameXRF", XRF.Name, 0, 0, False)

        LoadXRFButton = New cAction(New cAccess(MsgX("XRFタブのロード", "Load XRF")))
        SaveXRFButton = New cAction(New cAccess(MsgX("XRFタブのセーブ", "Save XRF")))
        DeleteXRFButton = New cAction(New cAccess(MsgX("XRFタブの削除", "Delete XRF")))
        EnergyCalibButton = New cAction(New cAccess(MsgX("エネルギー校正", "Energy Calibration")))
        LoadButton = New cAction(New cAccess(MsgX("SPCロード", "SPC Load")))
        PeakAnalysis = New cAction(Resource.acs.PeakAnalysis)
        ' ReDim with AtomMax gives indices 0 to AtomMax, which matches the loops in DrawCursor and
        ' PeakAnalysis_Click.
        ReDim SearchMarker2(mAtom.AtomMax)
        ReDim SearchMarker2Y(mAtom.AtomMax)

        GrayLine = New cAction(Resource.acs.GrayLine)
        BlackLine = New cAction(Resource.acs.BlackLine, True)
        BlueLine = New cAction(Resource.acs.BlueLine)
        RedLine = New cAction(Resource.acs.RedLine)
        GreenLine = New cAction(Resource.acs.GreenLine)
        FlatBG = New cAction(Resource.acs.FlatBG)

        ' These fields must be set before NewProfile runs, because it reads XRF.Graph, XRF.Raw,
        ' XRF.Engine and DataSPC.Path.
        Me.DataSPC = DataSPC
        Me.Spectrum = Spectrum
        Me.XRF = XRF

        ' Profile is created before the tab panel, since its NewFrame is the first tab.
        Profile = NewProfile()

        With TabPanel()
            .Frame(Profile.NewFrame)
            .Frame(NewPeakFrame)
            .Frame(NewMeasureFrame(False))

            .Recipe(XRF, "Analysis", GetType(cAnalysisXRF))
        End With
        ' Sets the initial graph limits from the data that was passed in.
        XRF_Refresh()
    End Sub

    Public Function NewPeakFrame() As cFrame

        ' One list block bound to XRF.Peak, with one cPeakXRF per row and one column for each spc
        ' item below.
        NewPeakFrame = New cFrame(Nothing, "PeakXRF", MsgX("ピークリスト", Nothing))

        With NewPeakFrame
            With .Block(0)
                With .List3(XRF.Peak, GetType(cPeakXRF), XRF)

                    .Item3(spc.PeakNameXRF)
                    .Item3(spc.PeakTitleXRF)
                    .Item3(spc.PeakValueXRF)
                    .Item3(spc.PeakUnitXRF)
                    .Item3(spc.PeakProfileXRF)
                    .Item3(spc.PeakCertifyXRF)
                    .Item3(spc.PeakDifferenceXRF)

                End With
            End With
        End With
    End Function
    ''' <summary>
    ''' Four quarter-width panels of measurement fields; Active is passed to every item, and the
    ''' constructor passes False.
    ''' </summary>
    Public Function NewMeasureFrame(ByVal Active As Boolean) As cFrame

        NewMeasureFrame = New cFrame(Nothing, "MeasureXRF", "測定条件")

        With NewMeasureFrame
            With .Block(0)
                With .Panel(0.25)
                    .Item(XRF, spc.VoltageXRF, ActionBoxStyle.Normal, Active, False)
                    .Item(XRF, spc.CurrentXRF, ActionBoxStyle.Normal, Active, False)
                    .Item(XRF, spc.ICR, ActionBoxStyle.Normal, Active, False)
                    .Item(XRF, spc.OCR, ActionBoxStyle.Normal, Active, False)
                End With
                With .Panel(0.25)
                    .Item(XRF, spc.MeasureTime, ActionBoxStyle.Normal, Active, False)
                    .Item(XRF, spc.LiveTime, ActionBoxStyle.Normal, Active, False)
                    .Item(XRF, spc.RealTime, ActionBoxStyle.Normal, Active, False)
                    .Item(XRF, spc.DeadRate, ActionBoxStyle.Normal, Active, False)
                End With
                With .Panel(0.25)
                    .Item(XRF, spc.Filter1, ActionBoxStyle.Normal, Active, False)
                    .Item(XRF, spc.Filter2, ActionBoxStyle.Normal, Active, False)
                    .Item(XRF, spc.CalibrateDate, ActionBoxStyle.Normal, Active, False)
                End With

                With .Panel(0.25)
                    .Item(XRF, spc.CalibrateEA, ActionBoxStyle.Normal, Active, False)
                    .Item(XRF, spc.CalibrateEB, ActionBoxStyle.Normal, Active, False)
                    .Item(XRF, spc.CalibrateRA, ActionBoxStyle.Normal, Active, False)
                    .Item(XRF, spc.CalibrateRB, ActionBoxStyle.Normal, Active, False)
                End With
            End With
        End With
    End Function

    Private Sub Profile_ToolMenu() Handles Profile.ToolMenu

        ' The empty Item() calls insert separators between the recipe group, the calibration entry
        ' and the data load entry.
        With New cMenu
            .Item(LoadXRFButton)
            .Item(SaveXRFButton)
            .Item(DeleteXRFButton)
            .Item()
            .Item(EnergyCalibButton)
            .Item()
            .Item(LoadButton)

            .Show(Profile.View)
        End With
    End Sub

    '測定データの作成
    Public Sub BuildMeasure()                      'プロファイルの構築

        With Me
            ' With no channels the buffer is cleared and the axes are left unchanged.
            If XRF.Engine.Count = 0 Then
                Profile.Buffer.Clear()
                Exit Sub

            End If
            '縦軸の上限値
            Dim Y As Double
            ' Y starts at 0, so it ends as the largest profile value, or stays 0 if no value is
            ' positive.
            For I As Integer = 0 To XRF.Profile.Count - 1
                Y = Math.Max(Y, XRF.Profile(I))
            Next
            '横軸の上限値
            Dim X As Double
            X = XRF.Voltage
            Dim Y2 As Double = Y

            ' When zoomed, the user's range is kept; otherwise X runs from 0 to the voltage and Y
            ' from 0 to 110% of the peak, so a profile maximum of 500 gives a Y axis of 550.
            If Profile.isZoom = False Then      '拡大状態でない
                Profile.SetGraph(0, 0, X, Y2 * 1.1, True, True)
            End If
            '対数表示の下限値
            Dim Y1 As Double = 10000000000000
            ' Zero counts are skipped, so Y1 ends as the smallest nonzero raw value, or keeps its
            ' large starting value when all counts are zero.
            For I As Integer = 0 To XRF.Engine.Count - 1
                If XRF.Raw(I) <> 0 Then
                    Y1 = Math.Min(Y1, XRF.Raw(I))
                End If
            Next
            If XRF.Engine.Count = 0 Then                   '未定義の場合1
                Y1 = 0.001
            End If

            If XRF.Engine.Count <> 0 Then

            End If
        End With
    End Sub

    Private Sub LoadXRFButton_Action() Handles LoadXRFButton.Action
        Dim Path As String = OpenDialog(RecipePath("*.xrfRecipe"), "LoadXRF")
        ' An empty path skips the load.
        If Path <> "" Then
            ' XRF is declared WithEvents, so assigning the loaded object moves the BuildEvent and
            ' UpdateEvent handlers to it. The spectrum's list and the graph are pointed at it too,
            ' and Build is called after that so those handlers run for the new data.
            Dim Index As Integer = DataSPC.XRF.IndexOf(XRF)
            XRF = CType(XRF.Load(Path), cXRF)
            ' The index was found from the old object, so the loaded object takes the same
            ' position in DataSPC.XRF.
            DataSPC.XRF(Index) = XRF
            ' A temporary profile built from the new XRF supplies the graph and data lists, which
            ' are copied into the existing Profile so its handlers and its tab frame stay in
            ' place.
            With NewProfile()
                Profile.Graph = .Graph : Profile.DataX = .DataX : Profile.DataY = .DataY
            End With
            XRF.Build()
        End If
    End Sub

    Private Sub SaveXRFButton_Action() Handles SaveXRFButton.Action
        Dim Path As String = SaveDialog(RecipePath("*.xrfRecipe"), "SaveXRF")
        If Path <> "" Then
            XRF.Save(Path)
        End If
    End Sub

    Private Sub DeleteXRFButton_Action() Handles DeleteXRFButton.Action
        ' Removes this XRF from the spectrum's list, then rebuilds the spectrum.
        DataSPC.DeleteXRF(XRF)
        DataSPC.Build()
    End Sub

    ''' <summary>
    ''' BuildEvent has a second handler in this class, XRF_UpdateEvent, which clears the buffer and
    ''' resets the limits.
    ''' </summary>
    Private Sub XRF_GraphUpdate() Handles XRF.BuildEvent
        BuildMeasure()
    End Sub

    Private Sub EnergyCalibButton_Action() Handles EnergyCalibButton.Action
        Dim Wait As cWait

        ' Runs only after confirmation; the wait window is disposed in Finally even when
        ' calibration throws, and the exception is shown in a message box rather than passed on.
        If YesNoBox(Resource.msg.AskEnergyCalibration) Then
            Wait = New cWait
            Try
                XRF.Engine.DataEnergyCalibration(True, DataSPC)
            Catch ex As Exception
                MsgBox(ex.Message)
            Finally
                If Wait IsNot Nothing Then
                    Wait.Dispose()
                End If
            End Try
        End If
    End Sub

    Private Sub LoadButton_Action() Handles LoadButton.Action
        Dim Path As String = OpenDialog(DataPath("*" & cSpectrum.Extension))

        If Path <> "" Then
            ' Only the first XRF of the loaded spectrum is copied.
            Dim Spectrum As cSpectrum = cDataSPC.Load3(Path)
            Dim XRF As cXRF = Spectrum.XRF(0)

            ' The values are copied into the existing Me.XRF object, not assigned as a new one, so
            ' the WithEvents handlers and the DataSPC list entry stay attached to it.
            With Me.XRF
                .Voltage = XRF.Voltage
                ' Each list is cleared and then refilled element by element from the loaded XRF.
                .Raw.Clear()
                .Profile.Clear()
                .Fitting.Clear()
                .Background.Clear()
                For i As Integer = 0 To XRF.Raw.Count - 1
                    .Raw.Add(XRF.Raw(i))
                Next

                For i As Integer = 0 To XRF.Profile.Count - 1
                    .Profile.Add(XRF.Profile(i))
                Next

                For i As Integer = 0 To XRF.Fitting.Count - 1
                    .Fitting.Add(XRF.Fitting(i))
                Next

                For i As Integer = 0 To XRF.Background.Count - 1
                    .Background.Add(XRF.Background(i))
                Next

                ' The graph range and the log setting are copied too, so the view matches the
                ' loaded file.
                .Graph.GraphX1 = XRF.Graph.GraphX1
                .Graph.GraphY1 = XRF.Graph.GraphY1
                .Graph.GraphX2 = XRF.Graph.GraphX2
                .Graph.GraphY2 = XRF.Graph.GraphY2
                .Graph.LogY = XRF.Graph.LogY

                .Voltage = XRF.Voltage
                .Current = XRF.Current
                .Filter1 = XRF.Filter1
                .Filter2 = XRF.Filter2
                .MeasureTime = XRF.MeasureTime
                .LiveTime = XRF.LiveTime
                .RealTime = XRF.RealTime
                .DeadRate = XRF.DeadRate
                .DeadRate5 = XRF.DeadRate5
                .ICR = XRF.ICR
                .OCR = XRF.OCR
                .CalibrateEA = XRF.CalibrateEA
                .CalibrateEB = XRF.CalibrateEB
                .CalibrateRA = XRF.CalibrateRA
                .CalibrateRB = XRF.CalibrateRB
                .CalibrateDate = XRF.CalibrateDate

                ' Analysis is cloned only when the source has one; otherwise the current Analysis
                ' is kept.
                If isObject(XRF.Analysis) Then
                    .Analysis = CType(XRF.Analysis.Clone, cAnalysisXRF)
                End If

                .Update()
            End With
            ' The spectrum is rebuilt after the copy so it reflects the new data.
            Me.Spectrum.Build()
        End If
    End Sub

    Public Function NewProfile() As cProfileXRF
        ' The new profile shares XRF.Graph, so the limits written to XRF.Graph in XRF_Refresh are
        ' the ones it shows.
        NewProfile = New cProfileXRF(XRF.Graph)

        With NewProfile
            .Title = "XRF:" & IO.Path.GetFileNameWithoutExtension(DataSPC.Path) & ""

            .DataX = New List(Of Double)

            'XRF.Energyを使うと未測定の場合は長さが１になってしまう
            For I As Integer = 0 To XRF.Raw.Count - 1
                ' One energy is added per raw channel through the engine's conversion, so DataX
                ' has as many points as Raw.
                .DataX.Add(XRF.Engine.ChannelToEnergy(I))
            Next

            ' DataY is the XRF's Profile list, not a computed series.
            .DataY = XRF.Profile
        End With
    End Function

    Public Sub XRF_Refresh() Handles XRF.UpdateEvent          '状態（タブ）が有効になった時の表示の調整
        With Profile
            ' Limits are recomputed only when the buffer is empty; XRF_UpdateEvent and
            ' BuildMeasure with no channels make sure of that by clearing it.
            If .Buffer.Count = 0 And isObject(XRF) Then
                .LimitX1 = 0
                .LimitY1 = 0
                .LimitX2 = XRF.Voltage
                .LimitY2 = 0
                For i As Integer = 0 To XRF.Profile.Count - 1
                    ' The Y upper limit becomes 120% of the highest profile value, so a maximum of
                    ' 500 gives 600.
                    .LimitY2 = Math.Max(Val(.LimitY2), XRF.Profile(i) * 1.2)
                Next

                .SetGraph(.LimitX1, .LimitY1, .LimitX2, .LimitY2, True, True)

                ' The computed limits are written back to XRF.Graph so the XRF object keeps them;
                ' LoadButton copies the same fields from a loaded file.
                XRF.Graph.GraphX1 = .LimitX1
                XRF.Graph.GraphY1 = .LimitY1
                XRF.Graph.GraphX2 = .LimitX2
                XRF.Graph.GraphY2 = .LimitY2
            End If

            ' The graph is rebuilt even when the limits were not changed.
            .Graph.Build()
        End With
    End Sub

    Private Sub XRF_UpdateEvent() Handles XRF.BuildEvent
        Profile.Buffer.Clear()

        XRF_Refresh()
    End Sub

    Public Sub DrawGraph(ByVal Canvas As cCanvas, Optional ByVal Title As String = "")
        If isNothing(XRF) Then
            Exit Sub
        End If
        If isObject(XRF.Raw) Then
            With XRF.Graph
                .FrameText(Canvas, Title, 42)

                Dim Energy As New List(Of Double)
                Dim Raw As New List(Of Double)
                Dim Profile As New List(Of Double)      '発生強度−検量線
                Dim Fitting As New List(Of Double)
                Dim BG As New List(Of Double)

                Dim YBG As Double

                ' Each raw channel is divided by CPSRate and reduced by YBG; for example, 200
                ' counts with CPSRate 2 and a background of 30 under FlatBG gives 70.
                For i As Integer = 0 To XRF.Raw.Count - 1
                    Energy.Add(XRF.Energy(i))

                    YBG = 0
                    ' With FlatBG on, Background must have at least Raw.Count entries, because it
                    ' is read at every raw index.
                    If FlatBG.Value Then
                        YBG = XRF.Background(i)
                    End If

                    Raw.Add(XRF.Raw(i) / XRF.Engine.CPSRate - YBG)

                    ' The profile and fitting series are filled only when their source lists are
                    ' not empty.
                    If XRF.Profile.Count <> 0 Then
                        Profile.Add(XRF.Profile(i) - YBG)
                    End If
                    If XRF.Fitting.Count <> 0 Then
                        Fitting.Add(XRF.Fitting(i) - YBG)
                        ' Under FlatBG the background minus itself is zero, so the red line lies
                        ' on the axis.
                        BG.Add(XRF.Background(i) - YBG)
                    End If
                Next
                ' The calculated curves are drawn only when GreenLine is on and the engine has an
                ' Energy0 series.
                If GreenLine.Value And isObject(XRF.Engine) And isObject(XRF.Engine.Energy0) Then
                    Dim Energy0 As New List(Of Double)
                    Dim Intensity1 As New List(Of Double)
                    Dim Intensity2 As New List(Of Double)
                    Dim Intensity3 As New List(Of Double)

                    For i As Integer = 0 To Linq.Enumerable.Count(XRF.Engine.Energy0) - 1
                        Energy0.Add(XRF.Engine.Energy0(i))

                        Intensity1.Add(XRF.Engine.Intensity1(i))
                        Intensity2.Add(XRF.Engine.Intensity2(i))
                        Intensity3.Add(XRF.Engine.Intensity3(i))
                    Next

                    'XRF計算結果のエネルギー、コンプトン、レイリー強度
                    XRF.Graph.DrawLine(Canvas, Energy0, Intensity1, basColor.ColorGreen)
                    XRF.Graph.DrawLine(Canvas, Energy0, Intensity2, basColor.ColorCyan)
                    XRF.Graph.DrawLine(Canvas, Energy0, Intensity3, basColor.ColorMagenta)

                    Dim FPLine As New List(Of Double)       '発生強度−特性X線
                    ' Each atom's LineData over Engine.Count channels is drawn against Energy,
                    ' which has Raw.Count points.
                    For Each FP1 As cFPAtom In XRF.Engine.Atom
                        FPLine = New List(Of Double)      '発生強度−特性X線
                        For i As Integer = 0 To XRF.Engine.Count - 1
                            YBG = 0
                            If FlatBG.Value Then
                                YBG = XRF.Background(i)
                            End If

                            FPLine.Add(FP1.LineData(i) - YBG)
                        Next
                        XRF.Graph.DrawLine(Canvas, Energy, FPLine, basColor.ColorGreen)
                    Next
                End If

                ' SpecialFlag, set by SetSpecial, replaces the gray line with filled boxes.
                If SpecialFlag Then
                    If GrayLine.Value Then

                        ' Starts at 1 because each box spans channels i-1 to i, with a height
                        ' equal to the mean of the two raw values; raw values of 10 and 20 give
                        ' 15.
                        For i As Integer = 1 To Energy.Count - 1
                            Dim Color As New cColor("255, 255, 170")
                            XRF.Graph.Box(Canvas, Energy(i - 1), 0, Energy(i), (Raw(i - 1) + Raw(i)) / 2, Color, True)
                        Next
                    End If
                Else
                    If GrayLine.Value Then                '測定データを灰色表示
                        XRF.Graph.DrawLine(Canvas, Energy, Raw, basColor.ColorGray)
                    End If
                End If

                ' DataSPC draws its overlay after the raw data and before the black, blue and red
                ' lines, so those lines end up on top of it.
                DataSPC.DrawXRF(Canvas, XRF.Graph, XRF)

                If BlackLine.Value Then
                    XRF.Graph.DrawLine(Canvas, Energy, Profile, basColor.ColorBlack)
                End If
                If BlueLine.Value Then
                    XRF.Graph.DrawLine(Canvas, Energy, Fitting, basColor.ColorBlue)
                End If

                If RedLine.Value Then
                    XRF.Graph.DrawLine(Canvas, Energy, BG, basColor.ColorRed)
                End If
            End With
        End If

        ' Peak labels are drawn only after fitting exists, and only for peaks whose Profile equals
        ' this XRF's name.
        If isObject(Spectrum.Peak) And XRF.Fitting.Count <> 0 Then
            For iPeak As Integer = 0 To Spectrum.Peak.Count - 1
                Dim Color As cColor = basColor.ColorBlue.NewColor(1, System.Drawing.ContentAlignment.BottomCenter)

                If Spectrum.Peak(iPeak).Profile = XRF.Name Then
                    Dim name As String = Spectrum.Peak(iPeak).Name

                    Dim Marker As cElementMarker = basEngine.Element.SearchMarkerZ(name)

                    If isObject(Marker) Then
                        Dim x As Double = Marker.MarkerEnergy
                        ' The label sits on the fitting curve at the marker's channel, clamped to
                        ' 0 through Fitting.Count-1 so an energy outside the range uses an end
                        ' channel.
                        Dim y As Double = XRF.Fitting(Basic.RangeLimit(0, XRF.Engine.EnergyToChannel(x), XRF.Fitting.Count - 1))

                        XRF.Graph.Text(Canvas, name, x, y, Color, 0, -1 / 2)
                    Else
                        ' When SearchMarkerZ finds no marker, every marker whose KLMName matches
                        ' the name gets its own label.
                        For Each Marker In basEngine.Element.Marker
                            If Marker.KLMName = name Then
                                Dim x As Double = Marker.Energy
                                Dim y As Double = XRF.Fitting(Basic.RangeLimit(0, XRF.Engine.EnergyToChannel(x), XRF.Fitting.Count - 1))

                                XRF.Graph.Text(Canvas, name, x, y, Color, 0, -1 / 2)
                            End If
                        Next
                    End If
                End If
            Next

        End If
    End Sub

    ''' <summary>
    ''' The frame is drawn both before and after the curves, so the scales remain visible over them;
    ''' Graph_Draw3 also handles Profile.Draw.
    ''' </summary>
    Private Sub Graph_Draw(ByVal Canvas As cCanvas, ByVal Graph As cGraph) Handles Profile.Draw
        Profile.DrawFrame(Canvas, ScaleStyle.Scale, ScaleStyle.Scale)

        DrawGraph(Canvas, "XRF")

        Profile.DrawFrame(Canvas, ScaleStyle.Scale, ScaleStyle.Scale)
    End Sub

    'XRFデータ上でピークを選択すると元素がリストに追加される
    Private Sub Graph_ClickL()
        With Profile
            If PeakAnalysis.Value Then


                ' A Ctrl+click with a hovered marker toggles that element in the analysis element
                ' list, creating the analysis first if there is none.
                Dim Key As Object = System.Windows.Forms.Control.ModifierKeys
                If Key = Keys.Control And isObject(SearchMarker) Then
                    If isNothing(XRF.Analysis) Then
                        XRF.Analysis = New cAnalysisXRF
                        XRF.Build()
                    End If

                    Dim Element As String = XRF.Analysis.Element


                    With SearchMarker
                        Dim Flag As Boolean() = SplitElementList(Element)
                        Dim Z As Integer = mAtom.AtomData(.Name).Index
                        ' The flag array is indexed by atomic index, so clicking the same element
                        ' twice removes it again.
                        Flag(Z) = Not Flag(Z)
                        XRF.Analysis.Element = MakeElementList(Flag)
                        Using Wait As New cWait
                            ' The engine recalculation and the update run while the wait window is
                            ' shown, and the Using block disposes it afterward.
                            XRF.Engine.Calculate(DataSPC)
                            XRF.Update()
                        End Using

                    End With
                ElseIf Not .isCursor Then
                    Dim I As Integer = mAtom.AtomData(SearchMarker.Name).Index
                    If isObject(SearchMarker2(I)) Then
                        SearchMarker2(I) = Nothing
                    Else
                        SearchMarker2(I) = SearchMarker
                        SearchMarker2Y(I) = .CursorY1
                    End If
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Draws one marker: the edges in cyan, the marker's own line in red, each emission line at its
    ''' relative ratio, and the escape and sum lines in yellow.
    ''' </summary>
    Public Sub DrawCursor1(ByVal Canvas As cCanvas, ByVal Graph As cGraph, ByVal Marker As cElementMarker, ByVal Height As Double)
        With Profile
            ' The base is 0 under FlatBG, because DrawGraph has already subtracted the background;
            ' otherwise it is the background at the marker energy.
            Dim Y1 As Double = Basic.iif(FlatBG.Value, 0, CalcBG(Marker.Energy))

            Dim Height1 As Double = Height - Y1
            Dim Ratio0 As Double = 1 / Marker.Ratio
            For Each X1 As Double In Marker.Edge
                Graph.Line(Canvas, X1, 0, X1, Height1, basColor.ColorCyan)
            Next
            Dim Color1 As cColor = basColor.ColorRed.NewColor(1, System.Drawing.ContentAlignment.BottomRight)
            Graph.Text(Canvas, Marker.Name, Marker.Energy, Y1 + Height1, Color1)
            Graph.Line(Canvas, Marker.Energy, Y1 + Height1, Marker.Energy, Y1, Color1)

            For Each Line As cLine In Marker.Line
                Y1 = Basic.iif(FlatBG.Value, 0, CalcBG(Line.Energy))
                Dim X As Double = Line.Energy
                ' A line's height is Height1 scaled by Line.Ratio/Marker.Ratio above its own
                ' background; with Height 1000, a background of 200, Marker.Ratio 100 and
                ' Line.Ratio 50, the result is 800*0.01*50 = 400 above that line's background.
                Dim Y2 As Double = Height1 * Ratio0 * Line.Ratio + Y1
                Dim Color As System.Drawing.Color = System.Drawing.Color.Red
                ' K lines are green, L lines blue and all other lines red.
                Select Case Line.Edge
                    Case EDGE.K : Color = Drawing.Color.Green
                    Case EDGE.L : Color = Drawing.Color.Blue
                End Select
                Dim LineColor As New cColor(basColor.ConvColor(Color))

                ' The text is left-aligned for lines above the marker energy and right-aligned for
                ' lines below it.
                Graph.Text(Canvas, Line.Name, X, Y2, LineColor.NewColor(1, Basic.iif(Marker.Energy < Line.Energy, System.Drawing.ContentAlignment.BottomLeft, System.Drawing.ContentAlignment.BottomRight)))
                Graph.Plot(Canvas, X, Y2, LineColor)
                Graph.Line(Canvas, X, Y2, X, Y1, LineColor)
            Next
            For Each L As cLine In Marker.Escape
                Graph.Line(Canvas, L.Energy, 0, L.Energy, Height1, basColor.ColorYellow)
            Next
            For Each L As cLine In Marker.Sum
                Graph.Line(Canvas, L.Energy, 0, L.Energy, Height1, basColor.ColorYellow)
            Next


        End With
    End Sub

    Public Function CalcBG(ByVal Energy As Double) As Double
        If XRF.Background.Count <> 0 Then
            ' The energy's channel is clamped to 0 through Raw.Count-1, so Background needs at
            ' least Raw.Count entries; with an empty background the function returns the default
            ' 0.
            CalcBG = XRF.Background(Basic.RangeLimit(0, XRF.Engine.EnergyToChannel(Energy), XRF.Raw.Count - 1))
        End If
    End Function

    Public Sub DrawCursor(ByVal Canvas As cCanvas, ByVal graph As cGraph, ByVal px As Double, ByVal py As Double)

        If PeakAnalysis.Value Then
            ' Picks the marker nearest the cursor energy on every draw, then draws every pinned
            ' marker at its saved height.
            SearchMarker = SearchCursor(px)

            If isObject(SearchMarker) Then
                DrawCursor1(Canvas, graph, SearchMarker, py)
            End If

            For I As Integer = 0 To mAtom.AtomMax
                If isObject(SearchMarker2(I)) Then
                    DrawCursor1(Canvas, graph, SearchMarker2(I), SearchMarker2Y(I))
                End If
            Next
        End If
    End Sub

    Private Sub cXRFGraph_Marker(ByVal Canvas As cCanvas, ByVal Graph As cGraph, ByVal px As Double, ByVal py As Double) Handles Profile.Marker
        With Profile
            If PeakAnalysis.Value Then
                DrawCursor(Canvas, Graph, px, py)
            End If

            If .isCursor Then
                Dim P1 As Integer = Math.Max(0, XRF.Engine.EnergyToChannel(.CursorX1))
                ' The ROI runs from the cursor's X1 channel (at least 0) to its X2 channel, capped
                ' by the lengths of both the profile and the background.
                Dim P2 As Integer = Math.Min(Math.Min(XRF.Engine.EnergyToChannel(.CursorX2), XRF.Profile.Count - 1), XRF.Background.Count - 1)

                Dim TotalPS As Double
                Dim TotalBG As Double

                ' Net sums profile minus background and BG sums the background; for channels with
                ' profile 50, 60 and 40 over a background of 10 each, Net is 120 and BG is 30.
                For I As Integer = P1 To P2
                    TotalPS += XRF.Profile(I) - XRF.Background(I)
                    TotalBG += XRF.Background(I)
                Next

                .Graph.FrameText(Canvas, Format(.CursorX1, .ScaleX.Style) & "keV-" & Format(.CursorX2, .ScaleX.Style) & "keV", 92, basColor.ColorRed)

                .Graph.FrameText(Canvas, "ROI Net:" & Format(TotalPS, .ScaleY.Style) & " BG:" & Format(TotalBG, .ScaleY.Style), 99, basColor.ColorRed)
            End If
        End With
    End Sub

    Private Sub PeakAnalysis_Click(ByVal Button As System.Windows.Forms.MouseButtons, ByVal Control As System.Windows.Forms.Control, ByVal Form As System.Windows.Forms.Form, ByVal Tag As Object) Handles PeakAnalysis.Click
        ' Turning peak analysis off clears all pinned markers and redraws the graph.
        If Not PeakAnalysis.Value Then
            For I As Integer = 0 To mAtom.AtomMax
                SearchMarker2(I) = Nothing
            Next
            XRF.Graph.Update()
        End If
    End Sub


    Public Function SearchCursor(ByVal px As Double) As cElementMarker
        ' A cursor at or left of zero energy matches nothing.
        If px <= 0 Then
            Return Nothing

        End If
        With Me
            Dim dp As Double = 10000000
            Dim r As cElementMarker = Nothing
            For Each Marker As cElementMarker In basEngine.Element.Marker
                Dim p2 As Double = Math.Abs(Marker.Energy - px)

                ' The strict comparison keeps the first marker when two are equally near, and a
                ' marker farther than 10000000 is never chosen.
                If dp > p2 Then
                    dp = p2
                    r = Marker
                End If
            Next
            Return r
        End With
    End Function

    Public Sub MouseDrag(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)

    End Sub

    ''' <summary>
    ''' Raised by the second Profile.Draw handler with XRF.Graph in place of the handler's graph
    ''' argument, so listeners draw on the XRF's own graph.
    ''' </summary>
    Public Event Draw2(ByVal Canvas As cCanvas, ByVal Graph As cGraph, ByVal XRF As cXRF, ByVal Lorbevio As cSpectrum)
    Private Sub Graph_Draw3(ByVal Canvas As cCanvas, ByVal Graph2 As cGraph) Handles Profile.Draw
        If isObject(Spectrum) Then
            RaiseEvent Draw2(Canvas, XRF.Graph, XRF, Spectrum)

        End If
    End Sub

    '背景画面用の設定
    Public SpecialFlag As Boolean

    ''' <summary>
    ''' Hides every line toggle and the peak analysis button, forces the gray raw view on, and sets
    ''' SpecialFlag so DrawGraph draws filled boxes instead of the gray line.
    ''' </summary>
    Public Sub SetSpecial()
        BlackLine.Visible = False
        BlueLine.Visible = False
        RedLine.Visible = False
        GreenLine.Visible = False
        FlatBG.Visible = False
        GrayLine.Visible = False
        GrayLine.Value = True

        PeakAnalysis.Visible = False

        SpecialFlag = True
    End Sub
End Class
