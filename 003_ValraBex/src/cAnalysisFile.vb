' Reads and writes string settings in INI profile files through the Windows profile API. Key (or
' Base) is used as the section and the indexer's Name as the entry. The getter looks through this
' object's custom file, then its system file, then a shared Base.ini, and returns the first value
' found. The setter writes only to the system copy, under the Key section.
Imports System.Text
Imports System.IO
Public Class cAnalysisFile
  <Runtime.InteropServices.DllImport("KERNEL32.DLL", CharSet:=Runtime.InteropServices.CharSet.Auto)> _
   Private Shared Function WritePrivateProfileString(ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
  End Function
  <Runtime.InteropServices.DllImport("KERNEL32.DLL", CharSet:=Runtime.InteropServices.CharSet.Auto)> _
   Private Shared Function GetPrivateProfileString(ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
  End Function
  Public Name As String
  ''' <summary>
  ''' Code is the default handed to the profile API, so a read that returns it means the entry was
  ''' absent from that file and the search moves on.
  ''' </summary>
  Public Key As String, Code As String = "!-!"
  Public Base As String = "Base"
	Default Public Property Item(ByVal Name As String, Optional ByVal [Default] As String = "") As String
    <Diagnostics.DebuggerStepThrough()> _
		Get
      Dim value As String
      ' With no Key set, no file is consulted at all.
      If Key = "" Then Return [Default]
      value = Read(Name, Key, CustomPath(Me.Name))
      If value <> Code Then Return value
      value = Read(Name, Base, CustomPath(Me.Name))
      If value <> Code Then Return value
      value = Read(Name, Key, SystemPath(Me.Name))
      If value <> Code Then Return value
      value = Read(Name, Base, SystemPath(Me.Name))
      If value <> Code Then Return value
      value = Read(Name, Key, SystemPath("Base.ini"))
      If value <> Code Then Return value
      value = Read(Name, Base, SystemPath("Base.ini"))
      If value <> Code Then Return value
      Return [Default]
    End Get
    <Diagnostics.DebuggerStepThrough()> _
		Set(ByVal value As String)
			Dim iniPath As String = SystemPath(Me.Name)
			CreateDirectory(Path.GetDirectoryName(iniPath), False)
			Key = IIf(isObject(Key), Key, Key)
			WritePrivateProfileString(Key, Name, value, iniPath)
		End Set
	End Property
  Sub New(ByVal Name As String, ByVal Key As String)
    ' The .ini suffix is added here, so callers pass the bare name.
    Me.Name = Name & ".ini" : Me.Key = Key
  End Sub
  Function Read(ByVal Name As String, ByVal Key As String, ByVal Path As String) As String
    ' Values longer than this buffer come back truncated.
    Dim buffer As New StringBuilder(1000)
    GetPrivateProfileString(Key, Name, Code, buffer, buffer.Capacity, Path)
    Return buffer.ToString
  End Function
End Class
