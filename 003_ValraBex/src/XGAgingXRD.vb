''' <summary>
''' Form that ages the XRD X-ray generator through a list of voltage, current and minutes steps.
''' Load enables Start only if the XRD device is active at that moment. Build binds the target field
''' and the step list columns to the cAction fields. Start validates the data, then has cProgressXRD
''' check every step before it applies any, and holds each step for its minutes.
''' </summary>
Public Class XGAgingXRD
    Public WithEvents Master As cMaster
    Public WithEvents Data As cXGAgingXRD
    Public WithEvents MainFrame As cFrame

    Public WithEvents Target As cAction
    Public WithEvents Voltage As cAction
    Public WithEvents Current As cAction
    Public WithEvents MinuteTime As cAction

    Private Sub XGAgingXRD_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Master = Program.NewMaster(Me, GetType(XGAgingXRD))

        Master.SetNameBar(NameStrip, New cXGAgingXRD, Nothing, False, False, True)
        StartButton.Enabled = Ralvinor.DeviceXRD.Active
    End Sub

    Private Sub Master_Build(ByVal Data As cData) Handles Master.Build
        Me.Data = Data

        MainFrame = Master.NewFrame(MainFrame, MainPanel)
        With MainFrame
            With .Page
                With .Block(0)
                    With .Panel()
                        ' The target item is bound to the data object itself, while the three
                        ' items below are columns of the step list, one cXGAgingItemXRD per row.
                        Target = .Item(Data, spc.TargetXRD)
                    End With
                End With
                With .Block(0)
                    With .List(Me.Data.List, GetType(cXGAgingItemXRD), Me.Data)
                        Voltage = .Item(spc.VoltageXRD)
                        Current = .Item(spc.CurrentXRD)
                        MinuteTime = .Item(spc.MinuteTime)
                    End With
                End With
            End With

        End With
    End Sub

    Private Sub StartButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StartButton.Click
        If Data.Validate Then
            Using Progress As New cProgressXRD(Master, StartButton, StopButton)
                With Progress
                    Try
                        .Ready()
                        ' Every step is passed to CheckXG, with its index, before Start, so all
                        ' steps are checked before the first one is applied.
                        For i As Integer = 0 To Data.List.Count - 1
                            .CheckXG(Data.List(i).Voltage, Data.List(i).Current, i)
                        Next
                        .Start()
                        For j As Integer = 0 To Data.List.Count - 1
                            With Data.List(j)
                                Progress.SetXG(.Voltage, .Current)
                                ' One pass per second: with MinuteTime 2 the loop runs 120 times
                                ' and the status shows 1/120sec up to 120/120sec.
                                For i As Integer = 0 To .MinuteTime * 60 - 1
                                    Progress.Status(.Voltage & " kV  " & .Current & " mA  " & i + 1 & "/" & .MinuteTime * 60 & "sec  (" & j + 1 & "/" & Data.List.Count & ")")
                                    Progress.DoSleep(1)
                                Next
                            End With
                        Next
                    Catch ex As Exception
                        .ErrorBox(ex)
                    End Try
                End With
            End Using
        End If
    End Sub

End Class
