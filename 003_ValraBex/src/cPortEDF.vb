''' <summary>
''' Wraps a SerialPort built from a "name,baud,parity,databits,stopbits" string and carries text
''' frames wrapped in STX and ETX as well as raw byte blocks. Reads never block: they return only
''' what is already buffered, and callers poll with Sleep. A partial text line persists in Line
''' between calls.
''' </summary>
Public Class cPortEDF
    Public STX As Integer = 2
    Public ETX As Integer = 3
    Public CR As Integer = 13
    Public ESC As Integer = 27
    Public WithEvents Port As New IO.Ports.SerialPort
    Public Line As String

#Region "New"
    Public Sub New(ByVal Text As String)
        Dim Ary() As String = Split(Text, ",")
        Dim Parity As IO.Ports.Parity = IO.Ports.Parity.None
        ' Unrecognised letters leave parity at None. Stop bits "1.5" are special-cased; other
        ' values are cast from the number, so "1" gives One.
        Select Case Ary(2)
            Case "N" : Parity = IO.Ports.Parity.None
            Case "E" : Parity = IO.Ports.Parity.Even
            Case "O" : Parity = IO.Ports.Parity.Odd
        End Select
        Dim StopBits As IO.Ports.StopBits = If(Ary(4).Trim = "1.5", IO.Ports.StopBits.OnePointFive, CType(CInt(Ary(4)), IO.Ports.StopBits))
        Port = New IO.Ports.SerialPort(Ary(0), CInt(Ary(1)), Parity, CInt(Ary(3)), StopBits)
        Port.ReadBufferSize = 20000
    End Sub
#End Region

#Region "Open/Close"
    Public Sub OpenPort()
        If Not Port.IsOpen Then Port.Open()
        ' Discards stale complete lines received before this call.
        Clear()
    End Sub

    Public Sub ClosePort()
        If Port.IsOpen Then Port.Close()
    End Sub

    Public Sub Clear()
        Do Until Input() = ""
        Loop
    End Sub
#End Region

    Public Function Input() As String
        ' STX is dropped, and ETX or CR ends the line. If the buffer empties first, the function
        ' returns Nothing, which compares equal to "".
        Do While Port.BytesToRead <> 0
            Dim Data As Integer = Port.ReadChar
            Select Case Data
                Case STX
                Case ETX, CR : Input = Line : Line = "" : Exit Function
                Case Else : Line = Line & Chr(Data)
            End Select
        Loop
    End Function

    Public Function Input(ByVal Length As Integer) As Byte()
        ' Returns Nothing and leaves the bytes unread until Length bytes are buffered.
        If Port.BytesToRead >= Length Then
            Dim Data(Length - 1) As Byte
            Port.Read(Data, 0, Length)
            Return Data
        End If
    End Function

    Public Sub Output(ByVal Text As String)
        Port.Write(Chr(STX) & Text & Chr(ETX))
    End Sub

    Public Sub Output(ByVal Data() As Byte)
        Port.Write(Data, 0, Data.Length)
    End Sub

    Public Sub Sleep()
        Threading.Thread.Sleep(10)
    End Sub
End Class
