' Shared helpers for a Windows Forms program: value utilities (swap, ordering, range tests,
' interpolation, joining text), timing, file-dialog and input-form wrappers, and a layered INI
' settings store. Folder helpers derive from the executable's location through ProgramPath, which
' an entry in debug.ini inside the backup folder can redirect, and through BackupPath.
' GetSystemValue searches a fixed chain of INI files and returns the first hit, while
' SetSystemValue writes to System\Store.ini or to a Work file. GetWorkValue and SetWorkValue build
' on these so that dialogs and input boxes remember their last value under a name the caller
' supplies. ProfilerDate is the only mutable field; StartDll and EndDll are meant to be called as
' a pair.
Imports System.Text
Imports System.IO
Imports System.Runtime.InteropServices
Public Module Basic
    ''' <summary>
    ''' Holds only digits and an underscore, so a formatted time can go into a file name;
    ''' DateTimeStyle is the display form used by NowDate.
    ''' </summary>
    Public Const DateTimeFormat As String = "yyyyMMdd_HHmmss"
    Public Const DateTimeStyle As String = "yyyy/MM/dd HH:mm:ss"

    ''' <summary>
    ''' Start time shared by Profiler: a call with no name sets it, and calls with a name report
    ''' time elapsed since it.
    ''' </summary>
    Public ProfilerDate As Date

    ''' <summary>
    ''' Name of the folder that BackupPath places beside the program's tree.
    ''' </summary>
    Public Const BackupName As String = "RalvinorBackup"

    ''' <summary>
    ''' Win32 INI writer used by SetIniFileValue; CharSet.Auto picks the Unicode entry point on
    ''' current Windows.
    ''' </summary>
    <DllImport("KERNEL32.DLL", CharSet:=CharSet.Auto)> _
    Private Function WritePrivateProfileString(ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    End Function

    ''' <summary>
    ''' Win32 INI reader used by GetIniFileValue; it copies the value into the StringBuilder,
    ''' limited by nSize.
    ''' </summary>
    <DllImport("KERNEL32.DLL", CharSet:=CharSet.Auto)> _
    Private Function GetPrivateProfileString(ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    End Function


    <DebuggerStepThrough()> _
    Public Function isObject(ByVal [Object] As Object) As Boolean
        Return Not IsNothing([Object])
    End Function


    <DebuggerStepThrough()> _
    Function CSV(ByVal ParamArray Text() As String) As String
        Dim Text1 As String

        CSV = ""
        For Each Text1 In Text
            CSV = CSV & IIf(CSV <> "", ",", "") & Text1
        Next
    End Function

    ''' <summary>
    ''' Same joining rule as CSV, but with a tab as separator.
    ''' </summary>
    Function TSV(ByVal ParamArray Text() As String) As String
        Dim Text1 As String

        TSV = ""
        For Each Text1 In Text
            TSV = TSV & IIf(TSV <> "", vbTab, "") & Text1
        Next
    End Function


    <DebuggerStepThrough()> _
    Public Sub Swap(ByRef Data1 As Integer, ByRef Data2 As Integer)
        Dim Temp As Integer

        Temp = Data2
        Data2 = Data1
        Data1 = Temp
    End Sub

    <DebuggerStepThrough()> _
    Public Sub Swap(ByRef Data1 As Double, ByRef Data2 As Double)
        Dim Temp As Double

        Temp = Data2
        Data2 = Data1
        Data1 = Temp
    End Sub

    <DebuggerStepThrough()> _
    Public Sub Swap(ByRef Data1 As String, ByRef Data2 As String)
        Dim Temp As String

        Temp = Data2
        Data2 = Data1
        Data1 = Temp
    End Sub

    <DebuggerStepThrough()> _
    Public Sub Swap(ByRef Data1 As Object, ByRef Data2 As Object)
        Dim Temp As Object

        Temp = Data2
        Data2 = Data1
        Data1 = Temp
    End Sub

    <DebuggerStepThrough()> _
    Public Sub Sort(ByRef Data1 As Integer, ByRef Data2 As Integer)
        If Data1 > Data2 Then Call Swap(Data1, Data2)
    End Sub

    <DebuggerStepThrough()> _
    Public Sub Sort(ByRef Data1 As Double, ByRef Data2 As Double)
        If Data1 > Data2 Then Call Swap(Data1, Data2)
    End Sub

    <DebuggerStepThrough()> _
    Public Sub Sort(ByRef Data1 As String, ByRef Data2 As String)
        ' Compares by the numeric value from Val, not by text, so "10" sorts after "9"; text with
        ' no leading number counts as 0.
        If Val(Data1) > Val(Data2) Then Call Swap(Data1, Data2)
    End Sub

    <DebuggerStepThrough()> _
    Public Sub Sort(ByRef Data1 As Object, ByRef Data2 As Object)
        ' Leaves both untouched when either is Nothing; otherwise compares with late-bound >, so
        ' the values must be comparable at run time.
        If IsNothing(Data1) Or IsNothing(Data2) Then
        ElseIf Data1 > Data2 Then
            Call Swap(Data1, Data2)
        End If
    End Sub

    <DebuggerStepThrough()> _
    Public Function isRange(ByVal Data1 As Double, ByVal Data As Double, ByVal Data2 As Double) As Boolean
        Return RangeCheck(Data1, Data, Data2) = 0
    End Function

    <DebuggerStepThrough()> _
    Public Function RangeCheck(ByVal Data1 As Double, ByVal Data As Double, ByVal Data2 As Double) As Integer
        Call Sort(Data1, Data2)

        If Data < Data1 Then
            Return -1
        ElseIf Data2 < Data Then
            Return +1
        Else
            Return 0
        End If
    End Function

    <DebuggerStepThrough()> _
    Public Function RangeLimit(ByVal Data1 As Double, ByVal Data As Double, ByVal Data2 As Double) As Double
        Call Sort(Data1, Data2)

        If Data < Data1 Then
            Return Data1
        ElseIf Data2 < Data Then
            Return Data2
        Else
            Return Data
        End If
    End Function

    <DebuggerStepThrough()> _
    Public Function RadToDeg(ByVal Rad As Double) As Double
        Return Rad * 180 / Math.PI
    End Function

    <DebuggerStepThrough()> _
    Public Function DegToRad(ByVal Deg As Double) As Double
        Return Deg * Math.PI / 180
    End Function

    <DebuggerStepThrough()> _
    Public Function CalcLine(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal px As Double) As Double
        If x1 = x2 Then
            Return (y1 + y2) / 2
        Else
            Return (y2 - y1) * (px - x1) / (x2 - x1) + y1
        End If
    End Function

    <DebuggerStepThrough()> _
    Public Function NowSecond(ByVal [Date] As Date) As Integer
        Return CInt(Now.Subtract([Date]).TotalSeconds)
    End Function


    ''' <summary>
    ''' Replaces the contents of Data2 with the items of Data1, in order, as a shallow copy; nothing
    ''' happens when Data2 is Nothing.
    ''' </summary>
    Public Sub CopyList(Of T)(ByVal Data1 As List(Of T), ByVal Data2 As List(Of T))
        Dim Item As T

        If IsNothing(Data2) Then
        Else
            Data2.Clear()
            For Each Item In Data1
                Data2.Add(Item)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Each item is late-bound to a Clone method, so every element's type must provide one; the new
    ''' list holds those clones in the original order.
    ''' </summary>
    Public Function CloneList(Of T)(ByVal List As List(Of T)) As List(Of T)
        Dim Result As New List(Of T)
        Dim Obj As Object

        For Each Obj In List
            Result.Add(Obj.Clone)
        Next

        Return Result
    End Function

    ''' <summary>
    ''' Log-style list: once it holds more than Count items, each call drops only the oldest before
    ''' adding, so it settles at Count + 1 entries. Selecting the last item keeps the newest line in
    ''' view.
    ''' </summary>
    Public Sub ListTerminal(ByVal ListBox As ListBox, ByVal Text As String, ByVal Count As Integer)
        With ListBox
            With .Items
                If .Count > Count Then
                    .RemoveAt(0)
                End If

                .Add(Text)
            End With

            .SelectedIndex = .Items.Count - 1
        End With
    End Sub

    Function MakeDoubleQuote(ByVal Text As String) As String
        Return Chr(34) & Text & Chr(34)
    End Function

    ''' <summary>
    ''' Tries mCore.LoadXML with the path first; when that returns Nothing, a new instance is built
    ''' through the type's parameterless constructor.
    ''' </summary>
    <DebuggerStepThrough()> _
    Function NewObject(ByVal Type As Type, Optional ByVal Path As String = "") As Object
        NewObject = mCore.LoadXML(Path, Type)
        If isObject(NewObject) Then
        Else
            NewObject = Type.InvokeMember(Nothing, Reflection.BindingFlags.CreateInstance, Nothing, Nothing, Nothing)
        End If
    End Function

    <DebuggerStepThrough()> _
    Public Function NewTimer(Optional ByVal Time As Double = 1, Optional ByVal Start As Boolean = True) As Timer
        NewTimer = New Timer
        NewTimer.Interval = CInt(Time * 1000)
        NewTimer.Enabled = Start
    End Function

    Public Function ActiveFileName(ByVal Name As String) As String
        ' Concatenating with "" turns Nothing into an empty string before Replace is called.
        Name = Name & ""
        ' Each character that Windows forbids in file names becomes an underscore, so "a/b:c"
        ' gives "a_b_c"; surrounding spaces are then trimmed.
        Name = Name.Replace("\", "_")
        Name = Name.Replace("/", "_")
        Name = Name.Replace(":", "_")
        Name = Name.Replace("*", "_")
        Name = Name.Replace("?", "_")
        Name = Name.Replace(Chr(34), "_")
        Name = Name.Replace("<", "_")
        Name = Name.Replace(">", "_")
        Name = Name.Replace("|", "_")

        Return Trim(Name)
    End Function


    <DebuggerStepThrough()> _
    Public Function MsgX(ByVal Japan As String, Optional ByVal English As String = Nothing) As String
        If Application.CurrentCulture.Name = "ja-JP" Or IsNothing(English) Then
            Return Japan
        End If

        Return English
    End Function

    <DebuggerStepThrough()> _
    Public Function MsgZ(ByVal Japan As String) As String
        Return Japan
    End Function


    <DebuggerStepThrough()> _
    Function ListCount(ByVal List As Object) As Integer
        If isObject(List) Then
            Return List.count
        End If
    End Function

    Sub CreateDirectory(ByVal Path As String, Optional ByVal Delete As Boolean = False)
        ' An existing folder is wiped first only when Delete is True; CreateDirectory then makes
        ' the folder and any missing parents, and does nothing if it already exists.
        If Directory.Exists(Path) And Delete Then
            Call DeleteDirectory(Path)
        End If

        Call Directory.CreateDirectory(Path)
    End Sub

    Sub DeleteDirectory(ByVal Path As String)
        ' Recurses into subfolders before the recursive Directory.Delete of the folder itself; a
        ' missing path is ignored.
        Dim Str As String
        Dim List() As String

        If Directory.Exists(Path) Then
            List = Directory.GetDirectories(Path)
            For Each Str In List
                Call DeleteDirectory(Str)
            Next

            Call Directory.Delete(Path, True)
        End If
    End Sub

    Public Function NowDate() As String
        Return Format(Now, DateTimeStyle)
    End Function


    ''' <summary>
    ''' Waits while keeping the UI responsive. Time in seconds becomes ticks, where 1 second =
    ''' 1000*10*1000 = 10,000,000 ticks, and Max keeps at least one tick. Messages are pumped every
    ''' 10 ms. A Time of 0 pumps messages only once.
    ''' </summary>
    Sub DoSleep(Optional ByVal Time As Double = 1)
        Dim Date1 As Date

        If Time = 0 Then
            Application.DoEvents()
        Else
            Date1 = Now
            Time = Math.Max(1, Time * 1000 * 10 * 1000)

            While Now.Subtract(Date1).Ticks < Time
                Application.DoEvents()
                System.Threading.Thread.Sleep(10)
            End While
        End If
    End Sub

    ''' <summary>
    ''' Blocks the calling thread for Time seconds without pumping messages, unlike DoSleep.
    ''' </summary>
    Sub Sleep(Optional ByVal Time As Double = 1)
        System.Threading.Thread.Sleep(CInt(Time * 1000))
    End Sub


    ''' <summary>
    ''' Joins the arguments with commas, following CSV's rule on leading empty items, and writes
    ''' them to the debug output.
    ''' </summary>
    Public Sub DebugPrint(ByVal ParamArray Text() As String)
        Debug.WriteLine(CSV(Text))
    End Sub

    ''' <summary>
    ''' The separator check looks at the built length, so leading empty strings add no separator:
    ''' ["", "a"] gives "a".
    ''' </summary>
    Public Function ListToText(ByVal List As List(Of String), Optional ByVal Sep As String = ",") As String
        Dim SB As New StringBuilder
        Dim Str As String

        For Each Str In List
            SB.Append(IIf(SB.Length <> 0, Sep, "") & Str)
        Next

        Return SB.ToString
    End Function

    ''' <summary>
    ''' Splits with the Visual Basic Split function and copies the pieces into a new list; adjacent
    ''' separators yield empty entries.
    ''' </summary>
    Public Function TextToList(ByVal Text As String, Optional ByVal Sep As String = ",") As List(Of String)
        Dim Array() As String = Split(Text, Sep)
        Dim Result As New List(Of String)
        Dim List As String

        For Each List In Array
            Result.Add(List)
        Next

        Return Result
    End Function

    ''' <summary>
    ''' Byte length of the text when encoded with code page 932, so characters taking two bytes
    ''' count twice; Nothing counts as 0.
    ''' </summary>
    Public Function AnsiLength(ByVal Text As String) As Integer
        Return Encoding.GetEncoding(932).GetBytes(Text & "").Length
    End Function


    ''' <summary>
    ''' Wraps Interaction.MsgBox with a default title of "Message"; calls to MsgBox inside this
    ''' project resolve to this wrapper.
    ''' </summary>
    Public Function MsgBox(ByVal Text As String, Optional ByVal Mode As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal Title As String = "Message") As MsgBoxResult
        Return Interaction.MsgBox(Text, Mode, Title)
    End Function

    Public Function isShiftKey() As Boolean
        ' True while Shift is held, whatever other modifiers are down; the Control and Alt checks
        ' below work the same way.
        Return (Control.ModifierKeys And Keys.Shift) = Keys.Shift
    End Function

    Public Function isControlKey() As Boolean
        Return (Control.ModifierKeys And Keys.Control) = Keys.Control
    End Function

    Public Function isAltKey() As Boolean
        Return (Control.ModifierKeys And Keys.Alt) = Keys.Alt
    End Function


    Public Sub SetClipboardText(ByVal Text As String)
        ' The clipboard is cleared first, so empty text leaves it empty instead of being passed to
        ' SetText.
        With My.Computer.Clipboard
            .Clear()
            If Text <> "" Then .SetText(Text)
        End With
    End Sub


    Public Sub Profiler(Optional ByVal Name As String = "")
        If Name = "" Then
            ProfilerDate = Now
        Else
            ' Elapsed milliseconds are measured from the last call with no name; named calls do
            ' not reset the start, so successive named calls show cumulative times.
            Trace.WriteLine(CSV(Name, Now.Subtract(ProfilerDate).TotalMilliseconds))
        End If
    End Sub


    ''' <summary>
    ''' Returns the current directory before switching to Path; pass that return value to EndDll
    ''' afterwards to restore it.
    ''' </summary>
    Public Function StartDll(ByVal Path As String) As String
        StartDll = Directory.GetCurrentDirectory
        Directory.SetCurrentDirectory(Path)
    End Function

    Public Sub EndDll(ByVal Path As String)
        Directory.SetCurrentDirectory(Path)
    End Sub


    Public Function GetIniFileValue(ByVal Name As String, ByVal Key As String, ByVal Path As String, Optional ByVal Data As String = "") As String
        ' Key goes to the INI section and Name to the entry. Data is returned when the entry is
        ' missing. The 1000-character buffer caps the length of a value that can be read back.
        Dim Data1 As New StringBuilder(1000)

        Call GetPrivateProfileString(Key, Name, Data, Data1, Data1.Capacity, Path)
        Return Data1.ToString
    End Function

    Public Sub SetIniFileValue(ByVal Name As String, ByVal Key As String, ByVal Path As String, ByVal value As String)
        ' The folder of the INI file is created first so that the write has a place to land.
        Call Directory.CreateDirectory(IO.Path.GetDirectoryName(Path))
        Call WritePrivateProfileString(Key, Name, value, Path)
    End Sub


    <DebuggerStepThrough()> _
    Function ProgramPath(Optional ByVal Name As String = "") As String
        ' An entry ProgramPath under [Debug] in debug.ini in the backup folder overrides the
        ' location. Otherwise the root is the parent of the executable's folder:
        ' X:\a\b\c\bin\app.exe gives X:\a\b\c.
        Dim Path As String = GetIniFileValue("ProgramPath", "Debug", BackupPath("debug.ini"))

        If Path <> "" Then
            Return System.IO.Path.Combine(Path, Name)
        End If

        Return System.IO.Path.Combine(System.IO.Path.GetDirectoryName(System.IO.Path.GetDirectoryName(Application.ExecutablePath)), Name)
    End Function

    <DebuggerStepThrough()> _
    Function BinPath(Optional ByVal Name As String = "") As String
        ' Folder that holds the executable itself, joined with Name.
        Return System.IO.Path.Combine(System.IO.Path.GetDirectoryName(Application.ExecutablePath), Name)
    End Function

    <DebuggerStepThrough()> _
    Function SystemPath(Optional ByVal Name As String = "") As String
        ' This and the helpers below each name one subfolder of ProgramPath, joined with Name.
        Return System.IO.Path.Combine(ProgramPath("System"), Name)
    End Function


    <DebuggerStepThrough()> _
    Function CustomPath(Optional ByVal Name As String = "") As String
        Return System.IO.Path.Combine(ProgramPath("Custom"), Name)
    End Function

    <DebuggerStepThrough()> _
    Function MachinePath(Optional ByVal Name As String = "") As String
        Return System.IO.Path.Combine(ProgramPath("Machine"), Name)
    End Function

    <DebuggerStepThrough()> _
    Function UserPath(Optional ByVal Name As String = "") As String
        Return System.IO.Path.Combine(ProgramPath("User"), Name)
    End Function


    <DebuggerStepThrough()> _
    Function RecipePath(Optional ByVal Name As String = "") As String
        Return System.IO.Path.Combine(ProgramPath("Recipe"), Name)
    End Function

    <DebuggerStepThrough()> _
    Function DatabasePath(Optional ByVal Name As String = "") As String
        Return System.IO.Path.Combine(ProgramPath("Database"), Name)
    End Function

    <DebuggerStepThrough()> _
    Function ManualPath(Optional ByVal Name As String = "") As String
        Return System.IO.Path.Combine(ProgramPath("Manual"), Name)
    End Function

    <DebuggerStepThrough()> _
    Function WorkPath(Optional ByVal Name As String = "") As String
        Return System.IO.Path.Combine(ProgramPath("Work"), Name)
    End Function


    <DebuggerStepThrough()> _
    Function BackupPath(Optional ByVal Name As String = "") As String
        ' This goes four levels up from the executable, so X:\a\b\c\bin\app.exe gives
        ' X:\a\RalvinorBackup\Name.
        Dim Path As String = System.IO.Path.GetDirectoryName(System.IO.Path.GetDirectoryName(System.IO.Path.GetDirectoryName(System.IO.Path.GetDirectoryName(Application.ExecutablePath))))

        Return System.IO.Path.Combine(Path & "\" & BackupName, Name)
    End Function


    Public Function GetSystemValue(ByVal Name As String, Optional ByVal Value As String = "") As String
        Dim Result As String
        ' The dotted name is split into category, section and entry. Two parts mean Section.Name
        ' under category System. Three parts mean Category.Section.Name. With four or five parts,
        ' the parts after the section are joined back into the entry name. One part, or more than
        ' five, matches no case, so the whole string is used as the entry under [System] in
        ' System.ini.
        Dim Data() As String = Split(Name, ".")
        Dim Category, Section, Key As String

        Category = "System"
        Section = "System"

        Select Case Data.Count - 2
            Case 0
                Section = Data(0)
                Name = Data(1)

            Case 1
                Category = Data(0)
                Section = Data(1)
                Name = Data(2)

            Case 2
                Category = Data(0)
                Section = Data(1)
                Name = Data(2) & "." & Data(3)

            Case 3
                Category = Data(0)
                Section = Data(1)
                Name = Data(2) & "." & Data(3) & "." & Data(4)
        End Select


        ' Sentinel default returned by the reader when an entry is absent, so a stored empty
        ' string still counts as found and ends the search.
        Key = "!-!"

        '標準
        '=============================================================================================================
        Result = GetIniFileValue(Name, Section, Basic.BackupPath(Category & ".ini"), Key)
        ' The first file holding the entry wins, in this order: backup, System\Store.ini, User,
        ' Custom, Machine, System, then Work; only when none holds it is Value returned.
        If Result <> Key Then Return Result

        Result = GetIniFileValue(Name, Section, Basic.SystemPath("Store.ini"), Key)
        If Result <> Key Then Return Result

        Result = GetIniFileValue(Name, Section, Basic.UserPath(Category & ".ini"), Key)
        If Result <> Key Then Return Result

        Result = GetIniFileValue(Name, Section, Basic.CustomPath(Category & ".ini"), Key)
        If Result <> Key Then Return Result

        Result = GetIniFileValue(Name, Section, Basic.MachinePath(Category & ".ini"), Key)
        If Result <> Key Then Return Result

        Result = GetIniFileValue(Name, Section, Basic.SystemPath(Category & ".ini"), Key)
        If Result <> Key Then Return Result

        Result = GetIniFileValue(Name, Section, Basic.WorkPath(Category & ".ini"), Key)
        If Result <> Key Then Return Result

        Return Value
    End Function

    Public Sub SetSystemValue(ByVal Name As String, ByVal Value As String, Optional ByVal Work As Boolean = False)
        Dim Data() As String = Split(Name, ".")
        Dim Category As String = "System"
        Dim Section As String
        Dim Count As Integer = Data.Count - 2

        Section = "System"
        ' Names of up to five parts are split here, as in GetSystemValue.
        Select Case Count
            Case 0
                Section = Data(0)
                Name = Data(1)

            Case 1
                Category = Data(0)
                Section = Data(1)
                Name = Data(2)

            Case 2
                Category = Data(0)
                Section = Data(1)
                Name = Data(2) & "." & Data(3)

            Case 3
                Category = Data(0)
                Section = Data(1)
                Name = Data(2) & "." & Data(3) & "." & Data(4)
        End Select

        ' Without Work the value goes to System\Store.ini, which GetSystemValue reads second, so
        ' it overrides every file but the backup copy. With Work it goes to the Work folder's file
        ' for the category.
        If Work = False Then
            Call SetIniFileValue(Name, Section, Basic.SystemPath("Store.ini"), Value)
        Else
            Call SetIniFileValue(Name, Section, Basic.WorkPath(Category & ".ini"), Value)
        End If
    End Sub


    ''' <summary>
    ''' Returns the first existing file found in the backup, User, Custom, Machine and System
    ''' folders and then under Common2.ImagePath; when none exists, Name is returned unchanged.
    ''' </summary>
    Public Function GetSystemPath(ByVal Name As String) As String
        Dim Path As String

        Path = Basic.BackupPath(Name)
        If File.Exists(Path) Then Return Path

        Path = Basic.UserPath(Name)
        If File.Exists(Path) Then Return Path

        Path = Basic.CustomPath(Name)
        If File.Exists(Path) Then Return Path

        Path = Basic.MachinePath(Name)
        If File.Exists(Path) Then Return Path

        Path = Basic.SystemPath(Name)
        If File.Exists(Path) Then Return Path

        Path = ValraBex.Common2.ImagePath(Name)
        If File.Exists(Path) Then Return Path

        Return Name
    End Function

    ''' <summary>
    ''' The key becomes "Work.&lt;Key&gt;.&lt;Name&gt;", so the value lives in section Key of the
    ''' Work category's INI files. An empty or Nothing Name turns off recall and simply returns
    ''' Value.
    ''' </summary>
    Public Function GetWorkValue(ByVal Key As String, ByVal Name As String, ByVal Value As String) As String
        If Name <> "" Then
            Return Basic.GetSystemValue("Work" & "." & Key & "." & Name, Value)
        Else
            Return Value
        End If
    End Function

    ''' <summary>
    ''' Writes with Work set, so the value lands in the Work folder's Work.ini; an empty or Nothing
    ''' Name stores nothing.
    ''' </summary>
    Public Sub SetWorkValue(ByVal Key As String, ByVal Name As String, ByVal Value As String)
        If Name <> "" Then
            Basic.SetSystemValue("Work" & "." & Key & "." & Name, Value, True)
        End If
    End Sub


    Public Function OpenDialog(ByVal Path As String, Optional ByVal Name As String = Nothing, Optional ByVal Filter As String = "", Optional ByVal Title As String = Nothing) As String
        Dim Path1 As String

        ' The remembered file is used only when its folder still exists; otherwise the Path passed
        ' in is kept.
        Path1 = GetWorkValue("OpenDialog", Name, Path)
        If Directory.Exists(IO.Path.GetDirectoryName(Path1)) Then
            Path = Path1
        End If

        With New OpenFileDialog
            .InitialDirectory = IO.Path.GetDirectoryName(Path)
            .FileName = "*" & IO.Path.GetExtension(Path)

            If isObject(Title) Then
                .Title = Title
            End If

            If Filter <> "" Then
                ' Each comma-separated extension is expected with its leading dot: ".csv,.txt"
                ' becomes "*.csv|*.csv|*.txt|*.txt", one pattern per pair.
                Dim Array() As String = Split(Filter, ",")
                Dim str As String

                Filter = ""
                For Each str In Array
                    If Filter <> "" Then Filter += "|"
                    Filter += "*" & str & "|*" & str
                Next

                .Filter = Filter
            Else
                .Filter = "*" & IO.Path.GetExtension(Path) & "|*" & IO.Path.GetExtension(Path)
            End If


            If .ShowDialog = DialogResult.OK Then
                ' The chosen file is remembered under Name for the next call; a cancelled dialog
                ' returns an empty string.
                Call SetWorkValue("OpenDialog", Name, .FileName)
                Return .FileName
            End If
        End With

        Return ""
    End Function


    Public Function SaveDialog(ByVal Path As String, Optional ByVal Name As String = Nothing) As String
        ' The extension of the Path passed in is forced onto the remembered path and onto the
        ' user's choice, so the result always carries it.
        Dim Path1 As String = IO.Path.GetExtension(Path), Path2 As String

        Path2 = GetWorkValue("SaveDialog", Name, Path)
        If Directory.Exists(IO.Path.GetDirectoryName(Path2)) Then
            Path = Path2
        End If

        Path = IO.Path.ChangeExtension(Path, Path1)
        ' The starting folder is created so that the dialog can open in it even on first use.
        Call CreateDirectory(IO.Path.GetDirectoryName(Path), False)

        With New SaveFileDialog
            .InitialDirectory = IO.Path.GetDirectoryName(Path)
            .FileName = IO.Path.GetFileName(Path)
            .Filter = "*" & Path1 & "|*" & Path1

            If .ShowDialog = DialogResult.OK Then
                Path = .FileName
                Path = IO.Path.ChangeExtension(Path, Path1)
                Path = IO.Path.ChangeExtension(.FileName, Path1)
                Call SetWorkValue("SaveDialog", Name, Path)

                Return Path
            End If
        End With

        Return ""
    End Function


    Public Function ShowFolderDialog(ByVal Path As String) As String
        With New FolderBrowserDialog
            .SelectedPath = Path

            If .ShowDialog = DialogResult.OK Then
                Return .SelectedPath
            End If
        End With

        ' Unlike the file dialogs, a cancelled folder dialog returns Nothing, not an empty string.
        Return Nothing
    End Function


    Public Function GetMember(ByVal Data As Object, ByVal Name As String) As Object
        ' Looks up a public instance field by exact name; properties are not found, and a missing
        ' field makes GetField return Nothing, so the call throws.
        Return Data.GetType.GetField(Name).GetValue(Data)
    End Function

    Public Sub SetMember(ByVal Data As Object, ByVal Name As String, ByVal Value As Object)
        Data.GetType.GetField(Name).SetValue(Data, Value)
    End Sub

    Public Function InputBox2(ByVal Text As String, ByVal Title As String, Optional ByVal Name As String = Nothing) As String
        ' The Using block disposes the form on every path. The preset text is replaced by the
        ' value remembered under Name, and an accepted entry is stored again. Cancel returns
        ' Nothing.
        Using Form1 As New InputBoxForm

        Form1.Text = Title
        Text = GetWorkValue("InputBox", Name, Text)

        Form1.txtText.Text = Text
        If Form1.ShowDialog = DialogResult.OK Then
            Text = Form1.txtText.Text
            Call SetWorkValue("InputBox", Name, Text)
            Return Text
        End If
        End Using

        Return Nothing
    End Function

    Public Function InputText(ByVal Text As String) As String
        Return Basic.InputBox2(Text, Resource.msg.InputText, Nothing)
    End Function

    Public Function InputElement(ByVal Text As String) As String
        Using Form1 As New InputElementForm
        Dim Left As Integer
        Dim Index As Integer

        Form1.SingleMode = True
        Form1.cmdClear.Visible = False
        ' The client width is set to 582, and OK and Cancel move by the difference from the old
        ' width so they keep their distance from the right edge. For example, a width of 700 moves
        ' each button 118 to the left.
        Left = 582
        Form1.cmdOK.Left += Left - Form1.ClientSize.Width
        Form1.cmdCancel.Left += Left - Form1.ClientSize.Width
        Form1.ClientSize = New Size(Left, Form1.ClientSize.Height)

        Form1.Text = Resource.msg.InputElement
        Form1.Table.NewButton()
        ' Pre-selects the element named by Text. On OK the lowest selected index in table order is
        ' returned by name, and Nothing is returned if none is selected or the dialog is
        ' cancelled.
        Form1.Table(mAtom.AtomIndex(Text)) = True
        If Form1.ShowDialog = DialogResult.OK Then
            For Index = 0 To mAtom.AtomMax - 1
                If Form1.Table(Index) = True Then
                    Return mAtom.AtomBase(Index).Name
                End If
            Next
        End If
        End Using

        Return Nothing
    End Function

    Public Function InputMultiElement(ByVal Text As String) As String
        Using Form1 As New InputElementForm
        Dim Array() As String
        Dim Left As Integer
        Dim Str As String
        Dim Index As Integer

        Form1.Text = Resource.msg.InputMultiElement
        Left = 582
        Form1.cmdOK.Left += Left - Form1.ClientSize.Width
        Form1.cmdCancel.Left += Left - Form1.ClientSize.Width
        Form1.ClientSize = New Size(Left, Form1.ClientSize.Height)

        Form1.Table.NewButton()
        Array = Split(Text, ",")
        ' Every name in the comma list is pre-selected. The result lists the selected names in
        ' table order, not input order, and starts without a comma because of CSV's empty-start
        ' rule.
        For Each Str In Array
            Form1.Table(mAtom.AtomIndex(Str)) = True
        Next

        If Form1.ShowDialog = DialogResult.OK Then
            Text = ""
            For Index = 0 To mAtom.AtomMax - 1
                If Form1.Table(Index) = True Then
                    Text = CSV(Text, mAtom.AtomBase(Index).Name)
                End If
            Next

            Return Text
        End If
        End Using

        Return Nothing
    End Function

    Public Function InputOrderElement(ByVal Text As String) As String
        Using Form1 As New InputElementForm
        Dim Array() As String
        Dim Str As String
        Dim Index As Integer

        Form1.Text = Resource.msg.InputOrderElement
        Form1.Table.NewButton()
        Array = Split(Text, ",")
        For Each Str In Array
            ' Names are marked in the table and also listed in their given order. The result
            ' follows the final list order and skips blank rows, including the empty row added and
            ' selected at the end.
            Form1.Table(mAtom.AtomIndex(Str)) = True
            Form1.List.Items.Add(Str)
        Next

        Form1.List.Items.Add("")
        Form1.List.SelectedIndex = Form1.List.Items.Count - 1

        If Form1.ShowDialog = DialogResult.OK Then
            Text = ""
            For Index = 0 To Form1.List.Items.Count - 1
                If Form1.List.Items(Index) <> "" Then Text = CSV(Text, Form1.List.Items(Index))
            Next

            Return Text
        End If
        End Using

        Return Nothing
    End Function
End Module
