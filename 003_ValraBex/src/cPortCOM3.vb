''' <summary>
''' Wraps a SerialPort configured from text of the form "port,baud,parity,data bits,stop bits". It
''' reads lines ending in CR or ETX and writes lines framed with CR or with STX/ETX. Line keeps any
''' partial text between Input calls, so a line that arrives in pieces is completed by a later call.
''' </summary>
Public Class cPortCOM3

    Public STX As Integer = 2
    Public ETX As Integer = 3
    Public LF As Integer = 10
    Public CR As Integer = 13
    Public ESC As Integer = 27

    Public WithEvents Port As New System.IO.Ports.SerialPort
    Public Line As String

    Public Sub New(ByVal Text As String)
        ' For "COM3,9600,E,8,1" this gives even parity and one stop bit, with baud and data bits
        ' converted implicitly. Fewer than five fields raises an index error.
        Dim Text2() As String = Split(Text, ",")

        Dim Parity As System.IO.Ports.Parity = IO.Ports.Parity.None
        Select Case Text2(2)
            Case "N"
                Parity = IO.Ports.Parity.None
            Case "E"
                Parity = IO.Ports.Parity.Even
            Case "O"
                Parity = IO.Ports.Parity.Odd
        End Select

        Dim StopBit As System.IO.Ports.StopBits = IO.Ports.StopBits.None
        Select Case Text2(4)
            Case "2"
                StopBit = IO.Ports.StopBits.Two
            Case "1.5"
                StopBit = IO.Ports.StopBits.OnePointFive
            Case "1"
                StopBit = IO.Ports.StopBits.One
        End Select

        Port = New System.IO.Ports.SerialPort(Text2(0), Text2(1), Parity, Text2(3), StopBit)
        Port.ReadBufferSize = 20000
    End Sub

    Public Sub OpenPort()
        If Port.IsOpen = False Then Port.Open()
        ' Opening also discards any complete lines already waiting.
        Clear()
    End Sub

    Public Sub ClosePort()
        If Port.IsOpen Then Port.Close()
    End Sub

    Public Sub Clear()
        ' Keeps taking complete lines until Input has none left, while an unfinished line stays in
        ' Line.
        Do Until Input() = ""
        Loop
    End Sub

    Public Function Input() As String
        Do While Port.BytesToRead <> 0
            Dim Value As Integer = Port.ReadChar
            ' STX and LF are dropped, and ETX or CR ends the line, so STX "OK" ETX returns "OK"
            ' and resets Line.
            Select Case Value
                Case STX, LF
                Case ETX, CR
                    Input = Line
                    Line = ""
                    Exit Function
                Case Else
                    Line = Line & Chr(Value)
            End Select
        Loop
        Return Nothing
    End Function

    Public Function Input(ByVal Length As Integer) As Byte()
        ' Returns Nothing until at least Length bytes are buffered, so callers poll.
        If Port.BytesToRead < Length Then Return Nothing
        Dim Data(Length - 1) As Byte
        Port.Read(Data, 0, Length)
        Return Data
    End Function

    Public Sub Output(ByVal Text As String, Optional ByVal CRMode As Boolean = True)
        ' CRMode appends a CR, and otherwise the text is wrapped in STX and ETX, matching the
        ' framing Input accepts.
        If CRMode Then
            Port.Write(Text & Chr(CR))
        Else
            Port.Write(Chr(STX) & Text & Chr(ETX))
        End If
    End Sub

    Public Sub Output(ByVal Data() As Byte)
        Port.Write(Data, 0, Data.Length)
    End Sub

    Public Sub Sleep()
        System.Threading.Thread.Sleep(10)
    End Sub

End Class
