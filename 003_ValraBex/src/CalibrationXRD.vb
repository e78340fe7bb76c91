''' <summary>
''' 装置校正（Machine3RD から開く）: X 線を当てて θS（Angle1）と θD（Angle2）を逆向きに走査し
''' （ラフの範囲を RoughSpeed で、次にその中心 ± Range を Speed で）、強度の最も高い位置を
''' 原点とする各軸のオフセット（Angle1, Angle2）を求め、登録で System\Store.ini に書く。
''' </summary>
Public Class CalibrationXRD
    Inherits ScanForm
    Public WithEvents Data As cCalibrationXRD

    Public Sub New()
        MyBase.New("装置校正")
    End Sub

    Private Sub CalibrationXRD_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        SetData(GetType(CalibrationXRD), New cCalibrationXRD)
        StartButton.Enabled = Ralvinor.DeviceXRD.Active
    End Sub

    Private Sub Master_Build(ByVal Data As cData) Handles Master.Build
        Me.Data = Data
        MainFrame = Master.NewFrame(MainFrame, MainPanel)
        With MainFrame.Page().Block(0).Panel(1.0)
            .Item(Data, New cAccess(spc.AngleXRD, MsgX("ラフ開始", "Rough Start"), "RoughStart", -4, Nothing, Nothing, Nothing, Nothing), ItemBoxStyle.Normal, True, False)
            .Item(Data, New cAccess(spc.AngleXRD, MsgX("ラフ終了", "Rough Stop"), "RoughStop", 4, Nothing, Nothing, Nothing, Nothing), ItemBoxStyle.Normal, True, False)
            .Item(Data, New cAccess(spc.MoveSpeedXRD, MsgX("ラフスピード", "Rough Speed"), "RoughSpeed", 4, Nothing, Nothing, Nothing, Nothing), ItemBoxStyle.Normal, True, False)
            .Item(Data, New cAccess(spc.AngleXRD, MsgX("レンジ", "Range"), "Range", 0.5, Nothing, Nothing, Nothing, Nothing), ItemBoxStyle.Normal, True, False)
            .Item(Data, New cAccess(spc.AngleXRD, MsgX("測定幅", "Step"), "Step", 0.1, Nothing, Nothing, Nothing, Nothing), ItemBoxStyle.Normal, True, False)
            .Item(Data, New cAccess(spc.MoveSpeedXRD, MsgX("スピード", "Speed"), "Speed", 1, Nothing, Nothing, Nothing, Nothing), ItemBoxStyle.Normal, True, False)
            .Item(Data, spc.VoltageXRD, ItemBoxStyle.Normal, True, False)
            .Item(Data, spc.CurrentXRD, ItemBoxStyle.Normal, True, False)
        End With
        NewProfile(Me.Data.Graph, spc.AngleXRD, Me.Data.DataX, Me.Data.DataY)
    End Sub

    Private Sub StartButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles StartButton.Click
        If Not Data.Validate Then Exit Sub
        RegistryButton.Enabled = False
        Using Progress As New cProgressXRD(Master, StartButton, StopButton)
            With Progress
                Try
                    .AskStart = True
                    .AskStop = True
                    .Ready()
                    Dim Measure As cMeasureXRD = .LoadRecipePHA("Master").Spectrum.XRD(0).Measure(0)
                    .CheckXG(Data.Voltage, Data.Current, -1)
                    .Start()
                    .SetPHA(Measure.HighVoltage, Measure.PHALower, Measure.PHAWindow)
                    .SetXG(Data.Voltage, Data.Current, False)
                    Dim Center As Double = Scan(Progress, Data.RoughStart, Data.RoughStop, Data.RoughSpeed)
                    Center = Scan(Progress, Center - Val(Data.Range), Center + Val(Data.Range), Data.Speed)
                    ' 中心で θS が 0、θD が 0 と読めるオフセット
                    Data.Angle1 = spc.Angle1XRD.ValueToText(Ralvinor.Device3RD.Angle1Motor.Offset0 + Center)
                    Data.Angle2 = spc.Angle2XRD.ValueToText(Ralvinor.Device3RD.Angle2Motor.Offset0 - Center)
                    ResultBox.Text = "Center:" & spc.AngleXRD.ValueToText(Center)
                    RegistryButton.Enabled = True
                    .ActiveBuzzer = True
                Catch ex As Exception
                    .ErrorBox(ex)
                End Try
            End With
        End Using
    End Sub

    ''' <summary>
    ''' θS を Start から Stop へ、θD をその逆へ Speed で動かしながら Step ごとに数え、最も高い点の
    ''' 角度を返す。
    ''' </summary>
    Private Function Scan(ByVal Progress As cProgressXRD, ByVal Start As Double, ByVal [Stop] As Double, ByVal Speed As String) As Double
        With Progress
            Data.ClearData()
            .MakeMeasureData(Data.DataX, Data.DataY, Start, [Stop], Data.Step, True)
            .MoveGonio(Start, -Start, Nothing, False)
            .WaitGonio()
            Dim SC As New cSC(0, 0, SimulationSC.MeasureCalib, 0)
            .ReadCounter(SC)
            .StartScanSC(Data.Step, Speed)
            .MoveGonio([Stop], -[Stop], Speed, False)
            For i As Integer = 0 To Data.DataX.Count - 1
                SC.SimAngle = Data.DataX(i)
                Dim Value As Double = .GetScanSC(i, SC)
                Do While Value = -1
                    .BusyGonio()
                    .DoSleep(0.001)
                    Value = .GetScanSC(i, SC)
                Loop
                SetPoint(Progress, i, Value)
            Next
            .WaitGonio()
            ResultX = Data.DataX(PeakIndex())
            Data.Graph.Update()
            Return ResultX
        End With
    End Function

    Private Sub RegistryButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles RegistryButton.Click
        Dim Label As String = spc.Angle1XRD.Title & " " & Data.Angle1 & vbCrLf & spc.Angle2XRD.Title & " " & Data.Angle2
        If MsgBox(Resource.msg.SaveCalibAxisXRD & vbCrLf & Label, MsgBoxStyle.YesNo, Resource.msg.Select) = MsgBoxResult.Yes Then
            Ralvinor.Device3RD.Angle1Motor.Offset0 = Val(Data.Angle1)
            Ralvinor.Device3RD.Angle2Motor.Offset0 = Val(Data.Angle2)
        End If
    End Sub
End Class
