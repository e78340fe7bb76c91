''' <summary>
''' 装置駆動（Machine3RD から、横にモニター Monitor3RD を出して開く。Maintenance3RD も開く）:
''' ゴニオメータ（Angle1, Angle2）とポール（α, β）を指定の角度へ動かし、X 線を指定の管電圧・
''' 管電流にする・切る。動きは停止で止まる。装置の状態と初期化はモニターで。
''' </summary>
Public Class Service3RD
    Inherits Form
    Public WithEvents Master As cMaster
    Public WithEvents MainFrame As cFrame
    Public Data As New cService3RD
    Public MainPanel As New Panel With {.Dock = DockStyle.Fill}
    Public WithEvents GonioButton As New Button With {.Text = MsgX("ゴニオ移動", "Move Gonio"), .Width = 90}
    Public WithEvents PoleButton As New Button With {.Text = MsgX("ポール移動", "Move Pole"), .Width = 90}
    Public WithEvents XGButton As New Button With {.Text = MsgX("X線ON", "X-ray ON"), .Width = 90}
    Public WithEvents XGOffButton As New Button With {.Text = MsgX("X線OFF", "X-ray OFF"), .Width = 90}
    Public WithEvents StopButton As New Button With {.Text = "停止", .Width = 90, .Enabled = False}

    Public Sub New()
        Text = "装置駆動"
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(300, 320)
        Dim Buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 64}
        Buttons.Controls.AddRange({GonioButton, PoleButton, StopButton, XGButton, XGOffButton})
        Controls.AddRange({MainPanel, Buttons})
    End Sub

    Private Sub Service3RD_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Master = Program.NewMaster(Me, GetType(Service3RD))
        MainFrame = Master.NewFrame(MainFrame, MainPanel)
        With MainFrame.Page().Block(0).Panel(1.0)
            .Item(Data, spc.Angle1XRD, ItemBoxStyle.Normal, True, False)
            .Item(Data, spc.Angle2XRD, ItemBoxStyle.Normal, True, False)
            .Item(Data, spc.PoleA, ItemBoxStyle.Normal, True, False)
            .Item(Data, spc.PoleB, ItemBoxStyle.Normal, True, False)
            .Item(Data, spc.VoltageXRD, ItemBoxStyle.Normal, True, False)
            .Item(Data, spc.CurrentXRD, ItemBoxStyle.Normal, True, False)
        End With
        For Each Button In {GonioButton, PoleButton, XGButton, XGOffButton}
            Button.Enabled = Ralvinor.DeviceXRD.Active
        Next
    End Sub

    ''' <summary>
    ''' 動かした軸はそこに留まる（測定の後のように元の位置へは戻さない）。初期化はモニターで。
    ''' </summary>
    Private Sub GonioButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles GonioButton.Click
        If Not Data.Validate Then Exit Sub
        With Ralvinor.DeviceXRD
            .MoveGonio(Data.Angle1, Data.Angle2, Nothing)
            Wait(AddressOf .BusyGonio, AddressOf .StopGonio)
        End With
    End Sub

    Private Sub PoleButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles PoleButton.Click
        If Not Data.Validate Then Exit Sub
        With Ralvinor.DeviceXRD
            .MovePole(Val(Data.PoleA), Val(Data.PoleB), 0, Nothing)
            Wait(AddressOf .BusyPole, AddressOf .StopPole)
        End With
    End Sub

    ''' <summary>
    ''' 動きが終わるまで待つ。停止が押されたら止める。
    ''' </summary>
    Private Sub Wait(ByVal Busy As Func(Of Boolean), ByVal [Stop] As Action)
        StopButton.Enabled = True
        Do While Busy()
            If Not StopButton.Enabled Then [Stop]()
            DoSleep(0.01)
        Loop
        StopButton.Enabled = False
    End Sub

    Private Sub StopButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles StopButton.Click
        StopButton.Enabled = False
    End Sub

    ''' <summary>
    ''' X 線は画面を閉じても点いたまま（切るのは X線OFF、または装置の異常）。
    ''' </summary>
    Private Sub XGButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles XGButton.Click
        If Not Data.Validate Then Exit Sub
        With Ralvinor.DeviceXRD
            Dim Message As String = .CheckXG(Data.Voltage, Data.Current)
            If isObject(Message) Then
                ErrorBox(Message, Nothing)
            Else
                .SetXG(Data.Voltage, Data.Current, False)
            End If
        End With
    End Sub

    Private Sub XGOffButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles XGOffButton.Click
        Ralvinor.DeviceXRD.SetXG("0", "0", False)
    End Sub
End Class

''' <summary>
''' 装置駆動の指定値。
''' </summary>
Public Class cService3RD
    Inherits cData
    Public Angle1 As String
    Public Angle2 As String
    Public PoleA As String
    Public PoleB As String
    Public Voltage As String
    Public Current As String
End Class
