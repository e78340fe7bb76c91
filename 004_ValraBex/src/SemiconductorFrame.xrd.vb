' Defines a named XY data pile, the omega-scan settings and results, and the dialog frame that
' edits and runs that scan. cOmegaScan keeps its settings as strings and its points in DataX and
' DataY, and its DataFrame builds a cOmegaScanFrame bound to itself. The frame's profile holds
' those same two lists for the graph, so Measure fills them in place. Pressing start validates the
' data, loads the Master recipe into a cProgress, and calls Measure before and after starting it.
Imports SynoNo
Imports ZalsaNia

Public Class cPile
    Public Name As String = ""
    Public DataX As New List(Of Double)
    Public DataY As New List(Of Double)
    Public Standard As Double = 1
    Public Visible As Boolean = True

    ''' <summary>
    ''' The four work lists are marked XmlIgnore, so XML serialization leaves them out and writes
    ''' only the name, data, standard and visibility.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> Public WorkX As New List(Of Double)
    <System.Xml.Serialization.XmlIgnore()> Public WorkY As New List(Of Double)
    <System.Xml.Serialization.XmlIgnore()> Public WorkX2 As New List(Of Double)
    <System.Xml.Serialization.XmlIgnore()> Public WorkY2 As New List(Of Double)
End Class

Public Class cOmegaScan
    Inherits cData
    Public Sample As String
    Public Comment As String
    Public Start As String
    Public [Stop] As String
    Public [Step] As String
    Public FixTime As String
    Public FixCount As String
    Public Move As MoveModeXRDEnum
    Public Speed As String
    Public Theta2 As String
    Public Voltage As String
    Public Current As String
    Public PoleA As String
    Public PoleB As String
    Public DataX As New List(Of Double)
    Public DataY As New List(Of Double)
    Public WithEvents Graph As New cGraph
    Public Const Extension As String = ".OmegaScan"

    Sub New()
        MyBase.New(Common.DataPath("*" & cOmegaScan.Extension))
    End Sub

    ''' <summary>
    ''' The lists are cleared in place rather than replaced, so a profile that already holds
    ''' references to DataX and DataY keeps seeing the current points.
    ''' </summary>
    Public Sub ClearData()
        DataName = ""
        DataX.Clear()
        DataY.Clear()
        Graph.Clear()
    End Sub

    Public Overrides Function DataFrame() As cFrame
        Return New cOmegaScanFrame(Me)
    End Function
End Class

Public Class cOmegaScanFrame
    Inherits cFrame

    Public WithEvents Data As cOmegaScan
    Public WithEvents Profile As cProfileXRD
    Public MoveModeAction As New cMoveModeAction
    Public WithEvents StartButton As cAction = New cAction(acs.StartButton, Nothing, cProgress.Active, True)
    Public WithEvents StopButton As cAction = New cAction(acs.StopButton, Nothing, False, True)

    Public Sub New(ByVal Data As cOmegaScan)
        MyBase.new(Data, "OmegaScanDialog", "ω測定", 500, 500, False)
        Me.Data = Data
        Profile = NewProfile()

        With FrameX()
            With .FrameY()
                With .Block()
                    With .Panel()
                        .Item(Data, spc.Sample)
                        .Item(Data, spc.Comment)
                    End With
                End With
                With .FrameX()
                    .Frame(Profile.NewFrame)
                    With .FrameY(200)
                        With .Panel()
                            .Item(Data, New cAccess(spc.OmegaAngleXRD, MsgX("開始ω"), , , , , , , , , , , , , -2, "Start"))
                            .Item(Data, New cAccess(spc.OmegaAngleXRD, MsgX("終了ω"), , , , , , , , , , , , , 2, "Stop"))
                            .Item(Data, New cAccess(spc.OmegaAngleXRD, MsgX("間隔ω"), , , , , , , , , , , , , 0.1, "Step"))
                            .Item()
                            .Item(Data, spc.Theta2XRD)
                            .Item()
                            MoveModeAction.MoveMode = .Item(Data, spc.MoveModeXRD)
                            MoveModeAction.MoveSpeed = .Item(Data, spc.MoveSpeedXRD)
                            MoveModeAction.FixTime = .Item(Data, spc.FixTimeXRD)
                            MoveModeAction.FixCount = .Item(Data, spc.FixCountXRD)
                            .Item()
                            .Item(Data, spc.VoltageXRD)
                            .Item(Data, spc.CurrentXRD)
                            .Item()
                            .Item(Data, spc.PoleA)
                            .Item(Data, spc.PoleB)
                        End With
                    End With
                End With
            End With
            With .CommandBar()
                .Item(StartButton)
                .Item(StopButton)
            End With
        End With

        ' This runs only after the move mode, speed, fix time and fix count items above have been
        ' assigned to MoveModeAction.
        MoveModeAction.Action()
    End Sub


    Private Sub StartSampleButton_Action() Handles StartButton.Action
        If Data.Validate Then
            Try
                ' The Using block disposes the progress object even when Measure throws, and the
                ' exception then reaches ErrorBox.
                Using Progress = New cProgress(ControlDialog, StartButton, StopButton, Profile)
                    With Progress
                        Dim Turret = "0"
                        .AskStart = True
                        .AskStop = True
                        Dim Recipe = .LoadRecipePHA("Master")
                        ' Measure runs once before Start and once after, with the same recipe and
                        ' turret both times, and each call clears and refills the data lists.
                        Measure(Progress, Recipe, Turret)
                        .Start()
                        Measure(Progress, Recipe, Turret)
                    End With
                End Using
            Catch ex As Exception
                ErrorBox(ex)
            End Try
        End If
    End Sub

    Sub Measure(ByVal Progress As cProgress, ByVal Recipe As cRecipePHA, ByVal Turret As String)
        With Progress

            '■データの収集
            Data.ClearData()
            ' CDbl throws on text that is not a number, and the Catch in StartSampleButton_Action
            ' then shows the error with ErrorBox.
            Dim Start = CDbl(Data.Start)
            Dim Stop_ = CDbl(Data.Stop)
            .ReadyData(Data.DataX, Data.DataY, Start, Stop_, CDbl(Data.Step), spc.AngleXRD)

            '■測定
            Dim MeasureXRD As iMeasureXRD = .NewMeasure(Turret, Recipe)
            With MeasureXRD
                .PoleA = Data.PoleA
                .PoleB = Data.PoleB
                ' Omega offsets become two axis scans: ScanTS runs (2θ+ω)/2 and ScanTD runs
                ' (2θ−ω)/2, each at half the step, so their sum stays at 2θ and their difference
                ' is ω. With 2θ 40, Start -2, Stop 2 and Step 0.1, ScanTS goes from 19 to 21 and
                ' ScanTD from 21 to 19, both by 0.05.
                .ScanTS = New iScanXRD((CDbl(Data.Theta2) + Start) / 2, (CDbl(Data.Theta2) + Stop_) / 2, CDbl(Data.Step) / 2, Data.Speed)
                .ScanTD = New iScanXRD((CDbl(Data.Theta2) - Start) / 2, (CDbl(Data.Theta2) - Stop_) / 2, CDbl(Data.Step) / 2, Data.Speed)
            End With
            .SetOffset(MeasureXRD, True)
            .SetXG(MeasureXRD, Data.Voltage, Data.Current)
            ' SetTime reads ScanTS, so the scans must be set on MeasureXRD before this call.
            .SetTime(MeasureXRD, MeasureXRD.ScanTS, Data.Move, Data.FixTime, Data.FixCount)
            ' ReadyData widened the range by half a step at each end, so the point count is
            ' taken from DataX, as cProgress.MeasureXRD does for a scan.
            MeasureXRD.Count = Data.DataX.Count
            .Action(MeasureXRD, "", Data.DataX, Data.DataY)
        End With
    End Sub

    Public Function NewProfile() As cProfileXRD
        Dim ProfileXRD As New cProfileXRD(Data.Graph)
        With ProfileXRD
            .ScaleX = spc.OmegaAngleXRD
            ' The title is built once from DataName when the profile is created, and it does not
            ' follow later changes such as the reset in ClearData.
            .Title = "Omega:" & Data.DataName
            ' The profile gets the lists themselves, not copies, so it sees what ReadyData and
            ' Action write into them.
            .DataX = Data.DataX
            .DataY = Data.DataY
        End With
        Return ProfileXRD
    End Function

End Class
