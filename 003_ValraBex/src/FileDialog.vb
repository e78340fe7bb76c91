''' <summary>
''' ファイル名の箱（Common2.LoadNameBox, SaveNameBox）: path のフォルダーにある同じ拡張子の
''' ファイルを一覧し、選ぶか名前を入れて決める。決めたパスは Path、持ち主（form）があれば
''' Action に渡す。cmbPath / cmdUp でフォルダーを移る。
''' </summary>
Public Class FileDialog
    Inherits Form
    Public Path As String
    Public Keep As String
    Public Action As InputBoxAction
    Public WithEvents cmbPath As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Public WithEvents cmdUp As New Button With {.Text = "↑"}
    Public WithEvents lstFile As New ListBox
    Public lblName As New Label With {.TextAlign = ContentAlignment.MiddleLeft}
    Public WithEvents txtName As New TextBox
    Public WithEvents cmdOK As New Button With {.DialogResult = DialogResult.OK}
    Private Owner0 As Form

    Public Sub New()
        ClientSize = New Size(420, 540)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        cmbPath.SetBounds(12, 12, 360, 24)
        cmdUp.SetBounds(378, 12, 30, 24)
        lstFile.SetBounds(12, 42, 396, 420)
        lblName.SetBounds(12, 470, 80, 24)
        txtName.SetBounds(92, 470, 316, 24)
        cmdOK.SetBounds(328, 502, 80, 28)
        cmdOK.Text = Resource.msg.OK
        lblName.Text = MsgX("ファイル名", "File name")
        Controls.AddRange(New Control() {cmbPath, cmdUp, lstFile, lblName, txtName, cmdOK})
        AcceptButton = cmdOK
    End Sub

    Public Property form As Form
        Get
            Return Owner0
        End Get
        Set(ByVal Value As Form)
            Owner0 = Value
        End Set
    End Property

    Private ReadOnly Property Extension As String
        Get
            Return IO.Path.GetExtension(Path)
        End Get
    End Property

    Private Sub FileDialog_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ShowFolder(IO.Path.GetDirectoryName(Path))
        If isObject(Keep) Then txtName.Text = Keep
    End Sub

    ''' <summary>
    ''' フォルダーの同じ拡張子のファイル（拡張子なしの名前）を並べ、フォルダーの道筋を cmbPath に出す。
    ''' </summary>
    Private Sub ShowFolder(ByVal Folder As String)
        IO.Directory.CreateDirectory(Folder)
        Path = IO.Path.Combine(Folder, "*" & Extension)
        cmbPath.Items.Clear()
        Dim D As IO.DirectoryInfo = New IO.DirectoryInfo(Folder)
        Do While isObject(D)
            cmbPath.Items.Add(D.FullName)
            D = D.Parent
        Loop
        cmbPath.SelectedIndex = 0
        lstFile.Items.Clear()
        For Each File As String In IO.Directory.GetFiles(Folder, "*" & Extension)
            lstFile.Items.Add(IO.Path.GetFileNameWithoutExtension(File))
        Next
    End Sub

    Private Sub cmbPath_SelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs) Handles cmbPath.SelectionChangeCommitted
        ShowFolder(CStr(cmbPath.SelectedItem))
    End Sub

    Private Sub cmdUp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdUp.Click
        Dim Parent As IO.DirectoryInfo = IO.Directory.GetParent(IO.Path.GetDirectoryName(Path))
        If isObject(Parent) Then ShowFolder(Parent.FullName)
    End Sub

    Private Sub lstFile_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstFile.SelectedIndexChanged
        If isObject(lstFile.SelectedItem) Then txtName.Text = CStr(lstFile.SelectedItem)
    End Sub

    Private Sub lstFile_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lstFile.DoubleClick
        If isObject(lstFile.SelectedItem) Then DialogResult = DialogResult.OK : cmdOK_Click(sender, e)
    End Sub

    ''' <summary>
    ''' 持ち主のある箱は Show で開くので、DialogResult だけでは閉じない。
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        If Not Modal Then Close()
    End Sub

    ''' <summary>
    ''' 名前がなければ閉じない。決めたパスは Path。
    ''' </summary>
    Private Sub FileDialog_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        If DialogResult = DialogResult.OK Then
            If Trim(txtName.Text) = "" Then e.Cancel = True : Exit Sub
            Path = IO.Path.Combine(IO.Path.GetDirectoryName(Path), Trim(txtName.Text) & Extension)
        End If
    End Sub

    Private Sub FileDialog_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        If isObject(Owner0) Then
            Owner0.Enabled = True
            Owner0.Activate()
            If DialogResult = DialogResult.OK And isObject(Action) Then Action(Path)
        End If
    End Sub
End Class
