' Shared helpers for finding a control's host form, splitting a prefix from a number, program
' paths, a single-instance start check, CSV logging, recursive file walks and zipped XML storage.
' SaveZip and LoadZip both work in the ZipFile work folder. SaveZip writes Data.xml there and zips
' it, and LoadZip extracts into it and reads Data.xml back. MakeZipFile serves both of them and
' chooses the direction from the extension.
Imports System.IO

Public Module Common23

#Region "----------------------------------------------------------------------"

    ''' <summary>
    ''' Walks outward until it reaches a Form, or returns Nothing when the chain ends. Ordinary
    ''' controls follow Parent. A drop-down menu has no Parent, so the walk continues from its owner
    ''' item's strip or, for a context menu, from the control it was opened on.
    ''' </summary>
    Public Function GetParentForm(ByVal Control As Control) As Form
        While True
            '	Form 型なら返す
            Dim F = TryCast(Control, Form)
            If isObject(F) Then
                Return F
            End If

            '	null 以外で Parent がある場合は継続
            If isNothing(Control) Then
                Exit While
            ElseIf isObject(Control.Parent) Then
                Control = Control.Parent
            Else
                '	ContextMenuStrip の場合は origin から辿る
                Dim P = TryCast(Control, ToolStripDropDownMenu)
                If isNothing(P) Then Exit While
                If isObject(P.OwnerItem) Then
                    Control = P.OwnerItem.Owner
                ElseIf TypeOf P Is ContextMenuStrip Then
                    Control = DirectCast(P, ContextMenuStrip).SourceControl
                Else
                    Exit While
                End If
            End If
        End While
        Return Nothing

    End Function

#End Region

#Region "----------------------------------------------------------------------"

    ''' <summary>
    ''' The prefix is one character if the second character is a digit, otherwise two, and a rest
    ''' that is not numeric becomes "1". Examples: "C12" gives "C" and "12", "Fe2" gives "Fe" and
    ''' "2", and "O" gives "O" and "1".
    ''' </summary>
    Public Sub SeparateAtomValue(ByRef Atom As String, ByRef Value As String, ByVal Text As String)
        If IsNumeric(Mid(Text, 2, 1)) Then
            Atom = Left$(Text, 1)
            Value = Mid$(Text, 2)
        Else
            Atom = Left(Text, 2)
            Value = Mid$(Text, 3)
        End If

        Atom = Trim(Atom)
        If Not IsNumeric(Value) Then Value = "1"

    End Sub

#End Region

#Region "パス----------------------------------------------------------------------"

    Function BasePath(Optional ByVal Name As String = "") As String
        Dim Temp = Path.GetDirectoryName(Path.GetDirectoryName(Path.GetDirectoryName(Path.GetDirectoryName(Application.ExecutablePath))))
        Return Path.Combine(ProgramPath("Base"), Name)
    End Function

    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function ImagePath(Optional ByVal Name As String = "") As String
        Return Path.Combine(ProgramPath("Image"), Name)
    End Function

#End Region

#Region "----------------------------------------------------------------------"

    Public Function StartProgram() As Boolean
        '	すでに起動していたらエラー
        Dim p = Process.GetProcessesByName(Path.GetFileNameWithoutExtension(Application.ExecutablePath))
        ' The current process is counted too, so more than one match means another copy of this
        ' executable is already running.
        If p.Count > 1 Then Return False

        Directory.CreateDirectory(RecipePath(""))

        Return True
    End Function

    ''' <summary>
    ''' Appends a line of the current time and Text to SystemPath(Name). Only a file that does not
    ''' exist yet first gets its folder and a header of Date followed by Title.
    ''' </summary>
    Public Sub RecordProgram(ByVal Name As String, ByVal Text As String, ByVal Title As String)
        Dim Path = SystemPath(Name)

        '	ヘッダー
        If Not File.Exists(Path) Then
            Directory.CreateDirectory(IO.Path.GetDirectoryName(Path))
            File.AppendAllText(Path, "Date," & Title & vbNewLine)
        End If

        File.AppendAllText(Path, Format(Now(), "") & "," & Text & vbNewLine)
    End Sub

    Public Delegate Sub FileAction(ByVal Wait As cWait, ByVal Path As String)

    '	再帰ファイルアクション
    Public Sub FileActionLoop(ByVal Wait As cWait, ByVal Path As String, ByVal Action As FileAction)
        '	アクション実行
        Dim Files = Directory.GetFiles(IO.Path.GetDirectoryName(Path), IO.Path.GetFileName(Path))
        ' Path is a folder plus a file pattern, e.g. C:\R\*.csv. Matches in C:\R are handled
        ' first, then each subfolder is searched with the same pattern, depth first.
        For Each File In Files
            Action.Invoke(Wait, File)
        Next

        '	フォルダーをすべて調べて、Path フォルダーから起動
        Dim Folders = Directory.GetDirectories(IO.Path.GetDirectoryName(Path))
        For Each Folder In Folders
            FileActionLoop(Wait, IO.Path.Combine(Folder, IO.Path.GetFileName(Path)), Action)
        Next
    End Sub

#End Region

#Region "----------------------------------------------------------------------"

    ''' <summary>
    ''' Data goes to Data.xml in the work folder, the folder is packed into ZipFile.zip beside it,
    ''' and that archive is copied to Path.
    ''' </summary>
    <DebuggerStepThrough()> _
    Public Sub SaveZip(ByVal Path As String, ByVal Data As Object)
        Dim P = WorkPath("ZipFile")
        CreateDirectory(P, True)
        SaveXML(P & "\Data.xml", Data)
        MakeZipFile(P)
        FileCopy(P & ".zip", Path)
    End Sub

    ''' <summary>
    ''' A missing file gives Nothing. A file starting with "&lt;?xml" is read directly; anything
    ''' else is taken as a SaveZip archive, copied into the work area, extracted, and read from its
    ''' Data.xml.
    ''' </summary>
    <DebuggerStepThrough()> _
    Public Function LoadZip(ByVal Path As String, ByVal Type As Type) As Object
        '	パスが存在しない場合は戻る
        If Not File.Exists(Path) Then Return Nothing

        '	先頭が xml かしらべる
        Dim xml As Boolean
        Using File As New cFile(Path, OpenMode.Input, False)
            Dim L = File.Read()
            If Left(L, 5) = "<?xml" Then xml = True
        End Using
        If xml Then
            Return LoadXML(Path, Type)
        Else
            '	存在した場合は解凍してからロード
            Dim P = WorkPath("ZipFile")
            FileCopy(Path, P & ".zip")
            MakeZipFile(P & ".zip")
            Return LoadXML(P & "\Data.xml", Type)
        End If
    End Function

    Public Sub MakeZipFile(ByVal Path1 As String)
        '	フォルダー処理
        If System.IO.Path.GetExtension(Path1).ToUpper = ".zip".ToUpper Then
            Dim outputDir As String = IO.Path.Combine(IO.Path.GetDirectoryName(Path1), IO.Path.GetFileNameWithoutExtension(Path1))

            '	もし出力先のフォルダがすでに存在していたら、削除する
            If Directory.Exists(outputDir) Then
                ' Deleting the folder first keeps files from an earlier extraction out of the
                ' result.
                Directory.Delete(outputDir, True)
            End If
            Directory.CreateDirectory(outputDir)

            Using zip As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(Path1, New Ionic.Zip.ReadOptions With {.Encoding = System.Text.Encoding.GetEncoding("shift_jis")})
                zip.ExtractExistingFile = Ionic.Zip.ExtractExistingFileAction.OverwriteSilently 'ファイルが既に存在する場合は上書きする
                ' The trailing separator makes the prefix test exact. With output C:\W\ZipFile,
                ' entries that resolve to C:\W\x.txt or to C:\W\ZipFile2\a both fail the test
                ' against C:\W\ZipFile\ and are skipped.
                Dim baseDir As String = IO.Path.GetFullPath(outputDir).TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
                Dim e2 As Ionic.Zip.ZipEntry
                For Each e2 In zip
                    '	出力先フォルダーの外を指すエントリーは展開しない
                    Dim target As String = IO.Path.GetFullPath(IO.Path.Combine(outputDir, e2.FileName))
                    If Not target.StartsWith(baseDir, StringComparison.OrdinalIgnoreCase) Then Continue For
                    'ZIP内のファイルを展開する
                    e2.Extract(outputDir)
                Next
            End Using
            Exit Sub
        End If

        'zipファイルの作成
        Dim ZipPath = Path1 & ".zip"
Retry:
        On Error GoTo Retry
        Using zip As New Ionic.Zip.ZipFile
            zip.ProvisionalAlternateEncoding = System.Text.Encoding.GetEncoding("shift_jis")
            zip.CompressionLevel = Ionic.Zlib.CompressionLevel.BestCompression
            zip.UseZip64WhenSaving = Ionic.Zip.Zip64Option.AsNecessary
            zip.ZipErrorAction = Ionic.Zip.ZipErrorAction.Skip
            'ZipにAdd
            MakeZipFileSub(zip, Path1, "")

            zip.Save(ZipPath)
        End Using
    End Sub

    ''' <summary>
    ''' Each folder level adds its name to SubPath, so Path1\A\B\x.xml is stored as A\B\x.xml, while
    ''' files directly in Path1 sit at the archive root.
    ''' </summary>
    Private Sub MakeZipFileSub(ByVal zip As Ionic.Zip.ZipFile, ByVal Path As String, ByVal SubPath As String)
        '	ファイル
        Dim Files = Directory.GetFiles(Path)
        For Each File In Files
            zip.AddFile(File, SubPath)
        Next

        '	フォルダー
        Dim Folders = Directory.GetDirectories(Path)
        For Each Folder In Folders
            MakeZipFileSub(zip, Folder, (iif(SubPath <> "", SubPath & "\", "") & IO.Path.GetFileName(Folder)))
        Next
    End Sub

#End Region

End Module
