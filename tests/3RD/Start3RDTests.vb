Imports ValraBex

'ValraBex3RD（003）: 起動（Ralvinor.Main）から主画面 Main3RD まで、3RD のボード（stubs の模擬ボード）で
Public Class Start3RDTests
    <Fact>
    Public Sub Main_OpensMain3RDOnTheBoards()
        Dim Seen As Main3RD = Nothing
        Dim Device As cDeviceXRD = Nothing
        Dim Timer As New Timer With {.Interval = 3000}
        AddHandler Timer.Tick, Sub()
                                   Timer.Stop()
                                   Seen = Application.OpenForms.OfType(Of Main3RD).FirstOrDefault
                                   Device = Ralvinor.DeviceXRD
                                   If Seen IsNot Nothing Then Seen.Close()
                               End Sub
        Timer.Start()
        Ralvinor.Main()
        Assert.NotNull(Seen)
        ' 模擬ボードが答えるので cDeviceXRD（シミュレーション）に落ちず、監視のタイマーが動く
        Assert.IsType(Of cDevice3RD)(Device)
        Assert.True(Device.Active)
        Assert.True(Seen.Timer.Enabled)
    End Sub

    <Fact>
    Public Sub SimpleCounterMode_OpensTheCounterSystem()
        ' System\Program.ini の [Spectrum] SimpleCounterMode.Value=True
        Dim Setting = Basic.SystemPath("Program.ini")
        File.WriteAllText(Setting, "[Spectrum]" & vbCrLf & "SimpleCounterMode.Value=True" & vbCrLf)
        Dim Seen As String = Nothing
        Dim Timer As New Timer With {.Interval = 3000}
        AddHandler Timer.Tick, Sub()
                                   Timer.Stop()
                                   Dim Form = Application.OpenForms.OfType(Of Machine3RD).Single
                                   Seen = Form.PHAMode & " " & Form.XGGroup.Visible & " " & Form.MachineGroup.Visible & " " & Form.SCGroup.Visible
                                   Form.Close()
                               End Sub
        Timer.Start()
        Try
            Ralvinor.Main()
        Finally
            File.Delete(Setting)
        End Try
        ' X 線と装置の組は隠れ、カウンターの組だけ
        Assert.Equal("True False False True", Seen)
    End Sub
End Class
