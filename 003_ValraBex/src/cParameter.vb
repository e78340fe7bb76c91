''' <summary>
''' Reads named settings from INI files and splits comma pairs into numbers. cParameter2 wraps one
''' cIniFile. cParameter3 layers three files, Custom, Machine and System, beneath a dictionary of
''' values passed in at construction, and those values win over every file. cLine only holds a named
''' record with an energy and related values.
''' </summary>
Public Class cParameter2
    Friend IniFile As cIniFile

    Public Sub New(ByVal Path As String)
        IniFile = New cIniFile(Path, "Peak")
    End Sub

    Default Public Property Item(ByVal Name As String, ByVal Key As String) As String
        Get
            Return IniFile(Name, , Key)
        End Get
        Set(ByVal value As String)

        End Set
    End Property
    ''' <summary>
    ''' Value1 and Value2 are left untouched unless the setting splits into exactly two parts. For
    ''' example, "1.5,2" gives 1.5 and 2, and Val turns a non-numeric part into 0.
    ''' </summary>
    Public Sub Item2(ByVal Name As String, ByVal Key As String, ByRef Value1 As Double, ByRef Value2 As Double)
        Dim s() As String = Split(Me(Name, Key), ",")
        If s.Length = 2 Then
            Value1 = Val(s(0))
            Value2 = Val(s(1))
        End If
    End Sub
End Class

Public Class cParameter3
    Friend IniFile(2) As cIniFile
    Friend Parameter As New Dictionary(Of String, String)
    Friend Key As String

    ''' <summary>
    ''' Path\Custom, Machine, System\Name.ini and Parameter values like "Key=Value|Name.Key=Value"
    ''' </summary>
    Sub New(ByVal Path As String, ByVal Name As String, ByVal Parameter As String)
        Key = Name
        IniFile(0) = New cIniFile(Path & "\Custom\" & Name & ".ini", Name)
        IniFile(1) = New cIniFile(Path & "\Machine\" & Name & ".ini", Name)
        IniFile(2) = New cIniFile(Path & "\System\" & Name & ".ini", Name)

        'Initialization from Parameter
        Dim Data() As String = Split(Parameter, "|")

        For Each c As String In Data
            ' Only the first '=' splits, so "A=b=c" keeps "b=c" as the value. Entries without '='
            ' are dropped.
            Dim s() As String = SeparateL(c, "=")
            If s.Length = 2 Then
                Dim t() As String = SeparateL(s(0), ".")
                ' A key without a dot is prefixed with this set's name. With Name "Det", the
                ' string "Gain=2|Peak.W=3" stores "Det.Gain" and "Peak.W".
                If t.Length = 1 Then s(0) = Name & "." & s(0)

                'If the key already exists, ignore it.
                On Error Resume Next
                Me.Parameter.Add(Trim(s(0)), Trim(s(1)))
                On Error GoTo 0
            End If
        Next c
    End Sub

    ''' <summary>
    ''' Find parameters on this order. Custom, Machine, System.
    ''' </summary>
    Default Public Overridable Property Item(ByVal Name As String, Optional ByVal [Default] As String = "", Optional ByVal Key As String = Nothing) As String
        Get
            Dim cKey As String = Name
            ' The lookup key takes the same form the constructor stores: the given Key, or the
            ' set's own name, joined to Name with a dot.
            If Basic.isObject(Key) Then cKey = Key & "." & Name Else cKey = Me.Key & "." & Name

            'If ADD Method was Value,Return It.
            If Me.Parameter.ContainsKey(cKey) Then Return Me.Parameter(cKey)

            ' 見つからないときは、Custom, Machine, Systemの順にIniFileを探す。
            For Each i As cIniFile In IniFile
                ' "!-!" is passed as the file's default so that a missing entry can be told apart
                ' from a stored empty string.
                Dim a As String = i(Name, "!-!", Key)
                If a <> "!-!" Then Return a
            Next

            ' 何れのファイルにも存在しない場合、指定されたデフォルト値を返す。
            Return [Default]
        End Get
        Set(ByVal value As String)
            'Default -> System
            IniFile(2)(Name, [Default], Key) = value
        End Set
    End Property
    Public Sub Item2(ByVal Name As String, ByVal Key As String, ByRef Value1 As Double, ByRef Value2 As Double)
        Dim s() As String = Split(Me(Name, , Key), ",")
        If s.Length = 2 Then
            Value1 = Val(s(0))
            Value2 = Val(s(1))
        End If
    End Sub
    ''' <summary>
    ''' Splits at the first occurrence only and resumes one character after it, which suits the
    ''' single-character separators used here. Text without the separator comes back as a
    ''' one-element array.
    ''' </summary>
    Public Function SeparateL(ByVal Text As String, ByVal Sep As String) As String()
        Dim i As Integer = Text.IndexOf(Sep)
        If i = -1 Then Return New String() {Text}
        Return New String() {Text.Substring(0, i), Text.Substring(i + 1)}
    End Function
End Class

Public Class cLine
    Public Name As String
    Public Line As Line
    Public Edge As Edge
    Public Energy As Double
    Public Ratio As Double

    Public Sub New(ByVal Name As String, ByVal Line As Line, ByVal Edge As Edge, ByVal Energy As Double, ByVal Ratio As Double)
        Me.Name = Name
        Me.Line = Line
        Me.Edge = Edge
        Me.Energy = Energy
        Me.Ratio = Ratio
    End Sub

    Public Sub New(ByVal Name As String, ByVal Energy As Double)
        Me.Name = Name
        Me.Energy = Energy
        ' The short constructor stores -1 in Line, Edge and Ratio instead of real values.
        Me.Line = -1
        Me.Edge = -1
        Me.Ratio = -1
    End Sub
End Class
