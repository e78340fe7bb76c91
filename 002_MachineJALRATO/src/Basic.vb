' Shared helpers for a Windows Forms program: value ordering and clamping, path building under the
' program folder, INI-file settings lookup, file dialogs that remember their last location, XML
' save, load and clone, and a small debug console. Every folder helper builds on ProgramPath,
' which takes an override from debug.ini under BackupPath and otherwise uses the parent of the
' executable's folder. GetSystemValue and SetSystemValue split a dotted name into file, section
' and entry and go through the INI wrappers. The dialogs use GetWorkValue and SetWorkValue to
' remember their last path in Work.ini under the work folder. DebugPrint builds its console window
' on first use, and Profiler must be called once with no name before named calls report elapsed
' milliseconds.
Imports System.Drawing
Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Imports System.Xml.Serialization

''' <summary>
''' Module members are shared program-wide; ListConsole, FormConsole and ProfilerDate keep the state
''' that DebugPrint and Profiler need between calls.
''' </summary>
Public Module Basic
    ''' <summary>
    ''' Compact timestamp with no separators, suited to file names; DateTimeStyle is the display
    ''' form that NowDate uses.
    ''' </summary>
    Public Const DateTimeFormat As String = "yyyyMMdd_HHmmss"
    Public Const DateTimeStyle As String = "yyyy/MM/dd HH:mm:ss"
    ''' <summary>
    ''' Created when the module loads and placed inside FormConsole by the first DebugPrint call.
    ''' </summary>
    Public ListConsole As New ListBox
    Public FormConsole As Form
    Public ProfilerDate As Date
    Public msg As New cMessageBAS
    Public Const BackupName = "RalvinorBackup"

    'INIファイルへの保存
    Private Declare Auto Function WritePrivateProfileString Lib "KERNEL32.DLL" _
     (ByVal lpAppName As String, ByVal lpKeyName As String, _
     ByVal lpString As String, ByVal lpFileName As String) As Int32

    'INIファイルからの取得
    Private Declare Auto Function GetPrivateProfileString Lib "KERNEL32.DLL" _
     (ByVal lpAppName As String, ByVal lpKeyName As String, _
     ByVal lpDefault As String, _
     ByVal lpReturnedString As System.Text.StringBuilder, _
     ByVal nSize As Int32, ByVal lpFileName As String) As Int32

    <DebuggerStepThrough()>
    Public Function isObject(ByVal [Object] As Object) As Boolean
        Return Not isNothing([Object])
    End Function

    <DebuggerStepThrough()>
    Public Function isNothing(ByVal [Object] As Object) As Boolean
        Return [Object] Is Nothing
    End Function

    '文字列をカンマでつなぐ
    <DebuggerStepThrough()>
    Public Function CSV(ByVal ParamArray Text() As String) As String
        ' The separator test looks at the text built so far, so leading empty pieces add no
        ' commas: CSV("", "a") gives "a", not ",a".
        CSV = ""
        For Each Data In Text
            CSV &= IIf(CSV <> "", ",", "") & Data
        Next
    End Function

    '文字列をタブでつなぐ
    Public Function TSV(ByVal ParamArray Text() As String) As String
        ' Joins like CSV but with a tab, including the skipped separator after leading empty
        ' pieces.
        TSV = ""
        For Each Data In Text
            TSV &= IIf(TSV <> "", vbTab, "") & Data
        Next
    End Function

    '順序
    '値のスワップ
    <DebuggerStepThrough()>
    Public Sub Swap(ByRef Data1 As Integer, ByRef Data2 As Integer)
        Dim Data As Integer = Data2
        Data2 = Data1
        Data1 = Data
    End Sub

    <DebuggerStepThrough()>
    Public Sub Swap(ByRef Data1 As Double, ByRef Data2 As Double)
        Dim Data As Double = Data2
        Data2 = Data1
        Data1 = Data
    End Sub

    <DebuggerStepThrough()>
    Public Sub Swap(ByRef Data1 As String, ByRef Data2 As String)
        Dim Data As String = Data2
        Data2 = Data1
        Data1 = Data
    End Sub

    <DebuggerStepThrough()>
    Public Sub Swap(ByRef Data1 As Object, ByRef Data2 As Object)
        Dim Data As Object = Data2
        Data2 = Data1
        Data1 = Data
    End Sub

    '小さい順に並び変える
    <DebuggerStepThrough()>
    Public Sub Sort(ByRef Data1 As Integer, ByRef Data2 As Integer)
        If Data1 > Data2 Then
            Swap(Data1, Data2)
        End If
    End Sub

    <DebuggerStepThrough()>
    Public Sub Sort(ByRef Data1 As Double, ByRef Data2 As Double)
        If Data1 > Data2 Then
            Swap(Data1, Data2)
        End If
    End Sub

    <DebuggerStepThrough()>
    Public Sub Sort(ByRef Data1 As String, ByRef Data2 As String)
        ' Strings are ordered by their numeric value through Val, not alphabetically: "10" and "9"
        ' compare as 10 > 9 and come back as "9", "10"; text with no leading number counts as 0.
        If Val(Data1) > Val(Data2) Then
            Swap(Data1, Data2)
        End If
    End Sub

    <DebuggerStepThrough()>
    Public Sub Sort(ByRef Data1 As Object, ByRef Data2 As Object)
        ' Returns without reordering if either value is Nothing; otherwise the comparison happens
        ' at run time on whatever the two values support.
        If isNothing(Data1) Or isNothing(Data2) Then Exit Sub
        If Data1 > Data2 Then
            Swap(Data1, Data2)
        End If
    End Sub

    '範囲
    'データが範囲より大きいか小さいか(１：範囲より大きい，０：範囲内，－１：範囲より小さい)
    <DebuggerStepThrough()>
    Public Function isRange(ByVal Data1 As Double, ByVal Data As Double, ByVal Data2 As Double) As Boolean
        ' Bounds may be given in either order, and the ends count as inside: isRange(5, 5, 1)
        ' sorts the bounds to 1..5 and returns True.
        Return RangeCheck(Data1, Data, Data2) = 0
    End Function

    'RangeCheck の結果
    Public Const DwMin As Integer = -1
    Public Const DwMax As Integer = 1
    <DebuggerStepThrough()>
    Public Function RangeCheck(ByVal Data1 As Double, ByVal Data As Double, ByVal Data2 As Double) As Integer
        ' Data1 and Data2 are ByVal, so sorting them here leaves the caller's values alone. When
        ' Data lies within the bounds neither branch runs and the function returns its default 0,
        ' matching the constants DwMin and DwMax for the other two cases.
        Sort(Data1, Data2)
        If Data < Data1 Then
            RangeCheck = -1
        ElseIf Data2 < Data Then
            RangeCheck = 1
        End If
    End Function

    '範囲に収まるようにするデータ補正
    <DebuggerStepThrough()>
    Public Function RangeLimit(ByVal Data1 As Double, ByVal Data As Double, ByVal Data2 As Double) As Double
        ' Clamps Data into the bounds: RangeLimit(10, 12, 0) sorts the bounds to 0..10 and returns
        ' 10; RangeLimit(0, -3, 10) returns 0.
        Sort(Data1, Data2)
        If Data < Data1 Then
            Return Data1
        ElseIf Data2 < Data Then
            Return Data2
        Else
            Return Data
        End If
    End Function

    '角度の計算
    'ラジアンから角度へ変換
    <DebuggerStepThrough()>
    Public Function RadToDeg(ByVal Rad As Double) As Double
        ' For example, π/2 gives 90.
        Return Rad * 180 / Math.PI
    End Function
    '角度からラジアンへの変換
    <DebuggerStepThrough()>
    Public Function DegToRad(ByVal Deg As Double) As Double
        Return Deg * Math.PI / 180
    End Function

    '一次補完
    <DebuggerStepThrough()>
    Public Function CalcLine(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal px As Double) As Double
        ' With equal x values the slope would divide by zero, so the mean of the two y values is
        ' returned whatever px is.
        If x1 = x2 Then Return (y1 + y2) / 2
        ' Straight line through (x1, y1) and (x2, y2), extrapolating when px lies outside them:
        ' (0, 10), (10, 30), px = 2.5 gives 20 × 2.5 / 10 + 10 = 15.
        Return (y2 - y1) * (px - x1) / (x2 - x1) + y1
    End Function

    '指定時刻からの経過時間を秒で返す
    <DebuggerStepThrough()>
    Public Function NowSecond(ByVal [Date] As Date) As Integer
        ' TotalSeconds is a Double, and returning it as Integer rounds to a whole second; a date
        ' in the future gives a negative count.
        Return Now.Subtract([Date]).TotalSeconds
    End Function

    'すべての要素をコピーする
    Public Sub CopyList(Of T)(ByVal Data1 As List(Of T), ByVal Data2 As List(Of T))
        ' Data2 is emptied and refilled, so the caller's list object keeps its identity and holds
        ' the same item references as Data1. A Nothing target is ignored, and passing the same
        ' list for both leaves it empty.
        If isNothing(Data2) Then Exit Sub
        Data2.Clear()
        For Each Data In Data1
            Data2.Add(Data)
        Next
    End Sub

    'すべての要素をコピーする
    'List(Of [継承]) IList(Of [継承])
    Public Function CloneList(Of T)(ByVal List As List(Of T)) As List(Of T)
        CloneList = New List(Of T)
        Dim Data
        For Each Data In List
            ' Clone is called at run time through the untyped Data variable, so each element must
            ' have a public Clone method; the new list holds those clones, not the originals.
            CloneList.Add(Data.Clone())
        Next
    End Function

    'リストボックスの先頭を削除して要素を追加
    Public Sub ListTerminal(ByVal ListBox As ListBox, ByVal Text As String, Optional ByVal Count As Integer = 1000)
        With ListBox
            With .Items
                ' Count is a cap: once more than Count items exist, one oldest item is dropped per
                ' add, so the box settles at Count + 1 entries.
                If .Count > Count Then .RemoveAt(0)
                .Add(Text)
            End With
            ' Selecting the last item scrolls the box so the newest line stays in view.
            .SelectedIndex = .Items.Count - 1
        End With
    End Sub

    'ダブルクオーテーションをつける
    Public Function MakeDoubleQuote(ByVal Text As String) As String
        Return """" & Text & """"
    End Function

    '新しいクラスを作成
    <DebuggerStepThrough()>
    Public Function NewObject(ByVal Type As Type, Optional ByVal Path As String = "") As Object
        ' When the XML file at Path exists, its contents are returned; otherwise, including the
        ' default empty Path, a new instance is created through the parameterless constructor by
        ' reflection.
        Dim Data As Object = LoadXML(Path, Type)
        If isObject(Data) Then Return Data
        Return Type.InvokeMember(Nothing, Reflection.BindingFlags.CreateInstance, Nothing, Nothing, Nothing)
    End Function

    '新しいタイマーを作成する
    <DebuggerStepThrough()>
    Public Function NewTimer(Optional ByVal Time As Double = 1, Optional ByVal Start As Boolean = True) As Timer
        NewTimer = New Timer
        ' Time is in seconds and Interval in milliseconds: the default 1 gives 1000; with Start
        ' True the timer is already running when it is returned.
        NewTimer.Interval = Time * 1000
        NewTimer.Enabled = Start
    End Function

    'ファイル名を作成
    Public Function ActiveFileName(ByVal Name As String) As String
        ' Appending an empty string turns Nothing into "" so the Replace calls below have a string
        ' to work on.
        Name &= ""
        ' Each character that Windows forbids in file names becomes an underscore, e.g. "A/B:C"
        ' becomes "A_B_C"; outer spaces are trimmed at the end.
        Name = Name.Replace("\", "_")
        Name = Name.Replace("/", "_")
        Name = Name.Replace(":", "_")
        Name = Name.Replace("*", "_")
        Name = Name.Replace("?", "_")
        Name = Name.Replace("""", "_")
        Name = Name.Replace("<", "_")
        Name = Name.Replace(">", "_")
        Name = Name.Replace("|", "_")
        Return Trim(Name)
    End Function

    <DebuggerStepThrough()>
    Public Function MsgX(ByVal Japan As String, Optional ByVal English As String = Nothing) As String
        ' The Japanese text is returned on a ja-JP culture or when no English text is given;
        ' otherwise the English text.
        If System.Windows.Forms.Application.CurrentCulture.Name = "ja-JP" Or isNothing(English) Then Return Japan
        Return English
    End Function

    <DebuggerStepThrough()>
    Public Function MsgZ(ByVal Japan As String) As String
        ' Returns the Japanese text unchanged, with no culture check.
        Return Japan
    End Function

    'リストの型を返す
    '   List Of       :   List(Of T)
    '   Array         :   T()
    '   ObjectCollection    :   Me.ListBox1.Items
    '   CheckedItemCollection   :   Me.CheckedListBox1.CheckedItems
    '   SelectedIndexCollection :   Me.ListBox1.SelectedItems
    '   ListViewItemCollection :    ListView1.SelectedItems
    '   ListViewSubItemCollection : ListView1.SelectedItems.Item(0).SubItems
    <DebuggerStepThrough()>
    Public Function ListCount(ByVal List As Object) As Integer
        If isObject(List) Then
            ' count is looked up at run time, so any object with a Count property works; for
            ' Nothing the function returns its default 0.
            ListCount = List.count
        Else
        End If
    End Function

    'ディレクトリの作成
    Public Sub CreateDirectory(ByVal Path As String, Optional ByVal Delete As Boolean = False)
        ' With Delete True an existing folder and all its contents are removed first, so the call
        ' ends with an empty folder; otherwise existing contents stay and the create call leaves
        ' an existing folder as it is.
        If Directory.Exists(Path) And Delete Then
            DeleteDirectory(Path)
        End If
        Directory.CreateDirectory(Path)
    End Sub

    '検索するディレクトリを削除する
    Public Sub DeleteDirectory(ByVal Path As String)
        If Directory.Exists(Path) Then
            ' Subfolders are removed depth first, then the recursive Directory.Delete removes the
            ' rest; a missing path is ignored.
            Dim SubDirectory As String() = Directory.GetDirectories(Path)
            For Each Dir As String In SubDirectory
                DeleteDirectory(Dir)
            Next
            Directory.Delete(Path, True)
        End If
    End Sub

    '現在の時間をフォーマットを変換して返す
    Public Function NowDate() As String
        Return Format(Now, DateTimeStyle)
    End Function

    Public Sub DoSleep(Optional ByVal Time As Double = 1)
        If Time = 0 Then
            Application.DoEvents()
        Else
            Dim DateStart As Date = Now
            ' Time is in seconds and is turned into ticks of 100 ns, so 1 second is 10,000,000
            ' ticks; the floor of one tick makes zero-or-less inputs end at once.
            Time = Math.Max(1, Time * 1000 * 10 * 1000)
            ' Pumps the message queue every 10 ms until the time has passed, so the window stays
            ' responsive while waiting, unlike Sleep; zero pumps the queue once and returns.
            Do While Now.Subtract(DateStart).Ticks < Time
                Application.DoEvents()
                Threading.Thread.Sleep(10)
            Loop
        End If
    End Sub

    Public Sub Sleep(Optional ByVal Time As Double = 1)
        ' Blocks the calling thread without pumping messages; 0.5 seconds becomes 500 ms.
        Threading.Thread.Sleep(Time * 1000)
    End Sub

    '文字の出力
    Public Sub DebugPrint(ByVal ParamArray Text() As String)
        ' The console form is built on the first call and reused afterwards; each call adds one
        ' comma-joined line, and ListTerminal keeps about 100 lines.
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

    'StringBuildes ToString
    Public Function ListToText(ByVal List As List(Of String), Optional ByVal Sep As String = ",") As String
        Dim Buffer As New StringBuilder
        For Each Data In List
            ' Like CSV, the separator is skipped while the buffer is still empty, so ["", "a"]
            ' gives "a"; ["a", "", "b"] gives "a,,b".
            Buffer.Append(IIf(Buffer.Length <> 0, Sep, "") & Data)
        Next
        Return Buffer.ToString
    End Function

    Public Function TextToList(ByVal Text As String, Optional ByVal Sep As String = ",") As List(Of String)
        ' Split keeps empty pieces, so "a,,b" gives three items with an empty middle one, and an
        ' empty Text gives one empty item.
        Dim Data() As String = Split(Text, Sep)
        Dim List As New List(Of String)
        For Each Buffer In Data
            List.Add(Buffer)
        Next
        Return List
    End Function

    Public Function AnsiLength(ByVal Text As String) As Integer
        ' Counts bytes under code page 932 rather than characters; appending "" makes Nothing
        ' count as 0.
        Return System.Text.Encoding.GetEncoding(932).GetBytes(Text & "").Length
    End Function

    'シフトキーが押されているか調べる
    Public Function isShiftKey() As Boolean
        ' Masking the current modifier state keeps the result right when other modifiers are held
        ' at the same time; the Ctrl and Alt checks below work the same way.
        Return ((System.Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Shift) = System.Windows.Forms.Keys.Shift)
    End Function

    'Ctrlキーが押されているか調べる
    Public Function isControlKey() As Boolean
        Return ((System.Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Control) = System.Windows.Forms.Keys.Control)
    End Function

    'Altキーが押されているか調べる
    Public Function isAltKey() As Boolean
        Return ((System.Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Alt) = System.Windows.Forms.Keys.Alt)
    End Function

    'クリップボードにコピー
    Public Sub SetClipboardText(ByVal Text As String)
        ' Clearing first means an empty Text leaves the clipboard empty instead of keeping its
        ' previous content.
        My.Computer.Clipboard.Clear()
        If Text <> "" Then
            My.Computer.Clipboard.SetText(Text)
        End If
    End Sub

    'プロファイラー
    Public Sub Profiler(Optional ByVal Name As String = "")
        ' A call with no name resets the start time; each named call writes the name and the
        ' milliseconds since that reset to the trace output.
        If Name = "" Then
            ProfilerDate = Now
        Else
            Trace.WriteLine(CSV(Name, Now.Subtract(ProfilerDate).TotalMilliseconds))
        End If
    End Sub

    'DLLの開始
    Public Function StartDll(ByVal Path As String) As String
        ' Returns the previous current directory for the caller to pass to EndDll afterwards;
        ' between the two calls, relative paths resolve against Path.
        StartDll = Directory.GetCurrentDirectory
        Directory.SetCurrentDirectory(Path)
    End Function

    'DLLの終了
    Public Sub EndDll(ByVal Path As String)
        Directory.SetCurrentDirectory(Path)
    End Sub

    'INIファイルの設定情報の取得
    Public Function GetIniFileValue(ByVal Name As String, ByVal Key As String, ByVal Path As String, Optional ByVal Data As String = "") As String
        Dim Buffer As New StringBuilder(1000)
        ' Key is the INI section and Name the entry. Data is returned when the entry or file is
        ' missing, with Nothing turned into "", and values longer than the 1000-character buffer
        ' come back cut short.
        GetPrivateProfileString(Key, Name, If(Data, ""), Buffer, Buffer.Capacity, Path)
        Return Buffer.ToString
    End Function

    'INIファイルの設定情報の保存
    Public Sub SetIniFileValue(ByVal Name As String, ByVal Key As String, ByVal Path As String, ByVal value As String)
        ' The file's folder is created first so the write has somewhere to go.
        Directory.CreateDirectory(IO.Path.GetDirectoryName(Path))
        WritePrivateProfileString(Key, Name, value, Path)
    End Sub

    <DebuggerStepThrough()>
    Public Function ProgramPath(Optional ByVal Name As String = "") As String
        ' A non-empty ProgramPath entry in the Debug section of debug.ini under BackupPath
        ' overrides the root; otherwise the root is the parent of the executable's folder, e.g.
        ' C:\A\B\App\Bin\x.exe gives C:\A\B\App.
        Dim Path As String = GetIniFileValue("ProgramPath", "Debug", BackupPath("debug.ini"))
        If Path <> "" Then Return System.IO.Path.Combine(Path, Name)
        Return System.IO.Path.Combine(System.IO.Path.GetDirectoryName(System.IO.Path.GetDirectoryName(Application.ExecutablePath)), Name)
    End Function

    <DebuggerStepThrough()>
    Public Function BinPath(Optional ByVal Name As String = "") As String
        ' The executable's own folder, with no override.
        Return System.IO.Path.Combine(System.IO.Path.GetDirectoryName(Application.ExecutablePath), Name)
    End Function

    <DebuggerStepThrough()>
    Public Function SystemPath(Optional ByVal Name As String = "") As String
        ' Each named folder here and below sits under ProgramPath, so a debug.ini override moves
        ' all of them together.
        Return System.IO.Path.Combine(ProgramPath("System"), Name)
    End Function

    <DebuggerStepThrough()>
    Public Function CustomPath(Optional ByVal Name As String = "") As String
        Return System.IO.Path.Combine(ProgramPath("Custom"), Name)
    End Function

    <DebuggerStepThrough()>
    Public Function MachinePath(Optional ByVal Name As String = "") As String
        Return System.IO.Path.Combine(ProgramPath("Machine"), Name)
    End Function

    <DebuggerStepThrough()>
    Public Function UserPath(Optional ByVal Name As String = "") As String
        Return System.IO.Path.Combine(ProgramPath("User"), Name)
    End Function

    <DebuggerStepThrough()>
    Public Function RecipePath(Optional ByVal Name As String = "") As String
        Return System.IO.Path.Combine(ProgramPath("Recipe"), Name)
    End Function

    <DebuggerStepThrough()>
    Public Function DatabasePath(Optional ByVal Name As String = "") As String
        Return System.IO.Path.Combine(ProgramPath("Database"), Name)
    End Function

    <DebuggerStepThrough()>
    Public Function ManualPath(Optional ByVal Name As String = "") As String
        Return System.IO.Path.Combine(ProgramPath("Manual"), Name)
    End Function

    <DebuggerStepThrough()>
    Public Function WorkPath(Optional ByVal Name As String = "") As String
        Return System.IO.Path.Combine(ProgramPath("Work"), Name)
    End Function

    <DebuggerStepThrough()>
    Public Function BackupPath(Optional ByVal Name As String = "") As String
        Dim Path As String
        ' Four parent steps climb three folders above the executable's own folder. With
        ' C:\A\B\App\Bin\x.exe the backup root is C:\A\RalvinorBackup, outside the folder
        ' ProgramPath returns.
        Path = System.IO.Path.GetDirectoryName(System.IO.Path.GetDirectoryName(System.IO.Path.GetDirectoryName(System.IO.Path.GetDirectoryName(Application.ExecutablePath))))
        Return System.IO.Path.Combine(Path & "\" & BackupName, Name)
    End Function

    '値を取り出す
    Public Function GetSystemValue(ByVal Name As String, Optional ByVal Value As String = "") As String
        Dim Key As String
        ' The dotted name chooses file, section and entry: "Sec.Key" reads System.ini,
        ' "File.Sec.Key" reads File.ini, and with four or five parts the extra parts stay in the
        ' entry, e.g. "Work.OpenDialog.a.b" reads entry "a.b". One part, or more than five, keeps
        ' section System and uses the whole name as the entry.
        Dim Data() As String = Split(Name, ".")
        Dim File As String = "System"

        Key = "System"

        Select Case Data.Count - 2
            Case 0
                Key = Data(0)
                Name = Data(1)
            Case 1
                File = Data(0)
                Key = Data(1)
                Name = Data(2)
            Case 2
                File = Data(0)
                Key = Data(1)
                Name = Data(2) + "." + Data(3)
            Case 3
                File = Data(0)
                Key = Data(1)
                Name = Data(2) + "." + Data(3) + "." + Data(4)
        End Select

        ' This value is passed as the default so a missing entry can be told apart from one set to
        ' an empty string; any other result ends the search.
        Dim Check As String = "!-!"

        Dim Result As String

        ' First hit wins: the backup copy of the named file, then System\Store.ini, which ignores
        ' the file part so entries there are shared across file names, then the User, Custom,
        ' Machine, System and Work copies; Value is returned when none has the entry.
        Result = GetIniFileValue(Name, Key, BackupPath(File & ".ini"), Check)
        If Result <> Check Then Return Result

        Result = GetIniFileValue(Name, Key, SystemPath("Store.ini"), Check)
        If Result <> Check Then Return Result

        Result = GetIniFileValue(Name, Key, UserPath(File & ".ini"), Check)
        If Result <> Check Then Return Result

        Result = GetIniFileValue(Name, Key, CustomPath(File & ".ini"), Check)
        If Result <> Check Then Return Result

        Result = GetIniFileValue(Name, Key, MachinePath(File & ".ini"), Check)
        If Result <> Check Then Return Result

        Result = GetIniFileValue(Name, Key, SystemPath(File & ".ini"), Check)
        If Result <> Check Then Return Result

        Result = GetIniFileValue(Name, Key, WorkPath(File & ".ini"), Check)
        If Result <> Check Then Return Result

        Return Value
    End Function

    Public Sub SetSystemValue(ByVal Name As String, ByVal Value As String, Optional ByVal Work As Boolean = False)
        Dim Key As String
        Dim Data() As String = Split(Name, ".")
        Dim File As String = "System"

        Key = "System"

        ' Splitting matches GetSystemValue.
        Select Case Data.Count - 2
            Case 0
                Key = Data(0)
                Name = Data(1)
            Case 1
                File = Data(0)
                Key = Data(1)
                Name = Data(2)
            Case 2
                File = Data(0)
                Key = Data(1)
                Name = Data(2) + "." + Data(3)
            Case 3
                File = Data(0)
                Key = Data(1)
                Name = Data(2) + "." + Data(3) + "." + Data(4)
        End Select
        ' By default the value goes to System\Store.ini without the file part, which
        ' GetSystemValue checks second. With Work True it goes to the named file in the work
        ' folder, which is searched last, so it is read back only if no earlier file has the
        ' entry.
        If Work = False Then
            Basic.SetIniFileValue(Name, Key, SystemPath("Store.ini"), Value)
        Else
            Basic.SetIniFileValue(Name, Key, WorkPath(File & ".ini"), Value)
        End If
    End Sub

    Public Function GetSystemPath(ByVal Name As String) As String
        Dim Path As String

        ' Same order as GetSystemValue but without Store.ini and the work folder; when no copy
        ' exists, Name comes back unchanged as given.
        Path = BackupPath(Name)
        If File.Exists(Path) Then Return Path

        Path = UserPath(Name)
        If File.Exists(Path) Then Return Path

        Path = CustomPath(Name)
        If File.Exists(Path) Then Return Path

        Path = MachinePath(Name)
        If File.Exists(Path) Then Return Path

        Path = SystemPath(Name)
        If File.Exists(Path) Then Return Path

        Return Name
    End Function

    'ワークファイルに保存している値を取り出す
    Public Function GetWorkValue(ByVal Key As String, ByVal Name As String, ByVal Value As String) As String
        ' An empty or Nothing Name turns remembering off: the default Value is returned without
        ' reading any file.
        If Name <> "" Then Return GetSystemValue("Work." & Key & "." & Name, Value)
        Return Value
    End Function

    Public Sub SetWorkValue(ByVal Key As String, ByVal Name As String, ByVal Value As String)
        ' Nothing is written when Name is empty or Nothing, matching GetWorkValue.
        If Name <> "" Then Basic.SetSystemValue("Work." & Key & "." & Name, Value, True)
    End Sub

    'ダイアログでファイルを選択する
    Public Function OpenDialog(ByVal Path As String, Optional ByVal Name As String = Nothing, Optional ByVal Filter As String = "", Optional ByVal Title As String = Nothing) As String
        Dim FilePath As String = GetWorkValue("OpenDialog", Name, Path)
        Dim FilterText As String
        Dim Filters() As String
        Dim ff As String
        ' The remembered path replaces Path only while its folder still exists; with nothing
        ' remembered, GetWorkValue has already returned Path itself.
        If Directory.Exists(System.IO.Path.GetDirectoryName(FilePath)) Then Path = FilePath
        With New OpenFileDialog
            .InitialDirectory = System.IO.Path.GetDirectoryName(Path)
            ' The file-name box starts as a wildcard for Path's extension, e.g. "*.xml".
            .FileName = "*" + System.IO.Path.GetExtension(Path)
            If isObject(Title) Then .Title = Title
            If Filter <> "" Then
                ' Filter is a comma list of extensions; ".csv,.txt" becomes
                ' "*.csv|*.csv|*.txt|*.txt", each extension serving as both description and
                ' pattern.
                Filters = Split(Filter, ",")
                FilterText = ""
                For Each ff In Filters
                    If FilterText <> "" Then FilterText += "|"
                    FilterText += "*" + ff + "|" + "*" + ff
                Next
                .Filter = FilterText
            Else
                .Filter = "*" + System.IO.Path.GetExtension(Path) + "|" + "*" + System.IO.Path.GetExtension(Path)
            End If
            If .ShowDialog() = DialogResult.OK Then
                ' Stored under Name so the next call with the same Name opens in this file's
                ' folder.
                SetWorkValue("OpenDialog", Name, .FileName)
                Return .FileName
            End If
        End With
        Return ""
    End Function

    'ダイアログでファイルを保存する
    Public Function SaveDialog(ByVal Path As String, Optional ByVal Name As String = Nothing) As String
        ' The extension of the Path passed in is enforced: a remembered path or the user's choice
        ' is changed back to it, e.g. report.txt with t = ".csv" becomes report.csv.
        Dim t As String = System.IO.Path.GetExtension(Path)
        Dim FilePath As String = GetWorkValue("SaveDialog", Name, Path)
        If Directory.Exists(System.IO.Path.GetDirectoryName(FilePath)) Then Path = FilePath

        Path = System.IO.Path.ChangeExtension(Path, t)
        ' The starting folder is created so the dialog can open in it.
        CreateDirectory(System.IO.Path.GetDirectoryName(Path))

        With New SaveFileDialog
            .InitialDirectory = System.IO.Path.GetDirectoryName(Path)
            .FileName = System.IO.Path.GetFileName(Path)
            .Filter = "*" + t + "|" + "*" + t
            If .ShowDialog() = DialogResult.OK Then
                Path = .FileName
                Path = System.IO.Path.ChangeExtension(Path, t)
                Path = System.IO.Path.ChangeExtension(.FileName, t)
                SetWorkValue("SaveDialog", Name, Path)
                Return Path
            End If
        End With
        Return ""
    End Function

    'フォルダの選択ダイアログ
    Public Function ShowFolderDialog(ByVal Path As String) As String
        With New FolderBrowserDialog()
            ' On cancel this returns Nothing, not "" as OpenDialog and SaveDialog do.
            .SelectedPath = Path
            If .ShowDialog() = DialogResult.OK Then
                Return .SelectedPath
            End If
        End With
        Return Nothing
    End Function

    'フィールドから値を取り出す
    Public Function GetMember(ByVal Data As Object, ByVal Name As String) As Object
        ' Looks up a public field by name through reflection; properties are not found by
        ' GetField.
        Return Data.GetType.GetField(Name).GetValue(Data)
    End Function

    Public Sub SetMember(ByVal Data As Object, ByVal Name As String, ByVal Value As Object)
        Data.GetType.GetField(Name).SetValue(Data, Value)
    End Sub

    'Data    : 元データ
    'Return  : ｼﾘｱﾗｲｽﾞ対応データ
    Public Function cTrue(ByVal Data As String) As Boolean
        ' Each pair maps a value to a string for serialized data and back, with Nothing standing
        ' for the default: cTrue(True) gives Nothing and cTrue(Nothing) reads back True; cFalse
        ' does the same with False as the default.
        Return If(isObject(Data), CBool(Data), True)
    End Function

    Public Function cTrue(ByVal Data As Boolean) As String
        Return If(Data = True, Nothing, CStr(Data))
    End Function

    Public Function cFalse(ByVal Data As String) As Boolean
        Return If(isObject(Data), CBool(Data), False)
    End Function

    Public Function cFalse(ByVal Data As Boolean) As String
        Return If(Data = False, Nothing, CStr(Data))
    End Function

    Public Function cNumber(ByVal Data As String) As Double
        Return Val(Data)
    End Function

    Public Function cNumber(ByVal Data As Integer) As String
        ' Zero is stored as Nothing, and cNumber(String) reads it back through Val as 0.
        cNumber = IIf(Data = 0, Nothing, CStr(Data))
    End Function

    Public Function cString(ByVal Data As String) As String
        ' An empty string is stored as Nothing, the same way zero and the defaults are above.
        cString = IIf(Data = "", Nothing, Data)
    End Function

    'XMLファイルへの保存
    <DebuggerStepThrough()>
    Public Sub SaveXML(ByVal Path As String, ByVal Data As Object)
        If Not System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(Path)) Then
            System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(Path))
        End If

        'XmlSerializerオブジェクトを作成
        '書き込むオブジェクトの型を指定する
        Dim serializer As New Xml.Serialization.XmlSerializer( _
            Data.GetType)
        '書き込むファイルを開く（UTF-8 BOM無し）
        ' 一時ファイルに書いてから置き換えるので、読む側が書きかけを読むことはない
        Dim sw As New System.IO.FileStream( _
            Path & ".tmp", System.IO.FileMode.Create)
        'シリアル化し、XMLファイルに保存する
        serializer.Serialize(sw, Data)
        '閉じる
        sw.Close()
        ' File.Move won't overwrite an existing target, so the old file is deleted first; deleting
        ' a missing file does nothing, so the first save works too.
        System.IO.File.Delete(Path)
        System.IO.File.Move(Path & ".tmp", Path)
    End Sub

    'XMLファイルの読み込み
    <DebuggerStepThrough()>
    Public Function LoadXML(ByVal Path As String, ByVal Type As Type) As Object
        ' A missing file returns Nothing, which NewObject treats as the cue to create a fresh
        ' instance.
        If System.IO.File.Exists(Path) Then
            'XmlSerializerオブジェクトを作成
            'オブジェクトの型を指定する
            Dim serializer As New XmlSerializer(Type)
            '読み込むファイルを開く
            Dim sr As New System.IO.FileStream( _
                Path, System.IO.FileMode.Open)
            '逆シリアル化して読み込む
            LoadXML = serializer.Deserialize(sr)
            '閉じる
            sr.Close()
            Return LoadXML
        Else
            Return Nothing
        End If
    End Function

    '複製する
    <DebuggerStepThrough()>
    Public Function CloneXML(ByVal Data As Object) As Object
        ' Deep copy by writing to memory and reading back, so only what XmlSerializer writes
        ' survives, and the type needs a parameterless constructor.
        Dim serializer As New XmlSerializer(Data.GetType)
        Dim sr As New IO.MemoryStream
        serializer.Serialize(sr, Data)
        ' The stream must go back to its start, or Deserialize would begin reading at the end.
        sr.Seek(0, IO.SeekOrigin.Begin)
        Data = serializer.Deserialize(sr)
        sr.Close()
        Return Data
    End Function

    '複製する
    <DebuggerStepThrough()>
    Public Function CloneXML(ByVal Data As Object, ByVal Type As Type) As Object
        ' The given Type is used for both writing and reading, so the copy comes back as that type
        ' rather than as Data's runtime type.
        Dim serializer As New XmlSerializer(Type)
        Dim sr As New IO.MemoryStream
        serializer.Serialize(sr, Data)
        sr.Seek(0, IO.SeekOrigin.Begin)
        Data = serializer.Deserialize(sr)
        sr.Close()
        Return Data
    End Function

    Public Function CheckInterfaceFile(ByVal Path As String) As Boolean
        ' Opens and closes the file for input to check that it can be read right now; a missing
        ' file, or an error while opening, sends control to ErrorPoint and returns False.
        If System.IO.File.Exists(Path) Then
            Dim FN As Integer = FreeFile()
            On Error GoTo ErrorPoint
            FileOpen(FN, Path, OpenMode.Input)
            FileClose(FN)
            Return True
        End If
ErrorPoint:
        Return False
    End Function

    'ファイルを削除する
    Public Sub FileDelete(ByVal Path As String)
        ' Exceptions are caught and dropped, so the call returns the same way whether or not the
        ' file was removed.
        Try
            IO.File.Delete(Path)
        Catch ex As Exception
        End Try
    End Sub

    'ガウス分布の値を返す
    Public Function SingleGauss(ByVal Pos As Double, ByVal Center As Double, ByVal FWHM As Double) As Double
        Dim dx As Double = Pos - Center
        ' Sigma comes from the full width at half maximum, FWHM = 2√(2 ln 2)·σ ≈ 2.3548σ, so the
        ' result is 1 at Center and 0.5 at Center ± FWHM/2.
        Dim SigmaV As Double = FWHM / (2.0 * Math.Sqrt(2.0 * Math.Log(2)))
        SingleGauss = Math.Exp(-1 * dx * dx / (2 * SigmaV * SigmaV))
    End Function

    '入力ボックス
    Public Function InputBox2(ByVal Text As String, ByVal Title As String, Optional ByVal Name As String = Nothing) As String
        ' Title becomes the prompt, the window caption is left empty, and Text is the default
        ' answer.
        Return InputBox(Title, "", Text)
    End Function

    '信号の描画
    Public Sub DrawPanel(ByVal Panel As PictureBox, ByVal Graphics As Graphics, ByVal Title As List(Of String), ByVal Value As List(Of String), ByVal Unit As List(Of String))
        With Graphics

            Dim Brush As Brush

            Dim Font As Font
            Dim PosY As Integer
            Dim THeight As Integer
            Dim TWidth As Integer
            Dim UWidth As Integer
            Dim ListWidth As New List(Of Integer)
            Dim ListValue As New List(Of Integer)
            Dim Count As Integer
            Dim Measure As SizeF
            Dim idx As Integer
            Font = System.Windows.Forms.Control.DefaultFont
            Brush = Brushes.Black
            ' Title, Value and Unit are parallel lists read by the same index, so Value and Unit
            ' need at least as many items as Title. This pass measures the widest title and unit
            ' and each value's width.
            For Count = 0 To Title.Count - 1
                Measure = Graphics.MeasureString(" " + Title(Count), Font)
                ListWidth.Add(Measure.Width)
                TWidth = Math.Max(TWidth, Measure.Width)
                UWidth = Math.Max(UWidth, Graphics.MeasureString("  " + Unit(Count), Font).Width)
                ListValue.Add(Graphics.MeasureString(" " + Value(Count), Font).Width)
                THeight = Measure.Height

            Next
            ' Titles are right-aligned against the widest title, and units start UWidth from the
            ' right edge with values right-aligned just left of them; rows are spaced by the text
            ' height plus 4 pixels.
            PosY = 4
            For idx = 0 To Title.Count - 1
                .DrawString(Title(idx), Font, Brush, TWidth - ListWidth(idx), PosY)
                .DrawString(Value(idx), Font, Brush, Panel.Width - UWidth - ListValue(idx), PosY)
                .DrawString(" " + Unit(idx), Font, Brush, Panel.Width - UWidth, PosY)
                PosY += THeight + 4
            Next
        End With
    End Sub

    '数値の文字列への変換
    Public Function NumberFormat(ByVal Value As Double, ByVal Length As Integer, Optional ByVal Dicimal As Integer = 0) As String
        NumberFormat = "0"
        '0　 指定された桁数に対応する桁がない場合、'0' が出力される。
        '#　 指定された桁数に対応する桁がない場合、何も出力されない。
        If Dicimal <> 0 Then NumberFormat += "." + New String("0", Dicimal)
        NumberFormat = Format(Value, NumberFormat)
        ' Right-aligns in Length characters with spaces: NumberFormat(3.14159, 8, 2) uses pattern
        ' "0.00" and gives "    3.14"; text longer than Length loses its leftmost characters.
        NumberFormat = Right(New String(" ", Length) + NumberFormat, Length)
    End Function

End Module
