' A form for one XRD instrument: the operator fills in sample fields, runs a single or repeated
' measurement, saves the results, reloads saved data, overlays a reference spectrum and watches
' the two arm angles. The Load handler creates Master, and the Master.Build handler stores Data
' and lays out the entry and machine frames. Both measurement paths build a new DataSPC from the
' selected recipe, give it a clone of the sample with a timestamp, then execute and save it.
' BuildData reads Data.Sample and DataSPC's first spectrum, so both must be set before it runs.
' Device updates, MoveAngle and reference changes redraw GraphXRD.
Imports System.IO

Public Class MonitorXRD

    Public WithEvents Master As cMaster
    Public WithEvents MainFrame As cFrame
    Public WithEvents ProfileFrame As cFrame
    Public WithEvents MachineFrame As cFrame
    Public Data As cMonitorXRD

    'XRD Spectrum
    Public WithEvents GraphXRD As New cGraph(-120, -20, 120, 120)
    ''' <summary>
    ''' Replaced by each run and each file load; BuildData and the reference combo both read its
    ''' Spectrum.XRD(0).
    ''' </summary>
    Public WithEvents DataSPC As New cDataXRD

    'Machine
    Public WithEvents Device As cDeviceXRD
    ''' <summary>
    ''' Reachable only through ShowToolMenu; its Action event starts the repeat-measurement loop.
    ''' </summary>
    Public WithEvents RepeatMeasureButton As New cAction(msg.RepeatMeasure, Nothing, Nothing, Nothing, True, DeviceXRD.MaintenanceMode, Nothing, False, Nothing)

    Private Sub XGAgingXRD_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        'Master
        Master = Program.NewMaster(Me, GetType(MonitorXRD))
        Master.SetNameBar(NameStrip, New cMonitorXRD, Nothing, False, False, True)

        'Machine
        Device = DeviceXRD
        ' Read once at load, so a later change in the device's Active state does not enable or
        ' disable Start here.
        StartButton.Enabled = DeviceXRD.Active
    End Sub

    Private Sub Master_Build(ByVal Data As cData) Handles Master.Build
        'Data
        Me.Data = CType(Data, cMonitorXRD)

        'XRDSystem
        MainFrame = Master.NewFrame(MainFrame, MainPanel)
        With MainFrame.Page()
            With .Block(0)
                '0.6
                With .Panel(0.6)
                    .Item(Me.Data.Sample, spc.Sample, ItemBoxStyle.Normal, True, False)
                    .Item(Me.Data.Sample, spc.Comment, ItemBoxStyle.Normal, True, False)
                End With
                '0.4
                With .Panel(0.4)
                    ' The recipe chosen here is what LoadDataXRD receives in both the single and
                    ' the repeat run.
                    .Item(Me.Data.Sample, New cAccess(spc.Recipe, Nothing, Nothing, Nothing, New cRecipeExpand(GetType(cRecipeXRD)), Nothing, Nothing, Nothing), ItemBoxStyle.Normal, True, False)
                End With
            End With
            '1
            With .Block(0)
                With .Panel(1)
                    .Item(Me.Data.Sample, spc.Custom01, ItemBoxStyle.Normal, True, False)
                    .Item(Me.Data.Sample, spc.Custom02, ItemBoxStyle.Normal, True, False)
                    .Item(Me.Data.Sample, spc.Custom03, ItemBoxStyle.Normal, True, False)
                    .Item(Me.Data.Sample, spc.Custom04, ItemBoxStyle.Normal, True, False)
                    .Item(Me.Data.Sample, spc.Custom05, ItemBoxStyle.Normal, True, False)
                    .Item(Me.Data.Sample, spc.Custom06, ItemBoxStyle.Normal, True, False)
                End With
            End With
            With .Block(0)
                With .Panel(0.25)
                    .Item(Me.Data.Sample, spc.Custom07, ItemBoxStyle.Normal, True, False)
                End With
                With .Panel(0.25)
                    .Item(Me.Data.Sample, spc.Custom08, ItemBoxStyle.Normal, True, False)
                End With

                With .Panel(0.25)
                    .Item(Me.Data.Sample, spc.Custom09, ItemBoxStyle.Normal, True, False)
                End With
                With .Panel(0.25)
                    .Item(Me.Data.Sample, spc.Custom10, ItemBoxStyle.Normal, True, False)
                End With
            End With
            With .Block(0)
                With .Panel(0.5)
                    .Item(Me.Data.Sample, spc.Custom11, ItemBoxStyle.Normal, True, False)
                    ' Custom11 and Custom13 share the left panel and 12 and 14 the right, so the
                    ' numbering steps across panels rather than down each one.
                    .Item(Me.Data.Sample, spc.Custom13, ItemBoxStyle.Normal, True, False)
                End With
                With .Panel(0.5)
                    .Item(Me.Data.Sample, spc.Custom12, ItemBoxStyle.Normal, True, False)
                    .Item(Me.Data.Sample, spc.Custom14, ItemBoxStyle.Normal, True, False)
                End With
            End With
            '3
            With .Block(0)
                With .Panel(0.33)
                    ' As above, numbering runs across the three panels: 15, 16, 17 first, then 18,
                    ' 19, 20.
                    .Item(Me.Data.Sample, spc.Custom15, ItemBoxStyle.Normal, True, False)
                    .Item(Me.Data.Sample, spc.Custom18, ItemBoxStyle.Normal, True, False)
                End With
                With .Panel(0.33)
                    .Item(Me.Data.Sample, spc.Custom16, ItemBoxStyle.Normal, True, False)
                    .Item(Me.Data.Sample, spc.Custom19, ItemBoxStyle.Normal, True, False)
                End With
                With .Panel(0.33)
                    .Item(Me.Data.Sample, spc.Custom17, ItemBoxStyle.Normal, True, False)
                    .Item(Me.Data.Sample, spc.Custom20, ItemBoxStyle.Normal, True, False)
                End With
            End With
        End With


        'Machine
        MachineFrame = Master.NewFrame(MachineFrame, MachinePanel)
        With MachineFrame.Page()
            With .Block(0)
                .Graph(GraphXRD, 1)
            End With
        End With

        ' Data was assigned at the top of this handler, which BuildData needs; DataSPC is still
        ' the field's initial cDataXRD at this point.
        BuildData()
    End Sub
    Public Sub ShowToolMenu()
        Dim Menu As New cMenu
        With Menu
            .Item(RepeatMeasureButton, Nothing, True)
            .Show(Me)
        End With
    End Sub

    ''' <summary>
    ''' If Validate fails, the handler returns before anything touches the device; the Using block
    ''' disposes Progress on every exit, including the Returns.
    ''' </summary>
    Private Sub StartButton_Click() Handles StartButton.Click
        If Data.Sample.Validate = False Then Return

        Using Progress As New cProgressXRD(Master, StartButton, StopButton)
            With Progress
                Try
                    DataSPC = .LoadDataXRD(Data.Sample.Recipe)
                    DataSPC.Sample = CType(Data.Sample.Clone, cSample)
                    DataSPC.Sample.DateTime = .MakeNowDate
                    BuildData()

                    ' The prompts are configured before Ready, and CheckMeasure runs before Start
                    ' and Execute, matching the repeat path except for InitGonio.
                    .AskStart = True
                    .AskStop = True
                    .Ready()
                    DataSPC.CheckMeasure(Progress)
                    .Start()
                    DataSPC.Execute(Progress)
                    ' Set only when Execute returns without throwing; an exception shows the error
                    ' and returns, so nothing is saved.
                    .ActiveBuzzer = True
                Catch ex As Exception
                    .ErrorBox(ex)
                    Return
                End Try

                If .Abort Then
                    If MsgBox(msg.askDataSave, MsgBoxStyle.YesNo, msg.Select) = MsgBoxResult.No Then Return
                End If
                ' Reached only when the run did not end in an error. Only an aborted run asks
                ' first, and answering No skips the save. Index -1 marks a single run, unlike the
                ' 0-based indices of repeat runs.
                DataSPC.Save(DataPath(.MakeAutoPath(DataSPC.Sample.Sample, -1) & cDataSPC.Extension))
            End With
        End Using
    End Sub
    ''' <summary>
    ''' The path is stored through RemoveDataPath, but the full Path is what gets loaded.
    ''' </summary>
    Public Sub DataLoad(ByVal Path As String) Handles Master.DataLoadEvent
        'Program
        Master.SetFilePath(RemoveDataPath(Path))

        'DataSPC
        DataSPC = CType(DataSPC.Load(Path), cDataXRD)
        ' Brings the loaded sample into Data.Sample, which the entry items are bound to, before
        ' BuildData refreshes them.
        CoreCopy(DataSPC.Sample, Data.Sample, GetType(cSample))

        BuildData()
    End Sub
    Public Sub BuildData()
        Data.Sample.Update()

        ' A new cFrameXRD is built on every call, always from the first spectrum.
        Master.SetPanel(ProfilePanel, New cFrameXRD(DataSPC.Spectrum.XRD(0)))
    End Sub

    '測定
    Public Overridable Sub MoveAngle(ByVal Angle1 As Double, ByVal Angle2 As Double)
        ' The angles are stored as text formatted by spc; MachineGraph_Draw converts them back
        ' with CDbl and Val.
        DeviceXRD.Angle1 = spc.Angle1XRD.ValueToText(Angle1)
        DeviceXRD.Angle2 = spc.Angle2XRD.ValueToText(Angle2)
        GraphXRD.Build()
        Update()
    End Sub
    Private Sub Machine_UpdateEvent() Handles Device.UpdateEvent
        GraphXRD.Build()
    End Sub
    Private Sub MachineGraph_Draw(ByVal Canvas As cCanvas) Handles GraphXRD.Draw
        Dim Base As Double = 90
        Dim X As Double, Y As Double
        With GraphXRD
            For I As Integer = -5 To 80
                .CalcAngle(X, Y, I, -Base)
                .Plot(Canvas, X, Y, ColorControlDark)
                .CalcAngle(X, Y, I, Base)
                .Plot(Canvas, X, Y, ColorControlDark)
            Next I
            .Line(Canvas, -Base, 0, Base, 0, ColorControlDark)

            '矢印等
            .CalcAngle(X, Y, CDbl(DeviceXRD.Angle1), -Base)
            .Line(Canvas, 0, 0, X, Y, ColorRed)
            .CalcAngle(X, Y, CDbl(DeviceXRD.Angle2), Base)
            .Line(Canvas, 0, 0, X, Y, ColorRed)
            Canvas.Text(DeviceXRD.Angle1, 2, 2, Nothing, 0, 0)

            Dim ObjectColor As New cColor
            ObjectColor.Align = ContentAlignment.TopRight
            Canvas.Text(DeviceXRD.Angle2, Canvas.SizeX - 2, 2, ObjectColor, 0, 0)
            ObjectColor.Align = ContentAlignment.TopCenter
            ' The centre label shows the sum of both angles, for example "10" and "15" give 25,
            ' formatted by AngleXRD.
            Canvas.Text(spc.AngleXRD.ValueToText(Val(DeviceXRD.Angle2) + Val(DeviceXRD.Angle1)), CInt(Canvas.SizeX / 2 - 2), 2, ObjectColor, 0, 0)
        End With
    End Sub


    '繰り返し測定
    Private Sub RepeatMeasureButton_Action() Handles RepeatMeasureButton.Action
        ' The prompt defaults to 10 runs.
        Dim Text As String = InputBox2("10", msg.AskRepeatMeasure, "RepeatMeasure")
        ' Empty, cancelled or non-numeric input gives Val 0 and returns; a negative count leaves
        ' the loop below with no iterations.
        If Val(Text) = 0 Then Return
        If Data.Sample.Validate = False Then Return

        Using Progress As New cProgressXRD(Master, StartButton, StopButton)
            With Progress
                Try
                    .InitGonio()
                    DataSPC = .LoadDataXRD(Data.Sample.Recipe)
                    DataSPC.Sample = CType(Data.Sample.Clone, cSample)
                    DataSPC.Sample.DateTime = .MakeNowDate
                    BuildData()

                    DataSPC.CheckMeasure(Progress)
                    .Start()
                    ' A fractional count is rounded by CInt, for example "2.5" gives CInt(1.5) =
                    ' 2, so indices 0 to 2 run three times.
                    For I As Integer = 0 To CInt(Val(Text) - 1)
                        ' Only runs for which Execute returns True are saved, each under its loop
                        ' index, so "10" writes at most ten files indexed 0 to 9; an exception
                        ' ends the loop, and files already written remain.
                        If DataSPC.Execute(Progress) Then
                            DataSPC.Save(DataPath(.MakeAutoPath(DataSPC.Sample.Sample, I) & cDataSPC.Extension))
                        End If
                    Next I
                    .ActiveBuzzer = True
                Catch ex As Exception
                    .ErrorBox(ex)
                End Try

            End With
        End Using
    End Sub

    Private Sub RefDataComboBox_DropDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RefDataComboBox.DropDown
        ' The folder is created if it is missing and rescanned on every drop-down, so new files
        ' appear without a restart.
        Dim FolderPath As String = ProgramPath("RefData")
        Directory.CreateDirectory(FolderPath)
        Dim FileList As String() = Directory.GetFiles(FolderPath, "*" & cDataSPC.Extension)
        RefDataComboBox.Items.Clear()
        For Each FilePath As String In FileList
            RefDataComboBox.Items.Add(Path.GetFileNameWithoutExtension(FilePath))
        Next FilePath
    End Sub

    Private Sub RefDataComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RefDataComboBox.SelectedIndexChanged
        ' The overlay is written into the current DataSPC's first spectrum.
        Dim XRD As cXRD = DataSPC.Spectrum.XRD(0)
        Dim Index As Integer = RefDataComboBox.SelectedIndex
        If Index <> -1 Then
            Dim FileName As String = CType(RefDataComboBox.Items(Index), String)
            ' This local Data shadows Me.Data for the rest of the method.
            Dim Data As New cDataSPC
            Data = CType(Data.Load(ProgramPath("RefData\" & FileName & cDataSPC.Extension)), cDataSPC)
            With Data.Spectrum.XRD(0)
                ' New lists are built on each selection rather than appended to, so only one
                ' reference is overlaid at a time, taken point for point from Angle and Raw.
                XRD.RefDataX = New List(Of Double)
                XRD.RefDataY = New List(Of Double)
                For I As Integer = 0 To .Angle.Count - 1
                    XRD.RefDataX.Add(.Angle(I))
                    XRD.RefDataY.Add(.Raw(I))
                Next I
            End With
        Else
            ' Index -1 means nothing is selected, so the overlay is cleared.
            XRD.RefDataX = Nothing
            XRD.RefDataY = Nothing
        End If

        GraphXRD.Build()
    End Sub
End Class
