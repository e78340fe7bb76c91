' Builds an analysis-settings frame that loads a set of pole figures and plots each as a
' normalized curve of mean intensity against PoleA, and defines a pole-figure subclass with its
' own recipe extension and data frame. RandomLoadButton_Action rebuilds Data.Random from disk,
' then ControlTouch and Graph.Build lead to a redraw. Profile_Draw reads only Data.Random, so the
' two handlers share that collection as their only state. The profile and the frame both draw
' through the single Graph instance created with the frame.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.IO


#Region "cPoleFigureFrameANL"

Public Class cPoleFigureFrameANL : Inherits cFrame
    Public WithEvents Data As cPoleFigureANL
    Public WithEvents Profile As cProfileSPC
    Public Graph As New cGraph
    Public WithEvents RandomLoadButton As New cAction(MsgX("ランダムロード", Nothing), Nothing, Nothing, True, True, Nothing)
    Public WithEvents StartSpirlButton As New cAction(New cAccess(MsgX("スパイラル測定", Nothing), Resource.img.Start, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False), Nothing, cProgress.Active(), True, Nothing)
    Public WithEvents StopButton As New cAction(Resource.acs.StopButton, Nothing, False, True, Nothing)
    Public WithEvents ItemHKL As cAction
    Public Spirl As Boolean

    ''' <summary>
    ''' Data is assigned before the profile is created and laid out, so later draw events can reach
    ''' Data.Random.
    ''' </summary>
    Public Sub New(Data As cPoleFigureANL)
        MyBase.New(Nothing, "PoleFigureFrameANL", "解析条件", 500, 300, False)
        Me.Data = Data
        With ToolMenu
            .Add(RandomLoadButton)
        End With
        Profile = NewProfile()
        With FrameX(0, 1, 0)
            With .FrameY(0, 1, 0)
                With .FrameX(0, 1, 0)
                    .Frame(Profile.NewFrame())
                End With
            End With
        End With
    End Sub

    ''' <summary>
    ''' The profile is bound to the frame's shared Graph, with PoleA on X and XRD intensity on Y.
    ''' </summary>
    Public Function NewProfile() As cProfileSPC
        Dim Result As New cProfileSPC(Graph, Nothing)
        With Result
            .ScaleX = mSpectrum.spc.PoleA
            .ScaleY = mSpectrum.spc.IntensityXRD
        End With
        Return Result
    End Function

    Private Sub RandomLoadButton_Action(Tag As Object) Handles RandomLoadButton.Action
        Dim FilePath As String = OpenDialog(DataPath("*.spk"), "PoleFigureFrameANL.RandomLoad", ".spk,.rpk", Nothing)
        If FilePath <> "" Then
            Dim Ext As String = Path.GetExtension(FilePath)
            ' Moves up two levels from the chosen file and scans every subfolder there for a file
            ' named after that folder with the same extension. For example, picking root/A/A.spk
            ' makes it load root/A/A.spk, root/B/B.spk and so on, skipping folders without such a
            ' file.
            FilePath = Path.GetDirectoryName(Path.GetDirectoryName(FilePath))
            ' A new container replaces the previous one, so each load discards the curves from
            ' earlier loads.
            Data.Random = New cData3D
            Dim Folders() As String = Directory.GetDirectories(FilePath)
            For Each Folder As String In Folders
                FilePath = Path.GetFileName(Folder)
                FilePath = Path.Combine(Folder, FilePath & Ext)
                If File.Exists(FilePath) Then
                    Dim Pole As cPoleFigure = cPoleFigure.LoadPoleFigure(FilePath)
                    Dim Curve As New cData2D
                    Dim MaxValue As Double = 0
                    ' Each point's Y is the mean of all Value entries recorded at that PoleA.
                    For i As Integer = 0 To Pole.Data.Count - 1
                        With Pole.Data(i)
                            Dim Sum As Double = 0
                            For j As Integer = 0 To .Value.Count - 1
                                Sum += .Value(j)
                            Next
                            Curve.DataX.Add(CDbl(.PoleA))
                            Curve.DataY.Add(Sum / .Value.Count)
                            MaxValue = Math.Max(MaxValue, Sum / .Value.Count)
                        End With
                    Next
                    ' Scales the curve so its highest mean becomes 1. For example, means 2, 4 and
                    ' 8 become 0.25, 0.5 and 1. The step is skipped when the maximum stays 0.
                    If MaxValue <> 0 Then
                        For j As Integer = 0 To Curve.DataY.Count - 1
                            Curve.DataY(j) /= MaxValue
                        Next
                    End If
                    ' Peak goes into DataZ so Profile_Draw can use it as the curve's label.
                    Curve.DataZ = Pole.Peak
                    Data.Random.Data.Add(Curve)
                End If
            Next
            ControlTouch()
            Graph.Build()
        End If
    End Sub

    Private Sub Profile_Draw(Canvas As cCanvas, Graph As cGraph) Handles Profile.Draw
        If Data.Random.Data.Count <> 0 Then
            ' The scale is computed from the first curve only, and every other curve is drawn
            ' inside that frame.
            Profile.CalcGraph(Data.Random.Data(0).DataX, Data.Random.Data(0).DataY, True, 1, 1.2)
            Canvas.FrameFill(basColor.ColorWhite)
            Profile.DrawFrame(Canvas, ScaleStyle.Scale, ScaleStyle.Scale)
            For i As Integer = 0 To Data.Random.Data.Count - 1
                With Data.Random.Data(i)
                    ' Index i picks both the colour and the label row, so each label matches its
                    ' line.
                    Graph.FrameText(Canvas, .DataZ, 64, Ralvinor.prg.GetColor(i), 0, i)
                    Graph.DrawLine(Canvas, Data.Random.Data(i).DataX, Data.Random.Data(i).DataY, Ralvinor.prg.GetColor(i), False)
                End With
            Next
        End If
    End Sub
End Class

#End Region
#Region "cPoleFigureMEA"

''' <summary>
''' Recipe files are matched by Extension, and DataFrame opens a cPoleFigureFrameMEA bound to this
''' instance.
''' </summary>
Public Class cPoleFigureMEA : Inherits cPoleFigure
    Public Const Extension As String = ".PoleFigureMEA"
    Public List As New List(Of cPoleFigure)
    Public Sub New()
        MyBase.New(RecipePath("*" + Extension))
    End Sub
    Public Overrides Function DataFrame() As cFrame
        Return New cPoleFigureFrameMEA(Me)
    End Function
End Class
#End Region


#Region "cPoleFigureFrameMEA"
#End Region
