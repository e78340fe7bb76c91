''' <summary>
''' Wraps a WinForms Form as a data-bound dialog: a constructor builds a docked panel (PanelControl)
''' that hosts a frame taken from a cData object, and NewMaster applies language-table texts,
''' restores saved geometry and requests a layout. Layout is deferred: MasterSetup sets SetupFlag
''' and invalidates the form, and the Paint handler (also run from Shown) sizes the client area from
''' the panel, adds the menu, name and status strips once, and applies the saved window state. Data
''' flows through BaseData: loading swaps the frame through LoadFrame and RaiseBuild, edits mark
''' TouchFlag through SetTouch, and closing can prompt to save before geometry and kept check boxes
''' are written back to the same per-form store. Status-strip OK, Apply and Cancel buttons, a name
''' bar with open, save and tool buttons, and a floating warning popup complete the dialog.
''' </summary>
Public Class cDialog
    Public WithEvents StartButton As New cAction(Resource.acs.StartButton, Nothing, True, True, Nothing)
    Public WithEvents StopButton As New cAction(Resource.acs.StopButton, Nothing, False, True, Nothing)
    Public LineSize As Integer = 20

    ''' <summary>
    ''' Each call creates a new MenuStrip and replaces the field. The strip is added to the form
    ''' only in the first layout pass (while ResizeFlag is True), so this must run before the form
    ''' first paints.
    ''' </summary>
    Public Function MenuBar() As cMenu
        MenuStrip = New MenuStrip
        Return New cMenu(MenuStrip)
    End Function

    Public WithEvents Form As New Form
    ''' <summary>
    ''' Starts True so the first Paint runs a layout pass. MasterSetup sets it again to request
    ''' another pass.
    ''' </summary>
    Public SetupFlag As Boolean = True
    ''' <summary>
    ''' True until the first layout pass. While it is True, that pass sets the client size from the
    ''' saved or default size and adds the strips. Later passes leave the size the user chose.
    ''' </summary>
    Public ResizeFlag As Boolean = True
    Public ToolTip As New ToolTip
    ''' <summary>
    ''' Copied from the frame's Flush. When set, the OK button is added, the name bar hides Save and
    ''' Open, the name shows "* " while touched, and closing asks whether to save.
    ''' </summary>
    Public FlushFlag As Boolean
    Public WithEvents MenuStrip As MenuStrip
    Public WithEvents StatusStrip As cStatusStrip
    Public WithEvents PanelControl As cControl
    Public WithEvents FrameControl As cFrame

    Public WithEvents StatusLabel As ToolStripStatusLabel
    Public WithEvents StatusOK As ToolStripButton
    Public WithEvents StatusCancel As ToolStripButton
    Public WithEvents StatusApply As ToolStripButton
    Public WithEvents Action As cAction
    ''' <summary>
    ''' SizeX is the width handed to the panel's ControlSetup. SizeY = 0 makes the first layout a
    ''' fixed dialog fitted to its content. A nonzero SizeY gives a sizable form with that default
    ''' client height.
    ''' </summary>
    Public SizeX, SizeY As Integer

    Public Sub New(ByVal Data As cData)
        FrameControl = Data.DataFrame
        BaseData = Data
        If isNothing(BaseData) Then BaseData = FrameControl.FrameData

        Form.Name = FrameControl.Name
        FlushFlag = FrameControl.Flush

        If isObject(Data) Then
            NewMaster(Form, Data.GetType)
        Else
            NewMaster(Form, Nothing)
        End If

        PanelControl = New cControl(Nothing, 0, 1, 0)
        PanelControl.Control.Dock = DockStyle.Fill
        Form.Controls.Add(PanelControl.Control)
        PanelControl.isPanelY = True

        PanelControl.AddMember(FrameControl)
        ' NewMaster above has already run GetCustom, which may have set Form.Text from the
        ' language table. This line overwrites it with the frame's access title.
        Form.Text = FrameControl.Access.Title

        SizeX = FrameControl.SizeX
        SizeY = FrameControl.SizeY

        If isObject(Type) Or FlushFlag Then SetOKButton()
        If isObject(Data) Then SetNameBar(Data, Nothing, False, False, True)

    End Sub

    ''' <summary>
    ''' Omitted sizes are 0, so a call without SizeY produces a fixed dialog sized to its content on
    ''' the first paint.
    ''' </summary>
    Public Sub New(ByVal Name As String, ByVal Title As String, Optional ByVal SizeX As Integer = Nothing, Optional ByVal SizeY As Integer = Nothing)
        Form.Name = Name
        Form.Text = Title
        Me.SizeX = SizeX
        Me.SizeY = SizeY
        NewMaster(Form, Type)
        If isObject(Type) Then SetOKButton()
    End Sub

    ''' <summary>
    ''' Compared by short type name in Program_CheckSingleDialog to find an already open dialog of
    ''' the same kind.
    ''' </summary>
    Public Type As Type

    ''' <summary>
    ''' Binds the form to this wrapper and enables KeyPreview. It then applies language-table
    ''' customisation, restores position and size from the per-form store, and requests a layout
    ''' pass.
    ''' </summary>
    Public Sub NewMaster(ByVal Form As System.Windows.Forms.Form, Optional ByVal Type As Type = Nothing)

        Me.Program = Ralvinor.prg
        Me.Form = Form
        ' The Paint handler treats a non-Nothing Tag as a setup request and clears it. Storing
        ' this wrapper therefore forces the first layout, and anything else later put in Tag would
        ' also trigger a pass and be erased.
        Me.Form.Tag = Me
        Me.Type = Type

        Form.KeyPreview = True
        Form.Icon = Resource.img.Program.Icon

        GetCustom()

        ' The store key "Form." plus the form name is the same one FormClosed, LoadValue and
        ' SaveValue use.
        Dim T As New cStore("Form." & Form.Name, "")
        If Form.StartPosition <> FormStartPosition.CenterScreen Then
            ' A missing FormTop returns the default -1, meaning the form was never closed before,
            ' so it is centred instead.
            If T("FormTop", -1, False) = -1 Then
                Form.StartPosition = FormStartPosition.CenterScreen
            Else
                Form.Top = T("FormTop", Form.Top, False)
                Form.Left = T("FormLeft", Form.Left, False)

                ' Only sizable borders restore size. The stored values are client sizes, but here
                ' they are applied to the outer Width and Height. The first Paint applies them
                ' again as ClientSize through KeepX and KeepY: a stored 400 x 300 first gives
                ' Width = 400 and later ClientSize = 400 x 300.
                Select Case Form.FormBorderStyle
                    Case FormBorderStyle.Sizable, FormBorderStyle.SizableToolWindow
                        Form.Width = T("FormWidth", Form.Width, False)
                        Form.Height = T("FormHeight", Form.Height, False)
                End Select

                ' Stays 0 when nothing was stored. The Paint handler then falls back to SizeX and
                ' SizeY.
                KeepX = T("FormWidth", 0, False)
                KeepY = T("FormHeight", 0, False)

                ' Only remembered here. The first layout pass applies it and then sets the -10
                ' sentinel so it is not applied again. With nothing stored, the default Normal
                ' state is applied.
                WindowState = T("FormWindowState", Form.WindowState, False)
                ' Manual is needed, otherwise the restored Top and Left would be ignored when the
                ' form is shown.
                Form.StartPosition = FormStartPosition.Manual
            End If
        End If
        T = Nothing

        MasterSetup()
    End Sub

    Public WithEvents Program As cProgram

    Public Event DataLoadEvent(ByVal Path As String)

    ''' <summary>
    ''' Every dialog subscribed to Program receives this query. The one whose Type has the same
    ''' short name reports Flag = True, comes back from minimized, and is brought to the front when
    ''' TOpOrder is set. Types with equal names in different namespaces also match.
    ''' </summary>
    Private Sub Program_CheckSingleDialog(ByRef Flag As Boolean, ByVal Type As System.Type, ByVal TOpOrder As Boolean) Handles Program.CheckSingleDialog
        If isObject(Me.Type) Then
            If Me.Type.Name = Type.Name Then
                Flag = True
                If Me.Form.WindowState = FormWindowState.Minimized Then
                    Me.Form.WindowState = FormWindowState.Normal
                End If
                If TOpOrder Then
                    Me.Form.BringToFront()
                End If
            End If
        End If
    End Sub

    Private Sub Program_DataLoadEvent(ByVal Path As String) Handles Program.DataLoadEvent
        RaiseEvent DataLoadEvent(Path)
    End Sub

    ''' <summary>
    ''' Raised by BaseData. The answer is whatever this dialog's Validate returns.
    ''' </summary>
    Private Sub Data_ValidateEvent(ByRef Flag As Boolean) Handles BaseData.ValidateEvent
        Flag = Validate()
    End Sub

    Public Event RequestFrame2()

    Public Event CheckFrame2()

    Public Event Check2()

    ''' <summary>
    ''' Runs the panel's checks, then checks and updates BaseData. Any exception beeps, shows its
    ''' message unless the message is empty, and leaves through Exit Function, so the result is
    ''' False. It returns True only when nothing threw.
    ''' </summary>
    Public Overridable Function Validate() As Boolean
        Try
            PanelControl.CheckLoop()

            If isObject(BaseData) Then
                BaseData.Check()
                BaseData.Update()
            End If

            Return True
        Catch E As Exception
            Beep()
            If E.Message <> "" Then ErrorBox(E.Message, Nothing)
            Exit Function
        End Try

    End Function

    Public Event Build(ByVal Data As cData)

    ''' <summary>
    ''' The name label shows the data path's file name without extension. For example
    ''' "C:\d\Plan.dat" gives "Plan", while "*.dat" (an unnamed document) gives an empty label.
    ''' Build and StartFrame then go to subscribers before a layout pass is requested.
    ''' </summary>
    Public Overridable Sub RaiseBuild()
        If isObject(NameText) Then
            Dim Name As String = System.IO.Path.GetFileNameWithoutExtension(BaseData.Path)
            If Name = "*" Then Name = ""
            NameText.Text = Name
        End If
        RaiseEvent Build(BaseData)
        RaiseEvent StartFrame()
        MasterSetup()
    End Sub

    Public Event StartFrame()


    Public WithEvents BaseData As cData

    Public Event Touch()
    ''' <summary>
    ''' Set through SetTouch. Together with FlushFlag, it adds the "* " marker and makes FormClosing
    ''' ask whether to save.
    ''' </summary>
    Public TouchFlag As Boolean

    ''' <summary>
    ''' Any update of BaseData refreshes the panel's controls.
    ''' </summary>
    Private Sub Data_UpdateEvent() Handles BaseData.UpdateEvent
        PanelControl.UpdateLoop()
    End Sub

    ''' <summary>
    ''' Public backing field. Writing it directly skips the panel, name-strip and OK-button updates
    ''' that the property performs.
    ''' </summary>
    Public Active_ As Boolean = True
    Public Overridable Property Active() As Boolean
        Get
            Return Active_
        End Get
        Set(ByVal Flag As Boolean)
            ' Propagates only on a real change. The OK button is switched only while it is
            ' visible. While inactive, FormClosing refuses to close.
            If Active_ <> Flag Then
                Active_ = Flag

                PanelControl.ActiveLoop(Flag)

                If isObject(NameStrip) Then NameStrip.Enabled = Flag
                If isObject(StatusOK) Then If StatusOK.Visible Then StatusOK.Enabled = Flag
            End If
        End Set
    End Property

    ''' <summary>
    ''' Replaces the title with the "&lt;FormName&gt;.FormTitle" language entry. It then walks the
    ''' fields declared by the form's own runtime class (inherited ones are excluded by
    ''' DeclaredOnly) whose type is named CheckBox, Button or Label, and sets Text, tooltip, Enabled
    ''' and Visible from language keys. For example, field "_Run" on form "Main" uses "Main.Run",
    ''' "Main.Run.Comment", "Main.Run.Active" and "Main.Run.Visible".
    ''' </summary>
    Public Sub GetCustom()
        Dim T As String = Form.Name & "."

        Form.Text = Program.GetLanguage(T & "FormTitle", Form.Text, True)

        Dim F As Reflection.FieldInfo
        Dim Type As System.Type = Form.GetType
        For Each F In Type.GetFields(Reflection.BindingFlags.Public Or _
          Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance _
          Or Reflection.BindingFlags.Static Or Reflection.BindingFlags.DeclaredOnly)
            Select Case F.FieldType.Name
                Case "CheckBox", "Button", "Label"

                Case Else
                    Continue For
            End Select

            If F.Name <> "" Then
                ' The first character of the field name is dropped to form the key, so "_Run" and
                ' "mRun" both map to "Run".
                Dim Name2 As String = T & F.Name.Substring(1)

                Dim Field As Reflection.FieldInfo = Type.GetField(F.Name, Reflection.BindingFlags.Public _
                  Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                Dim Data As Object = Field.GetValue(Form)

                Dim Property_ As Reflection.PropertyInfo
                Property_ = F.FieldType.GetProperty("Text", Reflection.BindingFlags.Public _
                  Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                Property_.SetValue(Data, Program.GetLanguage(Name2, Property_.GetValue(Data, Nothing), True), Nothing)

                ' A missing entry comes back as Nothing and leaves the tooltip unchanged.
                Dim Comment As String = Program.GetLanguageValue(Name2 & ".Comment", Nothing)
                If isObject(Comment) Then

                    ToolTip.SetToolTip(Data, Comment)
                End If

                Dim Active As String = Program.GetLanguageValue(Name2 & ".Active", Nothing)
                If isObject(Active) Then
                    Property_ = F.FieldType.GetProperty("Enabled", Reflection.BindingFlags.Public _
                      Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                    ' CBool accepts "True", "False" or numeric text. Any other text throws out of
                    ' GetCustom.
                    Property_.SetValue(Data, CBool(Active), Nothing)
                End If

                Dim Visible As String = Program.GetLanguageValue(Name2 & ".Visible", Nothing)
                If isObject(Visible) Then
                    Property_ = F.FieldType.GetProperty("Visible", Reflection.BindingFlags.Public _
                      Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                    Property_.SetValue(Data, CBool(Visible), Nothing)
                End If

            End If
        Next
        GetCustom3()
    End Sub

    ''' <summary>
    ''' Hands every non-Nothing cAction field declared by the form to Program.GetCustom under
    ''' "&lt;FormName&gt;.&lt;field name without its first character&gt;".
    ''' </summary>
    Public Sub GetCustom3()
        Dim Field As Hashtable = GetMemberTable(Form, GetType(cAction))

        For Each Key As String In Field.Keys
            If isObject(Field(Key)) Then
                Program.GetCustom(Field(Key).Access, Form.Name & "." & Key, True)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Collects the fields of Data's own runtime class whose type short name equals Item's, keyed
    ''' by field name minus its first character. Values may be Nothing. Two fields that map to the
    ''' same key, such as "_Save" and "mSave", make Hashtable.Add throw.
    ''' </summary>
    Public Function GetMemberTable(ByVal Data As Object, ByVal Item As Type) As Hashtable
        Dim T As New Hashtable

        Dim Type As System.Type = Data.GetType
        Dim F As Reflection.FieldInfo
        For Each F In Type.GetFields(Reflection.BindingFlags.Public _
          Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance _
          Or Reflection.BindingFlags.Static Or Reflection.BindingFlags.DeclaredOnly)

            If F.FieldType.Name = Item.Name Then
                Dim Field As Reflection.FieldInfo = Data.GetType.GetField(F.Name, Reflection.BindingFlags.Public _
                  Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                T.Add(F.Name.Substring(1), Field.GetValue(Data))
            End If
        Next
        Return T
    End Function

    ''' <summary>
    ''' Works like GetCustom, but on any control with a caller-given key prefix. It sets no title
    ''' and handles cAction fields in the same pass instead of through a separate method.
    ''' </summary>
    Public Sub GetCustom2(ByVal Name2 As String, ByVal Control As System.Windows.Forms.Control)
        Dim Type As System.Type = Control.GetType
        Dim Data As System.Windows.Forms.Control = Control
        Dim T As String = Name2 & "."

        Dim F As Reflection.FieldInfo
        For Each F In Type.GetFields(Reflection.BindingFlags.Public Or _
          Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance _
          Or Reflection.BindingFlags.Static Or Reflection.BindingFlags.DeclaredOnly)
            Select Case F.FieldType.Name
                Case "CheckBox", "Button", "Label"
                    If F.Name <> "" Then
                        Dim Name3 As String = T & F.Name.Substring(1)

                        Dim Field As Reflection.FieldInfo = Type.GetField(F.Name, Reflection.BindingFlags.Public _
                          Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                        Dim Data2 As Object = Field.GetValue(Data)

                        Dim Property_ As Reflection.PropertyInfo
                        Property_ = F.FieldType.GetProperty("Text", Reflection.BindingFlags.Public _
                          Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                        Property_.SetValue(Data2, Program.GetLanguage(Name3, Property_.GetValue(Data2, Nothing), True), Nothing)

                        Dim Comment As String = Program.GetLanguageValue(Name3 & ".Comment", Nothing)
                        If isObject(Comment) Then

                            ToolTip.SetToolTip(Data2, Comment)
                        End If

                        Dim Active As String = Program.GetLanguageValue(Name3 & ".Active", Nothing)
                        If isObject(Active) Then
                            Property_ = F.FieldType.GetProperty("Enabled", Reflection.BindingFlags.Public _
                              Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                            Property_.SetValue(Data2, CBool(Active), Nothing)
                        End If

                        Dim Visible As String = Program.GetLanguageValue(Name3 & ".Visible", Nothing)
                        If isObject(Visible) Then
                            Property_ = F.FieldType.GetProperty("Visible", Reflection.BindingFlags.Public _
                              Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                            Property_.SetValue(Data2, CBool(Visible), Nothing)
                        End If

                    End If
                Case "cAction"
                    If F.Name <> "" Then
                        Dim Name3 As String = T & F.Name.Substring(1)

                        Dim Field As System.Reflection.FieldInfo = Type.GetField(F.Name, Reflection.BindingFlags.Public _
                          Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                        Dim Data2 As cAction = Field.GetValue(Data)
                        If isObject(Data2) Then Program.GetCustom(Data2.Access, Name3, True)
                    End If
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Removes and disposes the current panel and installs a fresh, empty, docked one for the
    ''' caller to fill. Because PanelControl is WithEvents, the assignment moves the event handlers
    ''' to the new panel. No layout pass is requested here.
    ''' </summary>
    Public Function Frame() As cControl
        If isObject(PanelControl) Then
            Form.Controls.Remove(PanelControl.Control)
            PanelControl.Control.Dispose()
        End If

        PanelControl = New cControl(Nothing, 0, 1, 0)
        PanelControl.Control.Dock = DockStyle.Fill
        Form.Controls.Add(PanelControl.Control)
        PanelControl.isPanelY = True
        Return PanelControl
    End Function

    ''' <summary>
    ''' Same as Frame(), but also takes the title from the action and sets the size. A default SizeY
    ''' of 0 means a fixed dialog fitted to its content.
    ''' </summary>
    Public Function Frame(ByVal Action As cAction, Optional ByVal SizeX As Integer = 0, Optional ByVal SizeY As Integer = 0) As cControl
        If isObject(PanelControl) Then
            Form.Controls.Remove(PanelControl.Control)
            PanelControl.Control.Dispose()
        End If

        PanelControl = New cControl(Nothing, 0, 1, 0)
        PanelControl.Control.Dock = DockStyle.Fill
        Form.Controls.Add(PanelControl.Control)
        PanelControl.isPanelY = True
        Form.Text = Action.Access.Title
        Me.SizeX = SizeX
        Me.SizeY = SizeY
        Return PanelControl
    End Function

    Public Function ShowDialog(Optional ByVal Form As Form = Nothing) As System.Windows.Forms.DialogResult
        Return Me.Form.ShowDialog(Form)
    End Function

    Public OpenFlag As Boolean
    ''' <summary>
    ''' Emulates a modal dialog over another cDialog: it disables the owner's form, shows this form
    ''' modelessly as owned by it, and polls OpenFlag every 0.01 s until FormClosed clears it. It
    ''' then re-enables the owner and returns the DialogResult set by the OK or Cancel handler.
    ''' </summary>
    Public Function ShowDialog(ByVal Dialog As cDialog) As System.Windows.Forms.DialogResult
        Dialog.Form.Enabled = False
        OpenFlag = True
        Form.Show(Dialog.Form)
        While OpenFlag
            DoSleep(0.01)
        End While

        Dialog.Form.Enabled = True
        Return Form.DialogResult
    End Function

    Public Sub Show(Optional ByVal Form As Form = Nothing)
        Me.Form.Show(Form)
    End Sub

    ''' <summary>
    ''' Closing is refused with a beep while Active is False. A failure in the panel's CloseLoop
    ''' shows an error and cancels. When the data is touched and FlushFlag is set, Yes saves (and
    ''' cancels if the save fails), No closes without saving, and Cancel aborts. The save prompt
    ''' still appears when CloseLoop has already cancelled.
    ''' </summary>
    Private Sub Form_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Form.FormClosing
        If Not Active Then
            Beep()
            e.Cancel = True
            Exit Sub
        End If

        Try
            PanelControl.CloseLoop()
        Catch ex As Exception
            ErrorBox(ex.Message, Nothing)
            e.Cancel = True
        End Try

        If TouchFlag And FlushFlag Then
            Select Case YesNoCancelBox(Resource.msg.AskUpdateSave)
                Case Boolean3.True
                    If Not DataSaveAction(BaseData.Path) Then e.Cancel = True
                Case Boolean3.False

                Case Boolean3.Null
                    e.Cancel = True
            End Select
        End If

        ' Closeing returns True, so this step keeps whatever decision the earlier steps made.
        If Not e.Cancel Then e.Cancel = Not Closeing()
    End Sub

    Public Event CloseEvent()

    Private Sub Form_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Form.FormClosed
        ' Working data is saved first, before geometry and kept controls.
        If isObject(BaseData) Then BaseData.WorkSave()

        Dim T As New cStore("Form." & Form.Name, "")
        ' The state is stored before switching to Normal. Top and Left are therefore read from the
        ' normal-state bounds rather than a maximized position, which is what NewMaster restores
        ' them into.
        T("FormWindowState", "", True) = Form.WindowState
        Form.WindowState = FormWindowState.Normal
        T("FormTop", "", True) = Form.Top
        T("FormLeft", "", True) = Form.Left

        Select Case Form.FormBorderStyle
            ' Client width and height are stored. NewMaster reads them back into KeepX and KeepY.
            ' mono gives a negative client size for a form closed before its layout; 0 is stored then.
            Case FormBorderStyle.Sizable, FormBorderStyle.SizableToolWindow
                T("FormWidth", "", True) = Math.Max(0, Form.ClientSize.Width)
                T("FormHeight", "", True) = Math.Max(0, Form.ClientSize.Height)
        End Select

        T = Nothing

        ' Only check boxes are written. Other registered controls pass through SaveControl
        ' unchanged.
        For Each Item As Control In KeepControl
            SaveControl(Item)
        Next

        RaiseEvent CloseEvent()

        If isObject(StatusMenu) Then StatusMenu.Dispose()

        ' Clearing the WithEvents field detaches the handlers, so a closed dialog no longer
        ' answers CheckSingleDialog or relays DataLoadEvent.
        Program = Nothing
        ' Releases the polling loop of ShowDialog(cDialog).
        OpenFlag = False
    End Sub

    ''' <summary>
    ''' Filled by SetKeep, and saved one by one in FormClosed.
    ''' </summary>
    Public KeepControl As New List(Of Control)
    Public KeepX, KeepY As Integer
    ''' <summary>
    ''' One-shot flag so the panel's StartLoop and the first strip resize run once per form.
    ''' </summary>
    Public Startflag As Boolean = True

    ' mono raises no Paint for a form whose client area the docked panel covers (the main menu),
    ' so the first layout also runs when the form is shown.
    Private Sub Form_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Form.Shown
        Form_Paint(sender, Nothing)
    End Sub

    ''' <summary>
    ''' The first call starts the panel. A layout pass then runs whenever SetupFlag is set or Tag is
    ''' non-Nothing, so several MasterSetup calls before a paint collapse into one pass.
    ''' </summary>
    Private Sub Form_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Form.Paint
        If Startflag Then
            Startflag = False
            PanelControl.StartLoop()

            If isObject(NameStrip) Then NameStrip.RaiseResize()
            If isObject(StatusStrip) Then StatusStrip.RaiseResize()
        End If

        If SetupFlag Or isObject(Form.Tag) Then
            Form.Tag = Nothing
            SetupFlag = False

            ' Hides separators that would have no visible item on each side (see StripSetup).
            If isObject(MenuStrip) Then StripSetup(MenuStrip.Items)

            Dim X, Y As Integer

            X = SizeX
            ' The panel reports the content height for width X. The strip heights are then added:
            ' for example, 300 + 22 for the status strip + 24 for the menu gives a client height
            ' of 346.
            Y = PanelControl.ControlSetup(X, Y)

            If isObject(StatusStrip) Then Y += StatusStrip.Height
            If isObject(MenuStrip) Then Y += MenuStrip.Height
            If isObject(NameStrip) Then Y += NameStrip.Height

            ' With SizeY = 0 the client area is fitted to the content and the border becomes
            ' fixed, so the grip is removed. Otherwise the client size is set only in the first
            ' pass, from the saved KeepX and KeepY or else SizeX and SizeY, and the computed Y is
            ' not used.
            If SizeY = 0 Then
                Form.ClientSize = New Size(X, Y)
                Form.FormBorderStyle = FormBorderStyle.FixedDialog
                If isObject(StatusStrip) Then StatusStrip.SizingGrip = False
            Else
                If ResizeFlag Then
                    If KeepX <> 0 Then
                        Form.ClientSize = New Size(KeepX, KeepY)
                    Else
                        Form.ClientSize = New Size(SizeX, SizeY)
                    End If
                End If
            End If

            ' -10 is the sentinel for "saved window state already applied".
            If WindowState <> -10 Then
                Form.WindowState = WindowState
                WindowState = -10
            End If

            ' Strips are added once, in the first pass, which is why MenuBar, SetNameBar and
            ' StatusBar must be called before the form first paints.
            If ResizeFlag Then
                ResizeFlag = False

                If isObject(MenuStrip) Then Form.Controls.Add(MenuStrip)
                If isObject(NameStrip) Then Form.Controls.Add(NameStrip)
                If isObject(StatusStrip) Then Form.Controls.Add(StatusStrip)
            End If

            PanelControl.TouchLoop()
        End If
    End Sub

    ''' <summary>
    ''' Holds the saved state until the first layout pass. -10 afterwards.
    ''' </summary>
    Public WindowState As FormWindowState

    ''' <summary>
    ''' Creates the status strip only once, with a spring label that fills the space left of any
    ''' buttons. Later calls return the same strip.
    ''' </summary>
    Public Function StatusBar() As StatusStrip
        If isNothing(StatusStrip) Then
            StatusStrip = New cStatusStrip
            StatusLabel = New ToolStripStatusLabel
            StatusStrip.Items.Add(StatusLabel)
            StatusLabel.Spring = True
            StatusLabel.TextAlign = ContentAlignment.MiddleLeft
            StatusStrip.SizingGrip = True
        End If

        Return StatusStrip
    End Function

    ''' <summary>
    ''' StatusLabel exists only after StatusBar has run, so setting Status before that throws.
    ''' </summary>
    Public Property Status() As String
        Get
            Return StatusLabel.Text
        End Get
        Set(ByVal Value As String)
            StatusLabel.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' Repeated calls add no second OK button. SetCancelButton below is guarded the same way.
    ''' </summary>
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

    ''' <summary>
    ''' Unlike the OK and Cancel helpers, each call adds another button. Because StatusApply is
    ''' WithEvents, only the most recent button stays wired to StatusApply_Click.
    ''' </summary>
    Public Sub SetApplyButton()
        StatusApply = New ToolStripButton(Resource.msg.Apply)
        StatusBar.Items.Add(StatusApply)
    End Sub

    ''' <summary>
    ''' Clearing ActiveControl makes the focused editor lose focus before Check runs, so its pending
    ''' value is taken. An exception from Check beeps and keeps the dialog open with no
    ''' DialogResult.
    ''' </summary>
    Private Sub StatusOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StatusOK.Click
        Try
            Form.ActiveControl = Nothing
            Check()
            Form.DialogResult = DialogResult.OK
            Form.Close()
        Catch ex As Exception
            Beep()
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Same commit and check as OK, but the form stays open.
    ''' </summary>
    Private Sub StatusApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StatusApply.Click
        Try
            Form.ActiveControl = Nothing
            Check()
        Catch ex As Exception
            Beep()
            Exit Sub
        End Try
    End Sub

    Private Sub StatusCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StatusCancel.Click
        Form.DialogResult = DialogResult.Cancel
        Form.Close()
    End Sub

    Private StatusMenu As ContextMenuStrip

    ''' <summary>
    ''' A right-click builds a new context menu each time and disposes the previous one. FormClosed
    ''' disposes the last one.
    ''' </summary>
    Private Sub StatusLabel_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles StatusLabel.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If isObject(StatusMenu) Then StatusMenu.Dispose()
            Dim C As New ContextMenuStrip
            StatusMenu = C
            C.Items.Add(Resource.acs.GraphBitmap.Title, Nothing, AddressOf CopyBitmapForm_Action)
            C.Show(StatusStrip, StatusStrip.PointToClient(Cursor.Position))
            C = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Captures the whole form, border included, into WorkPath("Bitmap.bmp"). Each capture
    ''' overwrites the previous file, which is then opened with MSPaint.exe.
    ''' </summary>
    Private Sub CopyBitmapForm_Action()
        Dim B As New Bitmap(Form.Width, Form.Height)
        Form.DrawToBitmap(B, New Rectangle(0, 0, Form.Width, Form.Height))
        B.Save(WorkPath("Bitmap.bmp"))
        B.Dispose()
        System.Diagnostics.Process.Start("MSPaint.exe", """" & WorkPath("Bitmap.bmp") & """")
    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Form.KeyDown
    End Sub

    ''' <summary>
    ''' The panel rebuilt its controls, so a new layout pass is requested.
    ''' </summary>
    Private Sub PanelControl_ControlBuildEvent() Handles PanelControl.ControlBuildEvent
        MasterSetup()
    End Sub

    Private Sub PanelControl_ControlClearEvent() Handles PanelControl.ControlResetEvent
        ClearWarning()
    End Sub

    ''' <summary>
    ''' Lets the panel and its children find the hosting form through a ByRef argument.
    ''' </summary>
    Private Sub PanelControl_ControlFormEvent(ByRef Form As System.Windows.Forms.Form) Handles PanelControl.ControlFormEvent
        Form = Me.Form
    End Sub

    ''' <summary>
    ''' Any edit reported by the panel marks the data as touched.
    ''' </summary>
    Private Sub PanelControl_ControlTouchEvent() Handles PanelControl.ControlTouchEvent

        SetTouch(True)
    End Sub

    Private Sub PanelControl_ControlWarningEvent(ByVal Text As String, ByVal CellBox As cCellBox) Handles PanelControl.ControlWarningEvent
        ShowWarning(Text, CellBox)
    End Sub

    ''' <summary>
    ''' Recursively hides every separator, then shows one again only when a visible item precedes it
    ''' and a non-separator item follows it. Runs of separators collapse into the last one. For
    ''' [Sep, A, Sep, Sep, B, Sep] with A and B available, only the third separator shows. It
    ''' returns whether any item counts as visible; an empty collection counts as visible.
    ''' </summary>
    Public Shared Function StripSetup(ByVal Item As ToolStripItemCollection) As Boolean
        If Item.Count = 0 Then Return True

        Dim Separator As ToolStripItem = Nothing
        Dim Flag, Visible As Boolean
        For Each Strip As ToolStripItem In Item
            If TypeOf Strip Is ToolStripSeparator Then
                If Visible Then
                    Separator = Strip
                    Flag = False
                End If
                Strip.Visible = False
            Else
                If TypeOf Strip Is ToolStripMenuItem Then
                    ' A menu item always counts as content that follows a separator, but it makes
                    ' the level visible only through its drop-down. A menu item with no drop-down
                    ' items counts as visible.
                    Visible = Visible Or StripSetup(TryCast(Strip, ToolStripMenuItem).DropDownItems)
                    Flag = True
                ElseIf Strip.Available Then
                    Visible = True
                    Flag = True
                End If

                If isObject(Separator) And Flag Then
                    Separator.Visible = True
                    Separator = Nothing
                End If
            End If
        Next
        Return Visible
    End Function

    ''' <summary>
    ''' Restores a check box from the per-form store under the control's Name, using its current
    ''' state as the default. The same Name key is written back on close. Other control types are
    ''' registered but not restored.
    ''' </summary>
    Public Sub SetKeep(ByVal Control As System.Windows.Forms.Control)
        Dim Box As CheckBox = TryCast(Control, CheckBox)
        If isObject(Box) Then Box.Checked = CBool(LoadValue(Box.Name, CStr(Box.Checked)))
        KeepControl.Add(Control)
    End Sub

    Public Sub LoadControl(ByVal Control As System.Windows.Forms.Control)
    End Sub

    Public Sub SaveControl(ByVal Control As System.Windows.Forms.Control)
        Dim Box As CheckBox = TryCast(Control, CheckBox)
        If isObject(Box) Then SaveValue(Box.Name, CStr(Box.Checked))
    End Sub

    ''' <summary>
    ''' Reads and writes under the same "Form.&lt;name&gt;" store as the window geometry, so control
    ''' names share that key space with FormTop, FormLeft and the other geometry keys.
    ''' </summary>
    Public Function LoadValue(ByVal Name As String, ByVal Value As String) As String
        Dim T As New cStore("Form." & Form.Name, "")
        Return T(Name, Value, False)
    End Function

    Public Sub SaveValue(ByVal Name As String, ByVal Value As String)
        Dim T As New cStore("Form." & Form.Name, "")
        T(Name, "", True) = Value
        T = Nothing
    End Sub

    Public Function NewProgress(ByVal StartButton As cAction, ByVal StopButton As cAction, Optional ByVal Profile As cProfile = Nothing) As Object
        Return New cProgress(Me, StartButton, StopButton, Profile)
    End Function

    Public WarningFlag As Boolean
    Public WarningForm As Form
    Public WarningLabel As Label

    ''' <summary>
    ''' Reuses one borderless, pale-yellow popup. It sets the text, places the popup 2 px below the
    ''' cell box's lower-left corner, and shows it owned by the cell's form. Focus then goes back to
    ''' the cell's form and the cell, and the beep marks the warning. ClearWarning runs first, so at
    ''' most one warning is shown.
    ''' </summary>
    Public Sub ShowWarning(ByVal Text As String, ByVal CellBox As cCellBox)
        Dim Control As System.Windows.Forms.Control = CellBox
        ClearWarning()

        If isNothing(WarningForm) Then
            WarningLabel = New Label
            WarningForm = New Form
            With WarningForm
                .BackColor = Color.FromArgb(255, 255, 192)
                .Controls.Add(WarningLabel)
                .FormBorderStyle = FormBorderStyle.None
                .StartPosition = FormStartPosition.Manual
                .ShowInTaskbar = False
            End With
        End If

        With WarningLabel
            .Text = Text
            .TextAlign = ContentAlignment.MiddleCenter
            .AutoSize = True
        End With

        With WarningForm
            .Location = Control.PointToScreen(New Point(2, Control.Height + 2))
            If Not .Visible Then .Show(CellBox.ParentForm)
            ' The auto-sized label has measured its new text by now, so the popup takes exactly
            ' its size.
            .Size = WarningLabel.Size
        End With

        CellBox.ParentForm.Select()
        CellBox.SetFocus()
        WarningFlag = True
        Beep()
    End Sub

    ''' <summary>
    ''' Only hides the popup. The form and label are kept for the next ShowWarning.
    ''' </summary>
    Public Sub ClearWarning()
        If WarningFlag Then
            WarningForm.Hide()
            WarningFlag = False
        End If
    End Sub

    Public WithEvents NameStrip As cToolStrip
    Public WithEvents NameText As ToolStripLabel
    Public WithEvents NameOpen As ToolStripButton
    Public WithEvents NameSave As ToolStripButton
    Public WithEvents NameTool As ToolStripButton

    Public LoadFreePath, SaveFreePath As Boolean
    ''' <summary>
    ''' Builds a new name bar: a left label followed by right-aligned Tool, Save and Open buttons.
    ''' Tool shows only when an action is given or the frame has tool-menu entries. Save and Open
    ''' follow FileTool but are hidden when FlushFlag is set. It ends by reloading the frame from
    ''' Data, which becomes BaseData.
    ''' </summary>
    Public Sub SetNameBar(ByVal Data As cData, Optional ByVal Action As Action = Nothing, Optional ByVal LoadFreePath As Boolean = False, Optional ByVal SaveFreePath As Boolean = False, Optional ByVal FileTool As Boolean = True)
        NameStrip = New cToolStrip
        Me.NameAction = Action
        Me.LoadFreePath = LoadFreePath
        Me.SaveFreePath = SaveFreePath
        BaseData = Data
        NameStrip.GripStyle = ToolStripGripStyle.Hidden

        NameText = New ToolStripLabel
        NameText.AutoSize = False
        NameText.TextAlign = ContentAlignment.MiddleLeft
        NameStrip.Items.Add(NameText)

        NameTool = NewToolStripButton(NameStrip, Resource.msg.FileTool, Resource.img.Tool, isObject(Action))
        NameSave = NewToolStripButton(NameStrip, Resource.msg.FileSave, Resource.img.Save, FileTool)
        NameOpen = NewToolStripButton(NameStrip, Resource.msg.FileOpen, Resource.img.Open, FileTool)


        If isObject(FrameControl) Then
            If FrameControl.ToolMenu.Count <> 0 Then NameTool.Visible = True
        End If

        If FlushFlag Then
            NameSave.Visible = False
            NameOpen.Visible = False
        End If

        LoadFrame()
    End Sub

    ''' <summary>
    ''' The label takes the width the visible buttons leave, with 4 px per button and 2 px spare.
    ''' For example, a 300 px strip with three 23 px buttons leaves 300 - 81 - 2 = 217.
    ''' </summary>
    Private Sub NameStrip_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NameStrip.Resize
        Dim Width As Integer = NameStrip.Width
        If NameOpen.Available Then Width -= NameOpen.Width + 4
        If NameSave.Available Then Width -= NameSave.Width + 4
        If NameTool.Available Then Width -= NameTool.Width + 4
        NameText.Width = Width - 2
    End Sub


    ''' <summary>
    ''' Creates an image-only, right-aligned button. The title appears only as its tooltip text.
    ''' </summary>
    Public Shared Function NewToolStripButton(ByVal ToolStrip As ToolStrip, ByVal Title As String, ByVal Image As cImage, Optional ByVal Visible As Boolean = True) As ToolStripButton
        Dim B As New ToolStripButton(Title, Image.Bitmap)
        With B
            .DisplayStyle = ToolStripItemDisplayStyle.Image
            .Alignment = ToolStripItemAlignment.Right
            .Visible = Visible
        End With
        ToolStrip.Items.Add(B)

        Return B
    End Function

    ''' <summary>
    ''' Clicking the name label also opens a file, but only while the Open button is available, so
    ''' hiding Open also disables label clicks.
    ''' </summary>
    Private Sub NameOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NameOpen.Click, NameText.Click
        Form.ActiveControl = Nothing
        If NameOpen.Available Then DataLoadAction(BaseData.Path)
    End Sub

    Private Sub NameSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NameSave.Click
        Form.ActiveControl = Nothing
        DataSaveAction(BaseData.Path)
    End Sub

    ''' <summary>
    ''' Shows a freshly built menu of the frame's tool actions and also invokes NameAction when one
    ''' is set. Both can happen on the same click.
    ''' </summary>
    Private Sub NameTool_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NameTool.Click
        If isObject(FrameControl) Then
            Dim T As New cMenu
            For Each Item As cAction In FrameControl.ToolMenu
                T.Item(Item, Nothing)
            Next
            T.Show(Form)
            T = Nothing
        End If

        If isObject(NameAction) Then NameAction(Nothing)
    End Sub


    Public NameAction As Action

    ''' <summary>
    ''' An empty path from OpenDialog means the user cancelled. Otherwise BaseData is replaced by
    ''' the object Load returns, which moves the WithEvents handlers to it. The data is then built,
    ''' marked untouched, and its frame is swapped in.
    ''' </summary>
    Public Overridable Sub DataLoadAction(ByVal Path As String)
        Form.Activate()
        Path = OpenDialog(Path, Nothing, "", Nothing)
        If Path <> "" Then
            BaseData = BaseData.Load(Path)
            BaseData.Build()
            SetTouch(False)
            LoadFrame()
        End If
    End Sub

    ''' <summary>
    ''' Must run after BaseData changes. It disposes the old frame's control and hosts
    ''' BaseData.DataFrame in its place. RaiseBuild then refreshes the name label, notifies
    ''' subscribers and requests another layout pass.
    ''' </summary>
    Public Sub LoadFrame()
        '旧フレームを取り出す
        If isObject(FrameControl) Then
            PanelControl.RemoveControl(FrameControl)
            FrameControl.Control.Dispose()
        End If

        '新しいフレームを取り込む
        FrameControl = BaseData.DataFrame
        PanelControl.AddControl(FrameControl)

        MasterSetup()
        RaiseBuild()
    End Sub

    ''' <summary>
    ''' Returns True only when something was saved. A name of "*" means an unnamed document and asks
    ''' for a path first. When validation fails or the save dialog is cancelled, the function ends
    ''' without Return, which gives False.
    ''' </summary>
    Public Overridable Function DataSaveAction(ByVal Path As String) As Boolean
        If BaseData.Validate Then
            If System.IO.Path.GetFileNameWithoutExtension(Path) <> "*" Then
                Return DataOverwriteAction(Path)
            Else
                Path = SaveDialog(Path, Nothing)
                If Path <> "" Then
                    Return DataOverwriteAction(Path)
                Else

                End If
            End If
        Else

        End If
    End Function

    ''' <summary>
    ''' For an existing file, Yes overwrites, No asks for another path and checks that one again
    ''' recursively, and Cancel returns False. After a successful save the data is marked untouched.
    ''' </summary>
    Public Overridable Function DataOverwriteAction(ByVal Path As String) As Boolean
        If System.IO.File.Exists(Path) Then
            Select Case YesNoCancelBox(Resource.msg.AskFileOverwrite)
                Case Boolean3.False

                    Path = SaveDialog(Path, Nothing)
                    If Path <> "" Then
                        Return DataOverwriteAction(Path)
                    Else
                        Return False
                    End If
                Case Boolean3.Null
                    Return False
            End Select
        End If

        BaseData.Save(Path)
        SetTouch(False)
        Return True
    End Function

    ''' <summary>
    ''' Arranges the form's top-level GroupBoxes (nested ones are not collected), optionally
    ''' compacting each with ArrangeGroupSub. The list is sorted by Top with a selection sort, and
    ''' the first PictureBox found is remembered so its image height can be reserved below. At least
    ''' one GroupBox is required, because List(0) is read.
    ''' </summary>
    Public Sub ArrangeGroup(Optional ByVal Flag As Boolean = True)
        Dim List As New List(Of GroupBox)
        Dim Picture As PictureBox = Nothing

        For Each Group As Control In Form.Controls
            Dim Data As GroupBox = TryCast(Group, GroupBox)
            If isObject(Data) Then
                List.Add(Data)
                If Flag Then ArrangeGroupSub(Data)
            End If
            If isNothing(Picture) Then Picture = TryCast(Group, PictureBox)
        Next

        Dim C, I As Integer
        Dim II As Integer
        For I = 0 To List.Count - 1
            Dim Top, Left As Integer
            With List(I)
                Top = .Top : Left = .Left
            End With

            II = I
            For I2 As Integer = I + 1 To List.Count - 1
                ' Uses >= so that, among equal Tops, the later entry is chosen for the slot.
                If Top >= List(I2).Top Then
                    With List(I2)
                        Top = .Top : Left = .Left
                    End With
                    II = I2
                End If
            Next
            Swap(List(I), List(II))
        Next
        Dim M As Integer = 8
        Dim Y As Integer = M
        C = M
        Form.Width = 0
        Dim MT As Integer = List(0).Top
        ' Every visible group gets its own row on Y with 8 px margins. Groups not anchored right
        ' continue C across groups with the same original Top, and C resets to 8 when that Top
        ' changes. Example: two groups at Top 10, widths 100 and 120, heights 50 and 40, get Left
        ' 8 and 116, Top 8 and 66. Form.Width becomes 252 and the client height 122.
        For I = 0 To List.Count - 1
            With List(I)
                If .Visible Then
                    If (.Anchor And AnchorStyles.Right) <> AnchorStyles.Right Then
                        If MT <> .Top Then
                            C = M : MT = .Top
                        End If
                        .Left = C
                        C += .Width + M
                    End If

                    Form.Width = Math.Max(Form.Width, C + M)
                    .Top = Y
                    Y += .Height + M
                End If
            End With
        Next
        If isObject(Picture) Then
            Y += Picture.Image.Height + M
        End If
        Form.ClientSize = New Size(Form.ClientSize.Width, Y + M)
    End Sub

    ''' <summary>
    ''' Sorts a visible group's children by Left and packs the visible ones left to right with 6 px
    ''' gaps starting at 6. The group's width ends 6 px past the last one. A group with no visible
    ''' child is hidden.
    ''' </summary>
    Public Sub ArrangeGroupSub(ByVal Group As GroupBox)
        If Not Group.Visible Then Exit Sub

        Dim List As New List(Of Control)
        For Each Control As Control In Group.Controls
            List.Add(Control)
        Next

        Dim I, II As Integer
        For I = 0 To List.Count - 1
            Dim Left As Integer
            With List(I)
                Left = .Left
            End With
            II = I
            For I2 As Integer = I + 1 To List.Count - 1
                If Left > List(I2).Left Then
                    With List(I2)
                        Left = .Left
                    End With
                    II = I2
                End If
            Next
            Swap(List(I), List(II))
        Next
        Dim M As Integer = 6
        Dim C As Integer = M

        Dim Flag As Boolean
        For I = 0 To List.Count - 1
            With List(I)
                If .Visible Then
                    .Left = C
                    C += .Width + M
                    Group.Width = C
                    Flag = True
                End If
            End With
        Next
        Group.Visible = Flag
    End Sub

    ''' <summary>
    ''' Each date-range action below except DatabaseMenu has a Click handler here that forwards the
    ''' form it receives to the matching Program call.
    ''' </summary>
    Public WithEvents DatabaseMenu As New cAction(Resource.acs.DatabaseMenu, Nothing, True, True, Nothing)
    Public WithEvents DatabaseToday As New cAction(Resource.acs.DatabaseToday, Nothing, True, True, Nothing)
    Public WithEvents DatabaseThisWeek As New cAction(Resource.acs.DatabaseThisWeek, Nothing, True, True, Nothing)
    Public WithEvents DatabaseThisMonth As New cAction(Resource.acs.DatabaseThisMonth, Nothing, True, True, Nothing)
    Public WithEvents DatabaseYesterday As New cAction(Resource.acs.DatabaseYesterday, Nothing, True, True, Nothing)
    Public WithEvents DatabaseLastWeek As New cAction(Resource.acs.DatabaseLastWeek, Nothing, True, True, Nothing)
    Public WithEvents DatabaseLastMonth As New cAction(Resource.acs.DatabaseLastMonth, Nothing, True, True, Nothing)
    Public WithEvents DatabaseAllDay As New cAction(Resource.acs.DatabaseAllDay, Nothing, True, True, Nothing)

    ''' <summary>
    ''' The Form parameter shadows the field, so the form reported by the action is the one passed
    ''' on, not necessarily Me.Form.
    ''' </summary>
    Private Sub DataToday_Click(ByVal button As System.Windows.Forms.MouseButtons, ByVal Control As System.Windows.Forms.Control, ByVal Form As System.Windows.Forms.Form, ByVal Tag As Object) Handles DatabaseToday.Click
        Program.ShowToday(Form)
    End Sub
    Private Sub DataThisWeek_Click(ByVal button As System.Windows.Forms.MouseButtons, ByVal Control As System.Windows.Forms.Control, ByVal Form As System.Windows.Forms.Form, ByVal Tag As Object) Handles DatabaseThisWeek.Click
        Program.ShowThisWeek(Form)
    End Sub

    Private Sub DataThisMonth_Click(ByVal button As System.Windows.Forms.MouseButtons, ByVal Control As System.Windows.Forms.Control, ByVal Form As System.Windows.Forms.Form, ByVal Tag As Object) Handles DatabaseThisMonth.Click
        Program.ShowThisMonth(Form)
    End Sub

    Private Sub DataYesterday_Click(ByVal button As System.Windows.Forms.MouseButtons, ByVal Control As System.Windows.Forms.Control, ByVal Form As System.Windows.Forms.Form, ByVal Tag As Object) Handles DatabaseYesterday.Click
        Program.ShowYesterday(Form)
    End Sub

    Private Sub DataLastWeek_Click(ByVal button As System.Windows.Forms.MouseButtons, ByVal Control As System.Windows.Forms.Control, ByVal Form As System.Windows.Forms.Form, ByVal Tag As Object) Handles DatabaseLastWeek.Click
        Program.ShowLastWeek(Form)
    End Sub

    Private Sub DataLastMonth_Click(ByVal button As System.Windows.Forms.MouseButtons, ByVal Control As System.Windows.Forms.Control, ByVal Form As System.Windows.Forms.Form, ByVal Tag As Object) Handles DatabaseLastMonth.Click
        Program.ShowLastMonth(Form)
    End Sub

    Private Sub DataAllDay_Click(ByVal button As System.Windows.Forms.MouseButtons, ByVal Control As System.Windows.Forms.Control, ByVal Form As System.Windows.Forms.Form, ByVal Tag As Object) Handles DatabaseAllDay.Click
        Program.ShowAllDay(Form)
    End Sub

    ''' <summary>
    ''' Only marks a layout as needed and invalidates the form. The work happens in the next Paint,
    ''' so repeated calls cost one pass.
    ''' </summary>
    Public Sub MasterSetup()
        SetupFlag = True
        Form.Invalidate()
    End Sub

    Public Sub ShowProfile()
        PanelControl.ProfileLoop()
    End Sub


    ''' <summary>
    ''' Touch is raised before TouchFlag changes, so handlers still see the old value. With
    ''' FlushFlag, a touched document "Plan" shows "* Plan" and an untouched one shows "Plan". The
    ''' label is updated only when BaseData and the name bar exist.
    ''' </summary>
    Public Sub SetTouch(ByVal Flag As Boolean)
        RaiseEvent Touch()
        TouchFlag = Flag

        Dim T As String = ""
        If TouchFlag And FlushFlag Then T &= "* "
        If isObject(BaseData) Then
            T &= BaseData.DataName
            If isObject(NameText) Then NameText.Text = T
        End If

        If isObject(PanelControl) Then PanelControl.TouchLoop()
    End Sub

    Public Function Closeing() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' The getter returns "". The setter puts "Value - " in front of the title: "*" clears the
    ''' prefix. When the title has exactly one " - ", the old prefix is replaced, so "Old - Editor"
    ''' set to "Draft" becomes "Draft - Editor". Otherwise the prefix is prepended.
    ''' </summary>
    Public Property SubTitle() As String
        Get
            Return ""
        End Get
        Set(ByVal Value As String)
            If Value = "*" Then Value = ""
            If Value <> "" Then Value &= " - "

            Dim M() As String = Split(Form.Text, " - ")
            If M.Count = 2 Then Form.Text = Value & M(1) Else Form.Text = Value & Form.Text
        End Set
    End Property

    ''' <summary>
    ''' The message boxes below use the form title as their caption.
    ''' </summary>
    Public Function MsgBox(ByVal Text As String) As MsgBoxResult
        Return Microsoft.VisualBasic.MsgBox(Text, , Form.Text)
    End Function

    Public Function YesNoBox(ByVal Text As String) As Boolean
        Return Microsoft.VisualBasic.MsgBox(Text, MsgBoxStyle.YesNo, Form.Text) = MsgBoxResult.Yes
    End Function

    ''' <summary>
    ''' Maps Yes, No and Cancel to True, False and Null of Boolean3. Null is the value FormClosing
    ''' and DataOverwriteAction treat as abort.
    ''' </summary>
    Public Function YesNoCancelBox(ByVal Text As String) As Boolean3
        Select Case Microsoft.VisualBasic.MsgBox(Text, MsgBoxStyle.YesNoCancel, Form.Text)
            Case MsgBoxResult.Yes
                Return Boolean3.True
            Case MsgBoxResult.No
                Return Boolean3.False
            Case MsgBoxResult.Cancel
                Return Boolean3.Null
        End Select
    End Function


    Private Sub PanelControl_ControlStatusEvent(ByVal Text As String) Handles PanelControl.ControlStatusEvent
        Status = Text

    End Sub
    ''' <summary>
    ''' Hook called by the OK and Apply buttons. Throwing from an override keeps the dialog open.
    ''' </summary>
    Public Overridable Sub Check()
    End Sub


    Private Sub PanelControl_ControlDialogEvent(ByRef Dialog As cDialog) Handles PanelControl.ControlDialogEvent
        Dialog = Me
    End Sub

    Private Sub PanelControl_StatusEvent(ByVal Text As String) Handles PanelControl.StatusEvent
        Status = Text
    End Sub

    ''' <summary>
    ''' Keeps the name label filling the space left by the buttons whenever the form is resized.
    ''' </summary>
    Private Sub Form_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Form.Resize
        If isObject(NameStrip) Then NameStrip.RaiseResize()
    End Sub

End Class
