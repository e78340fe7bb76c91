' Turns port and register operations into text command lines and sends them through the
' overridable Command1, which a derived class implements for a device. Command either sends a line
' at once or, after SetComplex, appends it to Complex and returns "0" until GetComplex sends the
' whole batch as one line.
Imports System.Runtime.InteropServices
Imports Microsoft.Win32.SafeHandles

Public Class cPortZALDEFEN

    Public WorkPort As Integer
    Public WorkModule As Integer
    Public Active As Boolean
    Public Complex As String

    Public Function GetPort(Port As Integer) As Integer
        Return Val(Command("GET " & Port))
    End Function

    ''' <summary>
    ''' Sends all reads as one line, e.g. {1,2} gives "GET 1;GET 2", and expects one ";"-separated
    ''' value per port, so "5;7" gives {5,7}.
    ''' </summary>
    Public Function GetPort(Port As Integer()) As Integer()
        Dim Line As String = ""
        For i = 0 To Port.Length - 1
            Line = Line & IIf(Line = "", "", ";") & "GET " & Port(i)
        Next
        Line = Command(Line)
        Dim V() As String = Split(Line, ";")
        Dim Value(Port.Length - 1) As Integer
        For i = 0 To Value.Length - 1
            Value(i) = Val(V(i))
        Next
        Return Value
    End Function

    Public Sub SetPort(Port As Integer, Data As Integer)
        Command("SET " & Port & "," & Data)
    End Sub

    Public Sub SetPort(Port As Integer(), Data As Integer())
        Dim Line As String = ""
        For i = 0 To Port.Length - 1
            Line = Line & IIf(Line = "", "", ";") & "SET " & Port(i) & "," & Data(i)
        Next
        Command(Line)
    End Sub

    Public Sub OutPort(Address As Integer, Data As Integer)
        ' Hex gives uppercase digits with no leading zeros: address 255 with data 1 sends "OUT
        ' 0xFF,0x1".
        Dim Ret As String = Command("OUT 0x" & Hex(Address) & ",0x" & Hex(Data))
    End Sub

    Public Sub OutPortW(Address As Integer, Data As Integer)
        Command("OTW 0x" & Hex(Address) & ",0x" & Hex(Data))
    End Sub

    Public Function InPort(Address As Integer) As Integer
        Return Val(Command("INP 0x" & Hex(Address)))
    End Function

    Public Function InPortW(Address As Integer) As Integer
        Return Val(Command("INW 0x" & Hex(Address)))
    End Function

    Public Property Status As Integer
        Get
            Return Val(Command("STS"))
        End Get
        Set(value As Integer)
            Command("STS " & value)
        End Set
    End Property

    Public Sub Reset()


    End Sub

    <DebuggerStepThrough()> _
    Public Function CalcLine(x1 As Double, y1 As Double, x2 As Double, y2 As Double, px As Double) As Double
        If x1 = x2 Then
            Return (y1 + y2) / 2
        Else
            Return (y2 - y1) * (px - x1) / (x2 - x1) + y1
        End If
    End Function

    ''' <summary>
    ''' Joins the first part, a space, then the rest with commas: ("SET","1","2") gives "SET 1,2".
    ''' While batching, reads get "0".
    ''' </summary>
    Public Function Command(ParamArray Line() As String) As String
        Dim r As String = Line(0)
        For i = 1 To Line.Length - 1
            r = r & IIf(i = 1, " ", ",") & Line(i)
        Next
        If IsNothing(Complex) Then
            Return Command1(r)
        Else
            Complex = Complex & IIf(Complex = "", "", ";") & r
            Return "0"
        End If
    End Function

    Public Sub SetComplex()
        Complex = ""
    End Sub

    Public Function GetComplex() As String
        Dim Line As String = Complex
        ' Cleared before calling Command, so the batch goes to Command1 instead of being appended
        ' to itself.
        Complex = Nothing
        Return Command(Line)
    End Function

    Public Overridable Function Command1(Text As String) As String
        Return Nothing
    End Function


End Class
