Option Explicit On 
Option Strict On

Imports System
Imports System.IO
Imports System.Text
Imports System.Collections
Imports System.Collections.Generic

''' <summary>
''' Line-by-line text file. Errors are not thrown but kept as message text in Code. Depending on
''' Mode, only Reader or only Writer is opened, and neither if opening fails.
''' </summary>
Public Class cFile
    Implements System.Collections.Generic.IEnumerable(Of String), System.IDisposable

    Public FileEncode As Encoding
    Public Reader As StreamReader
    Public Writer As StreamWriter
    Public Code As String

    '****************************************************************
    '機能      : コンストラクタ
    '返り値    : 
    '引数      : Path : ファイルのパス
    '            Mode : ファイルモード
    '            UTF8 : UTF-8フラグ True=UTF-8,False=SHIFT-JIS
    '補足      : 
    '****************************************************************
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Sub New(ByVal Path As String, Optional ByVal Mode As OpenMode = OpenMode.Input, Optional ByVal UTF8 As Boolean = False)
        ' FileEncode stays Shift_JIS even when UTF8 is True; the UTF-8 choice only reaches the
        ' stream through CodeType.
        FileEncode = Encoding.GetEncoding("shift_jis")
        Try
            Dim CodeType As Encoding = FileEncode : If UTF8 Then CodeType = Encoding.GetEncoding("utf-8")
            ' Any other OpenMode opens nothing, so Eof reports True and Write records an error in
            ' Code.
            Select Case Mode
                Case OpenMode.Input         '読込
                    Reader = New StreamReader(Path, CodeType)
                Case OpenMode.Output        '書込
                    ' Missing parent folders are created first. Output truncates an existing file,
                    ' while Append adds to its end.
                    CreateDirectory(System.IO.Path.GetDirectoryName(Path), False)
                    Writer = New StreamWriter(Path, False, CodeType)
                Case OpenMode.Append        '追記
                    CreateDirectory(System.IO.Path.GetDirectoryName(Path), False)
                    Writer = New StreamWriter(Path, True, CodeType)
            End Select
        Catch ex As Exception
            ' Code holds only the latest message; a later error overwrites an earlier one.
            Code = ex.Message
        End Try
    End Sub

    '****************************************************************
    '機能      : クローズ
    '返り値    : エラーコード
    '引数      : 
    '補足      : 
    '****************************************************************
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function Close() As String
        ' Code is never cleared, so this returns the last error of any call, or Nothing if none
        ' occurred.
        Dispose()
        Return Code
    End Function

    '****************************************************************
    '機能      : クローズ
    '返り値    : 
    '引数      : 
    '補足      : 
    '****************************************************************
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        ' Resetting to Nothing makes a second Dispose do nothing.
        If isObject(Reader) Then
            Reader.Dispose()
            Reader = Nothing
        End If
        If isObject(Writer) Then
            Writer.Dispose()
            Writer = Nothing
        End If
    End Sub

    '****************************************************************
    '機能      : ファイル終端検査
    '返り値    : 終端ならTrue
    '引数      : 
    '補足      : 
    '****************************************************************
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function Eof() As Boolean
        If isObject(Reader) Then
            Return (Reader.Peek() <= -1)
        End If
        Return True
    End Function

    '****************************************************************
    '機能      : １行読込
    '返り値    : 読込テキスト
    '引数      : 
    '補足      : 
    '****************************************************************
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function Read() As String
        ' Returns Nothing at end of file or on error. An empty line returns "", so Nothing marks
        ' the end.
        Try
            If Not Eof() Then
                Return Reader.ReadLine()
            End If
        Catch ex As Exception
            Code = ex.Message
        End Try
        Return Nothing
    End Function

    '****************************************************************
    '機能      : テキスト読込
    '返り値    : フラグ
    '引数      : Text : 読み込みテキスト
    '補足      : 
    '****************************************************************
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function Read(ByRef Text As String) As Boolean
        ' When False, Text is left unchanged. True still comes back if the read itself failed,
        ' with Text Nothing and the message in Code.
        If Eof() Then
            Return False
        End If
        Text = Me.Read()
        Return True
    End Function

    '****************************************************************
    '機能      : テキスト書込
    '返り値    : 
    '引数      : Text : 書込テキスト
    '補足      : 
    '****************************************************************
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Sub Write(ByVal Text As String)
        Try
            Writer.WriteLine(Text)
        Catch ex As Exception
            Code = ex.Message
        End Try
    End Sub

    '****************************************************************
    '機能      : Foreach構文用
    '返り値    : 反復子
    '引数      : 
    '補足      : 
    '****************************************************************
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of String) Implements System.Collections.Generic.IEnumerable(Of String).GetEnumerator
        ' Every enumerator shares this file's reader position, so two loops over one cFile
        ' interleave lines, and Reset cannot rewind.
        Return New cFileEnumerator(Me)
    End Function

    '****************************************************************
    '機能      : Foreach構文用
    '返り値    : 反復子
    '引数      : 
    '補足      : 
    '****************************************************************
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function GetEnumeratorObject() As System.Collections.IEnumerator
        Return New cFileEnumerator(Me)
    End Function

    '****************************************************************
    '機能      : Foreach構文用
    '返り値    : 反復子
    '引数      : 
    '補足      : 
    '****************************************************************
    Private Function System_Collections_IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return GetEnumeratorObject()
    End Function

    '****************************************************************
    '機能      : 反復子
    '返り値    : 
    '引数      : 
    '補足      : 
    '****************************************************************
    Public Class cFileEnumerator : Implements System.Collections.Generic.IEnumerator(Of String)
        Public File As cFile            '管理対象のファイル
        <System.Diagnostics.DebuggerStepThrough()> _
        Public Sub New(ByVal File As cFile)
            Me.File = File
        End Sub
        ''' <summary>
        ''' Each Get consumes a line, so Current must be read exactly once per MoveNext; reading it
        ''' twice skips a line.
        ''' </summary>
        Public ReadOnly Property Current() As String Implements System.Collections.Generic.IEnumerator(Of String).Current
            <System.Diagnostics.DebuggerStepThrough()> _
            Get
                Return File.Read()
            End Get
        End Property
        Private ReadOnly Property System_Collections_IEnumerator_Current() As Object Implements System.Collections.IEnumerator.Current
            <System.Diagnostics.DebuggerStepThrough()> _
            Get
                Return File.Read()
            End Get
        End Property
        <System.Diagnostics.DebuggerStepThrough()> _
        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            ' Only peeks and never advances; the read happens in Current.
            Return (Not File.Eof())
        End Function
        <System.Diagnostics.DebuggerStepThrough()> _
        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
        End Sub
        <System.Diagnostics.DebuggerStepThrough()> _
        Public Sub Dispose() Implements System.IDisposable.Dispose
        End Sub
    End Class

End Class
