' Shared helpers used across the program: swapping, ordering and range clamping of values, joining
' and splitting text, file and directory upkeep, XML persistence through XmlSerializer, INI access
' through the Windows profile API, and some WinForms conveniences. Most helpers stand alone.
' RangeCheck and RangeLimit rely on Sort to order their bounds, NewObject falls back on LoadXML,
' and SaveXML writes a temporary file before replacing the target. The cFile class wraps a
' StreamReader or StreamWriter chosen by an open mode and stores error messages in Code instead of
' throwing. Its nested enumerator lets For Each walk a file line by line.
Imports System.Text
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Reflection
Imports System.Xml.Serialization

Public Module Basic
    ''' <summary>
    ''' Produces only digits and one underscore, so the result can be used directly in file names.
    ''' </summary>
    Public Const DateTimeFormat As String = "yyyyMMdd_HHmmss"
    ''' <summary>
    ''' Display pattern used by NowDate. Its slashes and colons are among the characters
    ''' ActiveFileName replaces, so it is not suited to file names.
    ''' </summary>
    Public Const DateTimeStyle As String = "yyyy/MM/dd HH:mm:ss"

    ''' <summary>
    ''' Win32 profile API used by SetIniFileValue. CharSet.Auto lets the marshaller pick the string
    ''' encoding for the platform.
    ''' </summary>
    <DllImport("KERNEL32.DLL", CharSet:=CharSet.Auto)> _
    Private Function WritePrivateProfileString _
    (ByVal lpAppName As String, _
     ByVal lpKeyName As String, _
     ByVal lpString As String, _
     ByVal lpFileName As String) As Integer
    End Function

    ''' <summary>
    ''' Fills lpReturnedString with up to nSize characters and substitutes lpDefault when the
    ''' section or key is absent.
    ''' </summary>
    <DllImport("KERNEL32.DLL", CharSet:=CharSet.Auto)> _
    Private Function GetPrivateProfileString _
      (ByVal lpAppName As String, _
       ByVal lpKeyName As String, _
       ByVal lpDefault As String, _
       ByVal lpReturnedString As System.Text.StringBuilder, _
       ByVal nSize As Integer, _
       ByVal lpFileName As String) As Integer
    End Function

    <DebuggerStepThrough()> Public Function isObject(ByVal [Object] As Object) As Boolean
        Return Not isNothing([Object])
    End Function
    <DebuggerStepThrough()> Public Function isNothing(ByVal [Object] As Object) As Boolean
        Return [Object] Is Nothing
    End Function

    ''' <summary>
    ''' Unlike an inline If, both arguments are evaluated before the call, and the result is Object,
    ''' so callers that concatenate it rely on late binding.
    ''' </summary>
    <DebuggerStepThrough()> Public Function iif(ByVal Flag As Boolean, ByVal TrueObject As Object, ByVal FalseObject As Object) As Object
        If Flag Then Return TrueObject
        Return FalseObject
    End Function

    ''' <summary>
    ''' Joins the values with commas and does no quoting, so a value containing a comma reads back
    ''' as two fields. A separator is added only once Data is non-empty, so CSV("", "a") gives "a"
    ''' while CSV("a", "") gives "a,".
    ''' </summary>
    <DebuggerStepThrough()> Public Function CSV(ByVal ParamArray Text() As String) As String
        Dim Data As String = ""
        Dim Value As String

        For Each Value In Text
            Data &= iif(Data <> "", ",", "") & Value
        Next
        Return Data
    End Function
    ''' <summary>
    ''' Same joining rule as CSV, with a tab as the separator.
    ''' </summary>
    Public Function TSV(ByVal ParamArray Text() As String) As String
        Dim Data As String = ""
        Dim Value As String

        For Each Value In Text
            Data &= iif(Data <> "", vbTab, "") & Value
        Next
        Return Data
    End Function

    'Swap
    <DebuggerStepThrough()> Public Sub Swap(ByRef Data1 As Integer, ByRef Data2 As Integer)
        ' Exchanges the caller's two variables through a temporary. ByRef makes the change visible
        ' to the caller.
        Dim Data As Integer
        Data = Data2
        Data2 = Data1
        Data1 = Data
    End Sub
    <DebuggerStepThrough()> Public Sub Swap(ByRef Data1 As Double, ByRef Data2 As Double)
        Dim Data As Double
        Data = Data2
        Data2 = Data1
        Data1 = Data
    End Sub
    <DebuggerStepThrough()> Public Sub Swap(ByRef Data1 As String, ByRef Data2 As String)
        Dim Data As String
        Data = Data2
        Data2 = Data1
        Data1 = Data
    End Sub
    <DebuggerStepThrough()> Public Sub Swap(ByRef Data1 As Object, ByRef Data2 As Object)
        ' With Object arguments only the references are exchanged, and the objects themselves are
        ' untouched.
        Dim Data As Object
        Data = Data2
        Data2 = Data1
        Data1 = Data
    End Sub

    'Sort
    <DebuggerStepThrough()> Public Sub Sort(ByRef Data1 As Integer, ByRef Data2 As Integer)
        ' Orders the pair ascending in place and leaves equal values alone.
        If Data1 > Data2 Then Swap(Data1, Data2)
    End Sub
    <DebuggerStepThrough()> Public Sub Sort(ByRef Data1 As Double, ByRef Data2 As Double)
        If Data1 > Data2 Then Swap(Data1, Data2)
    End Sub
    <DebuggerStepThrough()> Public Sub Sort(ByRef Data1 As String, ByRef Data2 As String)
        ' Compares numerically after CDbl, so "10" and "9" end up as "9" and "10". Text that CDbl
        ' cannot convert raises an exception.
        If CDbl(Data1) > CDbl(Data2) Then Swap(Data1, Data2)
    End Sub
    <DebuggerStepThrough()> Public Sub Sort(ByRef Data1 As Object, ByRef Data2 As Object)
        ' If either value is Nothing the pair is left unchanged. Otherwise the late-bound > uses
        ' whatever comparison the runtime types support.
        If isNothing(Data1) Or isNothing(Data2) Then Exit Sub
        If Data1 > Data2 Then Swap(Data1, Data2)
    End Sub

    'RangeCheck
    <DebuggerStepThrough()> Public Function isRange(ByVal Data1 As Double, ByVal Data As Double, ByVal Data2 As Double) As Boolean
        ' True when Data lies between the two bounds inclusive, given in either order.
        Return RangeCheck(Data1, Data, Data2) = 0
    End Function
    ''' <summary>
    ''' Returns -1 below, 1 above and 0 inside. RangeCheck(10, 5, 0) is 0 because the bounds are
    ''' first sorted to 0 and 10.
    ''' </summary>
    <DebuggerStepThrough()> Public Function RangeCheck(ByVal Data1 As Double, ByVal Data As Double, ByVal Data2 As Double) As Integer
        ' Data1 and Data2 are ByVal, so only the local copies are reordered, never the caller's
        ' bounds.
        Sort(Data1, Data2)
        If Data < Data1 Then Return -1
        If Data2 < Data Then Return 1
        Return 0
    End Function

    'RangeLimit
    <DebuggerStepThrough()> Public Function RangeLimit(ByVal Data1 As Double, ByVal Data As Double, ByVal Data2 As Double) As Double
        ' Clamps Data into the ordered bounds. RangeLimit(10, 12, 0) sorts the bounds to 0..10 and
        ' returns 10.
        Sort(Data1, Data2)
        If Data < Data1 Then Return Data1
        If Data2 < Data Then Return Data2
        Return Data
    End Function

    <DebuggerStepThrough()> Public Function RadToDeg(ByVal Rad As Double) As Double
        Return Rad * 180.0 / Math.PI
    End Function
    <DebuggerStepThrough()> Public Function DegToRad(ByVal Deg As Double) As Double
        Return Deg * Math.PI / 180.0
    End Function
    ''' <summary>
    ''' Gives y on the line through (x1,y1) and (x2,y2) at px, and extrapolates outside x1..x2. For
    ''' (0,0),(10,20) at px 5: 20*5/10+0 = 10.
    ''' </summary>
    <DebuggerStepThrough()> Public Function CalcLine(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal px As Double) As Double
        ' A vertical segment has no single y, so the mean of the two y values is returned instead
        ' of dividing by zero.
        If x1 = x2 Then Return (y1 + y2) / 2
        Return (y2 - y1) * (px - x1) / (x2 - x1) + y1
    End Function

    ''' <summary>
    ''' Whole seconds since the given time, rounded by CInt to the nearest even on .5. The result is
    ''' negative for a future time, and CInt overflows beyond Integer range.
    ''' </summary>
    <DebuggerStepThrough()> Public Function NowSecond(ByVal [Date] As Date) As Integer
        Return CInt(DateTime.Now.Subtract([Date]).TotalSeconds())
    End Function

    ''' <summary>
    ''' Replaces Data2's contents with Data1's elements in order. The elements are shared, not
    ''' copied. A Nothing destination is ignored.
    ''' </summary>
    Public Sub CopyList(Of T)(ByVal Data1 As List(Of T), ByVal Data2 As List(Of T))
        If isNothing(Data2) Then Exit Sub
        Data2.Clear()
        Dim Data As T
        For Each Data In Data1
            Data2.Add(Data)
        Next
    End Sub
    ''' <summary>
    ''' Each element is cloned through a late-bound Clone call, so every element needs a Clone
    ''' method. cCore elements get the XML round-trip copy.
    ''' </summary>
    Public Function CloneList(Of T)(ByVal List As List(Of T)) As List(Of T)
        Dim Data As New List(Of T)
        For Each obj As Object In List
            Data.Add(obj.Clone())
        Next
        Return Data
    End Function

    ''' <summary>
    ''' Embedded quotes are not doubled.
    ''' </summary>
    Public Function MakeDoubleQuote(ByVal Text As String) As String
        Return """" & Text & """"
    End Function

    ''' <summary>
    ''' Replaces each of the nine characters Windows forbids in file names with an underscore and
    ''' trims outer spaces. "a/b:c " becomes "a_b_c".
    ''' </summary>
    Public Function ActiveFileName(ByVal Name As String) As String
        ' Appending "" turns Nothing into "", so the Replace calls still work on a missing name.
        Name = Name & ""
        Name = Name.Replace("\", "_")
        Name = Name.Replace("/", "_")
        Name = Name.Replace(":", "_")
        Name = Name.Replace("*", "_")
        Name = Name.Replace("?", "_")
        Name = Name.Replace("""", "_")
        Name = Name.Replace("<", "_")
        Name = Name.Replace(">", "_")
        Name = Name.Replace("|", "_")

        Return Name.Trim()
    End Function

    ''' <summary>
    ''' Checks the same nine characters as ActiveFileName, but throws instead of replacing. The list
    ''' of forbidden characters is appended to the resource message.
    ''' </summary>
    Public Sub CheckFileString(ByVal Text As String)
        Dim Flag As Boolean
        Dim List() As String
        Dim Data As String
        Dim view As String

        List = {"\", "/", ":", "*", "?", """", "<", ">", "|"}
        view = " "
        For Each Data In List
            view &= Data & " "
            ' Or-accumulation means a single match anywhere is enough to throw.
            Flag = Flag Or Text.IndexOf(Data) <> -1
        Next
        If Flag Then
            Throw New Exception(Resource.msg.errFileString & "{{" & view & "}}")
        End If
    End Sub

    ''' <summary>
    ''' Late-bound Count of any collection-like object, or 0 for Nothing.
    ''' </summary>
    <DebuggerStepThrough()> Public Function ListCount(ByVal List As Object) As Integer
        If isObject(List) Then Return List.count
        Return 0
    End Function

    Public Function NowDate() As String
        Return DateTime.Now.ToString(Basic.DateTimeStyle)
    End Function

    ''' <summary>
    ''' Like CSV, the separator is added only once the builder is non-empty, so leading empty items
    ''' add no separator.
    ''' </summary>
    Public Function ListToText(ByVal List As List(Of String), Optional ByVal Sep As String = ",") As String
        Dim Text As New StringBuilder
        Dim Data As String
        For Each Data In List
            Text.Append(iif(Text.Length <> 0, Sep, "") & Data)
        Next
        Return Text.ToString
    End Function
    ''' <summary>
    ''' Round-trips ListToText output only when no item contains the separator. Empty Text yields a
    ''' list holding one "".
    ''' </summary>
    Public Function TextToList(ByVal Text As String, Optional ByVal Sep As String = ",") As List(Of String)
        Dim List() As String
        Dim Data As String
        List = Text.Split(Sep)
        Dim res As New List(Of String)
        For Each Data In List
            res.Add(Data)
        Next
        Return res
    End Function

    ''' <summary>
    ''' Byte count under code page 932, so characters that take two bytes there count twice. Nothing
    ''' counts as 0 through the appended "".
    ''' </summary>
    Public Function AnsiLength(ByVal Text As String) As Integer
        Return Encoding.GetEncoding(932).GetBytes(Text & "").Length
    End Function


    ''' <summary>
    ''' Start time shared by successive Profiler calls.
    ''' </summary>
    Public ProfilerDate As DateTime
    ''' <summary>
    ''' Call without a name to start timing. Each named call writes "name,elapsed ms" to the debug
    ''' output without resetting the start, so later figures are cumulative.
    ''' </summary>
    Public Sub Profiler(Optional ByVal Name As String = "")
        If Name = "" Then
            ProfilerDate = DateTime.Now
        Else
            Diagnostics.Debug.WriteLine(CSV(Name, DateTime.Now.Subtract(ProfilerDate).TotalMilliseconds))
        End If
    End Sub

    ''' <summary>
    ''' Encodes a flag as presence: "" for True and Nothing for False. GetBool reverses this by
    ''' testing for Nothing only, so any text means True.
    ''' </summary>
    Public Function SetBool(ByVal Value As Boolean) As String
        Return iif(Value, "", Nothing)
    End Function
    Public Function GetBool(ByVal Value As String) As Boolean
        Return isObject(Value)
    End Function

    <DebuggerStepThrough()> Public Function MsgX(ByVal Japan As String, Optional ByVal English As String = Nothing) As String
        '日本語の場合のみ日本語にし、それ以外の場合は英語で返す
        If System.Windows.Forms.Application.CurrentCulture.Name = "ja-JP" Or isNothing(English) Then Return Japan
        ' Reached only for a non-Japanese culture when English text was supplied.
        Return English
    End Function

    ''' <summary>
    ''' Single-language form that returns its argument as given.
    ''' </summary>
    <DebuggerStepThrough()> Public Function MsgZ(ByVal Japan As String) As String
        Return Japan
    End Function

    ''' <summary>
    ''' Clearing first lets an empty Text leave the clipboard empty, because SetText rejects an
    ''' empty string.
    ''' </summary>
    Public Sub SetClipboardText(ByVal Text As String)
        My.Computer.Clipboard.Clear()
        If Text <> "" Then My.Computer.Clipboard.SetText(Text)
    End Sub
    Public Function GetClipboardText() As String
        Return My.Computer.Clipboard.GetText()
    End Function

    ''' <summary>
    ''' Waits Time seconds while pumping messages every 10 ms so the UI stays responsive. Time 0
    ''' pumps once and returns.
    ''' </summary>
    Public Sub DoSleep(Optional ByVal Time As Double = 1)
        If Time = 0 Then System.Windows.Forms.Application.DoEvents() : Exit Sub
        Dim Now1 As DateTime = Now
        ' Converts seconds to 100 ns ticks (10,000,000 per second), with a floor of one tick. For
        ' example, 0.5 becomes 5,000,000.
        Time = Math.Max(1, Time * 1000 * 10 * 1000)

        ' DoEvents runs other event handlers during the wait, so they can execute before this call
        ' returns.
        While Now.Subtract(Now1).Ticks < Time
            System.Windows.Forms.Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub

    ''' <summary>
    ''' Blocks the thread without pumping messages. CInt rounds to whole milliseconds.
    ''' </summary>
    Public Sub Sleep(Optional ByVal Time As Double = 1)
        Threading.Thread.Sleep(CInt(Time * 1000))
    End Sub

    ''' <summary>
    ''' With Delete set, an existing directory is removed first so it is recreated empty. Creation
    ''' errors are swallowed, so callers cannot assume the directory exists afterwards.
    ''' </summary>
    Public Sub CreateDirectory(ByVal Path As String, Optional ByVal Delete As Boolean = False)
        If IO.Directory.Exists(Path) And Delete Then DeleteDirectory(Path)
        Try
            IO.Directory.CreateDirectory(Path)
        Catch e As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Recurses into subdirectories before the recursive Delete. A missing path is ignored.
    ''' </summary>
    Public Sub DeleteDirectory(ByVal Path As String)
        Dim List() As String
        Dim Data As String

        If IO.Directory.Exists(Path) = False Then Exit Sub
        List = IO.Directory.GetDirectories(Path)
        For Each Data In List
            DeleteDirectory(Data)
        Next
        IO.Directory.Delete(Path, True)
    End Sub

    ''' <summary>
    ''' Ignores every error from the delete.
    ''' </summary>
    Public Sub DeleteFile(ByVal Path As String)
        Try
            IO.File.Delete(Path)
        Catch e As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns the object stored as XML at Path if the file exists, otherwise a new instance from
    ''' the parameterless constructor. With the default empty Path, File.Exists is False, so a fresh
    ''' instance results.
    ''' </summary>
    <DebuggerStepThrough()> Public Function NewObject(ByVal Type As Type, Optional ByVal Path As String = "") As Object
        Dim Data As Object

        Data = LoadXML(Path, Type)
        If isObject(Data) Then Return Data
        Return Type.InvokeMember(Nothing, Reflection.BindingFlags.CreateInstance, Nothing, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' GetField with only a name finds public fields only. An unknown name gives Nothing, and the
    ''' following GetValue call then fails.
    ''' </summary>
    Public Function GetMember(ByVal Data As Object, ByVal Name As String) As Object
        GetMember = Data.GetType().GetField(Name).GetValue(Data)
    End Function
    Public Sub SetMember(ByVal Data As Object, ByVal Name As String, ByVal Value As Object)
        Data.GetType().GetField(Name).SetValue(Data, Value)
    End Sub

    ''' <summary>
    ''' Creates a missing folder, serializes Data by its runtime type to Path plus ".tmp", then
    ''' deletes the old file and moves the temporary file into place.
    ''' </summary>
    <DebuggerStepThrough()> Public Sub SaveXML(ByVal Path As String, ByVal Data As Object)
        If IO.Directory.Exists(IO.Path.GetDirectoryName(Path)) = False Then IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(Path))
        ' 一時ファイルに書いてから置き換えるので、読む側（MachineSPC）が書きかけを読むことはない
        With New XmlSerializer(Data.GetType)
            ' FileMode.Create truncates any temporary file left behind by an earlier attempt.
            Dim Stream As New FileStream(Path & ".tmp", FileMode.Create)
            .Serialize(Stream, Data)
            Stream.Close()
        End With
        ' Deleting an absent file does not fail, so a first save also works. File.Move needs the
        ' target name free, which this delete ensures.
        IO.File.Delete(Path)
        IO.File.Move(Path & ".tmp", Path)
    End Sub
    ''' <summary>
    ''' Returns Nothing when the file is missing. An existing file that does not deserialize as Type
    ''' throws.
    ''' </summary>
    <DebuggerStepThrough()> Public Function LoadXML(ByVal Path As String, ByVal Type As Type) As Object
        If IO.File.Exists(Path) Then
            With New XmlSerializer(Type)
                Dim Stream As New FileStream(Path, FileMode.Open)
                LoadXML = .Deserialize(Stream)
                Stream.Close()
            End With
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Deep copy by an XML round trip in memory. Only what XmlSerializer writes survives, so
    ''' non-serialized state comes back at constructor defaults.
    ''' </summary>
    <DebuggerStepThrough()> Public Function CloneXML(ByVal Data As Object) As Object
        With New XmlSerializer(Data.GetType)
            Dim Stream As New MemoryStream
            .Serialize(Stream, Data)
            ' Rewinds so Deserialize starts at the beginning of what was just written.
            Stream.Seek(0, SeekOrigin.Begin)
            Data = .Deserialize(Stream)
            Stream.Close()
        End With
        Return Data
    End Function

    ''' <summary>
    ''' Key is passed as the section and Name as the key. The buffer holds up to 1000 characters,
    ''' and Data is the default for a missing entry.
    ''' </summary>
    Public Function GetIniFileValue(ByVal Name As String, ByVal Key As String, ByVal Path As String, Optional ByVal Data As String = "") As String
        Dim Buffer As New StringBuilder(1000)
        GetPrivateProfileString(CType(Key, String), Name, Data, _
                                       Buffer, Buffer.Capacity, Path)
        Return Buffer.ToString
    End Function
    ''' <summary>
    ''' Uses the same section and key order as GetIniFileValue. The folder is created first so the
    ''' file has a directory to go in.
    ''' </summary>
    Public Sub SetIniFileValue(ByVal Name As String, ByVal Key As String, ByVal Path As String, ByVal value As String)
        System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(Path))
        WritePrivateProfileString(CType(Key, String), _
                                  CType(Name, String), _
                                  CType(value, String), Path)
    End Sub


    ''' <summary>
    ''' Appends a line, selects it so the list scrolls, and drops the oldest line once there are
    ''' more than Count. The check runs before Add, so the list settles at Count+1, or 1001 by
    ''' default.
    ''' </summary>
    Public Sub ListTerminal(ByVal ListBox As ListBox, ByVal Text As String, Optional ByVal Count As Integer = 1000)
        With ListBox
            With .Items
                If .Count > Count Then .RemoveAt(0)
                .Add(Text)
            End With
            .SelectedIndex = .Items.Count - 1
        End With
    End Sub

    ''' <summary>
    ''' Interval is in whole milliseconds, so 0.25 gives 250. A Time that rounds to 0 is not a valid
    ''' Interval.
    ''' </summary>
    <DebuggerStepThrough()> Public Function NewTimer(Optional ByVal Time As Double = 1, Optional ByVal Start As Boolean = True) As Timer
        Dim Data As New Timer
        With Data
            .Interval = CInt(Time * 1000)
            .Enabled = Start
        End With
        Return Data
    End Function

    ''' <summary>
    ''' Masks the current modifier state, so the result is True even while other modifiers are also
    ''' held.
    ''' </summary>
    Public Function isShiftKey() As Boolean
        isShiftKey = (System.Windows.Forms.Control.ModifierKeys And Keys.Shift) = Keys.Shift
    End Function
    Public Function isControlKey() As Boolean
        isControlKey = (System.Windows.Forms.Control.ModifierKeys And Keys.Control) = Keys.Control
    End Function
    Public Function isAltKey() As Boolean
        isAltKey = (System.Windows.Forms.Control.ModifierKeys And Keys.Alt) = Keys.Alt
    End Function

    Public Sub FileDelete(ByVal Path As String)
        Try
            System.IO.File.Delete(Path)
        Catch e As Exception

        End Try
    End Sub
End Module

''' <summary>
''' Errors from opening, reading and writing are stored as text in Code rather than thrown.
''' </summary>
Public Class cFile
    Implements IEnumerable(Of String), IDisposable

    Public FileEncode As System.Text.Encoding = System.Text.Encoding.GetEncoding("shift_jis")
    Public Reader As StreamReader
    Public Writer As StreamWriter
    ''' <summary>
    ''' Last error message, Nothing until an error occurs. Close returns it.
    ''' </summary>
    Public Code As String

    ''' <summary>
    ''' Input opens Reader. Output overwrites and Append appends through Writer, after creating the
    ''' folder. Other modes open nothing. A failed open leaves both streams Nothing and records the
    ''' message in Code.
    ''' </summary>
    <DebuggerStepThrough()> Sub New(ByVal Path As String, Optional ByVal Mode As Microsoft.VisualBasic.OpenMode = OpenMode.Input, Optional ByVal UTF8 As Boolean = False)
        Try
            Dim Encode = Me.FileEncode
            If UTF8 Then Encode = System.Text.Encoding.GetEncoding("utf-8")
            Select Case Mode
                Case OpenMode.Input
                    Reader = New StreamReader(Path, Encode)
                Case OpenMode.Output
                    CreateDirectory(IO.Path.GetDirectoryName(Path))
                    Writer = New StreamWriter(Path, False, Encode)
                Case OpenMode.Append
                    CreateDirectory(IO.Path.GetDirectoryName(Path))
                    Writer = New StreamWriter(Path, True, Encode)
            End Select
        Catch ex As Exception
            Code = ex.Message
        End Try
    End Sub

    <DebuggerStepThrough()> Public Function Close() As String
        Dispose()
        Return Code
    End Function

    ''' <summary>
    ''' Each stream is set to Nothing after disposal, so a second call does nothing.
    ''' </summary>
    <DebuggerStepThrough()> Public Overridable Sub Dispose() Implements IDisposable.Dispose
        If isObject(Reader) Then
            Reader.Dispose()
            Reader = Nothing
        End If
        If isObject(Writer) Then
            Writer.Dispose()
            Writer = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Also True when no reader is open, so reads on a write-mode or failed file return at once.
    ''' </summary>
    <DebuggerStepThrough()> Public Function Eof() As Boolean
        If isObject(Reader) Then Return Reader.Peek <= -1
        Return True
    End Function

    ''' <summary>
    ''' Returns Nothing at end of file or after a read error recorded in Code.
    ''' </summary>
    <DebuggerStepThrough()> Public Function Read() As String
        Try
            If Eof() = False Then
                Return Reader.ReadLine()
            End If
        Catch ex As Exception
            Code = ex.Message
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Suited to a While loop: returns False at end of file, otherwise stores the next line in
    ''' Text.
    ''' </summary>
    <DebuggerStepThrough()> Public Function Read(ByRef Text As String) As Boolean
        If Eof() Then Return False
        Text = Me.Read()
        Return True
    End Function

    ''' <summary>
    ''' Writer is Nothing in input mode or after a failed open. The resulting exception is caught
    ''' and its message kept in Code.
    ''' </summary>
    <DebuggerStepThrough()> Public Sub Write(ByVal Text As String)
        Try
            Writer.WriteLine(Text)
        Catch ex As Exception
            Code = ex.Message
        End Try
    End Sub


    <DebuggerStepThrough()> Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of String) Implements System.Collections.Generic.IEnumerable(Of String).GetEnumerator
        Return New cFileEnumerator(Me)
    End Function

    <DebuggerStepThrough()> Public Function GetEnumeratorObject() As System.Collections.IEnumerator
        Return New cFileEnumerator(Me)
    End Function

    Private Function IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return GetEnumeratorObject()
    End Function

    ''' <summary>
    ''' Holds no position of its own. MoveNext only checks Eof, and each read of Current consumes a
    ''' line, so Current must be read exactly once per MoveNext, as For Each does. Reset does
    ''' nothing, so the lines can be enumerated only once.
    ''' </summary>
    Public Class cFileEnumerator
        Implements IEnumerator(Of String)

        Public File As cFile

        <DebuggerStepThrough()> Sub New(ByVal File As cFile)
            Me.File = File
        End Sub

        Public ReadOnly Property Current() As String Implements System.Collections.Generic.IEnumerator(Of String).Current
            <DebuggerStepThrough()> Get
                Return File.Read()
            End Get
        End Property

        Private ReadOnly Property IEnumerator_Current() As Object Implements System.Collections.IEnumerator.Current
            <DebuggerStepThrough()> Get
                Return File.Read()
            End Get
        End Property

        <DebuggerStepThrough()> Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            Return File.Eof = False
        End Function

        <DebuggerStepThrough()> Public Sub Reset() Implements System.Collections.IEnumerator.Reset

        End Sub

        #Region "IDisposable Support"
        <DebuggerStepThrough()> Public Sub Dispose() Implements System.IDisposable.Dispose

        End Sub


        #End Region

    End Class
End Class
