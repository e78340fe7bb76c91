' Builds the spectrum measurement window: a sample recipe panel, a profile graph,
' Start/Stop/Analysis commands and a tool menu for repeated measurement. Single and repeated runs
' follow the same flow. They validate the sample, load a cDataSPC from the recipe through a
' cProgress tied to the Start/Stop buttons and Profile, and stamp a cloned sample with the current
' time. They then execute and save under an automatic data path. A reference file chosen in the
' Ghost field is loaded into GhostX/GhostY and drawn in magenta on each Profile PreDraw. Analysis
' opens a copy of the last measured DataSPC.
Imports System.Windows.Forms

Public Class cMeasureSPCFrame
    Inherits cFrame
    Public Data As New cMeasureJALRATO

    Public WithEvents DataSPC As cDataSPC
    Public Graph As New cGraph
    Public WithEvents Profile As cProfileXRD
    Public WithEvents StartButton As New cAction(Resource.acs.StartButton, , cProgress.Active)
    Public WithEvents StopButton As New cAction(Resource.acs.StopButton)
    Public WithEvents RepeatMeasureButton As _
        New cAction(New cAccess(Resource.msg.RepeatMeasure), , True, False)
    Public WithEvents AnalysisButton As _
        New cAction(Basic.MsgX("解析", "Analysis"), Resource.img.Analysis)
    Public WithEvents Ghost As cAction

    Public Sub New(ByVal Data As cMeasureJALRATO)
        'Frame初期化
        MyBase.New(Data, "MeasureSPC", "測定処理", 500, 500, False)
        '変数初期化
        Me.Data = Data
        'Ghost Recipe
        Dim GhostAccess As New List(Of cAccess)
        ' The single recipe access carries a cRecipeExpand for cRecipeSPC and is handed to
        ' Sample.NewFrame below together with the Parent variable.
        GhostAccess.Add(New cAccess(mSpectrum.spc.Recipe, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, New cRecipeExpand(GetType(cRecipeSPC))))
        'Graph
        Profile = New cProfileXRD(Graph)
        Profile.Data = DataSPC
        'フレーム作成
        Dim Parent As cControl = Nothing
        With FrameX()
            With .FrameY()
                .Frame(Me.Data.Sample.NewFrame(GhostAccess, True, Parent))
                .Frame(Profile.NewFrame)
            End With
            With .CommandBar()
                .Item(StartButton)
                .Item(StopButton)
                .Item(AnalysisButton)
            End With
        End With
        'GhostAccessがらみの画面を Sample.NewFrame(GhostAccess, False)にするとバグる。要注意。
        Ghost = Parent.Item(Me.Data, New cAccess(Basic.MsgX("参照", "Ref."), , , , , , , , , False, , , , , "Ghost", , New cFileExpand(Common.ProgramPath("RefData\*" & cDataSPC.Extension))))
        Ghost.UseActive = True
    End Sub

    Public Sub ShowToolMenu()
        With New cMenu
            .Item(RepeatMeasureButton)
            .Show(ControlForm)
        End With
    End Sub

    Private Sub StartButton_Click() Handles StartButton.Click
        ' Path lives outside the Try so the Catch block can offer to save to the same automatic
        ' path.
        Dim Path As String = Nothing
        If Data.Sample.Validate() Then
            Try
                '参照データ更新
                Ghost_Update()
                Using Progress = New cProgress(ControlDialog, StartButton, StopButton, Profile)
                    With Progress
                        'データ取得
                        DataSPC = .LoadDataXRD(Data.Sample.Recipe)
                        DataSPC.Sample = Data.Sample.Clone
                        '測定日時更新
                        DataSPC.Sample.DateTime = .MakeNowDate
                        ' The file name comes from the sample name through MakeAutoPath plus the
                        ' cDataSPC extension, placed under the data folder.
                        Path = Common.DataPath(.MakeAutoPath(DataSPC.Sample.Sample) & cDataSPC.Extension)
                        'Profile用に値を更新する
                        If DataSPC.XRD.Count <> 0 Then
                            Profile.DataX = DataSPC.XRD()(0).Angle
                            Profile.DataY = DataSPC.XRD()(0).Raw
                        End If
                        .AskStart = True
                        .AskStop = True
                        DataSPC.Execute(Progress)
                        .Start()
                        ' Analysis is enabled only after Start has returned, once a measurement
                        ' exists.
                        AnalysisButton.Active = True
                        DataSPC.Execute(Progress)
                        DataSPC.Save(Path)
                    End With
                End Using
            Catch ex As Exception
                Common.ErrorBox(ex)
                If ex.Message = "" Or False Then
                    If YesNoBox(Resource.msg.askDataSave) Then
                        DataSPC.Save(Path)
                    End If
                End If
            End Try
        End If
    End Sub

    Private Sub RepeatMeasureButton_Action() Handles RepeatMeasureButton.Action
        ' Defaults to 10; Val turns empty or non-numeric text into 0, which skips the whole run.
        Dim Count As String = Common.InputBox("10", Resource.msg.AskRepeatMeasure, "RepeatMeasure")
        If Val(Count) <> 0 Then
            If Data.Sample.Validate() Then
                Try
                    Using Progress = New cProgress(ControlDialog, StartButton, StopButton, Profile)
                        With Progress
                            'データ取得
                            DataSPC = .LoadDataXRD(Data.Sample.Recipe)
                            DataSPC.Sample = Data.Sample.Clone
                            '測定日時更新
                            DataSPC.Sample.DateTime = .MakeNowDate
                            '測定を行う
                            .Start()
                            ' Each pass measures into the same DataSPC and saves it under an auto
                            ' path with the pass index, e.g. Count "3" gives indices 0, 1, 2 and
                            ' three files.
                            For I As Integer = 0 To Val(Count) - 1
                                DataSPC.Execute(Progress)
                                DataSPC.Save(Common.DataPath(.MakeAutoPath(DataSPC.Sample.Sample, I) & cDataSPC.Extension))
                            Next I
                        End With
                    End Using
                Catch ex As Exception
                    Common.ErrorBox(ex)
                End Try
            End If
        End If
    End Sub


    Private Sub RefDataComboBox_DropDown(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Path As String = Common.ProgramPath("RefData")
        IO.Directory.CreateDirectory(Path)
    End Sub

    Private Sub RefDataComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    Private GhostX As List(Of Double)
    Private GhostY As List(Of Double)

    ''' <summary>
    ''' Fires when the Ghost field changes and is also called at the start of each single
    ''' measurement.
    ''' </summary>
    Private Sub Ghost_Update() Handles Ghost.Update
        Dim D As New cDataSPC
        D = D.Load(Common.ProgramPath("RefData\" & Ghost.Value & cDataSPC.Extension))
        If isObject(D) Then
            GhostX = D.XRD()(0).Angle
            GhostY = D.XRD()(0).Raw
            ' When the graph's X range is still zero-width (GraphX1 equals GraphX2), the reference
            ' data sets the scale so the curve is visible.
            If Graph.GraphX1 = Graph.GraphX2 Then Profile.CalcGraph(GhostX, GhostY, True, 1, 1.2)
        Else
            ' Clearing both lists switches off the magenta overlay drawn in Profile_PreDraw.
            GhostX = Nothing
            GhostY = Nothing
        End If
        Profile.Graph.Build()
    End Sub

    Private Sub Profile_PreDraw(ByVal Canvas As cCanvas, ByVal Graph As cGraph) Handles Profile.PreDraw
        ' GhostY is set and cleared together with GhostX, so checking one is enough.
        If isObject(GhostX) Then
            Graph.DrawLine(Canvas, GhostX, GhostY, basColor.ColorMagenta)
        End If
    End Sub

    Private Sub AnalysisButton_Action(ByVal Tag As Object) Handles AnalysisButton.Action
        ' Works on a clone so rescaling the analysis graph leaves the measured DataSPC unchanged.
        Dim Value As cDataSPC = DataSPC.Clone
        ' An XRF measure has no XRD tab: its analysis opens as it is.
        If Value.XRD().Count > 0 Then
            With Value.XRD()(0)
                .Graph.CalcLimit(.Angle, .Raw)
                ' Adds 20% headroom above the computed limit, e.g. an upper limit of 500 becomes
                ' 600.
                .Graph.GraphY2 *= 1.2
            End With
        End If
        Value.Show(ControlForm)
    End Sub

End Class
