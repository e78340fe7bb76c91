' Wraps a serial port that exchanges text frames and raw byte blocks with a device. The
' constructor builds the port from a comma-separated settings string. OpenPort drains stale input
' through Clear. Input collects characters into Line across calls until an ETX or CR ends a frame.
' Output sends text framed by STX and ETX.
Imports System.IO.Ports

Public Class cPortEDF
    Public STX As Integer = 2
    Public ETX As Integer = 3
    Public CR As Integer = 13
    Public ESC As Integer = 27
    Public WithEvents Port As New SerialPort
    Public Line As String
    Public Sub New(ByVal Text As String)
        Dim t As String()
        Dim Parity As Parity
        ' Expects at least five fields: name, baud, parity letter, data bits and stop bits.
        t = Split(Text, ",")
        ' A parity letter other than N, E or O leaves no parity.
        Parity = Parity.None
        Select Case t(2)
            Case "N" : Parity = Parity.None
            Case "E" : Parity = Parity.Even
            Case "O" : Parity = Parity.Odd
        End Select
        ' For "COM1,9600,E,8,1" this opens COM1 at 9600 baud, even parity, 8 data bits and
        ' stop-bit value 1.
        Port = New SerialPort(t(0), CInt(t(1)), Parity, CInt(t(3)), CInt(t(4)))
        Port.ReadBufferSize = &H4E20
    End Sub
    ''' <summary>
    ''' Gives True only when opening and clearing both succeed. Any exception is swallowed, so the
    ''' result stays False.
    ''' </summary>
    Public Function OpenPort() As Boolean
        Try
            If Not Port.IsOpen Then
                Port.Open()
            End If
            Clear()
            OpenPort = True
        Catch ex As Exception
        End Try
    End Function
    Public Sub ClosePort()
        If Port.IsOpen Then
            Port.Close()
        End If
    End Sub
    Public Sub Clear()
        ' Input returns Nothing when no bytes remain. An empty frame gives "", which is not the
        ' end, so the stale data after it is read away too.
        Do Until Input() Is Nothing
        Loop
    End Sub
    Public Function Input() As String
        ' When bytes run out mid-frame, the partial text stays in Line and the next call continues
        ' it. STX is dropped.
        Do Until Port.BytesToRead = 0
            Dim c As Integer = Port.ReadChar()
            Select Case c
                Case STX
                Case ETX, CR
                    Input = Line
                    Line = ""
                    Return Input
                Case Else
                    Line &= Chr(c)
            End Select
        Loop
        Return Nothing
    End Function
    Public Function Input(ByVal Length As Integer) As Byte()
        Dim Buffer() As Byte
        ' Nothing is read until the whole block is buffered, so a short read never consumes part
        ' of a block.
        If Port.BytesToRead >= Length Then
            ReDim Buffer(0 To Length - 1)
            Port.Read(Buffer, 0, Length)
            Return Buffer
        End If
        Return Nothing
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
