''' <summary>
''' Finds pulses in a signal, counting them or binning their heights. The constructor loads a
''' comma-separated file into DataX and DataY and shows the count from CalcCount. The Start button
''' instead builds a synthetic signal in DataZ with SetGauss and bins pulse heights into DataD. Both
''' paths run the same two windowed passes: DataA is a difference of DataZ, DataB the same
''' difference of DataA, each shifted by Pos. All series live in shared list fields that
''' Profile_Draw plots, so each pass refills them before Graph.Update redraws.
''' </summary>
Public Class cDetectorSPCDialog
    Inherits cDialog

    Public DataX As New List(Of Double)
    Public DataY As New List(Of Double)
    Public DataZ As New List(Of Double)
    Public DataA As New List(Of Double)
    Public DataB As New List(Of Double)
    Public DataC As New List(Of Double)
    Public DataD As New List(Of Double)
    Public Data1 As New List(Of Double)
    Public Data2 As New List(Of Double)

    Public WithEvents Graph As New cGraph
    Public WithEvents Profile As cProfileSPC

    ''' <summary>
    ''' Offset added to DataA and DataB; Profile_Draw marks it as their zero with a gray line, while
    ''' CalcCount compares DataB with 0 itself.
    ''' </summary>
    Public Pos As Double = 0
    ''' <summary>
    ''' CalcCount replaces the 1024 default with the loaded line count, and StartButton_Action
    ''' rebuilds every list to this length.
    ''' </summary>
    Public DataSize As Integer = 1024
    Sub New()
        MyBase.New("MeasurePHADialog", "PHA測定", 500, 500)

        Dim str() As String

        Using Source As New cFile(DataPath("C:\Mustadata\12.txt"), OpenMode.Input)
            While Not Source.Eof
                str = Split(Source.Read, ",")

                DataX.Add(DataX.Count)
                ' The second comma field, negated and raised by 1, is the signal, and DataX is
                ' just the sample index.
                DataY.Add(-CDbl(str(1)) + 1)
            End While
        End Using

        ' Runs only after loading, because CalcCount takes DataSize from DataX.
        MsgBox(CalcCount)

        Profile = NewProfile()
        Profile.Data = New cData()


        With Frame()
            With .FrameX(0, 1)
                .Frame(Profile.NewFrame)
                With .CommandBar
                    .Item(StartButton)
                End With
            End With
        End With


        Profile.SetLimit()
        Graph.Update()

    End Sub

    Private Sub StartButton_Action() Handles StartButton.Click
        Dim i As Integer
        Dim j As Integer
        Dim Y As Double
        Dim v As Integer

        Dim Max As Double
        Dim base As Integer

        ' Every list is emptied and refilled with DataSize zeros, so the in-place += updates below
        ' hit valid slots.
        DataX.Clear()
        DataY.Clear()
        DataZ.Clear()
        DataA.Clear()
        DataB.Clear()
        DataC.Clear()
        DataD.Clear()
        Data1.Clear()
        Data2.Clear()
        For i = 0 To DataSize - 1
            DataX.Add(i)
            DataY.Add(0)
            DataZ.Add(0)
            DataA.Add(0)
            DataB.Add(0)
            DataC.Add(0)
            DataD.Add(0)
            Data1.Add(0)
            Data2.Add(0)
        Next

        SetGauss(Data1, 100, 30, 20)

        base = 5
        ' DataA(i) = (DataZ(i..i+5) sum − DataZ(i−5..i−1) sum) / 5 + Pos; for a flat DataZ of 1
        ' that is (6−5)/5 = 0.2. The first and last five slots stay 0, so i+j never leaves the
        ' list.
        For i = base To DataSize - base - 1
            For j = -base To -1
                DataA(i) = DataA(i) - DataZ(i + j)
            Next
            For j = 0 To base
                DataA(i) = DataA(i) + DataZ(i + j)
            Next
            DataA(i) = (DataA(i) / base) + Pos
        Next


        ' The same window over DataA with Pos removed gives DataB, and DataC keeps the negated raw
        ' sum.
        For i = base To DataSize - base - 1

            For j = -base To -1
                DataB(i) = DataB(i) - (DataA(i + j) - Pos)
            Next
            For j = 0 To base
                DataB(i) = DataB(i) + (DataA(i + j) - Pos)
            Next
            DataC(i) = -DataB(i)
            DataB(i) = (DataB(i) / base) + Pos
        Next
        ' Max acts as a state: 0 (its start value) is armed, a positive value tracks DataC rising,
        ' and −1 blocks further hits until DataC drops below 0.
        For i = 50 To DataSize - base - 1
            If DataC(i) < 0 Then
                Max = 0
            Else
                If Max <> -1 Then
                    ' DataC has just passed its top, so one pulse is recorded, with the largest
                    ' DataZ within two samples as its height. A height of 37.6 becomes the Integer
                    ' index 38 in DataD.
                    If Max > DataC(i) Then
                        Y = 0
                        For v = i - 2 To i + 2
                            Y = Math.Max(Y, DataZ(v))
                        Next

                        ' Heights at or beyond the histogram length are dropped.
                        If Y < DataD.Count Then
                            DataD(Y) += 1
                        End If
                        Max = -1
                    Else
                        Max = DataC(i)
                    End If

                End If

            End If
        Next

        Profile.SetLimit()
        Graph.Update()
    End Sub
    Private Function CalcCount() As Integer
        Dim i As Integer
        Dim j As Integer
        Dim base As Integer

        Dim bFlag As Boolean

        ' DataZ starts as a copy of DataY, so the file signal goes through the same passes as the
        ' synthetic one.
        DataSize = DataX.Count

        DataZ.Clear()
        DataA.Clear()
        DataB.Clear()
        DataC.Clear()
        For i = 0 To DataX.Count - 1
            DataZ.Add(DataY(i))
            DataA.Add(0)
            DataB.Add(0)
            DataC.Add(0)
            DataD.Add(0)
            Data1.Add(0)
            Data2.Add(0)
        Next

        base = 5
        For i = base To DataSize - base - 1
            For j = -base To -1
                DataA(i) = DataA(i) - DataZ(i + j)
            Next
            For j = 0 To base
                DataA(i) = DataA(i) + DataZ(i + j)
            Next
            DataA(i) = (DataA(i) / base) + Pos
        Next

        For i = base To DataSize - base - 1

            For j = -base To -1
                DataB(i) = DataB(i) - (DataA(i + j) - Pos)
            Next
            For j = 0 To base
                DataB(i) = DataB(i) + (DataA(i + j) - Pos)
            Next
            DataC(i) = -DataB(i)
            DataB(i) = (DataB(i) / base) + Pos
        Next

        ' Each drop of DataB below 0 adds one, and bFlag stays False until DataB goes above 0, so
        ' a negative stretch counts once. Samples exactly 0 neither count nor re-arm.
        bFlag = True
        For i = 0 To DataSize - base - 1
            If bFlag = True And DataB(i) < 0 Then
                CalcCount += 1
                bFlag = False
            End If
            If DataB(i) > 0 Then
                bFlag = True
            End If
        Next
    End Function

    Public Sub SetGauss(ByVal Data As List(Of Double), ByVal CenterY As Double, ByVal Width As Double, ByVal Height As Double)
        Dim i As Integer
        Dim j As Integer
        Dim Value As Integer
        Dim v As Double
        Dim Total As Integer
        For i = 0 To DataX.Count - 1
            ' Assigning to the Integer Value rounds the scaled SingleGauss result into a pulse
            ' count for sample i.
            Value = (SingleGauss(i, CenterY, Width) * Height)
            Data(i) = Value
            DataY(i) += Value
            Total += Value
            ' Each pulse takes a random centre v in [50, DataSize−50). It adds a bump scaled by i
            ' over v−10..v+10, which stays inside the list.
            For j = 0 To Value - 1
                v = Rnd(1) * (DataSize - 100) + 50
                For k As Integer = -10 To +10
                    DataZ(v + k) += SingleGauss(v + k, v, 3) * i
                Next
            Next

        Next
    End Sub

    ''' <summary>
    ''' Binds a new profile to this dialog's Graph with PHA and XRD-intensity scales and hands it
    ''' DataX and DataY.
    ''' </summary>
    Public Function NewProfile() As cProfileSPC

        NewProfile = New cProfileSPC(Graph)
        With NewProfile
            .ScaleX = mSpectrum.spc.PHA
            .ScaleY = mSpectrum.spc.IntensityXRD

            .DataX = DataX
            .DataY = DataY
        End With
    End Function


    Private Sub Profile_Draw(ByVal Canvas As cCanvas, ByVal Graph As cGraph) Handles Profile.Draw

        Profile.DrawFrame(Canvas)

        Graph.DrawLine(Canvas, DataX, DataY)

        ' The gray line at Pos is the zero of the shifted DataA (red) and DataB (blue); DataD in
        ' cyan is the height histogram.
        Graph.Line(Canvas, 0, Pos, DataSize, Pos, ColorGray)
        Graph.DrawLine(Canvas, DataX, DataA, ColorRed)

        Graph.DrawLine(Canvas, DataX, DataB, ColorBlue)

        Graph.DrawLine(Canvas, DataX, DataD, ColorCyan)
    End Sub

End Class
