''' <summary>
''' HV測定（Machine3RD から開く）: LL と WW を保ったまま HV を走査して計数し、最も高い点の HV を
''' 求め、登録でマスターの PHA レシピ（Recipe\PHA\Master.pha）に書く。
''' </summary>
Public Class MeasureHV
    Inherits ScanForm
    Public WithEvents Data As cMeasureHV

    Public Sub New()
        MyBase.New("HV測定")
    End Sub

    Private Sub MeasureHV_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        SetData(GetType(MeasureHV), New cMeasureHV)
        StartButton.Enabled = Ralvinor.DeviceXRD.ActivePHA
    End Sub

    Private Sub Master_Build(ByVal Data As cData) Handles Master.Build
        Me.Data = Data
        MainFrame = Master.NewFrame(MainFrame, MainPanel)
        With MainFrame.Page().Block(0).Panel(1.0)
            .Item(Data, New cAccess(spc.HighVoltage, MsgX("開始HV", "Start HV"), "HVStart", 500, Nothing, Nothing, Nothing, Nothing), ItemBoxStyle.Normal, True, False)
            .Item(Data, New cAccess(spc.HighVoltage, MsgX("終了HV", "Stop HV"), "HVStop", 1000, Nothing, Nothing, Nothing, Nothing), ItemBoxStyle.Normal, True, False)
            .Item(Data, New cAccess(spc.HighVoltage, MsgX("測定幅HV", "Step HV"), "HVStep", 50, Nothing, Nothing, Nothing, Nothing), ItemBoxStyle.Normal, True, False)
            .Item(Data, spc.PHALower, ItemBoxStyle.Normal, True, False)
            .Item(Data, spc.PHAWindow, ItemBoxStyle.Normal, True, False)
            .Item(Data, New cAccess(spc.FixTimeXRD, Nothing, Nothing, 1, Nothing, Nothing, Nothing, Nothing), ItemBoxStyle.Normal, True, False)
        End With
        NewProfile(Me.Data.Graph, spc.HighVoltage, Me.Data.DataX, Me.Data.DataY)
    End Sub

    Private Sub StartButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles StartButton.Click
        If Not Data.Validate Then Exit Sub
        Data.ClearData()
        RegistryButton.Enabled = False
        Using Progress As New cProgressXRD(Master, StartButton, StopButton)
            With Progress
                Try
                    .Ready()
                    For ct As Integer = 0 To Data.Count - 1
                        Data.DataX.Add(Data.CalcHV(ct))
                        Data.DataY.Add(0)
                    Next
                    For ct As Integer = 0 To Data.Count - 1
                        ' HV を変えるたびに計数器は落ち着くまで待つ
                        .SetPHA(Data.CalcHV(ct), Data.PHALower, Data.PHAWindow)
                        SetPoint(Progress, ct, Count(Progress, Data.FixTime, SimulationSC.MeasureHV))
                    Next
                    Data.HighVoltage = Data.CalcHV(PeakIndex())
                    ResultX = Val(Data.HighVoltage)
                    ResultBox.Text = "HV:" & Data.HighVoltage
                    RegistryButton.Enabled = True
                    Data.Graph.Update()
                Catch ex As Exception
                    .ErrorBox(ex)
                End Try
            End With
        End Using
    End Sub

    Private Sub RegistryButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles RegistryButton.Click
        If MsgBox(Resource.msg.askRegistry, MsgBoxStyle.YesNo, Resource.msg.Select) = MsgBoxResult.Yes Then
            With cRecipePHA.LoadMasterRecipePHA()
                .Spectrum.XRD(0).Measure(0).HighVoltage = Data.HighVoltage
                .Save(.Path)
                .SaveHistory("HV")
            End With
        End If
    End Sub
End Class
