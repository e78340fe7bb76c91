' Wraps a window around one frame and gives it a standard set of file and date-range actions, a
' menu bar, a tool bar and a name bar. Each constructor creates all the cAction objects first,
' then attaches the form, the frame and the Panel, and ends in RaiseBuild (the plain-Form
' constructor ends in SubNew instead). RaiseBuild puts the frame's control into Panel, hands this
' object to every frame as Master, and for fixed-size frames computes the window height. SetTouch
' keeps the unsaved mark in the name bar and title, and Closeing uses it to ask about saving
' before closing. File actions both raise public events and run built-in new, open, save and exit
' handlers.
Imports System.Windows.Forms

Public Class cDialog : Inherits cMaster
  Public WithEvents ParentForm As Form
  ''' <summary>
  ''' Shows the given path in the name bar's text box; Dialog must already be assigned.
  ''' </summary>
  Public Overrides Sub SetFilePath(Path As String)
    Dialog.NameText.Text = Path
  End Sub
  ''' <summary>
  ''' Each call wraps the command strip in a new cBar; the True argument is the same flag MenuBar
  ''' exposes as Clear.
  ''' </summary>
  Public Function CommandBar() As cBar
    Return New cBar(Dialog.CommandStrip, True)
  End Function
  Public Overrides Property Active As Boolean
    Get
      Return MyBase.Active
    End Get
    Set(ByVal value As Boolean)
      ' Every change also clears Status, and it still happens when Dialog is Nothing.
      MyBase.Active = value
      Status = ""
      ' Dialog is Nothing for an object built by the plain-Form constructor, so the name-bar
      ' buttons and strips are only toggled when it exists.
      If isObject(Dialog) Then
        Dialog.NameSave.Enabled = value
        Dialog.NameLoad.Enabled = value
        Dialog.NameTool.Enabled = value
        cBar.SetToolBarActive(Dialog.MenuStrip, value)
        cBar.SetToolBarActive(Dialog.ToolStrip, value)
      End If
    End Set
  End Property
  Public WithEvents DatabaseMenu As cAction
  Public WithEvents DatabaseToday As cAction
  Private Sub DataToday_Click(button As MouseButtons, Control As Control, Form As Form, Tag As Object) Handles DatabaseToday.Click
    Program.ShowToday(Form)
  End Sub
  Public WithEvents DatabaseThisWeek As cAction
  Private Sub DataThisWeek_Click(button As MouseButtons, Control As Control, Form As Form, Tag As Object) Handles DatabaseThisWeek.Click
    Program.ShowThisWeek(Form)
  End Sub
  Public WithEvents DatabaseThisMonth As cAction
  Private Sub DataThisMonth_Click(button As MouseButtons, Control As Control, Form As Form, Tag As Object) Handles DatabaseThisMonth.Click
    Program.ShowThisMonth(Form)
  End Sub
  Public WithEvents DatabaseYesterday As cAction
  Private Sub DataYesterday_Click(button As MouseButtons, Control As Control, Form As Form, Tag As Object) Handles DatabaseYesterday.Click
    Program.ShowYesterday(Form)
  End Sub
  Public WithEvents DatabaseLastWeek As cAction
  Private Sub DataLastWeek_Click(button As MouseButtons, Control As Control, Form As Form, Tag As Object) Handles DatabaseLastWeek.Click
    Program.ShowLastWeek(Form)
  End Sub
  Public WithEvents DatabaseLastMonth As cAction
  Private Sub DataLastMonth_Click(button As MouseButtons, Control As Control, Form As Form, Tag As Object) Handles DatabaseLastMonth.Click
    Program.ShowLastMonth(Form)
  End Sub
  Public WithEvents DatabaseAllDay As cAction
  Private Sub DataAllDay_Click(button As MouseButtons, Control As Control, Form As Form, Tag As Object) Handles DatabaseAllDay.Click
    Program.ShowAllDay(Form)
  End Sub
  Public WithEvents Dialog As Dialog
  Public WithEvents Frame As cFrame
  Public WithEvents Panel As Panel
  ''' <summary>
  ''' Builds from a frame alone, with Apply, OK and Cancel buttons; the actions must exist before
  ''' RaiseBuild so the frame can find them.
  ''' </summary>
  Public Sub New(Frame As cTabFrame)
    MyBase.New(NewDialog(Frame), Nothing)
    Me.DatabaseMenu = New cAction(Resource.acs.DatabaseMenu, Nothing, True, True)
    Me.DatabaseToday = New cAction(Resource.acs.DatabaseToday, Nothing, True, True)
    Me.DatabaseThisWeek = New cAction(Resource.acs.DatabaseThisWeek, Nothing, True, True)
    Me.DatabaseThisMonth = New cAction(Resource.acs.DatabaseThisMonth, Nothing, True, True)
    Me.DatabaseYesterday = New cAction(Resource.acs.DatabaseYesterday, Nothing, True, True)
    Me.DatabaseLastWeek = New cAction(Resource.acs.DatabaseLastWeek, Nothing, True, True)
    Me.DatabaseLastMonth = New cAction(Resource.acs.DatabaseLastMonth, Nothing, True, True)
    Me.DatabaseAllDay = New cAction(Resource.acs.DatabaseAllDay, Nothing, True, True)
    Me.ToolMenu = New cAction(Resource.acs.ToolMenu, Nothing, True, True)
    Me.ToolButton = New cAction(Resource.acs.ToolMenu, Nothing, True, False)
    Me.FileMenu = New cAction(Resource.acs.FileMenu, Nothing, True, True)
    Me.FileNew = New cAction(Resource.acs.FileNew, Nothing, True, True)
    Me.FileOpen = New cAction(Resource.acs.FileOpen, Nothing, True, True)
    Me.FileSave = New cAction(Resource.acs.FileSave, Nothing, True, True)
    Me.FileSaveAs = New cAction(Resource.acs.FileSaveAs, Nothing, True, True)
    Me.FilePreview = New cAction(Resource.acs.FilePreview, Nothing, True, True)
    Me.FilePrint = New cAction(Resource.acs.FilePrint, Nothing, True, True)
    Me.FileExit = New cAction(Resource.acs.FileExit, Nothing, True, True)
    Me.Mode = AccessMode.Data
    ' Dialog is taken from the base's Form, which here is the Dialog made by NewDialog.
    Me.Dialog = Form
    Me.Frame = Frame
    ' Master is set before RaiseItemUpdater, and RaiseBuild sets it again because it may swap in
    ' another frame.
    Me.Frame.Master = Me
    Me.Frame.RaiseItemUpdater()
    Me.Panel = Me.Dialog.Panel
    SetApplyButton(Nothing)
    SetOKButton()
    SetCancelButton()
    RaiseBuild()
  End Sub
  ''' <summary>
  ''' Same as the frame-only constructor, but Data is set before RaiseBuild, so RaiseBuild replaces
  ''' Frame with Data.DataFrame(); only the OK button is set up.
  ''' </summary>
  Public Sub New(Frame As cTabFrame, Data As cData)
    MyBase.New(NewDialog(Frame), Nothing)
    Me.DatabaseMenu = New cAction(Resource.acs.DatabaseMenu, Nothing, True, True)
    Me.DatabaseToday = New cAction(Resource.acs.DatabaseToday, Nothing, True, True)
    Me.DatabaseThisWeek = New cAction(Resource.acs.DatabaseThisWeek, Nothing, True, True)
    Me.DatabaseThisMonth = New cAction(Resource.acs.DatabaseThisMonth, Nothing, True, True)
    Me.DatabaseYesterday = New cAction(Resource.acs.DatabaseYesterday, Nothing, True, True)
    Me.DatabaseLastWeek = New cAction(Resource.acs.DatabaseLastWeek, Nothing, True, True)
    Me.DatabaseLastMonth = New cAction(Resource.acs.DatabaseLastMonth, Nothing, True, True)
    Me.DatabaseAllDay = New cAction(Resource.acs.DatabaseAllDay, Nothing, True, True)
    Me.ToolMenu = New cAction(Resource.acs.ToolMenu, Nothing, True, True)
    Me.ToolButton = New cAction(Resource.acs.ToolMenu, Nothing, True, False)
    Me.FileMenu = New cAction(Resource.acs.FileMenu, Nothing, True, True)
    Me.FileNew = New cAction(Resource.acs.FileNew, Nothing, True, True)
    Me.FileOpen = New cAction(Resource.acs.FileOpen, Nothing, True, True)
    Me.FileSave = New cAction(Resource.acs.FileSave, Nothing, True, True)
    Me.FileSaveAs = New cAction(Resource.acs.FileSaveAs, Nothing, True, True)
    Me.FilePreview = New cAction(Resource.acs.FilePreview, Nothing, True, True)
    Me.FilePrint = New cAction(Resource.acs.FilePrint, Nothing, True, True)
    Me.FileExit = New cAction(Resource.acs.FileExit, Nothing, True, True)
    Me.Mode = AccessMode.Data
    Me.Data = Data
    Me.Dialog = Form
    Me.Frame = Frame
    Me.Frame.Master = Me
    Me.Frame.RaiseItemUpdater()
    Me.Panel = Me.Dialog.Panel
    SetOKButton()
    RaiseBuild()
  End Sub

  ''' <summary>
  ''' Frame.GetCustom runs before Resize2, SizeX and SizeY are read. All four strips start hidden
  ''' and are shown later by SetFileNameBar or the bar helpers. A fixed frame gets a placeholder
  ''' height of 100, which RaiseBuild later replaces with the computed height.
  ''' </summary>
  Public Shared Function NewDialog(Frame As cFrame) As Dialog
    Frame.GetCustom()
    Dim Dialog As New Dialog
    With Dialog
      .Name = Frame.Name
      .Text = Frame.Tab.Text
      .MenuStrip.Visible = False
      .ToolStrip.Visible = False
      .NameLoad.Text = Resource.msg.comFileLoad
      .NameSave.Text = Resource.msg.comFileSave
      .NameStrip.Visible = False
      .CommandStrip.Visible = False
      If Frame.Resize2 Then
        .FormBorderStyle = FormBorderStyle.Sizable
        .MaximizeBox = True
        .ClientSize = New Size(Frame.SizeX, Frame.SizeY)
      Else
        .FormBorderStyle = FormBorderStyle.FixedDialog
        .MaximizeBox = False
        .ClientSize = New Size(Frame.SizeX, 100)
      End If
    End With
    Return Dialog
  End Function
  ''' <summary>
  ''' Optional callback that RaiseBuild invokes with this object before it rebuilds the panel.
  ''' </summary>
  Public BuildDialog As BuildDialog
  Private Sub Data_BuildEvent() Handles Data.BuildEvent
    RaiseBuild()
  End Sub
  ''' <summary>
  ''' Can run again after construction (Data.BuildEvent, FileNew), so it first empties Panel before
  ''' adding the current frame's control.
  ''' </summary>
  Public Overrides Sub RaiseBuild()
    Dim Tab As cFrame
    If isObject(Frame.Board) Then GetCustom2(Frame.Name, Frame.Board)
    If isObject(BuildDialog) Then BuildDialog(Me)
    If Panel.Controls.Count <> 0 Then
      ' Only the first child is disposed before the collection is cleared, because Panel holds one
      ' frame control at a time.
      Panel.Controls(0).Dispose()
      Panel.Controls.Clear()
    End If
    ' With Data present, the frame always comes from the data, and the Frame passed to the
    ' constructor is replaced.
    If isObject(Data) Then Frame = Data.DataFrame()
    Program.CustomAction(Frame.Name, Frame, Frame.GetType())
    Frame.ControlStart()
    Frame.ControlSetup()
    Frame.Control.Dock = DockStyle.Fill
    Panel.Controls.Add(Frame.Control)
    Frame.Master = Me
    If isObject(Frame.Board) Then
      ' Board frames live as panels whose Tag is a cFrame; each of them is pointed at this object
      ' too, so they all share one Master.
      For Each c As Control In Frame.Board.Controls
        Dim p As Panel = TryCast(c, Panel)
        If isObject(p) Then
          Tab = TryCast(p.Tag, cFrame)
          If isObject(Tab) Then Tab.Master = Me
        End If
      Next
    End If
    Frame.SetDialog(Me)
    ' A rebuild always starts clean, with the unsaved mark cleared.
    SetTouch(False)
    If Frame.Resize2 = False Then
      ' For a fixed frame, the return value of ControlSetup is taken as the content height, and
      ' the visible strips are added to it.
      Dim H As Integer = Frame.ControlSetup
      If isObject(Dialog.CommandStrip) Then
        If Dialog.CommandStrip.Visible Then
          ' Minimum content heights for the command strip: 84 for a single item, otherwise 62 per
          ' item. For example, 3 items give 186, so a ControlSetup height of 120 becomes 186.
          If Dialog.CommandStrip.Items.Count = 1 Then
            H = Math.Max(H, 84)
          Else
            Dim HH As Integer = 0
            For Each t As ToolStripItem In Dialog.CommandStrip.Items
              HH = HH + 62
            Next
            H = Math.Max(H, HH)
          End If
        End If
      End If
      ' The menu strip counts only when its Tag is set, not by Visible. Continuing the example, a
      ' 25-high tool strip and a 22-high status strip give 233, and the client height becomes 333
      ' after the fixed 100 is added.
      If isObject(Dialog.MenuStrip.Tag) Then H += Dialog.MenuStrip.Height
      If Dialog.ToolStrip.Visible Then H += Dialog.ToolStrip.Height
      If Dialog.NameStrip.Visible Then H += Dialog.NameStrip.Height
      H += Dialog.StatusStrip.Height
      If isObject(Frame.Board) Then H += Frame.Board.Height
      Dialog.ClientSize = New Size(Dialog.ClientSize.Width, H + 100)
    Else
      ' Resizable frames keep their configured size; ControlSetup is still called again, and its
      ' result is ignored.
      Dim Test As Integer = Frame.ControlSetup()
    End If
    Form.Activate()
  End Sub
  ''' <summary>
  ''' True while the data has unsaved changes; it is set only through SetTouch.
  ''' </summary>
  Public Touch As Boolean
  ''' <summary>
  ''' Does nothing unless there is Data and Frame.Flush is true. `And` evaluates both sides, so
  ''' Frame must not be Nothing even when Data is.
  ''' </summary>
  Public Overrides Sub SetTouch(Flag As Boolean)
    If isObject(Data) And Frame.Flush Then
      Touch = Flag
      Dim Name As String = ""
      If Touch Then Name += "*"
      ' The name bar shows the full path when CustomNameBarFullPath is set, otherwise the data
      ' name with a leading "*" while touched.
      If Data.DataName <> "" Then
        Name += Data.DataName + " - "
        If Frame.CustomNameBarFullPath Then
          Dialog.NameText.Text = Data.Path
        ElseIf Touch Then
          Dialog.NameText.Text = "*" & Data.DataName
        Else
          Dialog.NameText.Text = Data.DataName
        End If
      Else
        Dialog.NameText.Text = ""
      End If
      ' The base title is the text after " - " when the title holds exactly one separator,
      ' otherwise the title minus any leading "*". For example, "Old - Editor" with DataName "A"
      ' and Touch true becomes "*A - Editor".
      Dim S As String() = Split(Form.Text, " - ")
      If S.Length = 2 Then Name += S(1) Else If Left(Form.Text, 1) = "*" Then Name += Form.Text.Substring(1) Else Name += Form.Text
      ' Once SetFileNameBar has run, the name strip carries the name and the window title is left
      ' alone.
      If NameStripFlag = False Then Form.Text = Name
    End If
  End Sub
  Public WithEvents ToolMenu As cAction
  Public Function ToolBar() As cBar
    Return New cBar(Dialog.ToolStrip, True)
  End Function
  ''' <summary>
  ''' Clear defaults to True; it is passed straight to the cBar built over the menu strip.
  ''' </summary>
  Public Function MenuBar(Optional Clear As Boolean = True) As cBar
    Return New cBar(Dialog.MenuStrip, Clear)
  End Function
  ''' <summary>
  ''' Returning False stops the close. CloseFlag2 marks that the save prompt came from closing, and
  ''' the yes and no callbacks decide what happens next.
  ''' </summary>
  Public Overrides Function Closeing() As Boolean
    If Touch And Frame.Flush Then
      If CloseFlag Then
        CloseFlag2 = True
        Common2.YesNoBox(Resource.msg.AskUpdateSave, Resource.msg.processSave, Form, AddressOf YesUpdateSave, AddressOf NoUpdateSave, Nothing)
        Return False
      End If
    End If
    Return True
  End Function
  ''' <summary>
  ''' Lists the names, without extension, of every file that has the same extension and sits in the
  ''' same directory as Path. For example, dir\a.rcp could yield {"a","b"}. Directory.GetFiles
  ''' throws if that directory does not exist.
  ''' </summary>
  Public Function GetFileNameList(Path As String) As String()
    Dim List As String() = IO.Directory.GetFiles(IO.Path.GetDirectoryName(Path), "*" & IO.Path.GetExtension(Path))
    For I As Integer = 0 To List.Count - 1
      List(I) = IO.Path.GetFileNameWithoutExtension(List(I))
    Next
    Return List
  End Function
  Public WithEvents ToolButton As cAction
  Public Property SubTitle As String
    Get
      ' The getter always returns an empty string; only the setter has an effect.
      Return ""
    End Get
    Set(value As String)
      ' A value of "*" is treated as empty. A non-empty value replaces the part before " - ", so
      ' "New" on "Old - Editor" gives "New - Editor", and "" on the same title gives "Editor".
      If value = "*" Then value = ""
      If value <> "" Then value &= " - "
      Dim S As String() = Split(Form.Text, " - ")
      If S.Count = 2 Then
        Form.Text = value & S(1)
      Else
        Form.Text = value & Form.Text
      End If
    End Set
  End Property
  ''' <summary>
  ''' Looks only one level deep: controls that sit directly inside the form's panels and whose Tag
  ''' is a cTabFrame are refreshed.
  ''' </summary>
  Private Sub Data_UpdateEvent() Handles Data.UpdateEvent
    For Each e As Control In Form.Controls
      Dim p As Panel = TryCast(e, Panel)
      If isObject(p) Then
        For Each c In p.Controls
          Dim Tab As cTabFrame = TryCast(c.tag, cTabFrame)
          If isObject(Tab) Then Tab.ControlUpdate()
        Next
      End If
    Next
  End Sub
  ''' <summary>
  ''' Hook called by SetFileMenu with the filled menu bar before the bar is disposed, so a subclass
  ''' can add items; it is empty here.
  ''' </summary>
  Public Overridable Sub SetMenuBar(Bar As cBar)
  End Sub
  Public Overridable Sub SetToolBar(Bar As cBar)
  End Sub
  Public NameStripFlag As Boolean
  Public NameTool3 As Action
  ''' <summary>
  ''' Sets NameStripFlag, which stops SetTouch from rewriting the window title. The tool button on
  ''' the name strip is only visible when a callback is given.
  ''' </summary>
  Public Sub SetFileNameBar(Optional NameTool As Action = Nothing)
    NameStripFlag = True
    Dialog.NameStrip.Visible = True
    NameTool3 = NameTool
    Dialog.NameTool.Visible = isObject(NameTool3)
  End Sub
  Public Sub SetFileMenu(Optional [New] As Boolean = False, Optional Print As Boolean = False)
    ' The bar is disposed at End Using, so SetMenuBar has to finish its work on it inside the
    ' block.
    Using Bar As cBar = MenuBar()
      With Bar
        With .Menu(FileMenu)
          ' The last argument is driven by the New and Print options, while Open, Save, Save As
          ' and Exit always get True.
          .Item(FileNew, True, [New])
          .Item()
          .Item(FileOpen, True, True)
          .Item(FileSave, True, True)
          .Item(FileSaveAs, True, True)
          .Item()
          .Item(FilePreview, True, [Print])
          .Item(FilePrint, True, [Print])
          .Item()
          .Item(FileExit, True, True)
        End With
      End With
      SetMenuBar(Bar)
    End Using
    Using Bar As cBar = ToolBar()
      With Bar
        .Item(FileOpen, True, True, ToolStripItemAlignment.Left)
        .Item(FileSave, True, True, ToolStripItemAlignment.Left)
        .Item(FileSaveAs, True, True, ToolStripItemAlignment.Left)
        .Item()
        .Item(FilePreview, True, [Print], ToolStripItemAlignment.Left)
        .Item(FilePrint, True, [Print], ToolStripItemAlignment.Left)
      End With
      SetToolBar(Bar)
    End Using
  End Sub
  ''' <summary>
  ''' Fills the caller's bar without disposing it and without calling the SetMenuBar or SetToolBar
  ''' hooks. Unlike SetFileMenu, it also adds ToolButton to the tool bar.
  ''' </summary>
  Public Sub SetFileMenu2(Bar As cBar, Optional [New] As Boolean = False, Optional Print As Boolean = False)
    With Bar
      With .Menu(FileMenu)
        .Item(FileNew, True, [New])
        .Item()
        .Item(FileOpen, True, True)
        .Item(FileSave, True, True)
        .Item(FileSaveAs, True, True)
        .Item()
        .Item(FilePreview, True, [Print])
        .Item(FilePrint, True, [Print])
        .Item()
        .Item(FileExit, True, True)
      End With
    End With
    Using B As cBar = ToolBar()
      With B
        .Item(FileOpen, True, True, ToolStripItemAlignment.Left)
        .Item(FileSave, True, True, ToolStripItemAlignment.Left)
        .Item(FileSaveAs, True, True, ToolStripItemAlignment.Left)
        .Item()
        .Item(FilePreview, True, [Print], ToolStripItemAlignment.Left)
        .Item(FilePrint, True, [Print], ToolStripItemAlignment.Left)
        .Item()
        .Item(ToolButton, True, True, ToolStripItemAlignment.Left)
      End With
    End Using
  End Sub
  Public WithEvents FileMenu As cAction
  Public WithEvents FileNew As cAction
  Public WithEvents FileOpen As cAction
  Public WithEvents FileSave As cAction
  Public WithEvents FileSaveAs As cAction
  Public WithEvents FilePreview As cAction
  Public WithEvents FilePrint As cAction
  Public WithEvents FileExit As cAction
  Public Event FileNewAction()
  Public Event FileOpenAction()
  Public Event FileSaveAction()
  Public Event FileSaveAsAction()
  Public Event FilePreviewAction()
  Public Event FilePrintAction()
  Public Event FileExitAction()
  ''' <summary>
  ''' Each file action is handled twice: these handlers re-raise it as a public event, and the
  ''' handlers further down carry out the built-in behaviour.
  ''' </summary>
  Private Sub FileNew_Action() Handles FileNew.Action
    RaiseEvent FileNewAction()
  End Sub
  Private Sub FileOpen_Action() Handles FileOpen.Action
    RaiseEvent FileOpenAction()
  End Sub
  Private Sub FileSave_Action() Handles FileSave.Action
    RaiseEvent FileSaveAction()
  End Sub
  Private Sub FileSaveAs_Action() Handles FileSaveAs.Action
    RaiseEvent FileSaveAsAction()
  End Sub
  Private Sub FilePreview_Action() Handles FilePreview.Action
    RaiseEvent FilePreviewAction()
  End Sub
  Private Sub FilePrint_Action() Handles FilePrint.Action
    RaiseEvent FilePrintAction()
  End Sub
  Private Sub FileExit_Action() Handles FileExit.Action
    RaiseEvent FileExitAction()
  End Sub
  ''' <summary>
  ''' Replaces Data with Data.Create(), builds it, and then rebuilds the window around the new
  ''' data's frame.
  ''' </summary>
  Private Sub NewButton_Click() Handles FileNew.Action
    Data = Data.Create()
    Data.Build()
    Frame = Data.DataFrame()
    RaiseBuild()
  End Sub
  Private Sub OpenButton_Click() Handles FileOpen.Action
    DataLoadAction(Data.Path)
  End Sub
  Private Sub SaveButton_Click() Handles FileSave.Action
    DataSaveAction(Data.Path)
  End Sub
  Private Sub SaveAsButton_Click() Handles FileSaveAs.Action
    ' Saves to a name derived by mTool.MakeFileName from the current path and "*".
    DataSaveAction(mTool.MakeFileName(Data.Path, "*"))
  End Sub
  ''' <summary>
  ''' Preview and print have no built-in behaviour; only the FilePreviewAction and FilePrintAction
  ''' events reach listeners.
  ''' </summary>
  Private Sub PreviewButton_Click() Handles FilePreview.Action
  End Sub
  Private Sub PrintButton_Click() Handles FilePrint.Action
  End Sub
  Private Sub ExitButton_Click() Handles FileExit.Action
    Form.Close()
  End Sub
  ''' <summary>
  ''' Variant on a plain Form, not a Dialog. It sets only the actions, mode and Panel before
  ''' SubNew; Dialog and Frame are not assigned here.
  ''' </summary>
  Public Sub New(Name As String, Title As String, SizeX As Integer, Optional SizeY As Integer = 0, Optional BuildDialog As BuildDialog = Nothing)
    ' RaiseBuild is not called here, so Frame stays unset until a caller supplies one.
    MyBase.New(New Form, Nothing)
    Me.DatabaseMenu = New cAction(Resource.acs.DatabaseMenu, Nothing, True, True)
    Me.DatabaseToday = New cAction(Resource.acs.DatabaseToday, Nothing, True, True)
    Me.DatabaseThisWeek = New cAction(Resource.acs.DatabaseThisWeek, Nothing, True, True)
    Me.DatabaseThisMonth = New cAction(Resource.acs.DatabaseThisMonth, Nothing, True, True)
    Me.DatabaseYesterday = New cAction(Resource.acs.DatabaseYesterday, Nothing, True, True)
    Me.DatabaseLastWeek = New cAction(Resource.acs.DatabaseLastWeek, Nothing, True, True)
    Me.DatabaseLastMonth = New cAction(Resource.acs.DatabaseLastMonth, Nothing, True, True)
    Me.DatabaseAllDay = New cAction(Resource.acs.DatabaseAllDay, Nothing, True, True)
    Me.ToolMenu = New cAction(Resource.acs.ToolMenu, Nothing, True, True)
    Me.ToolButton = New cAction(Resource.acs.ToolMenu, Nothing, True, False)
    Me.FileMenu = New cAction(Resource.acs.FileMenu, Nothing, True, True)
    Me.FileNew = New cAction(Resource.acs.FileNew, Nothing, True, True)
    Me.FileOpen = New cAction(Resource.acs.FileOpen, Nothing, True, True)
    Me.FileSave = New cAction(Resource.acs.FileSave, Nothing, True, True)
    Me.FileSaveAs = New cAction(Resource.acs.FileSaveAs, Nothing, True, True)
    Me.FilePreview = New cAction(Resource.acs.FilePreview, Nothing, True, True)
    Me.FilePrint = New cAction(Resource.acs.FilePrint, Nothing, True, True)
    Me.FileExit = New cAction(Resource.acs.FileExit, Nothing, True, True)
    Me.Mode = AccessMode.Data
    Me.Panel = New Panel With {.Dock = DockStyle.Fill}
    SubNew(Name, Title, SizeX, SizeY, BuildDialog)
  End Sub
  ''' <summary>
  ''' The fill Panel is added first, so the strips added after it are docked first: MenuStrip ends
  ''' up on top, then ToolStrip, StatusStrip at the bottom, and Panel takes the remaining space. A
  ''' SizeY of 0 asks for zero height.
  ''' </summary>
  Public Sub SubNew(Name As String, Title As String, SizeX As Integer, Optional SizeY As Integer = 0, Optional BuildDialog As BuildDialog = Nothing)
    Me.BuildDialog = BuildDialog
    With Form
      .Name = Name
      .Text = Title
      .Controls.Add(Panel)
      .Controls.Add(New StatusStrip)
      .Controls.Add(New ToolStrip)
      .Controls.Add(New MenuStrip)
      .Size = New Size(SizeX, SizeY)
    End With
  End Sub
  Public Event Closeed()
  ''' <summary>
  ''' DialogAction gets the form's DialogResult before the Closeed event is raised.
  ''' </summary>
  Private Sub Form_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Form.FormClosed
    If isObject(DialogAction) Then DialogAction(Form.DialogResult)
    RaiseEvent Closeed()
  End Sub
  Public DialogAction As DialogAction
  ''' <summary>
  ''' Stores Parent in ActiveForm and shows the form modeless, owned by Parent, which may be
  ''' Nothing.
  ''' </summary>
  Public Sub Show(Optional Parent As Form = Nothing)
    ActiveForm = Parent
    Form.Show(Parent)
  End Sub
  Public Function ShowDialog() As DialogResult
    Return Form.ShowDialog()
  End Function
  Public Function ShowOKDialog() As DialogResult
    SetOKButton()
    Return ShowDialog()
  End Function
  Public Mode As AccessMode
  Public RecipeMode As Boolean
  ''' <summary>
  ''' RecipeMode stays True afterwards; nothing here resets it.
  ''' </summary>
  Public Function ShowRecipeDialog() As DialogResult
    RecipeMode = True
    SetOKButton()
    Return ShowDialog()
  End Function
  ''' <summary>
  ''' Sets up OK, Cancel and an Apply button that receives CheckDialog, then shows the form modally.
  ''' </summary>
  Public Function ShowApplyDialog(Optional CheckDialog As Check = Nothing) As DialogResult
    With Me
      .SetOKButton()
      .SetCancelButton()
      .SetApplyButton(CheckDialog)
      Return .ShowDialog()
    End With
  End Function
  Private Sub Dialog_NameLoadEvent() Handles Dialog.NameLoadEvent
    ' Opens a load-name box starting from the current data path, and InputLoadFileName receives
    ' the chosen name.
    Common2.LoadNameBox(Data.Path, Form, AddressOf InputLoadFileName, Nothing, True)
  End Sub
  Private Sub Dialog_NameSaveEvent() Handles Dialog.NameSaveEvent
    ' Clears CloseFlag2 so YesUpdateSave treats this save as a name-bar save rather than part of
    ' closing.
    CloseFlag2 = False
    YesUpdateSave()
  End Sub
  Private Sub Dialog_NameToolEvent() Handles Dialog.NameToolEvent
    ' The button is only visible when NameTool3 was set in SetFileNameBar, so this call relies on
    ' that.
    NameTool3()
  End Sub
End Class
