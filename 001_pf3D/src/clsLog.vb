''' <summary>
''' Appends timestamped, comma-separated lines to Shift_JIS files in a log folder beside the
''' executing assembly, and creates that folder on construction. Unless LogFileName is set to a name
''' ending in .log, each write goes to the base name + an MMdd day stamp + .log, so a new file
''' starts each day. Each write opens, appends and closes the file, and On Error Resume Next
''' swallows failures. KillOldLog deletes matching files by creation time.
''' </summary>
Public Class clsLog
    Protected Const mcModuleNm As String = "clsLog:"

    Protected Const msExt As String = ".log"
    Protected mstrPath As String
    Protected msFname As String
    Protected mbNotDate As Boolean
    Protected Const msDateFormat As String = "yyyy/MM/dd HH:mm:ss.ff"

    Protected Sub Class_Initialize_Renamed()
        On Error Resume Next

        mstrPath = System.Reflection.Assembly.GetExecutingAssembly.Location
        ' The assembly path is cut after its last separator, leaving only the folder.
        mstrPath = Left(mstrPath, InStrRev(mstrPath, IO.Path.DirectorySeparatorChar))

        If Right(mstrPath, 1) <> "\"c And Right(mstrPath, 1) <> "/"c Then
            mstrPath = mstrPath & "\"
        End If
        mstrPath = mstrPath & "log\"

        If Not System.IO.Directory.Exists(mstrPath) Then
            System.IO.Directory.CreateDirectory(mstrPath)
        End If

    End Sub

    Public Sub New()
        msFname = "Log"
        Class_Initialize_Renamed()

    End Sub
    Public Sub New(ByVal ss As String)
        ' The name is set directly, bypassing the .log check in LogFileName, so New("app.log")
        ' still gets a day stamp and .log appended.
        msFname = ss
        Class_Initialize_Renamed()

    End Sub

    ' 　viLogに出力するログパス(無印バージョン)
    '--------------------------------------------------------------------------------
    ' @param[in]         strPath      設定する出力パス(Dir)
    '--------------------------------------------------------------------------------
    Public Property LogDirPath() As String
        Get
            LogDirPath = mstrPath
        End Get
        Set(ByVal strPath As String)
            ' バックスラッシュまたはスラッシュが付属していない場合は\を付属させる
            If Right$(strPath, 1) <> "\"c And Right$(strPath, 1) <> "/"c Then
                strPath = strPath & "\"
            End If

            ' フルパス指定かを確認する('X:\'又は'Z:/'の形を取っているか？)
            If strPath.IndexOf(":") > 0 Then
                ' ドライブ名の後にはコロンしかない
                ' フォルダが存在するかを確認して作成する
                Try
                    ' Only paths with a colon after the first character, such as drive-letter
                    ' paths, are accepted. Relative or UNC paths, and folders that cannot be
                    ' created, leave the previous path in place.
                    If Not System.IO.Directory.Exists(strPath) Then System.IO.Directory.CreateDirectory(strPath)
                    mstrPath = strPath
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property

    Public Property LogFileName() As String
        Get
            LogFileName = msFname
        End Get
        Set(ByVal Value As String)
            msFname = Value
            ' A name longer than four characters that ends in .log (any case) is used verbatim
            ' with no day stamp. Any other name, including Nothing, gets the stamp.
            mbNotDate = False
            If Value IsNot Nothing Then
                If Value.Length > msExt.Length Then
                    Dim sTmpExt As String = Value.Substring(Value.Length - msExt.Length)
                    If sTmpExt.ToLower = msExt Then
                        mbNotDate = True
                    End If
                End If
            End If

        End Set
    End Property

    Public Overridable Function WriteLog(ByRef sModule As String, ByVal sFunc As String, ByRef sMsg As String) As Boolean
        ' Joins the module and function as "module.func" in the function column.
        WriteLog(sModule & "." & sFunc, sMsg)

    End Function

    Public Overridable Function WriteLog(ByRef psFunctionName As String, ByRef psMessage As String) As Boolean
        Dim oFs As System.IO.StreamWriter
        Dim strFileName As String

        On Error Resume Next

        If Not mbNotDate Then
            strFileName = mstrPath & msFname & Format$(Today, "MMdd") & msExt
        Else
            strFileName = mstrPath & msFname
        End If

        ' Append mode creates the file when it is missing. If opening fails, the line is lost
        ' without notice.
        oFs = New System.IO.StreamWriter(strFileName, True, System.Text.Encoding.GetEncoding(932))  'shift_JIS
        oFs.WriteLine(Format$(Now, msDateFormat) & "," & psFunctionName & "," & psMessage)
        oFs.Close()

    End Function

    Public Overridable Function WriteErrLog(ByRef sModule As String, ByVal sFunc As String, ByRef sMsg As String) As Boolean
        WriteErrLog(sModule & "." & sFunc, sMsg)

    End Function

    Public Overridable Function WriteErrLog(ByRef psFunctionName As String, ByRef psMessage As String) As Boolean
        Dim oFs As System.IO.StreamWriter
        Dim strFileName As String

        On Error Resume Next

        If Not mbNotDate Then
            strFileName = mstrPath & msFname & Format$(Today, "MMdd") & msExt
        Else
            strFileName = mstrPath & msFname
        End If
        oFs = New System.IO.StreamWriter(strFileName, True, System.Text.Encoding.GetEncoding(932))  ' shift_jis
        ' Uses the same layout as WriteLog, with [Err] prefixed to the message.
        oFs.WriteLine(Format$(Now, msDateFormat) & "," & psFunctionName & ",[Err]" & psMessage)
        oFs.Close()

    End Function

    ''' <summary>
    ''' Example: with the default of 5, files created more than five days before now are deleted. A
    ''' file qualifies when its full path contains the base name past position 0 and contains .log
    ''' anywhere, so other files sharing the base name match too. An error such as a locked file
    ''' ends the scan early.
    ''' </summary>
    Public Overridable Function KillOldLog(Optional ByRef pintDays As Short = 5) As Boolean
        On Error GoTo L0
        Dim sa() As String
        Dim ddt, dtLimit As DateTime
        Dim i As Integer
        Dim sngDate As Short

        If IsError(pintDays) Then
            pintDays = 5
        End If

        sngDate = CShort(pintDays * -1)

        sa = System.IO.Directory.GetFiles(mstrPath)

        dtLimit = Now.AddDays(sngDate)

        For i = 0 To sa.GetUpperBound(0)
            If sa(i).IndexOf(msFname) > 0 And sa(i).IndexOf(msExt) > 0 Then
                ddt = System.IO.File.GetCreationTime(sa(i))
                If ddt.CompareTo(dtLimit) < 0 Then
                    System.IO.File.Delete((sa(i)))
                End If
            End If
        Next

        Exit Function
L0:
    End Function

End Class
