''' <summary>
''' Exchanges CR-terminated text lines with a device on a 38400-baud serial port. Command1 sends one
''' command and waits up to ReplyTimeout for the reply line; while Complex is not Nothing, it
''' appends the command to Complex with ';' instead of sending. If the port fails to open, Active
''' stays False and commands return "0".
''' </summary>
Public Class cPortCDC : Inherits cPortZALDEFEN

  Public CR As Integer = 13
  Private Const ReplyTimeout As Integer = 2000 ' ms to wait for a CR-terminated reply
  Public WithEvents Port As System.IO.Ports.SerialPort
  Public Line As String

  Public Sub New(ByVal Text As String)
    Port = New System.IO.Ports.SerialPort(Text, 38400)
    Try
      Port.Open()
      Active = True
    Catch ex As Exception
    End Try
    Command("")
    Command("")
    Command("")
    Command("")

  End Sub

  Public Function Input() As String
    Dim Code As Integer

    ' Characters build up in Line across calls. The text before a CR is returned and Line is
    ' cleared; if no full line has arrived yet, the result is Nothing.
    Do While (Port.BytesToRead)
      Code = Port.ReadChar
      Select Case Code
        Case CR
          Input = Line : Line = "" : Exit Function
      End Select
      Line += Chr(Code)
    Loop
    Return Nothing

  End Function
  Public Overrides Function Command1(ByVal Text As String) As String

    If Active = False Then Return "0"

    Debug.WriteLine(Text)
    If isNothing(Complex) Then
      ' Drops stale input so that the line read next belongs to this command.
      Do While (Port.BytesToRead)
        Port.ReadChar()
      Loop

      Try
        Port.Write(Text + Chr(CR))
        Dim Waited As System.Diagnostics.Stopwatch = System.Diagnostics.Stopwatch.StartNew()
        Do
          Text = Input()
          If isNothing(Text) Then
            If Waited.ElapsedMilliseconds > ReplyTimeout Then Throw New TimeoutException()
            System.Threading.Thread.Sleep(1)
          End If
        Loop While isNothing(Text)
      Catch ex As Exception
        Active = False
        Throw New Exception(msg.errCommunication)
      End Try

      Debug.WriteLine(Text)
      Return Text

    Else
      Complex &= IIf(Complex = "", "", ";") & Text
      Return "0"

    End If

  End Function

End Class
