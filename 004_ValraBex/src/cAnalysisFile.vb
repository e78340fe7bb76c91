' Reads and writes string settings in INI files through the Win32 profile-string calls, using Key
' as the section and the property argument as the entry name. A read tries up to six places in a
' fixed order and returns the first entry it finds. A write goes to one place only. A sentinel
' default tells an absent entry apart from an empty one.
Imports System.Runtime.InteropServices

Public Class cAnalysisFile

    Public Name As String
    Public Key As String


    ''' <summary>
    ''' Read returns this sentinel when an entry is absent, so a stored value equal to it is also
    ''' treated as absent.
    ''' </summary>
    Public Code As String = "!-!"
    Public Base As String = "Base"

    Sub New(ByVal Name As String, ByVal Key As String)
        ' Callers pass the name without an extension because .ini is always appended.
        Me.Name = Name & ".ini"
        Me.Key = Key
    End Sub

    <DllImport("KERNEL32.DLL", CharSet:=CharSet.Auto)> _
    Private Shared Function WritePrivateProfileString( _
       ByVal lpAppName As String, _
       ByVal lpKeyName As String, _
       ByVal lpString As String, _
       ByVal lpFileName As String) As Integer
    End Function

    <DllImport("KERNEL32.DLL", CharSet:=CharSet.Auto)> _
    Private Shared Function GetPrivateProfileString( _
       ByVal lpAppName As String, _
       ByVal lpKeyName As String, _
       ByVal lpDefault As String, _
       ByVal lpReturnedString As System.Text.StringBuilder, _
       ByVal nSize As Integer, _
       ByVal lpFileName As String) As Integer
    End Function

    ''' <summary>
    ''' The lookup order is the Key section, then the Base section, first in the CustomPath file,
    ''' then in the SystemPath file, then in SystemPath's Base.ini. Default is returned only when
    ''' Key is empty or all six lookups miss.
    ''' </summary>
    Default Public Property Item(ByVal Name As String, Optional ByVal [Default] As String = "") As String
        <DebuggerStepThrough()> Get
            If Key = "" Then
                Return [Default]
            End If
            Dim Value As String
            Value = Read(Name, Key, CustomPath(Me.Name))
            If Not Value = Code Then
                Return Value
            End If
            Value = Read(Name, Base, CustomPath(Me.Name))
            If Not Value = Code Then
                Return Value
            End If
            Value = Read(Name, Key, SystemPath(Me.Name))
            If Not Value = Code Then
                Return Value
            End If
            Value = Read(Name, Base, SystemPath(Me.Name))
            If Not Value = Code Then
                Return Value
            End If
            Value = Read(Name, Key, SystemPath("Base.ini"))
            If Not Value = Code Then
                Return Value
            End If
            Value = Read(Name, Base, SystemPath("Base.ini"))
            If Not Value = Code Then
                Return Value
            End If
            Return [Default]
        End Get
        <DebuggerStepThrough()> Set(ByVal Value As String)
            ' A write only reaches the SystemPath file, so an entry in the CustomPath file still
            ' shadows it on the next read.
            Dim Path = SystemPath(Me.Name)
            CreateDirectory(System.IO.Path.GetDirectoryName(Path))
            Key = IIf(isObject(Key), Key, Key)
            WritePrivateProfileString(Key, Name, Value, Path)
        End Set


    End Property

    Function Read(ByVal Name As String, ByVal Key As String, ByVal Path As String) As String
        Dim sTemp As New System.Text.StringBuilder(1000)
        ' The 1000-character buffer limits the result, so longer values come back cut off.
        GetPrivateProfileString(Key, Name, Code, sTemp, sTemp.Capacity, Path)
        Return sTemp.ToString
    End Function
End Class
