''' <summary>
''' A maintenance form for the PHA port. On load it creates a cPortPHA and closes itself if the port
''' is not active. Setup clamps the text box entries and writes them to the port. Start repeatedly
''' runs the counter and logs a counts-per-second rate, while Button10 logs a running readout once a
''' second. cmdStop.Enabled acts as the shared run flag. The polling loops can see Stop being
''' clicked only because DoSleep pumps Windows messages while it waits.
''' </summary>
Public Class MaintenancePHA
    Public WithEvents PortPHA As cPortPHA
    Public WithEvents Timer As System.Windows.Forms.Timer = NewTimer(1.0, True)
    ''' <summary>
    ''' Every other handler uses PortPHA, so the form closes here as soon as the port reports it is
    ''' inactive.
    ''' </summary>
    Private Sub MaintenancePHA_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        PortPHA = New cPortPHA()
        If Not PortPHA.Active Then
            MsgBox(Resource.msg.errNotMachineBoard)
            Me.Close()
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' Entries are clamped and written back first, so the boxes show exactly what is sent. For
    ''' example, "7" typed in LLD becomes "5.000", and HV is limited to 0–1250.
    ''' </summary>
    Private Sub cmdSetup_Click(sender As System.Object, e As System.EventArgs) Handles cmdSetup.Click
        txtHV.Text = RangeLimit(0.0, Val(txtHV.Text), 1250.0)
        txtLLD.Text = Format(RangeLimit(0.0, Val(txtLLD.Text), 5.0), "0.000")
        txtULD.Text = Format(RangeLimit(0.0, Val(txtULD.Text), 5.0), "0.000")

        PortPHA.HV = Val(txtHV.Text)
        PortPHA.LLD = Val(txtLLD.Text)
        PortPHA.ULD = Val(txtULD.Text)
        PortPHA.Gate = chkGate.Checked
        PortPHA.TestPulse = chkTestPulse.Checked
    End Sub
    ''' <summary>
    ''' The outer loop runs until cmdStop_Click clears cmdStop.Enabled. txtTime is read again on
    ''' each pass, so a change applies to the next run.
    ''' </summary>
    Private Sub cmdStart_Click(sender As System.Object, e As System.EventArgs) Handles cmdStart.Click
        cmdStart.Enabled = False
        cmdStop.Enabled = True
        Do While (cmdStop.Enabled)
            Dim StartCount As Long = Val(txtTime.Text)
            PortPHA.StartCounter(StartCount, 0)
            Dim NowCount As Long
            Dim NowTime As Double
            ' Polls every 0.1 s while ReadCounter returns True, and its ByRef arguments carry out
            ' the latest count and time.
            Do While (PortPHA.ReadCounter(NowCount, NowTime))
                DoSleep(0.1)
            Loop
            ' For example, 250 counts over 2.5 gives 100.000, right-aligned in 10 characters. A
            ' zero time gives Infinity or NaN rather than an exception.
            Dim CPS As Double = NowCount / NowTime
            ListTerminal(lstList, CSV(NumberFormat(CPS, 10, 3)), 100)
            DoSleep(0.1)
        Loop
        cmdStart.Enabled = True
        cmdStop.Enabled = False
    End Sub
    Private Sub cmdStop_Click(sender As System.Object, e As System.EventArgs) Handles cmdStop.Click
        PortPHA.StopCounter()
        cmdStop.Enabled = False
    End Sub
    ''' <summary>
    ''' Builds a pattern such as "0.000" for Dicimal 3, then left-pads it with spaces and keeps the
    ''' rightmost Length characters. 3.14159 with Length 10 gives "     3.142", and longer text
    ''' loses its leftmost characters.
    ''' </summary>
    Function NumberFormat(Value As Double, Length As Integer, Optional Dicimal As Integer = 0) As String
        NumberFormat = "0"
        If Dicimal <> 0 Then NumberFormat = "0." & New String("0"c, Dicimal)
        NumberFormat = Format(Value, NumberFormat)
        NumberFormat = Strings.Right(New String(" "c, Length) & NumberFormat, Length)
    End Function

    Private Sub Button10_Click(sender As System.Object, e As System.EventArgs) Handles Button10.Click
        cmdStop.Enabled = True
        Dim StartCount As Long
        PortPHA.StartCounter(1000)
        Dim StartTime As Date = Now
        Dim NowCount As Double
        Do While PortPHA.ReadCounter(StartCount, NowCount)
            ' Ticks are 100 ns, so dividing by 10 gives microseconds and then by 1e6 gives
            ' seconds.
            Dim Text As String = CSV(Format((Now.Subtract(StartTime).Ticks / 10) / 1000000.0, "0.000"), Format(NowCount, "0.000"), StartCount)
            If Not cmdStop.Enabled Then Exit Do
            ListTerminal(lstList, Text, 100)
            DoSleep(1.0)
        Loop
        cmdStop.Enabled = False
    End Sub

    <DebuggerStepThrough()> _
    Public Function RangeLimit(Data1 As Double, Data As Double, Data2 As Double) As Double
        Sort(Data1, Data2)
        If Data < Data1 Then
            Return Data1
        ElseIf Data2 < Data Then
            Return Data2
        Else
            Return Data
        End If
    End Function

    <DebuggerStepThrough()> _
    Public Function CSV(ParamArray Text() As String) As String
        Dim Result As String = ""
        For Each Item As String In Text
            Result &= IIf(Result <> "", ",", "") & Item
        Next
        Return Result
    End Function

    ''' <summary>
    ''' Works the same way as CSV, but uses tabs.
    ''' </summary>
    Public Function TSV(ParamArray Text() As String) As String
        Dim Result As String = ""
        For Each Item As String In Text
            Result &= IIf(Result <> "", vbTab, "") & Item
        Next
        Return Result
    End Function

    <DebuggerStepThrough()> _
    Public Sub Swap(ByRef Data1 As Integer, ByRef Data2 As Integer)
        Dim Temp As Integer = Data2
        Data2 = Data1
        Data1 = Temp
    End Sub

    <DebuggerStepThrough()> _
    Public Sub Swap(ByRef Data1 As Double, ByRef Data2 As Double)
        Dim Temp As Double = Data2
        Data2 = Data1
        Data1 = Temp
    End Sub

    <DebuggerStepThrough()> _
    Public Sub Swap(ByRef Data1 As String, ByRef Data2 As String)
        Dim Temp As String = Data2
        Data2 = Data1
        Data1 = Temp
    End Sub

    <DebuggerStepThrough()> _
    Public Sub Swap(ByRef Data1 As Object, ByRef Data2 As Object)
        Dim Temp As Object = Data2
        Data2 = Data1
        Data1 = Temp
    End Sub

    <DebuggerStepThrough()> _
    Public Sub Sort(ByRef Data1 As Integer, ByRef Data2 As Integer)
        If Data1 > Data2 Then Swap(Data1, Data2)
    End Sub

    <DebuggerStepThrough()> _
    Public Sub Sort(ByRef Data1 As Double, ByRef Data2 As Double)
        If Data1 > Data2 Then Swap(Data1, Data2)
    End Sub

    <DebuggerStepThrough()> _
    Public Sub Sort(ByRef Data1 As String, ByRef Data2 As String)
        ' Compares numerically through Val, so "10" and "9" end up as "9", "10".
        If Val(Data1) > Val(Data2) Then Swap(Data1, Data2)
    End Sub

    <DebuggerStepThrough()> _
    Public Sub Sort(ByRef Data1 As Object, ByRef Data2 As Object)
        ' A pair containing Nothing is left unchanged, and otherwise the comparison is late-bound.
        If IsNothing(Data1) Or IsNothing(Data2) Then
        Else
            If Data1 > Data2 Then Swap(Data1, Data2)
        End If
    End Sub

    Public Sub ListTerminal(ListBox As System.Windows.Forms.ListBox, Text As String, Count As Integer)
        With ListBox
            With .Items
                ' The oldest entry is removed only when the count exceeds Count, so the list can
                ' hold Count+1 items. Selecting the last one keeps the newest entry in view.
                If .Count > Count Then .RemoveAt(0)
                .Add(Text)
            End With
            .SelectedIndex = .Items.Count - 1
        End With
    End Sub

    Public Sub DoSleep(Optional Time As Double = 1.0)
        ' Seconds become 10 ms slices with a minimum of one, so 0.1 gives 10 slices, run as
        ' indexes 0 to 9. DoEvents in each slice lets clicks such as Stop be handled.
        Time = Math.Max(1.0, Time * 100.0)
        For Index As Integer = 0 To CInt(Time - 1.0)
            Application.DoEvents()
            System.Threading.Thread.Sleep(10)
        Next
    End Sub

    Private Sub Button2_Click_1(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        ' Shows the port's reply to the "MEM" command.
        MsgBox(PortPHA.Command("MEM"))
    End Sub
End Class
