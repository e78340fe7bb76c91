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
End Class
