''' <summary>
''' フォームのマスター: フォームに置いたパネルのフレーム、名前バー（データのロード・セーブ）、
''' ステータスバー、フォームごとの保存値と入力警告をまとめ、データの構築・検査をフレームに伝える。
''' cDialog の基底。
''' </summary>
Public Class cMaster
    Public WithEvents Form As Form
    Public WithEvents Data As cData
    Public WithEvents Program As cProgram
    Public Type As Type
    Public ActiveForm As Form
    ''' <summary>
    ''' 変更のあるデータを閉じる時に保存を問う（cDialog.Closeing）。CloseFlag2 はその問いから
    ''' 来た保存の印。
    ''' </summary>
    Public CloseFlag As Boolean = True
    Public CloseFlag2 As Boolean
    Public LoadFreePath, SaveFreePath As Boolean

    Public Event Build(ByVal Data As cData)
    Public Event Close()
    Public Event ControlCheck(ByRef Flag As Boolean)
    Public Event ControlRequest(ByRef Flag As Boolean)
    Public Event ControlSetup()
    Public Event ControlUpdate()
    Public Event DataLoadEvent(ByVal Path As String)
    Public Event StartFrame()
    Public Event ActiveFrame(ByVal Active As Boolean)

    Public WithEvents FileMenu As New cAction(Resource.acs.FileMenu, Nothing, True, True)
    Public WithEvents FileNew As New cAction(Resource.acs.FileNew, Nothing, True, True)
    Public WithEvents FileOpen As New cAction(Resource.acs.FileOpen, Nothing, True, True)
    Public WithEvents FileSave As New cAction(Resource.acs.FileSave, Nothing, True, True)
    Public WithEvents FileSaveAs As New cAction(Resource.acs.FileSaveAs, Nothing, True, True)
    Public WithEvents ToolMenu As New cAction(Resource.acs.ToolMenu, Nothing, True, True)

    Public Sub New(ByVal Form As Form, Optional ByVal Type As Type = Nothing)
        Me.Form = Form
        Me.Type = Type
        Me.Program = mProgram.Program
        Form.KeyPreview = True
        ' フォームの Load で置いた項目を、表示の時に並べる
        AddHandler Form.Shown, Sub() MasterSetup()
    End Sub

    '－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－
    ' ステータスバー
    Public StatusStrip As StatusStrip
    Public StatusLabel As ToolStripStatusLabel
    Public WithEvents StatusOK As ToolStripButton
    Public WithEvents StatusCancel As ToolStripButton
    Public WithEvents StatusApply As ToolStripButton
    Public ApplyCheck As Check

    ''' <summary>
    ''' フォームのステータスバー（デザイナーのものか、なければここで作る）と、その文字の欄。
    ''' </summary>
    Public Function StatusBar() As StatusStrip
        If isNothing(StatusStrip) Then
            StatusStrip = Form.Controls.OfType(Of StatusStrip).FirstOrDefault
            If isNothing(StatusStrip) Then
                StatusStrip = New StatusStrip
                Form.Controls.Add(StatusStrip)
            End If
            StatusLabel = New ToolStripStatusLabel With {.Spring = True, .TextAlign = ContentAlignment.MiddleLeft}
            StatusStrip.Items.Insert(0, StatusLabel)
        End If
        Return StatusStrip
    End Function

    Public Property Status As String
        Get
            StatusBar()
            Return StatusLabel.Text
        End Get
        Set(ByVal Value As String)
            StatusBar()
            StatusLabel.Text = Value
        End Set
    End Property

    Public Sub SetOKButton()
        If isNothing(StatusOK) Then
            StatusOK = New ToolStripButton(Resource.msg.OK)
            StatusBar.Items.Add(StatusOK)
        End If
    End Sub

    Public Sub SetCancelButton()
        If isNothing(StatusCancel) Then
            StatusCancel = New ToolStripButton(Resource.msg.Cancel)
            StatusBar.Items.Add(StatusCancel)
        End If
    End Sub

    Public Sub SetApplyButton(Optional ByVal Check As Check = Nothing)
        ApplyCheck = Check
        If isNothing(StatusApply) Then
            StatusApply = New ToolStripButton(Resource.msg.Apply)
            StatusBar.Items.Add(StatusApply)
        End If
    End Sub

    ''' <summary>
    ''' フレームの検査（ControlCheck）と Check 代理の両方が通った時だけ True。
    ''' </summary>
    Public Function CheckControl() As Boolean
        Form.ActiveControl = Nothing
        ClearWarning()
        Dim Flag As Boolean = True
        RaiseEvent ControlCheck(Flag)
        If Flag And isObject(ApplyCheck) Then Flag = ApplyCheck()
        Try
            If Flag Then Check()
        Catch ex As Exception
            Flag = False
        End Try
        If Not Flag Then Beep()
        Return Flag
    End Function

    ''' <summary>
    ''' OK・適用の時のダイアログ全体の検査: 例外を投げると確定しない。
    ''' </summary>
    Public Overridable Sub Check()
    End Sub

    Private Sub StatusOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles StatusOK.Click
        If CheckControl() Then
            Form.DialogResult = DialogResult.OK
            Form.Close()
        End If
    End Sub

    Private Sub StatusApply_Click(ByVal sender As Object, ByVal e As EventArgs) Handles StatusApply.Click
        CheckControl()
    End Sub

    Private Sub StatusCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles StatusCancel.Click
        Form.DialogResult = DialogResult.Cancel
        Form.Close()
    End Sub

    '－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－
    ' 有効・無効（測定中は False）
    Public Active_ As Boolean = True
    Public Overridable Property Active As Boolean
        Get
            Return Active_
        End Get
        Set(ByVal Value As Boolean)
            Active_ = Value
            If isObject(NameStrip) Then NameStrip.Enabled = Value
            RaiseEvent ActiveFrame(Value)
        End Set
    End Property

    '－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－
    ' フレーム
    Public Frames As New List(Of cFrame)

    ''' <summary>
    ''' パネルに新しいフレームを作る。古いフレームは外して捨てる。
    ''' </summary>
    Public Function NewFrame(ByVal Old As cFrame, ByVal Panel As Control) As cFrame
        If isObject(Old) Then
            Frames.Remove(Old)
            Panel.Controls.Remove(Old.Control)
            Old.Control.Dispose()
        End If
        Dim Frame As New cFrame(Panel.Name, "")
        SetPanel(Panel, Frame)
        Return Frame
    End Function

    ''' <summary>
    ''' パネルのフレーム。まだなければ作る。
    ''' </summary>
    Public Function Frame(ByVal Panel As Control) As cFrame
        Dim Found As cFrame = Frames.FirstOrDefault(Function(F) F.Control.Parent Is Panel)
        If isObject(Found) Then Return Found
        Return NewFrame(Nothing, Panel)
    End Function

    ''' <summary>
    ''' フレームをパネル一杯に置き、このマスターにつなぐ。
    ''' </summary>
    Public Sub SetPanel(ByVal Panel As Control, ByVal Frame As cFrame)
        For Each Old In Frames.Where(Function(F) F.Control.Parent Is Panel).ToList
            Frames.Remove(Old)
            Panel.Controls.Remove(Old.Control)
            Old.Control.Dispose()
        Next
        Frame.Master = Me
        Frame.Control.Dock = DockStyle.Fill
        Panel.Controls.Add(Frame.Control)
        Frames.Add(Frame)
        Frame.ControlStart()
        Frame.ControlSetup()
        Frame.StartFrame(Me, Frame.Name)
    End Sub

    Public Sub MasterSetup()
        RaiseEvent ControlSetup()
    End Sub

    Private Sub Data_BuildEvent() Handles Data.BuildEvent
        RaiseBuild()
    End Sub

    Private Sub Data_UpdateEvent() Handles Data.UpdateEvent
        RaiseEvent ControlUpdate()
    End Sub

    Private Sub Data_ValidateEvent(ByRef Flag As Boolean) Handles Data.ValidateEvent
        Flag = Flag And CheckControl()
    End Sub

    ''' <summary>
    ''' データからフレームを作り直す（フォームの Build の処理）。
    ''' </summary>
    Public Overridable Sub RaiseBuild()
        If isObject(NameText) Then NameText.Text = Data.DataName
        RaiseEvent Build(Data)
        RaiseEvent StartFrame()
        MasterSetup()
    End Sub

    '－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－
    ' 名前バー
    Public WithEvents NameStrip As ToolStrip
    Public NameText As ToolStripLabel
    Public WithEvents NameLoad As ToolStripButton
    Public WithEvents NameSave As ToolStripButton
    Public WithEvents NameTool As ToolStripButton
    Public NameAction As Action

    ''' <summary>
    ''' フォームの帯 Strip を名前バーにして Data を載せ、フレームを作る。Action はツールボタンの
    ''' 処理（Nothing ならボタンなし）、FileTool はロード・セーブボタンの表示。
    ''' </summary>
    Public Sub SetNameBar(ByVal Strip As ToolStrip, ByVal Data As cData, ByVal Action As Action, ByVal LoadFreePath As Boolean, ByVal SaveFreePath As Boolean, ByVal FileTool As Boolean)
        NameStrip = Strip
        NameAction = Action
        Me.LoadFreePath = LoadFreePath
        Me.SaveFreePath = SaveFreePath
        NameStrip.GripStyle = ToolStripGripStyle.Hidden
        NameStrip.Items.Clear()
        NameText = New ToolStripLabel With {.AutoSize = False, .TextAlign = ContentAlignment.MiddleLeft}
        NameStrip.Items.Add(NameText)
        NameTool = NameButton(Resource.msg.FileTool, Resource.img.Tool, isObject(Action))
        NameSave = NameButton(Resource.msg.FileSave, Resource.img.Save, FileTool)
        NameLoad = NameButton(Resource.msg.FileOpen, Resource.img.Open, FileTool)
        Me.Data = Data.WorkLoad()
        RaiseBuild()
    End Sub

    Private Function NameButton(ByVal Title As String, ByVal Image As cImage, ByVal Visible As Boolean) As ToolStripButton
        Dim Button As New ToolStripButton(Title, Image.Bitmap) With {.DisplayStyle = ToolStripItemDisplayStyle.Image, .Alignment = ToolStripItemAlignment.Right, .Visible = Visible}
        NameStrip.Items.Add(Button)
        Return Button
    End Function

    Private Sub NameStrip_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles NameStrip.Resize
        If isObject(NameText) Then FitName(NameStrip, NameText)
    End Sub

    ''' <summary>
    ''' 名前バーの名前の欄に、表示しているボタンの残りの幅を与える。
    ''' </summary>
    Public Shared Sub FitName(ByVal Strip As ToolStrip, ByVal Text As ToolStripLabel)
        Dim Width As Integer = Strip.Width - 4
        For Each Item As ToolStripItem In Strip.Items
            If Item IsNot Text AndAlso Item.Available Then Width -= Item.Width + 4
        Next
        Text.Width = Math.Max(Width, 0)
    End Sub

    Private Sub NameLoad_Click(ByVal sender As Object, ByVal e As EventArgs) Handles NameLoad.Click
        DataLoadAction(Data.Path)
    End Sub

    Private Sub NameSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles NameSave.Click
        CloseFlag2 = False
        DataSaveAction(Data.Path)
    End Sub

    Private Sub NameTool_Click(ByVal sender As Object, ByVal e As EventArgs) Handles NameTool.Click
        If isObject(NameAction) Then NameAction()
    End Sub

    Public Overridable Sub SetFilePath(ByVal Path As String)
        If isObject(NameText) Then NameText.Text = IO.Path.GetFileNameWithoutExtension(Path)
    End Sub

    ''' <summary>
    ''' ロードするファイルを名前ダイアログで選ばせる（選ぶと InputLoadFileName）。
    ''' </summary>
    Public Overridable Sub DataLoadAction(ByVal Path As String)
        Common2.LoadNameBox(Path, Form, AddressOf InputLoadFileName, Nothing, LoadFreePath)
    End Sub

    Public Sub InputLoadFileName(ByVal Path As String)
        If Path = "" Then Exit Sub
        Data = CType(Data.Load(Path), cData)
        Data.Build()
        SetTouch(False)
        RaiseBuild()
        SetFilePath(Path)
    End Sub

    ''' <summary>
    ''' 検査の後に保存する。名前のないデータ（*）は名前ダイアログで名前を聞く。
    ''' </summary>
    Public Overridable Sub DataSaveAction(ByVal Path As String)
        If Not Data.Validate() Then Exit Sub
        If IO.Path.GetFileNameWithoutExtension(Path) = "*" Then
            Common2.SaveNameBox(Path, Form, AddressOf InputSaveFileName, Nothing, Not SaveFreePath)
        Else
            InputSaveFileName(Path)
        End If
    End Sub

    Public Sub InputSaveFileName(ByVal Path As String)
        If Path = "" Then Exit Sub
        Data.Save(Path)
        SetTouch(False)
        SetFilePath(Path)
        ' 閉じる時の問いからの保存なら、保存の後に閉じる
        If CloseFlag2 Then CloseFlag = False : Form.Close()
    End Sub

    Public Sub YesUpdateSave()
        DataSaveAction(Data.Path)
    End Sub

    Public Sub NoUpdateSave()
        If CloseFlag2 Then CloseFlag = False : Form.Close()
    End Sub

    '－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－
    ' 変更と閉じる
    Public Overridable Sub SetTouch(ByVal Flag As Boolean)
        If isObject(NameText) And isObject(Data) Then NameText.Text = IIf(Flag, "*", "") & Data.DataName
    End Sub

    Public Overridable Function Closeing() As Boolean
        Return True
    End Function

    Private Sub Form_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Form.FormClosing
        e.Cancel = Not Closeing()
    End Sub

    Private Sub Form_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Form.FormClosed
        ClearWarning()
        If isObject(Data) Then Data.WorkSave()
        For Each Control In KeepList
            Dim Box As CheckBox = TryCast(Control, CheckBox)
            If isObject(Box) Then SaveValue(Box.Name, CStr(Box.Checked))
        Next
        RaiseEvent Close()
        If isObject(ActiveForm) Then ActiveForm.Activate()
    End Sub

    '－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－
    ' 一つだけ開くフォームとデータベースからのロード
    Private Sub Program_CheckSingleDialog(ByRef Form As Form, ByVal Type As Type, ByVal TopOrder As Boolean) Handles Program.CheckSingleDialog
        If isObject(Me.Type) AndAlso isNothing(Form) AndAlso Me.Type Is Type AndAlso Not Me.Form.IsDisposed Then
            Form = Me.Form
            If Form.WindowState = FormWindowState.Minimized Then Form.WindowState = FormWindowState.Normal
            If TopOrder Then Form.BringToFront()
        End If
    End Sub

    Private Sub Program_DataLoadEvent(ByVal Path As String) Handles Program.DataLoadEvent
        If Form.IsDisposed Then Exit Sub
        RaiseEvent DataLoadEvent(Path)
    End Sub

    '－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－
    ' フォームごとの保存値（チェックボックスの状態など）
    Public KeepList As New List(Of Control)

    Public Sub KeepControl(ByVal Control As Control)
        Dim Box As CheckBox = TryCast(Control, CheckBox)
        If isObject(Box) Then Box.Checked = CBool(LoadValue(Box.Name, CStr(Box.Checked)))
        KeepList.Add(Control)
    End Sub

    Public Function LoadValue(ByVal Name As String, ByVal Value As String) As String
        Return GetSystemValue("Form." & Form.Name & "." & Name, Value)
    End Function

    Public Sub SaveValue(ByVal Name As String, ByVal Value As String)
        SetSystemValue("Form." & Form.Name & "." & Name, Value, True)
    End Sub

    ''' <summary>
    ''' 盤面（Board）のボタン・ラベル・チェックボックスと cAction に言語ファイルの表題を当てる。
    ''' </summary>
    Public Sub GetCustom2(ByVal Name As String, ByVal Control As Control)
        For Each F In Control.GetType.GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.DeclaredOnly)
            ' WithEvents のフィールドは "_" で始まる
            Dim Key As String = Name & "." & F.Name.TrimStart("_"c)
            Dim Value As Object = F.GetValue(Control)
            If TypeOf Value Is ButtonBase Or TypeOf Value Is Label Then
                CType(Value, Control).Text = Program.GetLanguage(Key, CType(Value, Control).Text, True)
            ElseIf TypeOf Value Is cAction Then
                Program.GetCustom(CType(Value, cAction).Access, Key, True)
            End If
        Next
    End Sub

    '－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－
    ' 入力の警告（入力欄の下に出す小窓）
    Public WarningForm As Form
    Public WarningLabel As Label

    Public Sub ShowWarning(ByVal Text As String, ByVal CellBox As cCellBox)
        ClearWarning()
        If isNothing(WarningForm) Then
            WarningLabel = New Label With {.AutoSize = True, .TextAlign = ContentAlignment.MiddleCenter}
            WarningForm = New Form With {.BackColor = Color.FromArgb(255, 255, 192), .FormBorderStyle = FormBorderStyle.None, .StartPosition = FormStartPosition.Manual, .ShowInTaskbar = False}
            WarningForm.Controls.Add(WarningLabel)
        End If
        WarningLabel.Text = Text
        WarningForm.Location = CellBox.PointToScreen(New Point(2, CellBox.Height + 2))
        If Not WarningForm.Visible Then WarningForm.Show(Form)
        WarningForm.Size = WarningLabel.Size
        CellBox.Focus()
        Beep()
    End Sub

    Public Sub ClearWarning()
        If isObject(WarningForm) Then WarningForm.Hide()
    End Sub

    '－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－
    ' メニューバー（フォームの MenuStrip）
    Public Function MenuBar(Optional ByVal Clear As Boolean = True) As cBar
        Dim Strip As MenuStrip = Form.MainMenuStrip
        If isNothing(Strip) Then Strip = Form.Controls.OfType(Of MenuStrip).FirstOrDefault
        If isNothing(Strip) Then
            Strip = New MenuStrip
            Form.Controls.Add(Strip)
            Form.MainMenuStrip = Strip
        End If
        Return New cBar(Strip, Clear)
    End Function
End Class
