Option Strict Off

Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Text
Imports Microsoft.Win32

''' <summary>
''' Two unrelated groups of shared helpers. The first is a per-machine license check and the
''' matching key issuer, which build keys from MakeHash and MakeCode and may add an expiry date
''' checked against network time. The second is numeric: a quadratic least-squares smoothing filter,
''' polynomial least squares, and the matrix and Gauss-Jordan routines they use.
''' </summary>
Public Class cEngine
    ''' <summary>
    ''' The machine string is built from the CPU name, the machine name and the creation times of
    ''' the system and program-files folders, then hashed. A stored key is accepted only when its
    ''' part before ":" equals MakeCode(machine hash + ":" + date suffix). Otherwise the user is
    ''' prompted, the new key is saved, and GoTo repeats the check until a key matches or the prompt
    ''' is cancelled, which throws.
    ''' </summary>
    Public Shared Sub CheckLicense()
        Dim Code, MyCode, Code_Md5, Time_Str As String
        Dim RegData As String = SystemPath("License.ini")
        MyCode = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\HARDWARE\DESCRIPTION\System\CentralProcessor\0", "ProcessorNameString", "")
        MyCode &= "_" & Environment.MachineName
        MyCode &= "_" & IO.Directory.GetCreationTime(Environment.GetFolderPath(Environment.SpecialFolder.System) & IO.Path.DirectorySeparatorChar)
        MyCode &= "_" & IO.Directory.GetCreationTime(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) & IO.Path.DirectorySeparatorChar)
        ' Code_Md5 has MakeHash's 41-character "[XXXX-...-XXXX]" form. It is shown to the user and
        ' is what MakeLicense expects as input.
        Code_Md5 = MakeHash(MyCode)
check_start:
        If (Registry = "") Then Registry = GetIniFileValue("Code", "License", RegData, "")
        Code = Registry

        ' When isShiftKey returns True, the stored key is discarded, which forces the prompt path.
        If isShiftKey() Then Code = ""

        Time_Str = ""
        ' A key is either "hash" or "hash:yyyy/MM/dd". Split of an empty key gives one empty
        ' element, so T(0) below is always valid.
        Dim T() As String = Split(Code, ":")
        If (T.Length = 2) Then Time_Str = ":" & T(1)

        Dim Ans, LicenseCode As String

        ' The ":date" suffix is hashed together with the machine hash, so changing the expiry date
        ' in a key changes the expected answer.
        Ans = MakeCode(Code_Md5 + Time_Str)
        LicenseCode = T(0)

        If (Not (Time_Str = "")) Then
            Time_Str = Time_Str.Substring(1)
            ' Reads fixed positions 0–3, 5–6 and 8–9, matching the "yyyy/MM/dd" layout MakeLicense
            ' writes. The result is midnight at the start of that day.
            Dim Date0 As DateTime = New DateTime(CInt(Time_Str.Substring(0, 4)), CInt(Time_Str.Substring(5, 2)), CInt(Time_Str.Substring(8, 2)))
            Dim Date1 As DateTime = GetWindowTime()
            ' Only dated keys contact the time server. If it can't be reached, the check throws
            ' instead of passing.
            If (Date1.Ticks = DateTime.MinValue.Ticks) Then Throw New Exception("Internet Error(MineVik)")
            ' Any network time after the start of the expiry day counts as expired, so a key dated
            ' for a given day already fails at 00:00:01 on that day.
            If (Date1.Ticks > Date0.Ticks) Then
                MsgBox("License Limit(MineVik)", Nothing)
                Ans = ""
            End If
        End If

        If (Ans = LicenseCode) Then Exit Sub

        ' The instructions file opens in Notepad while the InputBox shows the same code between
        ' ##### markers.
        ShowNotePad(Code_Md5)
        LicenseCode = InputBox("#####" & Code_Md5 & "#####", "Input License", Nothing)
        ' An empty InputBox result (cancel or blank) ends the check with an exception to the
        ' caller.
        If (LicenseCode = "") Then Throw New Exception("Cancel(MineVik)")
        ' Removes the ##### markers, so a pasted key works with or without them.
        While (LicenseCode.Substring(0, 1) = "#")
            LicenseCode = LicenseCode.Substring(1)
        End While
        While (LicenseCode.Substring(LicenseCode.Length - 1, 1) = "#")
            LicenseCode = LicenseCode.Substring(0, LicenseCode.Length - 1)
        End While
        ' The new key goes to both the ini file and the registry, along with the local time of
        ' entry. Only the registry value is read back on the retry.
        SetIniFileValue("Code", "License", SystemPath("License.ini"), LicenseCode)
        SetIniFileValue("Date", "License", SystemPath("License.ini"), Date.Now.ToString)
        Registry = LicenseCode
        GoTo check_start
    End Sub
    ''' <summary>
    ''' Writes the machine code and bilingual registration instructions to License.txt in WorkPath,
    ''' then starts Notepad on it through Shell. Shell returns without waiting for Notepad to close.
    ''' </summary>
    Public Shared Sub ShowNotePad(ByVal Code As String)
        Dim FName As String = WorkPath("License.txt")
        Using F As New cFile(FName, OpenMode.Output, False)
            With F
                .Write("Code: #####" & Code & "#####")
                .Write("Address: license@vendor.example")
                .Write("")
                .Write("")
                .Write("A license is not registered.")
                .Write("Please e-mail this Address this Code.")
                .Write("Put Code of the reply email in text box")
                .Write("License registration is completed.")
                .Write("")
                .Write("")
                .Write("ライセンスが登録されていません。")
                .Write("")
                .Write("このCodeをこのAddressにメールしてください。")
                .Write("返信メールのCodeをテキストボックスに入れて")
                .Write("ライセンス登録が完了します。")
            End With
        End Using
        Shell("NotePad.exe """ & FName & """", AppWinStyle.NormalFocus)
    End Sub
    ''' <summary>
    ''' The parameter is untyped, so it is concatenated as given. Wrapping it in fixed text before
    ''' hashing makes the answer differ from the plain machine hash.
    ''' </summary>
    Private Shared Function MakeCode(ByVal Code) As String
        Return MakeHash("SelsaVio_" & Code & "_GartaTra")
    End Function
    ''' <summary>
    ''' MD5 of the ASCII bytes; Encoding.ASCII turns any non-ASCII character into "?" first.
    ''' BitConverter gives 16 pairs joined by dashes (47 characters), and each Remove drops every
    ''' second dash. Example: bytes 01 02 03 04 give "01-02-03-04", which becomes "0102-0304". The
    ''' full result is 8 groups of 4 hex digits in brackets, 41 characters in all.
    ''' </summary>
    Private Shared Function MakeHash(ByVal Text As String) As String
        Dim Data() As Byte
        Dim bData() As Byte = System.Text.Encoding.ASCII.GetBytes(Text)
        Dim md5 As New MD5CryptoServiceProvider()
        Data = md5.ComputeHash(bData)
        Dim Hash As String = System.BitConverter.ToString(Data)
        Hash = Hash.Remove(2, 1)
        Hash = Hash.Remove(7, 1)
        Hash = Hash.Remove(12, 1)
        Hash = Hash.Remove(17, 1)
        Hash = Hash.Remove(22, 1)
        Hash = Hash.Remove(27, 1)
        Hash = Hash.Remove(32, 1)
        Hash = Hash.Remove(37, 1)
        Return "[" & Hash & "]"
    End Function

    ''' <summary>
    ''' Sends a 48-byte UDP request to port 123 and builds the time from the big-endian seconds
    ''' count in reply bytes 40–43. Any exception returns DateTime.MinValue, which CheckLicense
    ''' treats as a network failure.
    ''' </summary>
    Private Shared Function GetWindowTime() As DateTime
        Try
            Dim udpClient As UdpClient = New UdpClient("time.windows.com", 123)
            Dim sendBuf(47) As Byte
            sendBuf(0) = 11
            sendBuf(1) = &HB
            sendBuf(2) = &HB
            sendBuf(3) = &HB
            udpClient.Send(sendBuf, sendBuf.Length)
            Dim ipEndPoint As IPEndPoint = Nothing
            Dim recvBuf As Byte() = udpClient.Receive(ipEndPoint)
            udpClient.Close()

            'バイナリを日本時間に変換する
            Dim time As Long = ((CLng(recvBuf(40) * 256) + recvBuf(41)) * 256 + recvBuf(42)) * 256 + recvBuf(43)
            ' Rebases the server's seconds count onto the 1970 start date used on the next line.
            time -= 2208988800
            Dim dtime As DateTime = New DateTime(1970, 1, 1)
            dtime = dtime.AddSeconds(time)
            dtime = dtime.AddHours(9)

            Return dtime
        Catch ex As Exception
            Return DateTime.MinValue
        End Try
    End Function

    ''' <summary>
    ''' Per-user storage for the key, under one value named "Key". Get returns Nothing when the
    ''' subkey does not exist; Set creates the subkey when needed.
    ''' </summary>
    Private Shared Property Registry() As String
        Get
            Dim rkey As RegistryKey
            rkey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\RalvinorLicense", False)
            If rkey Is Nothing Then Return Nothing
            Dim Data As String = rkey.GetValue("Key")
            rkey.Close()
            Return Data
        End Get
        Set(ByVal Value As String)
            Dim Rkey As RegistryKey
            Rkey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\RalvinorLicense")
            Rkey.SetValue("Key", Value)
            Rkey.Close()
        End Set
    End Property

    ''' <summary>
    ''' The issuing side of CheckLicense. It takes a machine code, checks that it has MakeHash's
    ''' bracket-and-dash layout, and outputs MakeCode(code + suffix) + suffix. Example: a period of
    ''' "0" gives no suffix and a key that never expires, while "30" appends ":" plus the date 30
    ''' days from now.
    ''' </summary>
    Public Shared Sub MakeLicense()
        Dim Code As String = InputBox("", "Code?", Nothing)
        While (Code.Substring(0, 1) = "#")
            Code = Code.Substring(1)
        End While
        While (Code.Substring(Code.Length - 1, 1) = "#")
            Code = Code.Substring(0, Code.Length - 1)
        End While

        If (Not isObject(Code)) Then Exit Sub

        Dim Priod As String = InputBox("0", "Free?", Nothing)
        Try
            ' The positions match MakeHash's output: "[" at 0, dashes every 5 characters from 5 to
            ' 35, and "]" at 40.
            If (Not (Code.Substring(0, 1) = "[")) Then Throw New Exception("Format Error")
            If (Not (Code.Substring(5, 1) = "-")) Then Throw New Exception("Format Error")
            If (Not (Code.Substring(10, 1) = "-")) Then Throw New Exception("Format Error")
            If (Not (Code.Substring(15, 1) = "-")) Then Throw New Exception("Format Error")
            If (Not (Code.Substring(20, 1) = "-")) Then Throw New Exception("Format Error")
            If (Not (Code.Substring(25, 1) = "-")) Then Throw New Exception("Format Error")
            If (Not (Code.Substring(30, 1) = "-")) Then Throw New Exception("Format Error")
            If (Not (Code.Substring(35, 1) = "-")) Then Throw New Exception("Format Error")
            If (Not (Code.Substring(40, 1) = "]")) Then Throw New Exception("Format Error")

            Dim Ret As String = ""
            ' The "/" in the custom format is the culture's date separator, but CheckLicense reads
            ' only the digit positions, so any one-character separator works.
            If (Not (Val(Priod) = 0)) Then Ret = ":" & Format(Now.AddDays(Val(Priod)), "yyyy/MM/dd")
            Code = MakeCode(Code + Ret) + Ret
            InputBox("#####" & Code & "#####", "Output", Nothing)
        Catch ex As Exception
            MsgBox(ex.Message, Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Returns weights for one centred odd window: sample i times SD(i), summed, gives the value at
    ''' the centre of the best-fit parabola a·x²+b·x+c. Rows of Data_X hold x², x and 1, and (XᵀX)⁻¹
    ''' yields per-sample least-squares weights. Column 2 of the result holds the weights for c, the
    ''' fitted centre value. Example: Point=5 gives (-3, 12, 17, 12, -3)/35.
    ''' </summary>
    Public Shared Function CalcSmoothNorm(ByVal Point As Integer) As Double()
        Dim Data_X(2, Point - 1), Data_Y(,), Data_Z(,), Data_P(,) As Double
        Dim SD() As Double
        For I As Integer = 0 To Point - 1
            ' For odd Point, X runs symmetrically; for Point=5 it goes from -2 to 2.
            Dim X As Integer = CInt(I - Math.Floor(Point / 2))
            Data_X(0, I) = X ^ 2
            Data_X(1, I) = X
            Data_X(2, I) = 1
        Next
        Data_Y = TransposedMatrix(Data_X)
        Data_Z = MultiplyMatrix(Data_X, Data_Y)
        Data_P = InverseMatrix(Data_Z)
        Data_Z = MultiplyMatrix(Data_Y, Data_P)

        ReDim SD(Point - 1)
        Dim C0, Norm As Double
        ' Dividing by C0 and then by Norm cancels out. The final weights are Data_Z(I,2) divided
        ' by their sum, so they add up to 1, provided C0 is not zero.
        C0 = -Data_Z(CInt((Point - 1) / 2), 0)
        For I As Integer = 0 To Point - 1
            SD(I) = Data_Z(I, 2) / C0
            Norm += SD(I)
        Next
        For I As Integer = 0 To Point - 1
            SD(I) = SD(I) / Norm
        Next
        Return SD
    End Function
    ''' <summary>
    ''' Returns an nY×nX array with rows and columns swapped.
    ''' </summary>
    Private Shared Function TransposedMatrix(ByVal Data(,) As Double) As Double(,)
        Dim nX As Integer = Data.GetLength(0)
        Dim nY As Integer = Data.GetLength(1)
        Dim TransposedData(nY - 1, nX - 1) As Double

        For I As Integer = 0 To nX - 1
            For J As Integer = 0 To nY - 1
                TransposedData(J, I) = Data(I, J)
            Next J
        Next I

        TransposedMatrix = TransposedData
    End Function
    ''' <summary>
    ''' Standard product: the result is nX1×nY2, summing over Data1's column count. Data2 must have
    ''' at least that many rows.
    ''' </summary>
    Private Shared Function MultiplyMatrix(ByVal Data1(,) As Double, ByVal Data2(,) As Double) As Double(,)
        Dim nX1 As Integer = Data1.GetLength(0)
        Dim nY2 As Integer = Data2.GetLength(1)
        Dim nY1 As Integer = Data1.GetLength(1)
        Dim MultipliedData(nX1 - 1, nY2 - 1) As Double

        For I As Integer = 0 To nX1 - 1
            For J As Integer = 0 To nY2 - 1
                For K As Integer = 0 To nY1 - 1
                    MultipliedData(I, J) += Data1(I, K) * Data2(K, J)
                Next K
            Next J
        Next I

        MultiplyMatrix = MultipliedData
    End Function

    ''' <summary>
    ''' Gauss-Jordan elimination on a copy, with the same row operations applied to an identity
    ''' matrix, which ends up as the inverse. Rows are never exchanged, so each diagonal entry
    ''' reached as a pivot must be nonzero.
    ''' </summary>
    Private Shared Function InverseMatrix(ByVal Data(,) As Double) As Double(,)
        Dim N As Integer = Data.GetLength(0)
        Dim ValData(N - 1, N - 1), UnitData(N - 1, N - 1) As Double
        Dim C As Double
        For I As Integer = 0 To N - 1
            For J As Integer = 0 To N - 1
                ValData(I, J) = Data(I, J)
                UnitData(I, J) = IIf(I = J, 1, 0)
            Next J
        Next I

        For I As Integer = 0 To N - 1
            C = 1 / ValData(I, I)
            For J As Integer = 0 To N - 1
                ValData(I, J) = ValData(I, J) * C
                UnitData(I, J) = UnitData(I, J) * C
            Next J
            For J As Integer = 0 To N - 1
                If (Not (I = J)) Then
                    C = ValData(J, I)
                    For K As Integer = 0 To N - 1
                        ValData(J, K) = ValData(J, K) - ValData(I, K) * C
                        UnitData(J, K) = UnitData(J, K) - UnitData(I, K) * C
                    Next K
                End If
            Next J
        Next I

        InverseMatrix = UnitData
    End Function
    ''' <summary>
    ''' Smooths the list in place. SMPoint is rounded to odd (4 and 5 both become 5), and SMNumber
    ''' passes are made. Each pass copies the current values first, so every output reads only that
    ''' pass's input. The first and last P points are left unchanged; with SMPoint=5, only indexes 2
    ''' to Count-3 change.
    ''' </summary>
    Public Shared Sub CalcSmoothing(ByVal Smoothing As List(Of Double), ByVal SMPoint As Integer, ByVal SMNumber As Integer)
        SMPoint = CInt(Math.Floor(SMPoint / 2) * 2 + 1)
        Dim Count As Integer = Smoothing.Count
        Dim Sd() As Double = CalcSmoothNorm(SMPoint)
        Dim SDdata(Count - 1) As Double, P As Integer
        Dim Sum As Double

        For I As Integer = 0 To SMNumber - 1
            For J = 0 To Count - 1
                SDdata(J) = Smoothing(J)
            Next
            P = CInt(Math.Floor(SMPoint / 2))
            For J = P To Count - 1 - P
                Sum = 0
                For K As Integer = 0 - P To P
                    Sum += SDdata(J + K) * Sd(K + P)
                Next K
                Smoothing(J) = Sum
            Next J
        Next I
    End Sub
    ''' <summary>
    ''' Fits a polynomial with Order coefficients (degree Order-1) by normal equations:
    ''' Data(i,j)=Σx^(i+j), with Σx^j·y in the extra column. It returns the coefficients lowest
    ''' power first, so Order=2 gives c0 + c1·x. R2 is set to the ratio of fitted-value spread to
    ''' data spread about the mean of Y, or to -100 when every Y is equal.
    ''' </summary>
    Public Shared Function LeastSquares(ByRef R2 As Double, ByVal DataX As List(Of Double), ByVal DataY As List(Of Double), ByVal Order As Integer) As Double()
        Dim N As Integer = DataX.Count
        Dim Data(Order - 1, Order) As Double
        Dim Answer() As Double
        For I As Integer = 0 To Order - 1
            For J = 0 To Order - 1
                For K As Integer = 0 To N - 1
                    Data(I, J) += DataX(K) ^ (I + J)
                Next
            Next
        Next
        For J As Integer = 0 To Order - 1
            For K As Integer = 0 To N - 1
                Data(J, Order) += DataX(K) ^ J * DataY(K)
            Next
        Next
        Dim Answer2() As Double = GaussJordan(Data)
        Dim R As Double
        ReDim Answer(N - 1)
        For I As Integer = 0 To N - 1
            For J = 0 To Order - 1
                Answer(I) += Answer2(J) * DataX(I) ^ J
            Next
            R += DataY(I)
        Next
        R /= N

        Dim Ss, S As Double
        For I As Integer = 0 To N - 1
            Ss += (Answer(I) - R) * (Answer(I) - R)
            S += (DataY(I) - R) * (DataY(I) - R)
        Next

        If (S = 0) Then
            R2 = -100
        Else
            R2 = Ss / S
        End If
        LeastSquares = Answer2
    End Function
    ''' <summary>
    ''' Solves an n×(n+1) augmented matrix in place; the caller's array is changed. For each column,
    ''' the row with the largest absolute value at or below k is swapped into place, the row is
    ''' scaled to a pivot of 1, and the column is cleared in all other rows. The last column then
    ''' holds the solution.
    ''' </summary>
    Public Shared Function GaussJordan(ByVal ga(,) As Double) As Double()
        Dim pivotmax As Double, pivotRow As Integer
        Dim t, pivot As Double
        Dim n As Integer = ga.GetLength(0)

        For k As Integer = 0 To n - 1
            pivotmax = 0
            For I As Integer = k To n - 1
                If (Math.Abs(ga(I, k)) > pivotmax) Then
                    pivotmax = Math.Abs(ga(I, k))
                    pivotRow = I
                End If
            Next I
            For J As Integer = 0 To n
                t = ga(k, J)
                ga(k, J) = ga(pivotRow, J)
                ga(pivotRow, J) = t
            Next
            pivot = ga(k, k)
            For J As Integer = k To n
                ga(k, J) = ga(k, J) / pivot
            Next J
            For I As Integer = 0 To n - 1
                If (Not (I = k)) Then
                    pivot = ga(I, k)
                    For J As Integer = k To n
                        ga(I, J) = ga(I, J) - pivot * ga(k, J)
                    Next J
                End If
            Next I
        Next k
        Dim Answer(n - 1) As Double
        For I As Integer = 0 To n - 1
            Answer(I) = ga(I, n)
        Next I
        GaussJordan = Answer
    End Function
End Class
