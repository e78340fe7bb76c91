' Starts the application as a single instance. Main names the thread and creates a named mutex,
' adding the Global\ prefix on Windows NT 5 and later. Only the process that takes the mutex
' without waiting runs MYAppMain. A later launch instead finds the earlier process by name and
' executable path, then restores and focuses its main window through user32 calls. MYAppMain
' creates the shared log and runs MyInit, which prepares the Setting folder, an optional pre-start
' batch file and font settings. It then runs frm3D until that form closes.
Imports System.Threading
Imports System.Diagnostics
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports System.IO

Public Class clsMain

    <DllImport("user32.dll")> _
     Private Shared Function SetForegroundWindow(ByVal hWnd As IntPtr) As Boolean
    End Function
    <DllImport("user32.dll")> _
     Private Shared Function ShowWindowAsync(ByVal hWnd As IntPtr, ByVal nCmdShow As Integer) As Boolean
    End Function
    <DllImport("user32.dll")> _
     Private Shared Function IsIconic(ByVal hWnd As IntPtr) As Boolean
    End Function
    ''' <summary>
    ''' Value passed to ShowWindowAsync to restore a minimized window to its earlier size and
    ''' position.
    ''' </summary>
    Private Const SW_RESTORE As Integer = 9

    Private Shared msClsName As String = "clsMain"
    ''' <summary>
    ''' Mutex name shared by every instance; Main may prefix it with Global\ before the mutex is
    ''' created.
    ''' </summary>
    Private Shared sAppConstName As String = "pf3D_ark"
    ''' <summary>
    ''' The first instance owns this mutex while its form runs, and Main closes it before returning.
    ''' </summary>
    Private Shared objMutex As Mutex = Nothing

    Public Sub New()
    End Sub

    <STAThread()> _
    Public Overloads Shared Sub Main()
        Dim os As OperatingSystem
        Dim bCreateMutexOk As Boolean
        Dim prev As Process

        If Thread.CurrentThread.Name Is Nothing Then
            Thread.CurrentThread.Name = msClsName
        End If


        os = Environment.OSVersion
        ' On NT-family Windows 5.0 and later the Global\ namespace makes the mutex visible across
        ' all sessions, so a launch from another session also sees the running instance.
        If (os.Platform = PlatformID.Win32NT And os.Version.Major >= 5) Then
            sAppConstName = "Global\" + sAppConstName
        End If

        ' If creating or opening the named mutex throws, the message says the program is already
        ' running and Main returns at once.
        Try
            objMutex = New Mutex(False, sAppConstName)
        Catch ex As ApplicationException
            MsgBox("This Program is Already Running.", MsgBoxStyle.Critical)
            System.Windows.Forms.Application.Exit()
            Return
        Catch ex As UnauthorizedAccessException
            MsgBox("This Program is Already Running.", MsgBoxStyle.Critical)
            System.Windows.Forms.Application.Exit()
            Return
        End Try

        ' A zero timeout tests ownership without blocking, so this is True only for the instance
        ' that gets the mutex first.
        bCreateMutexOk = objMutex.WaitOne(0, False)
        If bCreateMutexOk Then
            Call MYAppMain()
            ' Released only after the form's message loop inside MYAppMain has returned.
            objMutex.ReleaseMutex()
        Else
            ' A found process with no main window handle is left alone without any message.
            prev = GetPreviousProcess()
            If Not (prev Is Nothing) Then
                If prev.MainWindowHandle <> IntPtr.Zero Then
                    WakeupWindow(prev.MainWindowHandle)
                End If
            Else
                MsgBox("This Program is Already Running.", MsgBoxStyle.Critical)
            End If
        End If

        objMutex.Close()
        Return
    End Sub

    Public Shared Function WakeupWindow(ByVal hWnd As IntPtr) As Boolean
        ' A minimized window is restored first so that it is shown when SetForegroundWindow brings
        ' it forward.
        If IsIconic(hWnd) Then
            ShowWindowAsync(hWnd, SW_RESTORE)
        End If
        SetForegroundWindow(hWnd)
        Return Nothing
    End Function

    Public Shared Function GetPreviousProcess() As Process
        Dim procthis As Process
        Dim procs() As Process
        Dim proc As Process

        procthis = Process.GetCurrentProcess
        ' The Id check skips the current process, and the case-insensitive path check keeps only
        ' copies of the same executable. Processes whose module cannot be read raise
        ' Win32Exception and are skipped, so Nothing is returned when none match.
        procs = Process.GetProcessesByName(procthis.ProcessName)
        For Each proc In procs
            If proc.Id <> procthis.Id Then
                Try
                    If String.Compare(proc.MainModule.FileName, procthis.MainModule.FileName, True) = 0 Then
                        Return proc
                    End If
                Catch ex As System.ComponentModel.Win32Exception
                End Try
            End If
        Next
        Return Nothing
    End Function

    Public Shared Sub MYAppMain()
        'Comment : アプリケーションのメイン関数
        On Error GoTo errHandel

        ' The log must exist before any WriteLog call, because this class's logging helpers use
        ' gclsLog without a null check.
        gclsLog = New clsLog()
        gclsLog.KillOldLog(50)

        Dim Asm As Assembly = Assembly.GetExecutingAssembly()

        WriteLog("MYAppMain", "**********************")
        WriteLog("MYAppMain", "Application Start (" + Asm.GetName.Version.ToString + ")")

        ' On failure MyInit has already logged the error and returns False, so the form is never
        ' shown.
        If Not MyInit() Then
            Exit Sub
        End If

        System.Windows.Forms.Application.Run(New frm3D())

        WriteLog("MYAppMain", "End Application")
        WriteLog("MYAppMain", "**********************")

        Exit Sub
' Any error in this routine jumps here and is logged with Err.Description.
errHandel:
        WriteErrLog("MYAppMain", "")
    End Sub

    Private Shared Function MyInit() As Boolean
        Dim sBuf As String
        Dim sDir As String
        On Error GoTo errHandel

        sBuf = Assembly.GetExecutingAssembly.Location
        ' The trailing separator is kept. For example, "C:\app\pf3D.exe" becomes "C:\app\".
        sBuf = Mid(sBuf, 1, InStrRev(sBuf, IO.Path.DirectorySeparatorChar))
        ' For example, "C:\app\" gives "C:\app\Setting\", which is created if it is missing.
        gsSettingDir = sBuf + "Setting\"
        If Not Directory.Exists(gsSettingDir) Then
            Directory.CreateDirectory(gsSettingDir)
        End If

        gsINISetting = gsSettingDir + "Setting.ini"


        sDir = gsSettingDir + "PreAppStart.bat"
        If (File.Exists(sDir)) Then
            'ローカル設定のバッチファイル実行
            WriteLog("MyInit", "batfile Execute :" + sDir)
            ' Process.Start does not wait, so the batch file may still be running while start-up
            ' continues.
            Process.Start(sDir)
        End If

        'INIファイルから読み込む
        frmParent.gsFontName = Control.DefaultFont.Name
        sBuf = GetProfileStr("FORM_MAIN", "FONTNAME", "", gsINISetting)
        If sBuf.Length > 0 Then
            frmParent.gsFontName = sBuf
        End If

        sBuf = GetProfileStr("FORM_MAIN", "FONTBOLD", "1", gsINISetting)
        ' Val decides the style. The default "1" gives bold when the key is absent, and "0" gives
        ' regular.
        If Val(sBuf) Then
            frmParent.goFontBold = FontStyle.Bold
        Else
            frmParent.goFontBold = FontStyle.Regular
        End If
        frmParent.SetLog(gclsLog)

        Return True

' Reached only on error. No result is set on this path, so the function returns False.
errHandel:
        WriteErrLog("MyInit", "")

    End Function

    Private Shared Function WriteErrLog(ByVal sFunc As String, ByVal msg As String) As Boolean
        ' An empty message means the caller is reporting the current error, so Err.Description is
        ' logged instead.
        If (Len(msg) = 0) Then
            msg = Err.Description
        End If

        Trace.WriteLine(msClsName & "." & sFunc & ", ERR:" + msg)
        gclsLog.WriteErrLog(msClsName & ":" & sFunc, msg)
    End Function
    Private Shared Function WriteLog(ByVal sFunc As String, ByVal msg As String) As Boolean
        If (Len(msg) = 0) Then
            msg = Err.Description
        End If

        Trace.WriteLine(msClsName & "." & sFunc & ", " + msg)
        gclsLog.WriteLog(msClsName & ":" & sFunc, msg)
    End Function

End Class
