''' <summary>
''' A Windows form that runs simulated XRF measurements against a shared cMachineXRF and can save
''' the most recent result as CSV. Each measure button builds iMeasureXRF objects and gets a
''' cSimuration wired to this form's controls from NewSimuration. It then calls Start, runs Check on
''' every measure, and calls SimExecute inside a Using block, so the simulation is disposed even
''' after ErrorBox reports a failure. Machine must be assigned before the form loads, because Load,
''' FormClosed and both terminal handlers use it. Result links cmdMeasure1 to cmdSave.
''' </summary>
Public Class SimurationXRF
    Public WithEvents Machine As cMachineXRF
    ''' <summary>
    ''' Starts as a new instance; only cmdMeasure1 replaces it.
    ''' </summary>
    Public Result As New iResultXRF


    Private Sub SimurationXRD_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Setting this to False goes through chkCommand_CheckedChanged when the value changes,
        ' which leaves SampleGroup disabled.
        chkCommand.Checked = False
        ' LoadForm and SaveForm pass the same key string, so both calls refer to one stored name.
        Machine.LoadForm(Me, "SimurationXRF")
    End Sub
    Private Sub MonitorSIM_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Machine.SaveForm(Me, "SimurationXRF")
    End Sub

    Private Sub cmdMeasure1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMeasure1.Click
        Dim Measure As New iMeasureXRF("30", "0.1", Nothing, "1", "2", "10", Nothing, True)

        ' Using disposes the simulation whether SimExecute succeeds or the Catch shows ErrorBox.
        Using Simuration As cSimuration = NewSimuration()
            With Simuration
                Try
                    .Start()
                    .Check(Measure)

                    ' This is the only place Result is assigned, so cmdSave writes this button's
                    ' output.
                    Result = .SimExecute(Measure)

                Catch ex As Exception
                    .ErrorBox(ex)
                End Try
            End With
        End Using
    End Sub

    Private Sub cmdMeasure2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMeasure2.Click
        Dim Measure1 As New iMeasureXRF("30", "0.05", Nothing, "1", "1", "100", Nothing, True)
        Dim Measure2 As New iMeasureXRF("30", "0.06", Nothing, "2", "1", "10", Nothing, True)
        Dim Measure3 As New iMeasureXRF("30", "0.07", Nothing, "2", "2", "100", Nothing, True)
        Dim Measure4 As New iMeasureXRF("30", "0.08", Nothing, "2", "3", "20", Nothing, True)
        Dim Measure5 As New iMeasureXRF("30", "0.09", Nothing, "3", "1", "10", Nothing, True)
        Dim Measure6 As New iMeasureXRF("30", "0.10", Nothing, "3", "2", "40", Nothing, True)

        Using Simuration As cSimuration = NewSimuration()
            With Simuration
                Try
                    .Start()

                    .Check(Measure1)
                    .Check(Measure2)
                    .Check(Measure3)
                    .Check(Measure4)
                    .Check(Measure5)
                    .Check(Measure6)

                    ' CancelMode is set after all six checks and before any execution.
                    .CancelMode = True

                    ' Only Measure1 and Measure4 are executed, and their return values are
                    ' discarded, so Result keeps its previous value.
                    .SimExecute(Measure1)
                    .SimExecute(Measure4)

                Catch ex As Exception
                    .ErrorBox(ex)
                End Try
            End With
        End Using
    End Sub

    Private Sub cmdShowMonitor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdShowMonitor.Click


        ' Called on the class itself, so no simulation instance is needed.
        cSimuration.ShowMonitor()

    End Sub

    Private Sub cmdXGON_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdXGAging.Click
        Dim XGON As New iMeasureXRF("20", "0.1", Nothing, Nothing, Nothing, Nothing, Nothing, True)
        Dim OnMeasure As New iMeasureXRF("0", "0", Nothing, Nothing, Nothing, Nothing, Nothing, True)
        Dim OffMeasure As New iMeasureXRF("1", "1", Nothing, Nothing, Nothing, Nothing, Nothing, True)


        Using Simuration As cSimuration = NewSimuration()
            With Simuration
                Try

                    .Start()
                    .Check(XGON)
                    .Check(OnMeasure)

                    .SimExecute(XGON)

                    MsgBox("Test")
                    .SimExecute(OnMeasure)

                Catch ex As Exception
                    .ErrorBox(ex)
                End Try
            End With
        End Using
    End Sub

    Private Sub cmdAbort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAbort.Click


    End Sub


    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click


    End Sub
    ''' <summary>
    ''' Hands the form's Machine, buttons, Picture and StatusLabel to a new simulation and enables
    ''' both buttons; nothing in this form disables them again.
    ''' </summary>
    Public Function NewSimuration() As cSimuration
        Dim Simuration As New cSimuration

        With Simuration
            .Machine = Me.Machine
            .cmdAbort = cmdAbort
            .cmdCancel = cmdCancel

            .Picture = Picture
            .StatusLabel = StatusLabel

            cmdAbort.Enabled = True
            cmdCancel.Enabled = True
        End With

        Return Simuration

    End Function
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        If isObject(Result) Then
            Dim Path As String
            Dim cFile As cFile

            ' The file is placed beside the running executable, under a fixed name.
            Path = IO.Path.GetDirectoryName(Application.ExecutablePath)
            Path = IO.Path.Combine(Path, "Data.csv")

            cFile = New cFile(Path, OpenMode.Output, False)
            Using cFile
                With cFile
                    .Write(CSV("Voltage", Result.Voltage))
                    .Write(CSV("Current", Result.Current))
                    .Write("")
                    .Write(CSV("LiveTime", Result.LiveTime))
                    .Write(CSV("RealTime", Result.RealTime))
                    .Write(CSV("DeadRate", Result.DeadRate))
                    .Write(CSV("ICR", Result.ICR))
                    .Write(CSV("OCR", Result.OCR))
                    .Write("")

                    ' Each data point is labelled with its zero-based index, so three items give
                    ' rows labelled 0, 1 and 2.
                    For i As Integer = 0 To Result.Data.Count - 1
                        .Write(CSV(CStr(i), Result.Data.Item(i)))
                    Next

                End With
            End Using
        End If
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        cSimuration.CloseMonitor()
    End Sub

    Private Sub Machine_PortPrintEvent(ByVal Text As String) Handles Machine.PortPrintEvent
        ' Both terminal handlers pass 1000 to ListTerminal, one for port text and one for debug
        ' text.
        ListTerminal(PortTerminal, Text, 1000)
    End Sub
    Private Sub Machine_Print(ByVal Text As String) Handles Machine.PrintEvent
        ListTerminal(DebugTerminal, Text, 1000)
    End Sub


    Private Sub chkCommand_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCommand.CheckedChanged
        ' SampleGroup is usable only while chkCommand is checked.
        SampleGroup.Enabled = chkCommand.Checked
    End Sub
End Class
