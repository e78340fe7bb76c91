' Sends text commands over a serial port at 38400 baud and reads CR-terminated replies. The
' constructor opens the port, then sends four empty commands through the inherited Command.
' Command1 either writes a command and waits for its reply or, while Complex is not Nothing,
' appends the command to Complex and returns "0". Input builds the reply in the shared Line field.
Imports System.IO.Ports

Public Class cPortCDC
    Inherits cPortZALDEFEN

    Public CR As Integer = 13
    Private Const ReplyTimeout As Integer = 2000 ' ms to wait for a CR-terminated reply
    Public WithEvents Port As SerialPort ' 115200 9600 38400 19200
    Public Line As String

    Public Sub New(Text As String)
        MyBase.New()
        Port = New SerialPort(Text, 38400)
        Try
            Port.Open()
            ' Active is set only if Open succeeds; on failure it keeps its previous value.
            Active = True 'Если порт не открывается устанавливаем Active = False и работаем по старому
        Catch ex As Exception
        End Try
        Command("")
        Command("")
        Command("")
        Command("")
    End Sub

    ''' <summary>
    ''' Returns Nothing if the buffer empties before a CR, leaving the partial text in Line for the
    ''' next call to continue; the CR itself is dropped.
    ''' </summary>
    Function Input() As String
        While Port.BytesToRead <> 0
            Dim a As Integer
            a = Port.ReadChar()
            Select Case a
                Case CR
                    Input = Line
                    Line = ""
                    Return Input
                Case Else
                    Line = Line & Chr(a)
            End Select
        End While
        Return Nothing
    End Function

    Public Overrides Function Command1(Text As String) As String

        If Not Active Then
            Return "0"
        End If

        Debug.WriteLine(Text)

        If IsNothing(Complex) Then
            While Port.BytesToRead <> 0
                Port.ReadChar()
            End While
            Try
                Port.Write(Text & Chr(CR))
                ' Polls until a CR-terminated reply arrives; a silent device fails after ReplyTimeout.
                Dim Waited As Stopwatch = Stopwatch.StartNew()
                Do
                    Text = Input()
                    If IsNothing(Text) Then
                        If Waited.ElapsedMilliseconds > ReplyTimeout Then Throw New TimeoutException()
                        System.Threading.Thread.Sleep(1)
                    End If
                Loop While IsNothing(Text)
            Catch ex As Exception
                ' Any failure, the timeout included, clears Active, so later calls return "0"
                ' without using the port.
                Active = False
                Throw New Exception(Resource.msg.errCommunication)
            End Try
            Debug.WriteLine(Text)
            Return Text
        Else
            ' Example: with Complex "", sending "A" then "B" makes it "A", then "A;B".
            Complex = Complex & IIf(Complex = "", "", ";") & Text
            Return "0"
        End If

    End Function

End Class
