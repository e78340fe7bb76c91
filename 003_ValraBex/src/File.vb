''' <summary>
''' Stores string settings in a Windows INI file through the kernel32 profile-string calls; cXRFFP
''' is declared with no members. A cIniFile instance holds a file path and a default section (Key),
''' and the indexed Item property reads or writes one entry by name, optionally in another section.
''' Value, Bool, SaveForm and LoadForm all go through Item. The constructors either derive the path
''' from the running executable or copy the path, and possibly the section, from another instance.
''' </summary>
Public Class cXRFFP
End Class


Public Class cIniFile
    Implements IDisposable
    ''' <summary>
    ''' Path is the INI file, Key is the section passed as lpAppName, and Name and Default are the
    ''' entry and fallback used by Value.
    ''' </summary>
    Public Path As String
    Public Name As String
    Public Key As String
    Public [Default] As String

    '------   INIファイル
    Private Declare Function WritePrivateProfileString Lib "KERNEL32.DLL" _
                Alias "WritePrivateProfileString" ( _
                ByVal lpAppName As String, _
                ByVal lpKeyName As String, _
                ByVal lpString As String, _
                ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' Auto lets string marshalling follow the platform character set, and the API copies at most
    ''' nSize characters into the StringBuilder.
    ''' </summary>
    Private Declare Auto Function GetPrivateProfileString Lib "KERNEL32.DLL" _
                Alias "GetPrivateProfileString" ( _
                ByVal lpAppName As String, _
                ByVal lpKeyName As String, _
                ByVal lpDefault As String, _
                ByVal lpReturnedString As System.Text.StringBuilder, _
                ByVal nSize As Integer, _
                ByVal lpFileName As String) As Integer

    '----------------------------------------------------------
    Public Sub New()
        ' For example, C:\App\Tool.exe gives the file C:\App\Tool.ini and the section "Tool".
        Path = System.IO.Path.ChangeExtension(Application.ExecutablePath, ".ini")
        Key = System.IO.Path.GetFileNameWithoutExtension(Path)
    End Sub
    ''' <summary>
    ''' Shares another instance's file but uses its own section, leaving Name and Default as
    ''' Nothing.
    ''' </summary>
    Public Sub New(File As cIniFile, Key As String)
        Path = File.Path
        Me.Key = Key
    End Sub
    ''' <summary>
    ''' Takes both file and section from the other instance and binds one entry for use through
    ''' Value.
    ''' </summary>
    <DebuggerStepThrough()> Public Sub New(File As cIniFile, Name As String, [Default] As String)
        Path = File.Path
        Me.Name = Name
        Me.Key = File.Key
        Me.Default = [Default]
    End Sub
    <DebuggerStepThrough()> Public Sub New(Path As String, Key As String)
        Me.Path = Path
        ' Appending "" turns a Nothing key into an empty string.
        Me.Key = Key & ""
    End Sub
    <DebuggerStepThrough()> Public Sub New(Path As String, Name As String, Key As String, [Default] As String)
        Me.Path = Path
        Me.Name = Name
        Me.Key = Key & ""
        Me.Default = [Default]
    End Sub
    Default Public Property Item(Name As String, Optional [Default] As String = "", Optional Key As String = Nothing) As String
        <DebuggerStepThrough()>
        Get
            ' IIf, based on IsObject, picks either the Key argument or the instance's own section.
            Key = IIf(isObject(Key), Key, Me.Key)
            ' The buffer holds 1000 characters, so a longer stored value comes back cut short, and
            ' a missing entry yields Default.
            Dim viData As New System.Text.StringBuilder(1000)
            GetPrivateProfileString(Key, Name, [Default], viData, viData.Capacity, Path)
            Return viData.ToString
        End Get
        <DebuggerStepThrough()>
        Set(Value As String)
            ' Creates the folder so a write to a new location can succeed; an existing folder is
            ' left as it is.
            System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(Path))
            Key = IIf(isObject(Key), Key, Me.Key)
            WritePrivateProfileString(Key, Name, Value, Path)
        End Set
    End Property
    Public Property Value() As String
        Get
            ' Reads or writes the single entry bound at construction, using the fields Name,
            ' Default and Key.
            Return Me.Item(Name, [Default], Key)
        End Get
        Set(value As String)
            Me.Item(Name, [Default], Key) = value
        End Set
    End Property

    '----------------------------------------------------------
    Public Sub SaveForm(Form As Form)
        With Form
            ' WindowState is saved before the form is forced to Normal, so the bounds saved next
            ' are the restored ones rather than the maximized ones; keys look like "Main.Left" in
            ' section "Form".
            Me(.Name & ".WindowState", .Left, "Form") = .WindowState
            .WindowState = FormWindowState.Normal
            Me(.Name & ".Left", .Left, "Form") = .Left
            Me(.Name & ".Top", .Top, "Form") = .Top
            Me(.Name & ".Width", .Width, "Form") = .Width
            Me(.Name & ".Height", .Height, "Form") = .Height
        End With
    End Sub

    Public Sub LoadForm(Form As Form)
        With Form
            ' Saved strings convert back to integers, and the form's current value is the fallback
            ' when no entry exists. WindowState is applied last so the restored bounds are set
            ' first.
            .Left = Me(.Name & ".Left", .Left, "Form")
            .Top = Me(.Name & ".Top", .Top, "Form")
            .Width = Me(.Name & ".Width", .Width, "Form")
            .Height = Me(.Name & ".Height", .Height, "Form")
            .WindowState = Me(.Name & ".WindowState", .WindowState, "Form")
        End With
    End Sub

    Public Property [Bool](Name As String, Optional [Default] As Boolean = False, Optional Key As String = Nothing) As Boolean
        Get
            ' A Boolean written through the setter is stored as "True" or "False", which CBool
            ' reads back.
            Return CBool(Me(Name, [Default], Key))
        End Get
        Set(value As Boolean)
            Me(Name, [Default], Key) = value
        End Set
    End Property

  '----------------------------------------------------------
  Private disposedValue As Boolean = False        ' 重複する呼び出しを検出するには
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Only records the disposed state; repeated calls are harmless.
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
