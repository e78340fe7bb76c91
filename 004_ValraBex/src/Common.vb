' Shared helpers that locate the program's folders, read layered ini settings, show dialogs and
' message boxes, and do a few text and math conversions. Every folder helper is built on
' ProgramPath, which a ProgramPath key in debug.ini inside the backup folder can redirect.
' GetSystemValue turns a dotted name into folder, group and key, then searches several ini files
' in a fixed priority order. The dialog helpers use GetWorkValue and SetWorkValue to remember the
' last input per Name in the Work folder. The module also keeps one shared console form and list
' for DebugPrint.
Imports System.IO
Imports System.Resources
Imports System.Reflection


Public Module Common
    Public Const BackupName As String = "RalvinorBackup"
    ''' <summary>
    ''' Shared console state: FormConsole stays Nothing until the first DebugPrint call creates it
    ''' and docks ListConsole inside it.
    ''' </summary>
    Public ListConsole As New ListBox
    Public FormConsole As Form

#Region "Path"
    ''' <summary>
    ''' Keeps the directory of Path and swaps only the file name, so C:\A\b.txt with c.ini gives
    ''' C:\A\c.ini.
    ''' </summary>
    Public Function ChangeFileName(ByVal Path As String, ByVal Name As String) As String
        Return System.IO.Path.Combine(System.IO.Path.GetDirectoryName(Path), Name)
    End Function

    ''' <summary>
    ''' StartDll and EndDll form a pair: StartDll switches the process-wide current directory and
    ''' returns the previous one, which must be passed to EndDll to restore it. Anything that
    ''' resolves relative paths in between, such as the fallback of GetSystemPath, sees the switched
    ''' directory.
    ''' </summary>
    Public Function StartDll(ByVal Path As String) As String
        Dim Curr As String = Directory.GetCurrentDirectory()
        Directory.SetCurrentDirectory(Path)
        Return Curr
    End Function

    Public Sub EndDll(ByVal Path As String)
        Directory.SetCurrentDirectory(Path)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function ProgramPath(Optional ByVal Name As String = "") As String
        ' A non-empty ProgramPath key in group Debug of debug.ini in the backup folder overrides
        ' the root. Otherwise the root is the parent of the exe folder, so C:\P\bin\x.exe gives
        ' C:\P\Name.
        Dim Root As String = GetIniFileValue("ProgramPath", "Debug", BackupPath("debug.ini"), "")
        If Root <> "" Then
            Return System.IO.Path.Combine(Root, Name)
        Else
            Return System.IO.Path.Combine(System.IO.Path.GetDirectoryName(System.IO.Path.GetDirectoryName(Application.ExecutablePath)), Name)
        End If
    End Function

    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function BinPath(Optional ByVal Name As String = "") As String
        Return System.IO.Path.Combine(System.IO.Path.GetDirectoryName(Application.ExecutablePath), Name)
    End Function

    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function SystemPath(Optional ByVal Name As String = "") As String
        ' SystemPath and the helpers below all build on ProgramPath, so the debug.ini override
        ' moves every one of these subfolders at once.
        Return System.IO.Path.Combine(ProgramPath("System"), Name)
    End Function

    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function CustomPath(Optional ByVal Name As String = "") As String
        Return System.IO.Path.Combine(ProgramPath("Custom"), Name)
    End Function

    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function MachinePath(Optional ByVal Name As String = "") As String
        Return System.IO.Path.Combine(ProgramPath("Machine"), Name)
    End Function

    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function UserPath(Optional ByVal Name As String = "") As String
        Return System.IO.Path.Combine(ProgramPath("User"), Name)
    End Function

    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function RecipePath(Optional ByVal Name As String = "") As String
        Return System.IO.Path.Combine(ProgramPath("Recipe"), Name)
    End Function

    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function DatabasePath(Optional ByVal Name As String = "") As String
        Return System.IO.Path.Combine(ProgramPath("Database"), Name)
    End Function

    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function ManualPath(Optional ByVal Name As String = "") As String
        Return System.IO.Path.Combine(ProgramPath("Manual"), Name)
    End Function

    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function WorkPath(Optional ByVal Name As String = "") As String
        Return System.IO.Path.Combine(ProgramPath("Work"), Name)
    End Function

    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function BackupPath(Optional ByVal Name As String = "") As String
        ' Three levels above the exe folder, e.g. C:\A\B\C\D\x.exe gives C:\A\RalvinorBackup\Name.
        Dim ROOT As String = System.IO.Path.GetDirectoryName(System.IO.Path.GetDirectoryName(System.IO.Path.GetDirectoryName(System.IO.Path.GetDirectoryName(Application.ExecutablePath))))
        Return System.IO.Path.Combine(ROOT & "\" & BackupName, Name)
    End Function
#End Region

#Region "System"
    Public Function GetSystemValue(ByVal Name As String, Optional ByVal Value As String = "") As String
        ' A dotted Name is split into Folder, Group and key. 'A.B' reads key B of group A in
        ' System.ini, and 'F.G.K' reads key K of group G in F.ini. Four or five parts rejoin the
        ' tail into a dotted key, so 'Work.InputBox.a.b' reads key a.b. A single part, or more
        ' than five, leaves Folder and Group as System and uses the whole Name as the key.
        Dim Parts() As String = Split(Name, ".")
        Dim Folder As String = "System"
        Dim Group As String = "System"
        Select Case Parts.Count - 2
            Case 0 : Group = Parts(0) : Name = Parts(1)
            Case 1 : Folder = Parts(0) : Group = Parts(1) : Name = Parts(2)
            Case 2 : Folder = Parts(0) : Group = Parts(1) : Name = Parts(2) & "." & Parts(3)
            Case 3 : Folder = Parts(0) : Group = Parts(1) : Name = Parts(2) & "." & Parts(3) & "." & Parts(4)
        End Select
        ' The sentinel is passed as the default, so any returned value other than it, even an
        ' empty string, counts as found and ends the search.
        Const ERR As String = "!-!"

        ' Search order, where the first hit wins: Folder.ini in the backup folder, then
        ' System\Store.ini (group and key only, no folder), then Folder.ini in User, Custom,
        ' Machine, System and Work. Value is returned only if all of them miss.
        Dim ans As String = GetIniFileValue(Name, Group, BackupPath(Folder & ".ini"), ERR)
        If ans <> ERR Then Return ans

        ans = GetIniFileValue(Name, Group, SystemPath("Store.ini"), ERR)
        If ans <> ERR Then Return ans

        ans = GetIniFileValue(Name, Group, UserPath(Folder & ".ini"), ERR)
        If ans <> ERR Then Return ans

        ans = GetIniFileValue(Name, Group, CustomPath(Folder & ".ini"), ERR)
        If ans <> ERR Then Return ans

        ans = GetIniFileValue(Name, Group, MachinePath(Folder & ".ini"), ERR)
        If ans <> ERR Then Return ans

        ans = GetIniFileValue(Name, Group, SystemPath(Folder & ".ini"), ERR)
        If ans <> ERR Then Return ans

        ans = GetIniFileValue(Name, Group, WorkPath(Folder & ".ini"), ERR)
        If ans <> ERR Then Return ans

        Return Value
    End Function

    Public Sub SetSystemValue(ByVal Name As String, ByVal Value As String, Optional ByVal Work As Boolean = False)
        ' Parses like GetSystemValue but only up to four parts; with five or more, the whole
        ' dotted Name is written as the key in group System.
        Dim Parts() As String = Split(Name, ".")
        Dim Folder As String = "System"
        Dim Group As String = "System"
        Select Case Parts.Count - 2
            Case 0 : Group = Parts(0) : Name = Parts(1)
            Case 1 : Folder = Parts(0) : Group = Parts(1) : Name = Parts(2)
            Case 2 : Folder = Parts(0) : Group = Parts(1) : Name = Parts(2) & "." & Parts(3)
        End Select
        ' Without Work the value goes to System\Store.ini, which GetSystemValue reads second. With
        ' Work it goes to Folder.ini in the Work folder, which GetSystemValue reads last, so the
        ' same key in any earlier file hides it.
        If Not Work Then
            SetIniFileValue(Name, Group, SystemPath("Store.ini"), Value)
        Else
            SetIniFileValue(Name, Group, WorkPath(Folder & ".ini"), Value)
        End If
    End Sub

    Public Function GetSystemPath(ByVal Name As String) As String
        Dim Path As String

        ' Looks for the file in the Backup, User, Custom, Machine and System folders, in that
        ' order. Unlike GetSystemValue there is no Store or Work step. If none exists, the bare
        ' Name is returned, and it is then resolved against the current directory.
        Path = BackupPath(Name)
        If IO.File.Exists(Path) Then Return Path

        Path = UserPath(Name)
        If IO.File.Exists(Path) Then Return Path

        Path = CustomPath(Name)
        If IO.File.Exists(Path) Then Return Path

        Path = MachinePath(Name)
        If IO.File.Exists(Path) Then Return Path

        Path = SystemPath(Name)
        If IO.File.Exists(Path) Then Return Path

        Return Name
    End Function

    Public Function GetWorkValue(ByVal Key As String, ByVal Name As String, ByVal Value As String) As String
        ' Uses the name Work.Key.Name, which is key Name of group Key in Work.ini. An empty or
        ' Nothing Name (VB compares Nothing as equal to an empty string) skips the lookup and
        ' returns Value, and SetWorkValue then writes nothing.
        If Name <> "" Then Return GetSystemValue("Work." & Key & "." & Name, Value)
        Return Value
    End Function

    Public Sub SetWorkValue(ByVal Key As String, ByVal Name As String, ByVal Value As String)
        If Name <> "" Then SetSystemValue("Work." & Key & "." & Name, Value, True)
    End Sub

    Public Function OpenDialog(ByVal Path As String, Optional ByVal Name As String = Nothing, Optional ByVal Filter As String = "", Optional ByVal Title As String = Nothing) As String
        ' The remembered file replaces Path only if its directory still exists, so a removed
        ' folder falls back to the caller's Path.
        Dim File As String = GetWorkValue("OpenDialog", Name, Path)

        If IO.Directory.Exists(IO.Path.GetDirectoryName(File)) Then Path = File
        Dim Dialog As New OpenFileDialog
        Dialog.InitialDirectory = IO.Path.GetDirectoryName(Path)

        'Open File without extension
        Dialog.FileName = "*" & IO.Path.GetExtension(Path)

        If (isObject(Title)) Then Dialog.Title = Title
        If Filter <> "" Then
            ' Each comma-separated extension becomes a label|pattern pair, so '.csv,.txt' gives
            ' '*.csv|*.csv|*.txt|*.txt'. Without Filter, only the extension of Path is offered.
            Dim Filters() As String = Split(Filter, ",")
            Dim Item As String
            Dim Text As String = ""
            For Each Item In Filters
                If Text <> "" Then Text &= "|"
                Text &= "*" & Item & "|*" & Item
            Next
            Dialog.Filter = Text
        Else
            Dialog.Filter = "*" & IO.Path.GetExtension(Path) & "|*" & IO.Path.GetExtension(Path)
        End If
        ' Only a confirmed choice is remembered under Name; cancelling returns an empty string.
        If (Dialog.ShowDialog() = DialogResult.OK) Then
            SetWorkValue("OpenDialog", Name, Dialog.FileName)
            Return Dialog.FileName
        Else
            Dialog = Nothing
            Return ""
        End If
    End Function

    Public Function SaveDialog(ByVal Path As String, Optional ByVal Name As String = Nothing) As String
        ' The extension of the incoming Path is fixed for the whole call. It is reapplied to the
        ' remembered path and to the user's choice, so typing x.txt when ext is .csv returns
        ' x.csv.
        Dim ext As String = IO.Path.GetExtension(Path)
        Dim File As String = GetWorkValue("SaveDialog", Name, Path)
        If IO.Directory.Exists(IO.Path.GetDirectoryName(File)) Then Path = File
        Path = IO.Path.ChangeExtension(Path, ext)

        'Create Folder when not exist
        CreateDirectory(IO.Path.GetDirectoryName(Path), False)

        Dim Dialog As New SaveFileDialog
        Dialog.InitialDirectory = IO.Path.GetDirectoryName(Path)
        Dialog.FileName = IO.Path.GetFileName(Path)

        ' With OverwritePrompt off, choosing an existing file returns it without any confirmation.
        Dialog.OverwritePrompt = False
        Dialog.Filter = "*" & ext & "|*" & ext


        If (Dialog.ShowDialog() = DialogResult.OK) Then
            Path = Dialog.FileName
            Path = IO.Path.ChangeExtension(Path, ext)

            Path = IO.Path.ChangeExtension(Dialog.FileName, ext)
            SetWorkValue("SaveDialog", Name, Path)
            Return Path
        Else
            Dialog = Nothing
            Return ""
        End If
    End Function

    Public Function ShowFolderDialog(ByVal Path As String) As String
        Dim Dialog As New FolderBrowserDialog
        With Dialog
            .SelectedPath = Path
            ' Unlike OpenDialog and SaveDialog, cancelling returns Nothing rather than an empty
            ' string, and the choice is not remembered.
            If (.ShowDialog() = DialogResult.OK) Then
                Return .SelectedPath
            Else
                Dialog = Nothing
                Return Nothing
            End If
        End With
    End Function

    Public Function InputBox(ByVal Text As String, ByVal Title As String, Optional ByVal Name As String = Nothing) As String
        Dim Dialog As New InputBoxForm
        Dialog.Text = Title

        ' With a Name, the last confirmed text replaces the caller's Text as the initial content.
        ' Cancelling returns Nothing and leaves the stored text unchanged.
        Text = GetWorkValue("InputBox", Name, Text)

        Dialog.txtText.Text = Text
        If (Dialog.ShowDialog() = DialogResult.OK) Then
            Text = Dialog.txtText.Text
            SetWorkValue("InputBox", Name, Text)
            Return Text
        Else
            Return Nothing
        End If
    End Function

    Public Function InputText(ByVal Text As String) As String
        Return InputBox(Text, Resource.msg.InputText, Nothing)
    End Function

    Public Function InputElement(ByVal Text As String) As String
        Dim Dialog As New InputElementForm
        Dialog.SingleMode = True
        Dialog.cmdClear.Visible = False
        ' To widen the form to 582, the buttons are shifted by the width difference before
        ' ClientSize changes, because the shift reads the old width. Starting from 500, the
        ' buttons move 82 to the right and keep their distance from the right edge.
        Dim newwidth As Integer = 582
        Dialog.cmdOK.Left += newwidth - Dialog.ClientSize.Width
        Dialog.cmdCancel.Left += newwidth - Dialog.ClientSize.Width
        Dialog.ClientSize = New Size(newwidth, Dialog.ClientSize.Height)
        Dialog.Text = Resource.msg.InputElement
        Dialog.Table.NewButton()
        ' Only the element matching Text is preset. After OK, the name of the first set entry in
        ' AtomBase order is returned; Nothing is returned if no entry is set or the dialog is
        ' cancelled.
        Dialog.Table(AtomIndex(Text)) = True
        If Dialog.ShowDialog() = DialogResult.OK Then
            Dim i As Integer
            For i = 0 To AtomMax - 1
                If Dialog.Table(i) Then
                    Return AtomBase(i).Name
                End If
            Next
        End If
        Return Nothing
    End Function

    Public Function InputMultiElement(ByVal Text As String) As String
        Dim Dialog As New InputElementForm
        Dialog.Text = Resource.msg.InputMultiElement
        Dim newwidth As Integer = 582
        Dialog.cmdOK.Left += newwidth - Dialog.ClientSize.Width
        Dialog.cmdCancel.Left += newwidth - Dialog.ClientSize.Width
        Dialog.ClientSize = New Size(newwidth, Dialog.ClientSize.Height)
        Dialog.Table.NewButton()
        Dim list() As String = Split(Text, ",")
        Dim [Each] As String
        For Each [Each] In list
            Dialog.Table(AtomIndex([Each])) = True
        Next
        If Dialog.ShowDialog() = DialogResult.OK Then
            Text = ""
            Dim i As Integer
            ' The result follows table index order, not the order given in Text, and it is an
            ' empty string if no entry is left set.
            For i = 0 To AtomMax - 1
                If Dialog.Table(i) Then Text = CSV(Text, AtomBase(i).Name)
            Next
            Return Text
        Else
            Return Nothing
        End If
    End Function

    Public Function InputOrderElement(ByVal Text As String) As String
        Dim Dialog As New InputElementForm
        Dialog.Text = Resource.msg.InputOrderElement
        Dialog.Table.NewButton()
        Dim list() As String = Split(Text, ",")
        Dim [Each] As String
        For Each [Each] In list
            Dialog.Table(AtomIndex([Each])) = True
            Dialog.List.Items.Add([Each])
        Next

        'Add empty item to end
        Dialog.List.Items.Add("")
        Dialog.List.SelectedIndex = Dialog.List.Items.Count - 1

        If Dialog.ShowDialog() = DialogResult.OK Then
            Text = ""
            Dim i As Integer
            ' Unlike InputMultiElement, the result is read from the list, so the user's order
            ' survives. Blank items, including the trailing one added above, are skipped.
            For i = 0 To Dialog.List.Items.Count - 1
                If Dialog.List.Items(i) <> "" Then Text = CSV(Text, CStr(Dialog.List.Items(i)))
            Next
            Return Text
        Else
            Return Nothing
        End If
    End Function

#End Region
    ''' <summary>
    ''' Blocks the caller, running DoSleep(0.1) between checks until CheckInterfaceFile succeeds.
    ''' There is no limit, so the loop keeps running while the file is missing or cannot be opened.
    ''' </summary>
    Public Sub WaitInterfaceFile(ByVal Path As String)
        While Not CheckInterfaceFile(Path)
            DoSleep(0.1)
        End While
    End Sub

    Public Function CheckInterfaceFile(ByVal Path As String) As Boolean
        If System.IO.File.Exists(Path) Then
            Dim freeFileID As Integer = FreeFile()
            ' From here on, any error, such as the file still being held by its writer, jumps to
            ' notOpen and returns False. A missing file also returns False, so True means the file
            ' exists and could be opened for input.
            On Error GoTo notOpen

            FileOpen(freeFileID, Path, OpenMode.Input)
            FileClose(freeFileID)
            Return True
        End If
notOpen:
        Return False
    End Function
    Public Function SpaceFormat(ByVal Text As String, ByVal Length As Integer, Optional ByVal Pos As Integer = 0)
        Dim freespace As Integer = Length - AnsiLength(Text)
        Dim L, R As Integer
        ' Pos -1 pads on the right, 0 centres and 1 pads on the left; with 5 free columns,
        ' centring gives L = 2 and R = 3. When the text already fills Length, or Pos is any other
        ' value, nothing is added and the text is not truncated.
        If freespace > 0 Then
            Select Case Pos
                Case -1
                    L = 0
                    R = freespace
                Case 0
                    L = CInt(Math.Floor(freespace / 2))
                    R = CInt(Math.Floor(freespace / 2) + freespace Mod 2)
                Case 1
                    L = freespace
                    R = 0
            End Select
        End If

        Return (New String(" "c, L)) & Text & (New String(" "c, R))

    End Function


    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function DataPath(Optional ByVal Name As String = "") As String
        ' The name has a single part, so this reads key DataPath of group System through the full
        ' GetSystemValue search, with C:\Data as the default.
        Return System.IO.Path.Combine(GetSystemValue("DataPath", "C:\Data"), Name)
    End Function

    Public Function MsgBox(ByVal Text As String, Optional ByVal Title As String = Nothing) As MsgBoxResult
        ' Title falls back to the resource caption when isObject rejects it; the same fallback
        ' pattern is used by the boxes below.
        Title = IIf(isObject(Title), Title, Resource.msg.Information)
        Return Microsoft.VisualBasic.Interaction.MsgBox(Text, MsgBoxStyle.OkOnly, Title)
    End Function

    Public Function MsgBox(ByVal Text As String, ByVal Mode As MsgBoxStyle, ByVal Title As String) As MsgBoxResult
        Title = IIf(isObject(Title), Title, Resource.msg.Information)
        Return Microsoft.VisualBasic.Interaction.MsgBox(Text, Mode, Title)
    End Function

    Public Function YesNoBox(ByVal Text As String, Optional ByVal Title As String = Nothing) As Boolean
        Title = IIf(isObject(Title), Title, Resource.msg.Select)
        Return Microsoft.VisualBasic.Interaction.MsgBox(Text, MsgBoxStyle.YesNo, Title) = MsgBoxResult.Yes
    End Function

    Public Function YesNoBoxCancel(ByVal Text As String, Optional ByVal Title As String = Nothing) As Boolean3
        Title = IIf(isObject(Title), Title, Resource.msg.Select)
        Dim msgresult As MsgBoxResult = Microsoft.VisualBasic.Interaction.MsgBox(Text, MsgBoxStyle.YesNoCancel, Title)
        ' Yes, No and Cancel map to Boolean3 True, False and Null, so callers can tell a cancel
        ' apart from a No.
        Select Case msgresult
            Case MsgBoxResult.Yes
                YesNoBoxCancel = Boolean3.True
            Case MsgBoxResult.No
                YesNoBoxCancel = Boolean3.False
            Case MsgBoxResult.Cancel
                YesNoBoxCancel = Boolean3.Null
        End Select
    End Function

    Public Sub ErrorBox(ByVal Text As String, Optional ByVal Title As String = Nothing)
        ' An empty message shows nothing, so callers can pass an error text without checking it
        ' first.
        If Text <> "" Then
            Title = IIf(isObject(Title), Title, Resource.msg.Error)
            Common.MsgBox(Text, Title)
        End If
    End Sub

    Public Sub CheckListZero(ByVal List)
        ' List is late-bound, so any object with a Count member is accepted; an empty one raises
        ' the errListZero message.
        If List.count = 0 Then Throw New Exception(Resource.msg.errListZero)
    End Sub
    Public Sub ShowFile(ByVal path As String)
        Try
            Dim startinfo As New ProcessStartInfo
            startinfo.FileName = path
            startinfo.Verb = "open"
            ' mono has no shell association: the desktop's opener opens the file
            If Environment.OSVersion.Platform = PlatformID.Unix Then startinfo.FileName = "xdg-open" : startinfo.Arguments = """" & path & """"
            System.Diagnostics.Process.Start(startinfo)
        Catch ex As Exception
            Common.ErrorBox(ex.Message)
        End Try
    End Sub

    Public Function SingleGauss(ByVal Pos As Double, ByVal Center As Double, ByVal FWHM As Double) As Double
        Dim Sigma As Double
        Dim Diff As Double
        Diff = Pos - Center
        ' Converts full width at half maximum to sigma (FWHM / 2.3548). The curve is unnormalised:
        ' 1 at Center and 0.5 at Center ± FWHM/2.
        Sigma = FWHM / (2 * Math.Sqrt(2 * Math.Log(2)))
        SingleGauss = Math.Exp(-1 * Diff * Diff / (2 * Sigma * Sigma))
    End Function

    Public Function GetDebugValue(ByVal Name As String, Optional ByVal Data As String = "") As String
        ' 'Debug.Debug.Name' reads key Name of group Debug in Debug.ini through the GetSystemValue
        ' search.
        Return GetSystemValue("Debug.Debug." & Name, Data)
    End Function

    Public Function ServiceMode() As Boolean
        ' CBool raises an error if the stored text is not a Boolean.
        Return CBool(GetDebugValue("Service", "False"))
    End Function

    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function GetSpecialValue(ByVal Name As String, Optional ByVal Value As String = "") As String
        ' Reads key Name of group Special in System.ini through the layered search.
        Return GetSystemValue("System.Special." & Name, Value)
    End Function

    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function GetSpecialBool(ByVal Name As String, ByVal Flag As Boolean) As Boolean
        ' The Boolean default is passed as text, and the returned text is converted back to
        ' Boolean implicitly.
        Return GetSpecialValue(Name, Flag)
    End Function

    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function GetLicenseValue(ByVal Name As String, Optional ByVal Value As String = "") As String
        ' Reads only System\License.ini and bypasses the layered search, so backup or user ini
        ' files cannot override licence values.
        Return GetIniFileValue(Name, "License", SystemPath("License.ini"), Value)
    End Function

    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function GetLicenceBool(ByVal Name As String, Optional ByVal Value As Boolean = False) As Boolean
        Return GetLicenseValue(Name, Value)
    End Function

    Public Sub DebugPrint(ByVal ParamArray Text() As String)
        ' Console
        If isNothing(FormConsole) Then
            FormConsole = New Form
            With FormConsole
                .Text = "Console"
                .Size = New Size(500, 300)
                .Controls.Add(ListConsole)
                ListConsole.Dock = DockStyle.Fill
                .Show()
            End With
        End If
        ListTerminal(ListConsole, CSV(Text), 100)
    End Sub

    Public Function MakeElementList(ByVal Data() As Boolean) As String
        Dim Text As String = ""
        Dim i As Integer
        ' Index i of Data maps to AtomBase(i). SplitElementList below is the inverse and returns
        ' an AtomMax-sized array that is all False for empty text.
        For i = 0 To Data.Count - 1
            If Data(i) Then Text = CSV(Text, AtomBase(i).Name)
        Next
        Return Text
    End Function

    Public Function SplitElementList(ByVal Text As String) As Boolean()
        Dim Data(AtomMax - 1) As Boolean
        If Text <> "" Then
            Dim node() As String = Split(Text, ",")
            Dim [Each] As String
            For Each [Each] In node
                Data(AtomData([Each]).Index) = True
            Next
        End If
        Return Data
    End Function

    Public Sub SaveText(ByVal Path As String, ByVal Text As String)
        Using file As New cFile(Path, OpenMode.Output, False)
            file.Write(Text)
        End Using
    End Sub

    Public Function GetForm(ByVal Parent As Object) As Form
        Do While True
            ' Climbs towards the owning form: a drop-down menu moves to its OwnerItem, a tool
            ' strip item to its Owner strip, and anything else to its Parent. The topmost object
            ' is returned as a Form, or Nothing if it is not one.
            Dim Menu As ToolStripDropDownMenu = TryCast(Parent, ToolStripDropDownMenu)
            Dim Item As ToolStripItem = TryCast(Parent, ToolStripItem)
            If isObject(Menu) Then
                Parent = Menu.OwnerItem
            ElseIf isObject(Item) Then
                Parent = Item.Owner
            Else
                If isNothing(Parent) Then
                    Return Nothing
                End If
                If isNothing(Parent.Parent) Then
                    Return TryCast(Parent, Form)
                End If
                Parent = Parent.Parent
            End If
        Loop
        Return Nothing
    End Function
    Public Sub ErrorBox(ByVal Ex As Exception)
        If Ex.Message <> "" Then
            MsgBox(Ex.Message, Resource.msg.Error)
        End If
    End Sub
    Public Sub ArrangeRange(ByRef Start As String, ByRef [Stop] As String, ByVal [Step] As String, ByVal Access As cAccess)
        ' Start and Stop are snapped outward to multiples of Step, then formatted by Access: Start
        ' 3.7, Stop 8.2 and Step 0.5 give 3.5 and 8.5.
        Sort(Start, [Stop])
        Start = Access.ValueToText(Math.Floor(Val(Start) / Val([Step])) * Val([Step]))
        [Stop] = Access.ValueToText(Math.Ceiling(Val([Stop]) / Val([Step])) * Val([Step]))
    End Sub

End Module
