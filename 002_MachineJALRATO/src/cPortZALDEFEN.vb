''' <summary>
''' Builds text commands such as GET, SET, OUT and STS and passes each one through Command. Command
''' either hands the line to the overridable Command1 or, in batch mode, appends it to Complex.
''' SetComplex starts a batch. Calls made during the batch only queue their text and get "0" back.
''' GetComplex clears Complex and sends the queued lines as one ";"-joined command. The array
''' overloads of GetPort and SetPort join several requests with ";" in the same way. The base
''' Command1 returns Nothing, so a subclass supplies the actual transport.
''' </summary>
Public Class cPortZALDEFEN

#Region "Work Port"

    Public WorkPort As Integer
    Public WorkModule As Integer
    Public Active As Boolean
    Public Complex As String

#End Region

#Region "Get/Set Port"

    Public Function GetPort(ByVal Port As Integer) As Integer
        Return Val(Command("GET " & Port))
    End Function

    Public Function GetPort(ByVal Port() As Integer) As Integer()
        Dim Text As String
        Text = ""
        For Index As Integer = 0 To Port.Length - 1
            ' No separator goes before the first request. Ports {3,5} give "GET 3;GET 5", and a
            ' reply of "10;20" becomes {10,20}.
            Text = IIf(Text = "", "", Text & ";") & "GET " & Port(Index)
        Next
        Text = Command(Text)

        Dim Buffer() As String
        Buffer = Split(Text, ";")

        Dim Result() As Integer
        ReDim Result(Port.Length - 1)
        For Index As Integer = 0 To Result.Length - 1
            Result(Index) = Val(Buffer(Index))
        Next
        Return Result
    End Function

    Public Overridable Sub SetPort(ByVal Port As Integer, ByVal Data As Integer)
        Command("SET " & Port & "," & Data)
    End Sub

    Public Sub SetPort(ByVal Port() As Integer, ByVal Data() As Integer)
        Dim Text As String
        Text = ""
        For Index As Integer = 0 To Port.Length - 1
            ' Data is indexed in parallel with Port, so it needs at least as many elements.
            Text = IIf(Text = "", "", Text & ";") & "SET " & Port(Index) & "," & Data(Index)
        Next
        Command(Text)
    End Sub

#Region "Controller Port"

    Public Sub OutPort(ByVal Address As Integer, ByVal Data As Integer)
        Dim Result As String
        ' Address 16 and Data 255 are sent as "OUT 0x10,0xFF".
        Result = Command("OUT 0x" & Hex(Address) & ",0x" & Hex(Data))

        ' Throws only when Active is set, no batch is open and the reply is not "OK". Inside a
        ' batch the reply is the placeholder "0", so the check is skipped.
        If Active AndAlso Result <> "OK" AndAlso Basic.isNothing(Complex) Then
            Throw New InvalidOperationException("OUT 0x" & Hex(Address) & " returned: " & Result)
        End If
    End Sub

    Public Sub OutPortW(ByVal Address As Integer, ByVal Data As Integer)
        Command("OTW 0x" & Hex(Address) & ",0x" & Hex(Data))
    End Sub

    Public Function InPort(ByVal Address As Integer) As Integer
        Return Val(Command("INP 0x" & Hex(Address)))
    End Function

    Public Function InPortW(ByVal Address As Integer) As Integer
        Return Val(Command("INW 0x" & Hex(Address)))
    End Function

    Public Property Status() As Integer
        Get
            Return Val(Command("STS"))
        End Get
        Set(ByVal Value As Integer)
            Command("STS " & Value)
        End Set
    End Property

    Public Sub Reset()

    End Sub

#End Region

#End Region

#Region "Math"

    <DebuggerStepThrough()>
    Public Function CalcLine(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal px As Double) As Double
        ' Interpolates linearly through the two points. (0,0) and (10,20) at px 5 give 10. Equal x
        ' values return the average of y1 and y2, which avoids dividing by zero.
        If x1 = x2 Then Return (y1 + y2) / 2
        Return (y2 - y1) * (px - x1) / (x2 - x1) + y1

    End Function

#End Region

#Region "Send Command"

    Public Function Command(ByVal ParamArray Line() As String) As String
        Dim Text As String
        Text = Line(0)

        For Index As Integer = 1 To Line.Length - 1
            ' The first argument is followed by a space and the rest by commas, so ("FIX","7","1")
            ' becomes "FIX 7,1".
            Text &= IIf(Index = 1, " ", ",") & Line(Index)
        Next

        If Basic.isNothing(Complex) Then
            Return Command1(Text)
        Else
            Complex &= IIf(Complex = "", "", ";") & Text
            Return "0"
        End If
    End Function

    Public Sub SetComplex()
        Complex = ""
    End Sub

    Public Function GetComplex() As String
        Dim Text As String
        Text = Complex
        ' Complex must be reset before the call below. Otherwise the joined batch would be queued
        ' again instead of sent.
        Complex = Nothing
        Return Command(Text)
    End Function

    Public Overridable Function Command1(ByVal Text As String) As String
        Return Nothing
    End Function

#End Region

End Class
