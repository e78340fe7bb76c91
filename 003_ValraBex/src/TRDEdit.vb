''' <summary>
''' TRD の試料一つの編集窓（TRDMain2.ShowXRDSub）: 基準と試料の名前を示し、「登録」で試料を
''' 一覧に登録させる（Register）。
''' </summary>
Public Class TRDEdit
    Inherits Form
    Public Event Register(ByVal Data As cXRD, ByRef Index As Integer)
    Public Main As cXRDMain
    Public Reference, Data As cXRD
    Public Index As Integer
    Public lblData As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter}
    Public WithEvents cmdRegister As New Button With {.Dock = DockStyle.Bottom}

    Public Sub New()
        Text = "TRD"
        ClientSize = New Size(320, 120)
        cmdRegister.Text = MsgX("登録", "Register")
        Controls.Add(lblData)
        Controls.Add(cmdRegister)
    End Sub

    Public Sub Create(ByVal Main As cXRDMain, ByVal Reference As cXRD, ByVal Data As cXRD, ByVal Index As Integer)
        Me.Main = Main
        Me.Reference = Reference
        Me.Data = Data
        Me.Index = Index
        lblData.Text = IO.Path.GetFileNameWithoutExtension(Data.Path)
        Activate()
    End Sub

    Private Sub cmdRegister_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdRegister.Click
        RaiseEvent Register(Data, Index)
    End Sub
End Class

''' <summary>
''' TRD グラフのシフトバー（cXRDGraph2.Panel3）: 下のグラフに合わせる倍率（SetData）を示し、
''' スクロールバーでずらし量を選ぶ。
''' </summary>
Public Class TRDShiftGraph
    Inherits UserControl
    Public Graph As cXRDProfile3
    Public Graph0 As cXRDGraph2
    Public Data As cXRD
    Public Ratio As Double
    Public WithEvents ScrollBarX As New HScrollBar With {.Dock = DockStyle.Bottom, .Minimum = -100, .Maximum = 100}
    Public WithEvents cmdWidthM As New Button With {.Text = "-", .Dock = DockStyle.Left, .Width = 24}
    Public WithEvents cmdWidthP As New Button With {.Text = "+", .Dock = DockStyle.Right, .Width = 24}
    Public lblPointW As New Label With {.Dock = DockStyle.Top, .TextAlign = ContentAlignment.MiddleCenter}
    Public lblRepeatW As New Label With {.Dock = DockStyle.Top, .TextAlign = ContentAlignment.MiddleCenter}
    Public lblShift As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter}

    Public Sub New()
        Controls.AddRange(New Control() {lblShift, cmdWidthM, cmdWidthP, lblRepeatW, lblPointW, ScrollBarX})
    End Sub

    Public Sub SetData(ByVal Data As cXRD, ByVal Ratio As Double)
        Me.Data = Data
        Me.Ratio = Ratio
        lblRepeatW.Text = "x" & Format(Ratio, "0.000")
        lblPointW.Text = IO.Path.GetFileNameWithoutExtension(Data.Path)
        ShowShift()
    End Sub

    Private Sub ShowShift()
        lblShift.Text = ScrollBarX.Value & " (" & ScrollBarX.SmallChange & ")"
    End Sub

    Private Sub ScrollBarX_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ScrollBarX.ValueChanged
        ShowShift()
    End Sub

    Private Sub cmdWidthM_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdWidthM.Click
        ScrollBarX.SmallChange = Math.Max(1, ScrollBarX.SmallChange \ 2)
        ShowShift()
    End Sub

    Private Sub cmdWidthP_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdWidthP.Click
        ScrollBarX.SmallChange = Math.Min(50, ScrollBarX.SmallChange * 2)
        ShowShift()
    End Sub
End Class
