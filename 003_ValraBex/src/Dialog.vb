''' <summary>
''' cDialog が載せるフォーム: 上からメニュー、ツール、名前バー（データ名とロード・セーブ・ツール
''' ボタン）、右にコマンドバー、下にステータスバー、残りをフレームのパネルが埋める。
''' </summary>
Public Class Dialog
    Inherits Form
    Public MenuStrip As New MenuStrip
    Public ToolStrip As New ToolStrip With {.GripStyle = ToolStripGripStyle.Hidden}
    Public WithEvents NameStrip As New ToolStrip With {.GripStyle = ToolStripGripStyle.Hidden}
    Public NameText As New ToolStripLabel With {.AutoSize = False, .TextAlign = ContentAlignment.MiddleLeft}
    Public WithEvents NameLoad As New ToolStripButton With {.Alignment = ToolStripItemAlignment.Right}
    Public WithEvents NameSave As New ToolStripButton With {.Alignment = ToolStripItemAlignment.Right}
    Public WithEvents NameTool As New ToolStripButton With {.Alignment = ToolStripItemAlignment.Right}
    Public CommandStrip As New ToolStrip With {.Dock = DockStyle.Right, .GripStyle = ToolStripGripStyle.Hidden}
    Public StatusStrip As New StatusStrip
    Public Panel As New Panel With {.Dock = DockStyle.Fill}

    Public Event NameLoadEvent()
    Public Event NameSaveEvent()
    Public Event NameToolEvent()

    Public Sub New()
        NameLoad.Image = Resource.img.Open.Bitmap
        NameSave.Image = Resource.img.Save.Bitmap
        NameTool.Image = Resource.img.Tool.Bitmap
        NameTool.Text = Resource.msg.FileTool
        For Each Button In {NameLoad, NameSave, NameTool}
            Button.DisplayStyle = ToolStripItemDisplayStyle.Image
        Next
        ' 右寄せのボタンは先に足したものが右端: 表示はロード、セーブ、ツールの順
        NameStrip.Items.AddRange(New ToolStripItem() {NameText, NameTool, NameSave, NameLoad})
        ' 塗りつぶしのパネルを先に入れ、帯は後から入れる（帯の残りをパネルが埋める）
        Controls.Add(Panel)
        Controls.Add(CommandStrip)
        Controls.Add(NameStrip)
        Controls.Add(ToolStrip)
        Controls.Add(MenuStrip)
        Controls.Add(StatusStrip)
        MainMenuStrip = MenuStrip
        StartPosition = FormStartPosition.CenterScreen
    End Sub

    Private Sub NameStrip_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles NameStrip.Resize
        cMaster.FitName(NameStrip, NameText)
    End Sub

    Private Sub NameLoad_Click(ByVal sender As Object, ByVal e As EventArgs) Handles NameLoad.Click
        RaiseEvent NameLoadEvent()
    End Sub

    Private Sub NameSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles NameSave.Click
        RaiseEvent NameSaveEvent()
    End Sub

    Private Sub NameTool_Click(ByVal sender As Object, ByVal e As EventArgs) Handles NameTool.Click
        RaiseEvent NameToolEvent()
    End Sub
End Class
