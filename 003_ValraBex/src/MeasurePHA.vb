''' <summary>
''' PHA測定（Machine3RD から開く）: HV と測定幅 WW を保ったまま LL を走査して計数し、ピークの
''' 高さの 1/10 を切る両側の点から LL と WW を求め、登録でマスターの PHA レシピ
''' （Recipe\PHA\Master.pha）に書く。
''' </summary>
Public Class MeasurePHA
    Inherits ScanForm
    Public WithEvents Data As cMeasurePHA

    Public Sub New()
        MyBase.New("PHA測定")
    End Sub

    Private Sub MeasurePHA_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        SetData(GetType(MeasurePHA), New cMeasurePHA)
        StartButton.Enabled = Ralvinor.DeviceXRD.ActivePHA
    End Sub

    Private Sub Master_Build(ByVal Data As cData) Handles Master.Build
        Me.Data = Data
        MainFrame = Master.NewFrame(MainFrame, MainPanel)
        With MainFrame.Page().Block(0).Panel(1.0)
            .Item(Data, New cAccess(spc.PHALower, MsgX("開始LL", "Start LL"), "LLStart", 0.5, Nothing, Nothing, Nothing, Nothing), ItemBoxStyle.Normal, True, False)
            .Item(Data, New cAccess(spc.PHALower, MsgX("終了LL", "Stop LL"), "LLStop", 4.5, Nothing, Nothing, Nothing, Nothing), ItemBoxStyle.Normal, True, False)
            .Item(Data, New cAccess(spc.PHALower, MsgX("測定幅LL", "Step LL"), "LLStep", 0.1, Nothing, Nothing, Nothing, Nothing), ItemBoxStyle.Normal, True, False)
            .Item(Data, New cAccess(spc.PHAWindow, MsgX("測定WW", "Measure WW"), "Window", 0.5, Nothing, Nothing, Nothing, Nothing), ItemBoxStyle.Normal, True, False)
            .Item(Data, spc.HighVoltage, ItemBoxStyle.Normal, True, False)
            .Item(Data, New cAccess(spc.FixTimeXRD, Nothing, Nothing, 1, Nothing, Nothing, Nothing, Nothing), ItemBoxStyle.Normal, True, False)
        End With
        NewProfile(Me.Data.Graph, spc.PHALower, Me.Data.DataX, Me.Data.DataY)
    End Sub

    Private Sub StartButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles StartButton.Click
        If Not Data.Validate Then Exit Sub
        Sort(Data.LLStart, Data.LLStop)
        Data.ClearData()
        RegistryButton.Enabled = False
        Using Progress As New cProgressXRD(Master, StartButton, StopButton)
            With Progress
                Try
                    .Ready()
                    .MakeMeasureData(Data.DataX, Data.DataY, Data.LLStart, Data.LLStop, Data.LLStep, False)
                    For i As Integer = 0 To Data.DataX.Count - 1
                        .SetPHA(Data.HighVoltage, Data.DataX(i), Data.Window)
                        SetPoint(Progress, i, Count(Progress, Data.FixTime, SimulationSC.MeasurePHA))
                    Next
                    CalcPHA()
                Catch ex As Exception
                    .ErrorBox(ex)
                End Try
            End With
        End Using
    End Sub

    ''' <summary>
    ''' 最も高い点から外へ、高さの 1/10 を切る最初の点が両側の端（なければ走査の端）: 左の端が
    ''' LL、右の端との差が WW。
    ''' </summary>
    Public Sub CalcPHA()
        Dim Peak As Integer = PeakIndex()
        Dim Index1 As Integer = 0, Index3 As Integer = Data.DataY.Count - 1
        For i As Integer = Peak To 0 Step -1
            If Data.DataY(i) < Data.DataY(Peak) / 10 Then Index1 = i : Exit For
        Next
        For i As Integer = Peak To Data.DataY.Count - 1
            If Data.DataY(i) < Data.DataY(Peak) / 10 Then Index3 = i : Exit For
        Next
        Data.PHALower = spc.PHALower.ValueToText(Data.DataX(Index1))
        Data.PHAWindow = spc.PHAWindow.ValueToText(Data.DataX(Index3) - Data.DataX(Index1))
        ResultX = Data.DataX(Index1)
        ResultBox.Text = "LL:" & Data.PHALower & "  WW:" & Data.PHAWindow
        RegistryButton.Enabled = True
        Data.Graph.Update()
    End Sub

    Private Sub RegistryButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles RegistryButton.Click
        If MsgBox(Resource.msg.askRegistry, MsgBoxStyle.YesNo, Resource.msg.Select) = MsgBoxResult.Yes Then
            With cRecipePHA.LoadMasterRecipePHA()
                .Spectrum.XRD(0).Measure(0).HighVoltage = Data.HighVoltage
                .Spectrum.XRD(0).Measure(0).PHALower = Data.PHALower
                .Spectrum.XRD(0).Measure(0).PHAWindow = Data.PHAWindow
                .Save(.Path)
                .SaveHistory("PHA")
            End With
        End If
    End Sub
End Class
