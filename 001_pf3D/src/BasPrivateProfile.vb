''' <summary>
''' Wraps the Windows INI profile API for reading and writing string values. GetProfileStr reads a
''' key into a fixed buffer. When the key is absent, it returns the caller's default and also writes
''' that default into the file, so a first run fills the INI with defaults. WriteProfileStr writes a
''' value and reports success as a Boolean.
''' </summary>
Module BasPrivateProfile
    Private msClsName As String = "BasPrivateProfile:"
    '-------------------------------------------------------------------------------
    ' GetProfileString
    ' INIファイルからキー名に関する情報を取得する。
    '-------------------------------------------------------------------------------
    Private Const msNoData As String = "NODATA"      ' 無データ

    ''' <summary>
    ''' These are the ANSI ("A") kernel32 entry points, so strings are converted to the system code
    ''' page when they are passed.
    ''' </summary>
    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Public Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    Public Declare Function GetPrivateProfileInt Lib "kernel32" Alias "GetPrivateProfileIntA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal nDefault As Integer, ByVal lpFileName As String) As Integer

    Public Function GetProfileStr(ByVal sSection As String, _
                                  ByVal sEntry As String, _
                                  ByVal sDefault As String, _
                                  ByVal sFile As String) As String
        Dim nRet As Integer     ' 戻り値
        Dim sField As String    ' データフィールド
        Dim sData As String     ' 獲得データ


        sData = ""

        ' The buffer holds 512 spaces, but nSize is passed as 511, so the API truncates longer
        ' values.
        sData = sData.PadRight(512)

        sField = sData
        ' "NODATA" is passed as the API default so that a missing section or key can be detected.
        ' A key whose stored value is literally NODATA is handled the same way.
        nRet = GetPrivateProfileString(sSection.Clone, sEntry.Clone, msNoData.Clone, sField, Len(sField) - 1, sFile.Clone)

        ' The API ends its output with a null character, and the spaces after it are padding that
        ' is dropped here.
        sData = Left$(sField, InStr(sField, vbNullChar) - 1)
        If sData = msNoData Then
            sData = sDefault

            ' The default is written back so the key exists in the file afterwards; the result of
            ' this write is ignored.
            nRet = WritePrivateProfileString(sSection, sEntry, sDefault, sFile.Clone)
        End If

        GetProfileStr = sData

        Exit Function
    End Function


    '-------------------------------------------------------------------------------
    ' WriteProfileString
    ' INIファイルに情報を書き込む。
    '-------------------------------------------------------------------------------
    Public Function WriteProfileStr(ByVal sSection As String, _
                                    ByVal sEntry As String, _
                                    ByVal sWriteBuffer As String, _
                                    ByVal sFile As String) As Boolean
        Dim nRet As Integer     ' 戻り値

        nRet = WritePrivateProfileString(sSection, sEntry, sWriteBuffer, sFile.Clone)
        ' The API returns 0 on failure.
        WriteProfileStr = nRet <> 0  ' 0があれば失敗

        Exit Function
    End Function

End Module
