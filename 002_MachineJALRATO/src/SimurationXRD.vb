''' <summary>
''' Builds fixed test measurements in button handlers and runs them through a simulation object,
''' keeping the last result for export. Each handler fills an iMeasureXRD (or several) with
''' hard-coded scan ranges and settings. NewSimuration creates a fresh cSimuration that is given the
''' shared Machine and this form's controls. Single-measurement buttons pass their iMeasureXRD to
''' Execute, which stores the returned iResultXRD in Result for cmdSave. Multi-measurement buttons
''' open their own cSimuration in a Using block and call Start, Check and SimExecute themselves,
''' reporting any exception through ErrorBox.
''' </summary>
Public Class SimurationXRD
    ''' <summary>
    ''' Declared WithEvents so its PortPrintEvent and PrintEvent reach the handlers below. It is
    ''' also used to load and save the form, and NewSimuration passes it into every cSimuration.
    ''' </summary>
    Public WithEvents Machine As cMachineXRD
    ''' <summary>
    ''' Holds the result of the last successful Execute, and cmdSave exports it. Other handlers
    ''' discard what SimExecute returns, so they never change it.
    ''' </summary>
    Public Result As iResultXRD

    Sub New()
        ' Assigned before InitializeComponent, so Result already holds an object when the form
        ' opens, before any run.
        Result = New iResultXRD
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

    Private Sub SimurationXRD_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' Uses the same key as SaveForm in FormClosed, so the form's saved settings are restored
        ' under that name.
        Machine.LoadForm(Me, "SimurationXRD")
        ' Setting False raises CheckedChanged only when the box was checked, and that handler then
        ' disables SampleGroup.
        chkCommand.Checked = False

    End Sub

    Private Sub MonitorSIM_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Machine.SaveForm(Me, "SimurationXRD")
    End Sub

    ''' <summary>
    ''' Uses the same range, 14 to 15 in steps of 0.01 with count "4", for both ScanTS and ScanTD.
    ''' Only ScanTS is passed to SetTime.
    ''' </summary>
    Private Sub cmdNormalScan_Click(sender As System.Object, e As System.EventArgs) Handles cmdNormalScan.Click
        Dim Measure As New iMeasureXRD("1", True)
        Dim Start As Double = 14
        Dim [Step] As Double
        Dim Stop_ As Double = 15
        [Step] = 0.01
        Dim Count As String
        Count = "4"
        With Measure
            .SetXG("25", "5")
            .SetPHA("700", "1", "3")

            .ScanTS = New iScanXRD( _
            Start, _
            Stop_, _
            [Step], _
            Count)

            .ScanTD = New iScanXRD( _
            Start, _
            Stop_, _
            [Step], _
            Count)
            .SetTime(.ScanTS)

        End With
        Execute(Measure)

    End Sub

    ''' <summary>
    ''' Same range as cmdNormalScan, but with Nothing as the count. The extra "1" and "0" passed to
    ''' SetTime carry the timing instead.
    ''' </summary>
    Private Sub cmdNormalStep_Click(sender As System.Object, e As System.EventArgs) Handles cmdNormalStep.Click
        Dim Measure As New iMeasureXRD

        Dim Start As Double = 14
        Dim [Step] As Double
        Dim Stop_ As Double = 15
        [Step] = 0.01

        With Measure
            .Turret = "3"
            .SetXG("25", "5")
            .SetPHA("800", "1", "3")

            .ScanTS = New iScanXRD( _
            Start, _
            Stop_, _
            [Step], _
            Nothing)

            .ScanTD = New iScanXRD( _
            Start, _
            Stop_, _
            [Step], _
            Nothing)
            .SetTime(.ScanTS, "1", "0")
        End With
        Execute(Measure)

    End Sub

    ''' <summary>
    ''' Builds only ScanTS, from -2 to 2, and calls no SetXG, so only the PHA and turret settings
    ''' are given.
    ''' </summary>
    Private Sub cmdTSScan_Click(sender As System.Object, e As System.EventArgs) Handles cmdTSScan.Click
        Dim Measure As New iMeasureXRD

        Dim Start As Double = -2
        Dim [Step] As Double
        Dim Stop_ As Double = 2
        [Step] = 0.01
        Dim Count As String
        Count = "1"

        With Measure
            .Turret = "3"
            .SetPHA("1000", "1", "2")
            .ScanTS = New iScanXRD( _
           Start, _
           Stop_, _
           [Step], _
           Count)
            .SetTime(.ScanTS)

        End With
        Execute(Measure)

    End Sub
    ''' <summary>
    ''' Widens a range by half a step at each end, changing the caller's variables through ByRef.
    ''' For example, Start -4, Stop 4 and Step 0.01 become -4.005 and 4.005.
    ''' </summary>
    Sub CalcScan(ByRef Start As Double, ByRef [Stop] As Double, ByVal [Step] As Double)
        Start = Start - [Step] / 2
        [Stop] = [Stop] + [Step] / 2

    End Sub
    Private Sub cmdTDStep_Click(sender As System.Object, e As System.EventArgs) Handles cmdTDStep.Click
        Dim Measure1, Measure2 As iMeasureXRD

        Dim Start As Double = -4
        Dim [Step] As Double
        Dim Stop_ As Double = 4
        [Step] = 0.01
        Dim Count As String
        Count = "4"
        ' Applied once before either measurement is built, so Measure1 and Measure2 share the
        ' widened range.
        CalcScan(Start, Stop_, [Step])

        Measure1 = New iMeasureXRD

        With Measure1
            .Turret = "3"
            .SetXG("20", "2")
            .SetPHA("800", "1", "2.4")

            .ScanTD = New iScanXRD( _
            Start, _
            Stop_, _
            [Step], _
            Count)
            .SetTime(.ScanTD)
        End With

        Measure2 = New iMeasureXRD

        With Measure2
            .Turret = "3"
            .SetXG("20", "2")
            .SetPHA("800", "1", "2.4")
            .ScanTD = New iScanXRD(Start, Stop_, [Step], Nothing)
            .SetTime(.ScanTD, "1")
            ' Only the second measurement sets Buzzer.
            .Buzzer = True

        End With
        ' Both measurements are checked before either runs. CancelMode is True only for the first
        ' SimExecute and is reset to False before the second.
        Using Simuration As cSimuration = NewSimuration()
            With Simuration
                Try
                    .Start()
                    .Check(Measure1)
                    .Check(Measure2)
                    .CancelMode = True
                    .SimExecute(Measure1)
                    .CancelMode = False
                    .SimExecute(Measure2)
                Catch ex As Exception
                    Simuration.ErrorBox(ex)

                End Try

            End With
        End Using

    End Sub

    Private Sub cmdPoleFigure_Click(sender As System.Object, e As System.EventArgs) Handles cmdPoleFigure.Click
        Dim Measure As New iMeasureXRD
        With Measure
            .Turret = "3"
            ' The fourth argument here is the number 41.6, while the other scans in this form pass
            ' a count string.
            .ScanPA = New iScanXRD( _
            0, _
            10, _
            5, _
            41.6)

        End With

        Dim Start As Double = 0
        Dim [Step] As Double
        Dim Stop_ As Double = 720
        [Step] = 5
        Dim Count As String
        Count = "3000"
        With Measure
            .ScanPB = New iScanXRD( _
            Start, _
            Stop_, _
            [Step], _
            Count)
            ' Timing follows ScanPB, from 0 to 720 in steps of 5 with count "3000".
            .SetTime(.ScanPB)

        End With

        ' This run calls no Check before SimExecute, unlike the other handlers that open their own
        ' simulation.
        Using Simuration As cSimuration = NewSimuration()
            With Simuration
                Try
                    .Start()
                    .SimExecute(Measure)
                Catch ex As Exception
                    Simuration.ErrorBox(ex)

                End Try

            End With
        End Using

    End Sub

    ''' <summary>
    ''' Has no scan at all. The measurement relies on FixTime, FixCount and Count.
    ''' </summary>
    Private Sub cmdCounter_Click(sender As System.Object, e As System.EventArgs) Handles cmdCounter.Click
        Dim Measure As New iMeasureXRD
        With Measure
            .SetPHA("700", "1", "2")

            .FixTime = "1"
            .FixCount = "0"
            .Count = 1

        End With
        Using Simu As cSimuration = NewSimuration()
            With Simu
                Try
                    .Start()
                    .Check(Measure)
                    Dim i As Integer
                    ' Runs from 0 to 10 inclusive, so the same measurement executes 11 times after
                    ' a single Check.
                    For i = 0 To 10
                        .SimExecute(Measure)
                    Next
                Catch ex As Exception
                    Simu.ErrorBox(ex)

                End Try

            End With
        End Using

    End Sub

    Private Sub cmdHV_Click(sender As System.Object, e As System.EventArgs) Handles cmdHV.Click
        Dim Measure As New iMeasureXRD
        Dim Start As Double = 600
        Dim [Step] As Double
        Dim Stop_ As Double = 1000
        [Step] = 10
        With Measure

            ' Built with three arguments and no count, from 600 to 1000 in steps of 10.
            .ScanHV = New iScanXRD( _
            Start, _
            Stop_, _
            [Step])
            ' The first SetPHA argument is left out, so that parameter takes its declared default.
            .SetPHA(, "2", "3")
            .SetTime(.ScanHV, "1")

        End With
        Execute(Measure)

    End Sub

    Private Sub cmdPHA_Click(sender As System.Object, e As System.EventArgs) Handles cmdPHA.Click
        Dim Measure As New iMeasureXRD

        Dim Start As Double = 1
        Dim [Step] As Double
        Dim Stop_ As Double = 4
        [Step] = 0.1
        With Measure
            ' Here the middle argument is left out instead, and the scan is ScanPHA from 1 to 4 in
            ' steps of 0.1.
            .SetPHA("700", , "2")

            .ScanPHA = New iScanXRD( _
            Start, _
            Stop_, _
            [Step])
            .SetTime(.ScanPHA, "1")

        End With
        Execute(Measure)

    End Sub

    ''' <summary>
    ''' Bound to cmdXGAging.Click even though the method name differs. Only Measure and MeasureOff
    ''' are checked and run.
    ''' </summary>
    Private Sub cmdXGON_Click(sender As System.Object, e As System.EventArgs) Handles cmdXGAging.Click
        Dim Measure As New iMeasureXRD

        Measure.SetXG("25", "5")
        Dim MeasureOff As New iMeasureXRD

        MeasureOff.SetXG("0", "0")
        Dim MeasureOff2 As New iMeasureXRD

        MeasureOff2.SetXG("1", "1")
        Using Simu As cSimuration = NewSimuration()
            With Simu
                Try
                    .Start()
                    .Check(Measure)
                    .Check(MeasureOff)

                    .SimExecute(Measure)
                    ' The message box is modal, so MeasureOff does not run until the user closes
                    ' it.
                    MsgBox("Test")
                    .SimExecute(MeasureOff)

                Catch ex As Exception
                    Simu.ErrorBox(ex)

                End Try

            End With
        End Using

    End Sub

    ''' <summary>
    ''' Calls Abort, Execute and Start in that order, then Check and SimExecute. Result is replaced
    ''' only when SimExecute returns and the cast succeeds. On any exception, MeasureTimer is
    ''' stopped before ErrorBox, and Using disposes Simu whether or not the run succeeds.
    ''' </summary>
    Sub Execute(ByVal Measure As iMeasureXRD)


        Using Simu As cSimuration = NewSimuration()
            With Simu
                Try

                    .Abort()
                    .Execute()
                    .Start()

                    .Check(Measure)
                    Result = CType(.SimExecute(Measure), iResultXRD)

                Catch ex As Exception
                    .MeasureTimer.Stop()
                    Simu.ErrorBox(ex)

                End Try

            End With
        End Using

    End Sub


    Private Sub cmdAbort_Click(sender As System.Object, e As System.EventArgs) Handles cmdAbort.Click

    End Sub

    Private Sub cmdCancel_Click(sender As System.Object, e As System.EventArgs) Handles cmdCancel.Click

    End Sub

    ''' <summary>
    ''' Each call returns a new cSimuration wired to Machine, both command buttons, Picture,
    ''' StatusLabel and ListBox. It also enables cmdAbort and cmdCancel, and callers wrap the result
    ''' in Using.
    ''' </summary>
    Function NewSimuration() As cSimuration
        Dim Simu As New cSimuration
        With Simu
            .Machine = Machine
            .cmdAbort = cmdAbort
            .cmdCancel = cmdCancel
            .Picture = Picture
            .StatusLabel = StatusLabel
            .ListBox = ListBox
            cmdAbort.Enabled = True
            cmdCancel.Enabled = True

        End With
        Return Simu

    End Function

    Private Sub cmdSave_Click(sender As System.Object, e As System.EventArgs) Handles cmdSave.Click
        ' Writes Data.csv next to the executable, replacing any earlier file. It writes Voltage
        ' and Current, a blank line, WaterTemp and WaterFlow, another blank line, then one row per
        ' Data item keyed by its index. For example, three items give rows 0, 1 and 2.
        If isObject(Result) Then
            Dim FileName As String
            FileName = System.IO.Path.Combine(IO.Path.GetDirectoryName(Application.ExecutablePath),
            "Data.csv")
            Using File As New cFile(FileName, OpenMode.Output, False)
                With File
                    .Write(CSV("Voltage", Result.Voltage))
                    .Write(CSV("Current", Result.Current))
                    .Write()
                    .Write(CSV("WaterTemp", Result.WaterTemp))
                    .Write(CSV("WaterFlow", Result.WaterFlow))
                    .Write()
                    Dim i As Integer
                    For i = 0 To Result.Data.Count - 1
                        .Write(CSV(i, Result.Data(i)))
                    Next

                End With
            End Using
        End If
    End Sub

    Private Sub cmdShowMonitor_Click(sender As System.Object, e As System.EventArgs) Handles cmdShowMonitor.Click
        ' ShowMonitor and CloseMonitor are called on the cSimuration class itself, not on an
        ' instance.
        cSimuration.ShowMonitor()
    End Sub

    Private Sub cmdClose_Click(sender As System.Object, e As System.EventArgs) Handles cmdClose.Click
        cSimuration.CloseMonitor()

    End Sub

    Private Sub Machine_PortPrintEvent(Text As String) Handles Machine.PortPrintEvent
        ' Port traffic from Machine goes to PortTerminal, and general print text goes to
        ' DebugTerminal below.
        ListTerminal(PortTerminal, Text)

    End Sub

    Private Sub Machine_Print(Text As String) Handles Machine.PrintEvent
        ListTerminal(DebugTerminal, Text)

    End Sub

    ''' <summary>
    ''' Runs the same measurement twice through Execute, each time with a new cSimuration, so Result
    ''' keeps the second run.
    ''' </summary>
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        Dim Measure As New iMeasureXRD

        Dim Start As Double = -4
        Dim [Step] As Double
        Dim Stop_ As Double = 4
        [Step] = 0.01
        Dim Count As String
        Count = "4"
        With Measure
            .SetXG("20", "2")
            .SetPHA("800", "1", "2.4")

            .ScanTS = New iScanXRD( _
            Start, _
            Stop_, _
            [Step], _
            Count)
            .SetTime(.ScanTS)
        End With
        Execute(Measure)
        Execute(Measure)

    End Sub

    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        Dim Measure As New iMeasureXRD

        Measure.SetXG("30", "30")
        Dim MeasureOff As New iMeasureXRD

        MeasureOff.SetXG("0", "0")
        Dim MeasureOff2 As New iMeasureXRD

        MeasureOff2.SetXG("1", "1")
        Using Simu As cSimuration = NewSimuration()
            With Simu
                Try
                    ' Sends Abort, Busy and Execute commands through the shared Action method
                    ' before Start. The loop then alternates Measure and MeasureOff twice.
                    cSimuration.Action(New iCommand(iCommandEnum.Abort))
                    cSimuration.Action(New iCommand(iCommandEnum.Busy))
                    cSimuration.Action(New iCommand(iCommandEnum.Execute))
                    .Start()

                    .Check(Measure)
                    .Check(MeasureOff)

                    .SimExecute(Measure)
                    .SimExecute(MeasureOff)
                    .SimExecute(Measure)
                    .SimExecute(MeasureOff)

                Catch ex As Exception
                    Simu.ErrorBox(ex)

                End Try

            End With
        End Using

    End Sub

    Private Sub chkCommand_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkCommand.CheckedChanged
        ' SampleGroup is usable only while chkCommand is checked.
        SampleGroup.Enabled = chkCommand.Checked
    End Sub

    ''' <summary>
    ''' Widens ScanPA to count 2 and runs ScanPB from 0 to 400 in steps of 1 with count "360".
    ''' </summary>
    Private Sub Button3_Click(sender As System.Object, e As System.EventArgs) Handles Button3.Click
        Dim Measure As New iMeasureXRD
        With Measure
            .Turret = "3"
            .ScanPA = New iScanXRD( _
            0, _
            5, _
            1, _
            2)

        End With

        Dim Start As Double = 0
        Dim [Step] As Double
        Dim Stop_ As Double = 400
        [Step] = 1
        Dim Count As String
        Count = "360"
        With Measure
            .ScanPB = New iScanXRD( _
            Start, _
            Stop_, _
            [Step], _
            Count)
            .SetTime(.ScanPB)

        End With

        Using Simuration As cSimuration = NewSimuration()
            With Simuration
                Try
                    .Start()

                    ' The same object is checked with PoleA "10" and then "20". It is set back to
                    ' "10" before SimExecute, so each call sees the value set just before it.
                    Measure.PoleA = "10"
                    .Check(Measure)
                    Measure.PoleA = "20"
                    .Check(Measure)
                    Measure.PoleA = "10"
                    .SimExecute(Measure)
                Catch ex As Exception
                    Simuration.ErrorBox(ex)

                End Try

            End With
        End Using

    End Sub
End Class
