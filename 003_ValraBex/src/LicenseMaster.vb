Partial Class LicenseMaster
    Private Sub cmdMake_Click(sender As Object, e As EventArgs) Handles MakeButton.Click
        Dim Code As String

        Code = LicenseBox.Text
        Try
            ' The code must have the bracketed 41-character shape MakeHash produces: "[" at 0,
            ' hyphens every five characters and "]" at 40. A string too short makes Substring
            ' throw, which also reaches Formead.
            If Code.Substring(0, 1) <> "[" Then GoTo Formead
            If Code.Substring(5, 1) <> "-" Then GoTo Formead
            If Code.Substring(10, 1) <> "-" Then GoTo Formead
            If Code.Substring(15, 1) <> "-" Then GoTo Formead
            If Code.Substring(20, 1) <> "-" Then GoTo Formead
            If Code.Substring(25, 1) <> "-" Then GoTo Formead
            If Code.Substring(30, 1) <> "-" Then GoTo Formead
            If Code.Substring(35, 1) <> "-" Then GoTo Formead
            If Code.Substring(40, 1) <> "]" Then GoTo Formead

            '-期限付オプション----------------------------
            Dim OptStr$ = ""
            ' A non-zero day count in FreeBox adds an expiry such as ":2030/01/31". It is hashed
            ' together with the code and also appended in clear, so CheckCode can read the date
            ' and rehash it.
            If Val(FreeBox.Text) <> 0 Then
                OptStr = ":" & Format(Now.AddDays(Val(FreeBox.Text)), "yyyy/MM/dd")
            End If
            Code = MakeCode(Code & OptStr) & OptStr
            '-----------------------------------------------

            InputBox2(Code, "Code", Nothing)
        Catch ex As Exception
            GoTo Formead
        End Try
        Exit Sub

Formead:
        MsgBox("Format Error", MsgBoxStyle.OkOnly, "Message")
    End Sub

    Private Shared Function CheckCode(ByVal Path As String) As Boolean
        Dim hem$

        '-前処理-------------------------
        hem$ = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\HARDWARE\DESCRIPTION\System\CentralProcessor\0", "ProcessorNameString", "")
        ' Builds a machine fingerprint from the CPU name, the machine name and the creation times
        ' of the system and program-files folders.
        hem = hem & "_" & Environment.MachineName
        hem = hem & "_" & IO.Directory.GetCreationTime(Environment.GetFolderPath(Environment.SpecialFolder.System))
        hem = hem & "_" & IO.Directory.GetCreationTime(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles))

        '-個別拡張--------------------------
        Using TextFile As New cFile(Path, OpenMode.Input, False)
            For Each Line As String In TextFile
                Line = Trim(Line)
                ' Each non-blank line of the file is appended, except comment lines starting with
                ' ' and the Code= line, so editing those lines changes the fingerprint.
                If Line <> "" And Strings.Left(Line, 1) <> "'" And Strings.Left(Line, 5) <> "Code=" Then
                    hem = hem & "_" & Line
                End If
            Next Line
        End Using

        '-コード照合------------------------
        Dim code As String 'ライセンスコード
        Dim code1 As String 'ZaldefenToコード
        Dim code2 As String 'ファイル記録コード
        Dim code0 As String 'ファイル記録装飾
        Dim str$()

        ' code1 is the request code the user sends, in the same form cmdMake_Click accepts.
        code1 = MakeHash(hem)
Retry:
        Dim iniCode = Basic.GetIniFileValue("Code", "License", Path, "")
        code0 = ""
        ' The stored value is "[hash]" or "[hash]:yyyy/MM/dd", and the date part is rehashed with
        ' code1 just as cmdMake_Click did.
        str = Split(iniCode, ":")
        If UBound(str) = 1 Then code0 = ":" & str(1)
        code2 = MakeCode(code1 & code0)
        code = str(0)
        If code0 <> "" Then
            code0 = code0.Substring(1)
            ' Parses the date by fixed positions, so it must keep the yyyy/MM/dd layout.
            Dim lCdate = New DateTime(code0.Substring(0, 4), code0.Substring(5, 2), code0.Substring(8, 2))
            Dim nowtime = GetWindowTime()
            If nowtime.Ticks = Nothing Then
                Basic.MsgBox("Internet Error(MineVik)", MsgBoxStyle.OkOnly, "Message")
                Return False
            End If
            ' After the expiry date, clearing code2 makes the comparison below fail.
            If nowtime.Ticks > lCdate.Ticks Then
                Basic.MsgBox("License Limit(MineVik)", MsgBoxStyle.OkOnly, "Message")
                code2 = ""
            End If
        End If

        ' On a mismatch, copies the request code to the clipboard, asks for a license, saves it
        ' and retries; empty input ends with False.
        If code2 <> code Then
            'ライセンス不一致
            Basic.SetClipboardText(code1)
            code = Basic.InputBox2(code1, "Input License", Nothing)
            If code = "" Then Return False
            Basic.SetIniFileValue("Code", "License", Basic.SystemPath("License.ini"), code)
            GoTo Retry
        End If

        Return True
    End Function

    '-コード検算--------------------------
    Private Shared Function MakeCode(ByVal code) As String
        Return MakeHash("SALT_PREFIX_" & code & "_SALT_SUFFIX")
    End Function

    '-ハッシュ---------------------------
    Private Shared Function MakeHash(ByVal Text As String) As String
        Dim bytSrc As Byte() = System.Text.Encoding.ASCII.GetBytes(Text)
        Dim md5 As New System.Security.Cryptography.MD5CryptoServiceProvider()
        Dim bytDst As Byte() = md5.ComputeHash(bytSrc)
        Dim result As String = BitConverter.ToString(bytDst)
        ' BitConverter gives 47 characters, "AA-BB-...", for the 16 MD5 bytes. Each Remove drops
        ' every second hyphen, with indices adjusted for earlier removals, which leaves eight
        ' 4-digit groups: 39 characters, 41 with the brackets.
        result = result.Remove(2, 1).Remove(7, 1).Remove(12, 1).Remove(17, 1).Remove(22, 1).Remove(27, 1).Remove(32, 1).Remove(37, 1)
        Return "[" & result & "]"
    End Function

    Private Shared Function GetWindowTime() As DateTime
        Try
            ' Sends a 48-byte NTP request over UDP port 123 to a public time server.
            Dim udpClient As New System.Net.Sockets.UdpClient("time.windows.com", 123)
            Dim data(47) As Byte
            data(0) = &HB
            data(1) = &HB
            data(2) = &HB
            data(3) = &HB

            udpClient.Send(data, data.Length)
            Dim remoteIPEndPoint As System.Net.IPEndPoint = Nothing
            Dim receiveBytes As Byte() = udpClient.Receive(remoteIPEndPoint)
            udpClient.Close()

            ' Bytes 40–43 hold the big-endian seconds since 1900 of the server's transmit
            ' timestamp, and 2208988800 is the number of seconds from 1900 to 1970.
            Dim secs As Long = receiveBytes(40) * &H100
            secs = (secs + receiveBytes(41)) * &H100
            secs = (secs + receiveBytes(42)) * &H100
            secs = secs + receiveBytes(43)
            secs = secs - 2208988800L

            Dim dt As New DateTime(1970, 1, 1)
            dt = dt.AddSeconds(secs)
            dt = dt.AddHours(9)

            Return dt
        Catch ex As Exception
            ' Any failure returns a DateTime with zero ticks, which CheckCode treats as a network
            ' error.
            Return Nothing
        End Try
    End Function

    Public Shared Function CheckLicense(ByVal Path As String) As Boolean
        ' This is the public entry called by License.CheckLicense.
        Return CheckCode(Path)
    End Function
End Class
