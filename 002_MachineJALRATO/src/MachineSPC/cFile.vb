Imports MachineJALRATO
Imports System.Text
Imports System.IO
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.VisualBasic
Namespace Global.MachineSPC
''' <summary>
''' Line-based text file wrapper. Failures are caught and their message is kept in Code rather than
''' thrown; Close returns it.
''' </summary>
Public Class cFile
    Implements IEnumerable(Of String),
               IDisposable
#Disable Warning SA0006 ' Field names must begin with upper-case letter
    ''' <summary>
    ''' The field initializer runs before the constructor body, so changing FileEncode after
    ''' construction does not affect the stream already opened.
    ''' </summary>
    Public FileEncode As Encoding = Encoding.GetEncoding("shift_jis")
#Enable Warning SA0006 ' Field names must begin with upper-case letter
#Disable Warning SA0007 ' Do not use underscores in identifiers
#Disable Warning SA0006 ' Field names must begin with upper-case letter
    Public Reader As StreamReader
#Enable Warning SA0006 ' Field names must begin with upper-case letter
#Enable Warning SA0007 ' Do not use underscores in identifiers
#Disable Warning SA0007 ' Do not use underscores in identifiers
#Disable Warning SA0006 ' Field names must begin with upper-case letter
    Public Writer As StreamWriter
#Enable Warning SA0006 ' Field names must begin with upper-case letter
#Enable Warning SA0007 ' Do not use underscores in identifiers
#Disable Warning SA0006 ' Field names must begin with upper-case letter
    Public Code As String
#Enable Warning SA0006 ' Field names must begin with upper-case letter
    '===============================================================================================
    'Title     :  開始
    'Parameter :  Path       ファイル名
    '          :  Mode       モード
    '          :  UTF8       UTF8フラグ
    'Return    :  なし
    '-----------------------------------------------------------------------------------------------
<DebuggerStepThrough>
    Public Sub New(
        ByVal Path As String,
        Optional ByVal Mode As OpenMode = OpenMode.Input,
        Optional ByVal UTF8 As Boolean = False)
        ' If opening fails, Reader and Writer stay Nothing and only Code records the failure.
        ' Later reads then see end of file, and later writes fail into Code.
        Try
            'エンコード
            Dim Encode = FileEncode
            If UTF8 Then
                ' Encoding.GetEncoding("utf-8") emits a byte order mark, so a file written from
                ' its start begins with one.
                Encode = Encoding.GetEncoding("utf-8")
            End If
            Select Case Mode
                'Input
                Case OpenMode.Input
                    Reader = New StreamReader(Path, Encode)
                'Output
                Case OpenMode.Output
                    ' StreamWriter does not create folders, so the directory must exist before the
                    ' writer opens.
                    CreateDirectory(System.IO.Path.GetDirectoryName(Path), False)
                    ' False overwrites an existing file.
                    Writer = New StreamWriter(Path, False, Encode)
                'Append
                Case OpenMode.Append
                    CreateDirectory(System.IO.Path.GetDirectoryName(Path), False)
                    ' True appends, and the file is created if absent.
                    Writer = New StreamWriter(Path, True, Encode)
            End Select
        Catch ex As Exception
            Code = ex.Message
        End Try
    End Sub
    '===============================================================================================
    'Title     :  終了
    'Parameter :  なし
    'Return    :  エラーメッセージ
    '-----------------------------------------------------------------------------------------------
<DebuggerStepThrough>
    Public Function Close() As String
        ' Returns the last recorded error message, or Nothing if no error occurred.
        Me.Dispose()
        Return Code
    End Function
    '===============================================================================================
    'Title     :  解放
    'Parameter :  なし
    'Return    :  なし
    '-----------------------------------------------------------------------------------------------
<DebuggerStepThrough>
    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        ' Fields are cleared after disposal, so Dispose can be called more than once.
        If isObject(Reader) Then
            Reader.Dispose()
            Reader = Nothing
        End If
        If isObject(Writer) Then
            Writer.Dispose()
            Writer = Nothing
        End If
    End Sub
    '===============================================================================================
    'Title     :  終了状態
    'Parameter :  なし
    'Return    :  True     終了している
    '          :  False    終了していない
    '-----------------------------------------------------------------------------------------------
<DebuggerStepThrough>
    Public Function [Eof]() As Boolean
        If isObject(Reader) Then
            ' Peek returns -1 at end of input. With no Reader (write mode or a failed open) Eof is
            ' True.
            Return Reader.Peek() <= -1
        End If
        Return True
    End Function
    '===============================================================================================
    'Title     :  １行読込
    'Parameter :  なし
    'Return    :  読み込んだデータ
    '-----------------------------------------------------------------------------------------------
<DebuggerStepThrough>
    Public Function Read() As String
        Try
            If Not [Eof]() Then
                Return Reader.ReadLine
            End If
        Catch ex As Exception
            Code = ex.Message
        End Try
        ' Nothing is returned both at end of file and after a read error; Code tells the two
        ' apart.
        Return Nothing
    End Function
    '===============================================================================================
    'Title     :  １行読込
    'Parameter :  Text       読み込んだデータ
    'Return    :  True     読み込めた
    '          :  False    終端に達した
    '-----------------------------------------------------------------------------------------------
<DebuggerStepThrough>
    Public Function Read(ByRef Text As String) As Boolean
        ' Suited to While loops: it returns False at the end and leaves Text untouched.
        If [Eof]() Then
            Return False
        Else
            Text = Read()
            Return True
        End If
    End Function
    '===============================================================================================
    'Title     :  １行出力
    'Parameter :  Text       データ
    'Return    :  なし
    '-----------------------------------------------------------------------------------------------
<DebuggerStepThrough>
    Public Sub Write(Optional ByVal Text As String = "")
        Try
            ' In input mode Writer is Nothing, so the resulting exception ends up in Code.
            Writer.WriteLine(Text)
        Catch ex As Exception
            Code = ex.Message
        End Try
    End Sub
#Disable Warning SA0008 ' Generator member must return a value of the correct type
    '===============================================================================================
    'Title     :  列挙子
    'Parameter :  なし
    'Return    :  オブジェクト
    '-----------------------------------------------------------------------------------------------
<DebuggerStepThrough>
    Public Function GetEnumerator() As IEnumerator(Of String) Implements IEnumerable(Of String).GetEnumerator
        ' Every enumerator shares the file's single reader. Enumerating consumes lines, and a
        ' second For Each continues where the first stopped.
        Return New cFileEnumerator(Me)
    End Function
    '===============================================================================================
    'Title     :  列挙子
    'Parameter :  なし
    'Return    :  オブジェクト
    '-----------------------------------------------------------------------------------------------
<DebuggerStepThrough>
    Public Function GetEnumeratorObject() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return New cFileEnumerator(Me)
    End Function
#Enable Warning SA0008 ' Generator member must return a value of the correct type
    '===============================================================================================
    'Title     :  列挙子
    'Parameter :  なし
    'Return    :  オブジェクト
    '-----------------------------------------------------------------------------------------------
    Public Class cFileEnumerator
        Implements IEnumerator(Of String)
#Disable Warning SA0007 ' Do not use underscores in identifiers
#Disable Warning SA0006 ' Field names must begin with upper-case letter
        Public File As cFile
#Enable Warning SA0006 ' Field names must begin with upper-case letter
#Enable Warning SA0007 ' Do not use underscores in identifiers
        '===============================================================================================
        'Title     :  開始
        'Parameter :  なし
        'Return    :  なし
        '-----------------------------------------------------------------------------------------------
<DebuggerStepThrough>
        Public Sub New(ByVal File As cFile)
            Me.File = File
        End Sub
        '===============================================================================================
        'Title     :  現在の値
        'Parameter :  なし
        'Return    :  現在の値
        '-----------------------------------------------------------------------------------------------
        Public ReadOnly Property Current As String Implements IEnumerator(Of String).Current
            <DebuggerStepThrough>
            Get
                ' Each access reads a new line, so reading Current twice in one step skips a line.
                Return File.Read
            End Get
        End Property
        '===============================================================================================
        'Title     :  現在の値
        'Parameter :  なし
        'Return    :  現在の値
        '-----------------------------------------------------------------------------------------------
        Private ReadOnly Property _Current As Object Implements IEnumerator.Current
            <DebuggerStepThrough>
            Get
                Return File.Read
            End Get
        End Property
        '===============================================================================================
        'Title     :  次の項目へ移動
        'Parameter :  (引数なし)
        'Return    : False 終端に到達
        '-----------------------------------------------------------------------------------------------
<DebuggerStepThrough>
        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            ' This does not advance; it only checks for remaining input. The read happens in
            ' Current.
            Return Not File.Eof
        End Function
        '===============================================================================================
        'Title     :  最初の項目に戻す
        'Parameter :  なし
        'Return    :  なし
        '-----------------------------------------------------------------------------------------------
<DebuggerStepThrough>
        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
        End Sub
        '===============================================================================================
        'Title     :  釈放
        'Parameter :  なし
        'Return    :  なし
        '-----------------------------------------------------------------------------------------------
<DebuggerStepThrough>
        Public Sub Dispose() Implements System.IDisposable.Dispose
        End Sub
    End Class
End Class
End Namespace
