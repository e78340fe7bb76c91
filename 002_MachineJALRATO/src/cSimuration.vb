' Runs measurements through an outside process by exchanging files. Action writes each command to
' Command.xml in the Machine folder, after deleting the old Result.xml. It then polls for a new
' Result.xml for up to 10 seconds and throws if Result is -1. SimExecute sends an Execute command
' and then lets a 100 ms timer resend the same command as Busy. Each tick lists and plots the
' returned data and updates the status text, and the timer keeps going until a reply has Result 0.
' The shared paths are built by StartPath, which every Action call runs first.
Imports System.Xml.Serialization
Imports System.IO
Imports System.Net.Sockets
Imports System.Drawing.Imaging

Public Class cSimuration
    Implements IDisposable

    Public Shared BasePath As String = IO.Path.GetDirectoryName(Application.ExecutablePath)
    Public Shared MachinePath As String
    Public Shared CommandPath As String
    Public Shared ResultPath As String
    Public Shared BitmapPath As String

    Public WithEvents Machine As cMachine
    Public WithEvents cmdAbort As Button
    Public WithEvents cmdCancel As Button
    Public Picture As PictureBox
    Public StatusLabel As ToolStripStatusLabel

    Public WithEvents ListBox As ListBox

    Public WithEvents MeasureTimer As New Timer
    Public CancelMode As Boolean
    Public Index As Integer
    Private LastResult As iResult

    Sub New()

        ' Every new instance rewrites the shared BasePath to a RalvinorJALRATO folder beside the
        ' executable's folder, e.g. C:\A\B\app.exe gives C:\A\RalvinorJALRATO.
        BasePath = Path.Combine(Path.GetDirectoryName(IO.Path.GetDirectoryName(Application.ExecutablePath)), "RalvinorJALRATO")
        Basic.CreateDirectory(BasePath, False)
        ' Clearing MachinePath makes the next StartPath call rebuild every path under the new
        ' BasePath.
        MachinePath = Nothing

    End Sub

    Shared Sub StartPath()

        ' The paths are built only once; while MachinePath is set, a change to BasePath has no
        ' effect on them.
        If isNothing(cSimuration.MachinePath) = True Then
            MachinePath = Path.Combine(BasePath, "Machine")
            CommandPath = Path.Combine(MachinePath, "Command.xml")
            ResultPath = Path.Combine(MachinePath, "Result.xml")
            BitmapPath = Path.Combine(MachinePath, "Bitmap.jpg")
            Basic.CreateDirectory(MachinePath, False)
        End If

    End Sub

    Sub Start()

        StartPath()

        ' Each Action call blocks until its reply arrives, so the empty Execute is sent only after
        ' the Abort has been answered.
        Abort()
        Execute(Nothing)

        FileDelete(BitmapPath)

    End Sub

    Sub Check(ByVal Measure As iMeasureSPC)

        Action(New iCommand(iCommandEnum.Check, Measure))

    End Sub

    Sub Execute(Optional ByVal Measure As iMeasureSPC = Nothing)

        Action(New iCommand(iCommandEnum.Execute, Measure))

    End Sub

    Sub Abort()

        Action(New iCommand(iCommandEnum.Abort, Nothing))

    End Sub

    Sub Cancel()

        Action(New iCommand(iCommandEnum.Cancel, Nothing))

    End Sub

    Public Shared Sub ShowMonitor()

        Action(New iCommand(iCommandEnum.ShowMonitor, Nothing))

    End Sub

    Public Shared Sub CloseMonitor()

        Action(New iCommand(iCommandEnum.CloseMonitor, Nothing))

    End Sub

    Overridable Sub Dispose() Implements IDisposable.Dispose

        ' An empty Execute is sent and answered before the controls are detached; the timer is
        ' stopped before it is disposed.
        Action(New iCommand(iCommandEnum.Execute, Nothing))

        cmdAbort.Enabled = False
        cmdCancel.Enabled = False
        StatusLabel.Text = ""

        Machine = Nothing
        cmdAbort = Nothing
        cmdCancel = Nothing
        Picture = Nothing
        MeasureTimer.Stop()
        MeasureTimer.Dispose()
        MeasureTimer = Nothing
        StatusLabel = Nothing

    End Sub

    Public Shared Function Action(ByVal Command As iCommand) As iResult

        StartPath()
        ' Deleting the old result first means the loop below can only accept a file written after
        ' this command.
        FileDelete(ResultPath)

        SaveXML(CommandPath, Command)

        Dim Started As Date = Now()

        While CheckInterfaceFile(ResultPath) = False

            Dim Current As Date = Now()
            Dim TimeSpan As TimeSpan = Current.Subtract(Started)
            ' The 10-second limit starts from just after the command file is saved; the loop
            ' checks about every 0.1 s.
            If TimeSpan.TotalSeconds > 10 Then
                Throw New Exception("Time Out")
            End If


            Basic.DoSleep(0.1)

        End While

        Dim Result As iResult = LoadXML(ResultPath, GetType(iResult))
        ' Only -1 is treated as an error here; the timer tick treats any other non-zero value as
        ' still running.
        If Result.Result = -1 Then
            Throw New Exception(Result.Message)
        End If

        Return Result

    End Function

    Sub ErrorBox(ByVal ex As Exception)

        If ex.Message <> "" Then
            MsgBox(ex.Message)
        End If

    End Sub

    Function SimExecute(ByVal Measure As iMeasureSPC) As iResultSPC

        Dim Command As New iCommand(iCommandEnum.Execute, Measure)
        ' The tick handler reads the command back from Tag, so Tag must be set before the timer
        ' starts.
        MeasureTimer.Tag = Command
        LastResult = Nothing
        MeasureTimer.Interval = 100
        MeasureTimer.Start()
        ' Index marks the next data row to list, so each measurement starts listing from row 0.
        Index = 0

        Dim iResult As iResult = Action(Command)

        ' The loop ends only when a tick gets Result 0 and does not restart the timer.
        While MeasureTimer.Enabled = True
            DoSleep(0.01)
        End While

        ' The last polled reply is preferred over the first Execute reply; XRF data is checked
        ' before XRD data.
        If isObject(LastResult) = True Then
            iResult = LastResult
        End If

        If isObject(iResult.ResultXRF) = True Then
            Return iResult.ResultXRF
        ElseIf isObject(iResult.ResultXRD) = True Then
            Return iResult.ResultXRD
        Else
            Return Nothing
        End If

    End Function

    Private Sub cmdStop_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAbort.Click

        Abort()
        cmdAbort.Enabled = False

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click

        Cancel()

    End Sub

    Private Sub MeasureTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MeasureTimer.Tick

        MeasureTimer.Stop()

        Dim Command As iCommand = MeasureTimer.Tag
        ' This changes the command object held in Tag, so every later tick also sends Busy (3).
        Command.Command = 3
        Dim iResult As iResult = Action(Command)
        LastResult = iResult

        Dim Data As List(Of String) = Nothing

        If isObject(iResult.ResultXRF) = True Then

            Data = iResult.ResultXRF.Data

            If CancelMode = True AndAlso iResult.ResultXRF.LiveTime > 10 Then
                cmdCancel_Click(Nothing, Nothing)
            End If

        End If

        If isObject(iResult.ResultXRD) = True Then

            Data = iResult.ResultXRD.Data

            ' For example, with Count 300 the cancel is sent once more than 200 points arrive, and
            ' again on each later tick while CancelMode is set.
            If CancelMode = True AndAlso Data.Count > Command.MeasureXRD.Count * 2 / 3 Then
                cmdCancel_Click(Nothing, Nothing)
            End If

        End If

        ' DrawLines needs at least two points, so a single value is neither listed nor drawn.
        If isObject(Data) = True AndAlso Data.Count > 1 Then

            ' The loop continues from the Index left by the previous tick, so each row is listed
            ' once; it ends with Index equal to Data.Count.
            For Me.Index = Me.Index To Data.Count - 1

                'SimurationXRF には一覧がない
                If isObject(Me.ListBox) Then ListTerminal(Me.ListBox, CSV(Me.Index, Data(Me.Index)), 1000)

            Next

            ' Starting from 1 keeps the vertical scale above zero when every value is 0 or
            ' negative.
            Dim Max As Integer = 1
            For i = 0 To Data.Count - 1
                Max = Math.Max(Max, Val(Data(i)))
            Next

            Dim Points(Data.Count - 1) As PointF

            For i = 0 To Data.Count - 1
                Points(i).X = CalcLine(0, 0, Data.Count - 1, Me.Picture.Width - 1, i)
                ' The Y value is subtracted from the picture height because pixel rows count
                ' downward, which puts larger counts higher.
                Points(i).Y = Me.Picture.Height - CalcLine(0, 0, Max, Me.Picture.Height - 1, Data(i))
            Next

            Dim g As Graphics = Me.Picture.CreateGraphics()
            g.Clear(Color.White)
            g.DrawLines(Pens.Black, Points)
            g.Dispose()

        End If

        StatusLabel.Text = iResult.Status

        ' A reply of 0 ends polling; any other value restarts the timer for another 100 ms.
        If iResult.Result <> 0 Then
            MeasureTimer.Start()
        End If

    End Sub

    Sub DoSleep(Optional ByVal Time As Double = 1)

        ' Machine must be set before SimExecute runs, because its wait loop calls this method.
        Machine.DoSleep(Time)

    End Sub

End Class
