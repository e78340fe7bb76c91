''' <summary>
''' Form that repeatedly reads a counter using the PHA settings of a chosen recipe. It shows each
''' reading as the current value, a running maximum, a line in a scrolling list and a bar in a
''' graph, and can optionally append it to a CSV log. Load creates Master, and Master's Build event
''' then binds the cMeasureSC data and lays out the three frames. ShowValue feeds ValueMax and
''' ValueData, which Graph_Draw reads on every rebuild, and Reset and Clear reset that shared state.
''' </summary>
Public Class MeasureSC

#Region "Form"

    Public WithEvents Master As cMaster
    Public WithEvents MainFrame As cFrame
    Public WithEvents ListFrame As cFrame
    Public WithEvents GraphFrame As cFrame
    Public WithEvents Stream As New cStream
    Public WithEvents StreamView As cStreamView
    ''' <summary>
    ''' Kept as text and compared through Val. The start value "-1" lets any non-negative first
    ''' reading become the maximum.
    ''' </summary>
    Public ValueMax As String = "-1"
    ''' <summary>
    ''' Every reading since the last Clear, in arrival order, as formatted text. Graph_Draw turns
    ''' each entry back into a number by negating it.
    ''' </summary>
    Public ValueData As New List(Of String)
    Public WithEvents Graph As New cGraph
    Public WithEvents Data As cMeasureSC

    Private Sub MeasureSC_Load( _
            ByVal sender As System.Object, _
            ByVal e As System.EventArgs _
            ) Handles Me.Load

        Master = Program.NewMaster(Me, GetType(MeasureSC))
        Master.SetNameBar(NameStrip, New cMeasureSC, Nothing, False, False, False)
        Master.KeepControl(LogButton)

        ' Measuring is possible only while the device reports PHA as active.
        StartButton.Enabled = Ralvinor.DeviceXRD.ActivePHA

    End Sub

    Private Sub Master_Build(ByVal Data As cData) Handles Master.Build

        Me.Data = Data

        MainFrame = Master.NewFrame(MainFrame, MainPanel)
        With MainFrame.Page().Block(0).Panel(1.0)
            ' The recipe field is edited as a cRecipePHA recipe, and StartButton_Click later loads
            ' it through LoadRecipePHA.
            .Item(Me.Data, New cAccess(spc.Recipe, Nothing, Nothing, Nothing, New cRecipeExpand(GetType(cRecipePHA)), Nothing, Nothing, Nothing), ItemBoxStyle.Normal, True, False)
        End With

        ListFrame = Master.NewFrame(ListFrame, ListPanel)
        With ListFrame.Block()
            StreamView = .Stream(Stream, 1.0)
        End With

        GraphFrame = Master.NewFrame(GraphFrame, GraphPanel)
        With GraphFrame.Page().Block(0)
            .Graph(Graph, 1.0)
        End With

    End Sub

#End Region

    Private Sub StartButton_Click() Handles StartButton.Click

        If Not Data.Validate Then Exit Sub
        Using Progress = New cProgressXRD(Master, StartButton, StopButton)
            With Progress
                Try
                    ' Only the first XRD entry and its first Measure supply the voltage, PHA and
                    ' timing settings.
                    Dim Recipe = .LoadRecipePHA(Data.Recipe)
                    Dim Measure = Recipe.Spectrum.XRD(0).Measure(0)
                    .Ready()
                    .SetPHA(Measure.HighVoltage, Measure.PHALower, Measure.PHAWindow)
                    ' The loop runs until Stop; an exception is reported in the Catch below.
                    Do
                        ' Each pass builds a new counter request, and ReadCounter is polled until
                        ' it returns False, meaning the reading is complete.
                        Dim SC As New cSC(Measure.FixTime, Measure.FixCount, SimulationSC.MeasureSC, 0.0)
                        Do While .ReadCounter(SC)
                            .DoSleep(0.01)
                        Loop
                        ShowValue(Format(SC.Value, "0.00"))
                        .DoSleep(0.01)
                    Loop Until .Abort()
                Catch Ex As Exception
                    .ErrorBox(Ex)
                End Try
            End With
        End Using

    End Sub

    Public Sub ShowValue(ByVal Value As String)
        Dim Buffer = "  "
        If Val(ValueMax) < Val(Value) Then
            ValueMax = Value
            ' A new maximum puts " *" after its list line, so peaks stand out in the stream.
            MaxValue.Text = "Max:" & Value & "cps" : Buffer = " *"
        End If

        NowValue.Text = Value
        ValueData.Add(Value)
        Stream.Add(SpaceFormat(Value & Buffer, 15, 1))
        If LogButton.Checked Then
            ' Each reading is appended to Counter.csv with the current time, and the file is
            ' closed again per value.
            Using Log = New cFile(DatabasePath("Counter.csv"), OpenMode.Append, False)
                Log.Write(CSV(Now, CStr(Value)))
            End Using
        End If

        Graph.Build()
    End Sub

    Private Sub ResetButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResetButton.Click
        ValueMax = "-1"
        MaxValue.Text = ""
    End Sub

    Private Sub ClearButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearButton.Click
        ResetButton_Click(Nothing, Nothing)
        Stream.Clear()
        ValueData.Clear()
        Graph.Build()
    End Sub

    Private Sub ExcelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExcelButton.Click

        If Stream.Count = 0 Then Exit Sub

        Dim FilePath = WorkPath("Counter_" & Format(Now, "yyyyMMdd_HHmmss") & ".csv")

        Using File = New cFile(FilePath, OpenMode.Output, False)
            Dim i%
            For i = 0 To Stream.Count - 1
                ' Val keeps only the leading number, so the "*" marker added in ShowValue is
                ' dropped from the export.
                File.Write(CSV(Stream.DateTime(i), Val(Stream.List(i))))
            Next i
        End Using

        ShowFile(FilePath)

    End Sub

    Private Sub Graph_Draw(ByVal Canvas As cCanvas) Handles Graph.Draw

        Dim i%
        ' Only as many values as the canvas has rows are drawn. With 500 readings and SizeY 300,
        ' EndPos is 300 and StartPos is 200, so values 200 to 499 go on rows 0 to 299.
        Dim StartPos% = 0, EndPos% = CInt(Math.Min(Canvas.SizeY, ValueData.Count))
        With Graph
            StartPos = CInt(Math.Max(0, ValueData.Count - EndPos))

            ' The left edge is set to minus the maximum, so the largest bar spans the full width
            ' from its negative value to 0.
            .GraphX1 = -ValueMax
            .GraphY1 = Canvas.SizeY - 1

            For i = 0 To EndPos - 1
                .Line( _
                        Canvas, _
                        -ValueData.Item(StartPos + i), i, _
                        0.0, i, _
                        ColorGreen _
                        )
            Next i
        End With
    End Sub

End Class
