' Runs X-ray diffraction goniometer calibration scans from a dialog: it plots intensity against
' angle, finds the peak centre, and can write corrected axis values back to the stored settings. A
' start button calls Action with the chosen axis. Action opens a cProgress and calls Measure.
' Measure always does a rough scan and, for ThetaD and ThetaX, then does a fine scan centred on
' the rough peak. Both scans fill Data.DataX and Data.DataY through CalcCenter, and the drawing
' handlers and SaveButton read Axis, Peak and Data.Center afterwards.
Imports System.IO

Public Class cCalibrationXRDFrame
    Inherits cFrame

#Region "Dialog作成"
    Public WithEvents Profile As cProfileSPC
    Public WithEvents Data As cCalibrationXRD

    Public Enum CalibrationAxisXRD
        ThetaS
        ThetaD
        ThetaX
    End Enum
    Public Axis As CalibrationAxisXRD

    ''' <summary>
    ''' Peak is the latest scan's maximum intensity as text, and Peak1 to Peak3 are the three maxima
    ''' before it, shifted down by ScanMeasure.
    ''' </summary>
    Public Peak, Peak1, Peak2, Peak3 As String
    ''' <summary>
    ''' Copy of the previous θS scan, drawn in gray under the new one.
    ''' </summary>
    Public DataX0, DataY0 As New List(Of Double)

    Public WithEvents StartSButton As New cAction(New cAccess(Basic.MsgX("θS測定"), Resource.img.Start), Nothing, cProgress.Active, True)
    Public WithEvents StartDButton As New cAction(New cAccess(Basic.MsgX("θD測定"), Resource.img.Start), Nothing, cProgress.Active, True)
    Public WithEvents StartSDButton As New cAction(New cAccess(Basic.MsgX("θS-θD"), Resource.img.Start), Nothing, cProgress.Active, True)
    Public WithEvents StopButton As New cAction(Resource.acs.StopButton, Nothing, False, True)

    Public WithEvents SaveButton As New cAction(New cAccess(Basic.MsgX("登録")), Nothing, False, True)

    Public CenterBox As Label
    ''' <summary>
    ''' Lays out the graph beside a column that holds the centre label, the save button and the scan
    ''' and X-ray tube parameters bound to Data by name, with the start and stop buttons in the
    ''' command bar.
    ''' </summary>
    Public Sub New(ByVal Data As cCalibrationXRD)
        MyBase.New(Data, "CalibrationDialogXRD", "装置校正", 500, 300, False)
        Me.Data = Data

        'メインバー
        Profile = NewProfile()
        With FrameX(0)
            With .FrameX(0)
                .Frame(Profile.NewFrame)
                With .FrameY(200)
                    CenterBox = .LabelBox()
                    With .FrameX(CInt(LineSize * 1.5))
                        .Item(SaveButton)
                    End With
                    .SpaceBox(30)
                    With .FrameY(0)
                        .Item(Data, New cAccess(spc.AngleXRD, Basic.MsgX("レンジ", "Range"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 0.5, "Range"))
                        .Item(Data, New cAccess(spc.AngleXRD, Basic.MsgX("測定幅", "Step"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 0.1, "Step"))
                        .Item()
                        .Item(Data, New cAccess(spc.AngleXRD, Basic.MsgX("ラフ開始", "Rough Range"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, -4, "RoughStart"))
                        .Item(Data, New cAccess(spc.AngleXRD, Basic.MsgX("ラフ終了", "Rough Range"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 4, "RoughStop"))
                        .Item(Data, New cAccess(spc.MoveSpeedXRD, Basic.MsgX("ラフスピード", "Rough Spped"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, "RoughSpeed"))
                        .Item()
                        .Item(Data, spc.FixTimeXRD)
                        .Item()
                        .Item(Data, spc.VoltageXRD)
                        .Item(Data, spc.CurrentXRD)
                    End With
                End With
            End With
            With .CommandBar()
                .Item(StartSButton)
                .Item(StartDButton)
                .Item(StartSDButton)
                .Item(StopButton)
            End With
        End With
    End Sub
#End Region
#Region "動作定義"
    ''' <summary>
    ''' Snapshots the current curve, up to the shorter list's length, before the new θS scan clears
    ''' it, so Profile_Draw can overlay old and new.
    ''' </summary>
    Private Sub StartSButton_Action() Handles StartSButton.Action
        DataX0.Clear()
        DataY0.Clear()
        For i As Integer = 0 To Math.Min(Data.DataX.Count, Data.DataY.Count) - 1
            DataX0.Add(Data.DataX(i))
            DataY0.Add(Data.DataY(i))
        Next
        Action(CalibrationAxisXRD.ThetaS)
    End Sub
    Private Sub StartDButton_Action() Handles StartDButton.Action
        Action(CalibrationAxisXRD.ThetaD)
    End Sub
    Private Sub StartSDButton_Action() Handles StartSDButton.Action
        Action(CalibrationAxisXRD.ThetaX)
    End Sub

    ''' <summary>
    ''' Start buttons stay disabled for the whole measurement and are re-enabled after the Try, so
    ''' an error shown by ErrorBox still leaves them usable.
    ''' </summary>
    Sub Action(ByVal Axis As CalibrationAxisXRD)
        Me.Axis = Axis
        If Data.Validate Then
            StartSButton.Active = False
            StartDButton.Active = False
            StartSDButton.Active = False

            Try
                Using Progress As New cProgress(ControlDialog, StartSButton, StopButton, Profile)
                    With Progress
                        ' The measurement item uses the "Master" PHA recipe and takes the tube
                        ' voltage and current from the dialog.
                        Dim Item As iMeasureXRD = .NewMeasure("1", .LoadRecipePHA("Master"), False)
                        .SetOffset(Item, False)
                        Item.SetXG(Data.Voltage, Data.Current)
                        ' Measure runs once before Progress.Start and once after it, and
                        ' ScanMeasure shifts the peak history only when ActiveStart is true.
                        Measure(Progress, Item)
                        .Start()
                        Measure(Progress, Item)
                    End With
                End Using
            Catch ex As Exception
                ErrorBox(ex)
            End Try
            StartSButton.Active = True
            StartDButton.Active = True
            StartSDButton.Active = True
        End If
    End Sub

    Sub Measure(ByVal Progress As cProgress, ByVal Item As iMeasureXRD)
        ScanMeasure(Progress, Item)
        ' θS calibration stops after the rough scan; the other axes refine the centre, and only
        ' then can the stop button interrupt.
        If Axis <> CalibrationAxisXRD.ThetaS Then
            StopButton.Active = True
            StepMeasure(Progress, Item)
        End If
    End Sub

#Region "[ラフ測定]"
    Sub ScanMeasure(ByVal Progress As cProgress, ByVal Item As iMeasureXRD)
        With Progress
            ' Pushes the last peak down the history before resetting the current peak and centre
            ' to zero.
            If .ActiveStart Then
                Peak3 = Peak2
                Peak2 = Peak1
                Peak1 = Peak
                Data.Center = CStr(0)
                Peak = CStr(0)
            End If

            Dim Start As Double = Data.RoughStart, [Stop] As Double = Data.RoughStop
            Data.ClearData()
            Data.Center = ""
            Data.Update()
            ' ReadyData sizes the data lists for the rough range at Data.Step; SetupGonio reads
            ' the point count from them, so this call must come first.
            .ReadyData(Data.DataX, Data.DataY, Start, [Stop], Data.Step, spc.AngleXRD, True)

            Profile.FixX1 = Start
            Profile.FixX2 = [Stop]

            SetupGonio(Item, Start, [Stop], Data.Step, Data.RoughSpeed)
            .Action(Item, Nothing, Data.DataX, Data.DataY, AddressOf CalcCenter)
        End With
    End Sub
#End Region
#Region "[芯だし]"
    Sub StepMeasure(ByVal Progress As cProgress, ByVal Item As iMeasureXRD)
        With Progress
            Dim Start As Double = Val(Data.Center) - Val(Data.Range)
            Dim [Stop] As Double = Val(Data.Center) + Val(Data.Range)
            ' The peak history and old curve are only drawn for θS, so they are cleared for the
            ' fine scan.
            Peak = Nothing
            Peak1 = Nothing
            Peak2 = Nothing
            Peak3 = Nothing

            DataX0.Clear()
            DataY0.Clear()
            Data.ClearData()
            Data.Center = ""
            Data.Update()
            .ReadyData(Data.DataX, Data.DataY, Start, [Stop], Data.Step, spc.AngleXRD, False)

            Profile.FixX1 = Start
            Profile.FixX2 = [Stop]

            ' No speed is passed, so the fine scan uses iScanXRD's handling of a Nothing speed
            ' rather than RoughSpeed.
            SetupGonio(Item, Start, [Stop], Data.Step)
            Data.Center = CStr(0)
            .Action(Item, Nothing, Data.DataX, Data.DataY, AddressOf CalcCenter)
            ' Saving becomes possible only after a fine scan has produced a refined centre.
            SaveButton.Active = Axis <> CalibrationAxisXRD.ThetaS
        End With
    End Sub
#End Region
#Region "ゴニオ設定"
    ''' <summary>
    ''' Clears every scan and fixed angle first so that nothing from a previous axis stays on the
    ''' shared Item.
    ''' </summary>
    Sub SetupGonio(ByVal Item As iMeasureXRD, ByVal Start As Double, ByVal [Stop] As Double, ByVal [Step] As Double, Optional ByVal Speed As String = Nothing)
        With Item
            .ScanTS = Nothing
            .ScanTD = Nothing
            .ThetaS = Nothing
            .ThetaD = Nothing
            Select Case Axis    '測定軸ごとに設定
                Case CalibrationAxisXRD.ThetaS
                    .ScanTS = New iScanXRD(Start, [Stop], [Step], Speed)
                    ' For a θS scan, θD is held at 0 and the time comes from the scan alone; θD
                    ' scans add the fixed time.
                    .ThetaD = 0
                    .SetTime(.ScanTS)
                Case CalibrationAxisXRD.ThetaD
                    .ScanTD = New iScanXRD(Start, [Stop], [Step], Speed)
                    .ThetaS = 0
                    .SetTime(.ScanTD, Data.FixTime)
                Case CalibrationAxisXRD.ThetaX
                    .ScanTS = New iScanXRD(Start, [Stop], [Step], Speed)
                    ' In θS-θD mode the θD axis moves in mirror image, e.g. θS from -4 to 4 while
                    ' θD goes from 4 to -4.
                    .ScanTD = New iScanXRD(-Start, -[Stop], [Step], Speed)
                    .SetTime(.ScanTS, Data.FixTime)
            End Select
            ' The rough scan's range is widened by half a step at each end (ReadyData), so the
            ' point count is taken from DataX.
            .Count = Data.DataX.Count
        End With
    End Sub
#End Region
    ''' <summary>
    ''' Tracks the running maximum and stores its X in Data.Center. It returns True once any later
    ''' point falls below 30% of a running peak above 400: a 1000 peak followed by 250 gives True,
    ''' but a peak of 350 never does. The result is passed to Progress.Action as the callback.
    ''' </summary>
    Function CalcCenter() As Boolean
        With Data
            Dim i As Integer
            Peak = 0
            For i = 0 To .DataY.Count - 1
                If Val(Peak) < Val((.DataY(i))) Then
                    Peak = .DataY(i)
                    Data.Center = .DataX(i)
                End If
                If Val(Peak) * 0.3 > Val(.DataY(i)) And Val(Peak) > 400 Then
                    CalcCenter = True
                End If
            Next
        End With

        CenterBox.Text = "Center:" & Data.Center
        Data.Update()
    End Function
#End Region

    Function NewProfile() As cProfileSPC
        Dim Profile As New cProfileSPC(Data.Graph)
        With Profile
            .ScaleX = spc.AngleXRD
            .ScaleY = spc.IntensityXRD
            .Title = "CalibXRD:" & IO.Path.GetFileNameWithoutExtension(Data.Path)

            .DataX = Data.DataX
            .DataY = Data.DataY
        End With
        Return Profile

    End Function
    Private Sub Profile_Draw(ByVal Canvas As cCanvas, ByVal Graph As cGraph) Handles Profile.Draw
        With Profile
            .DrawFrame(Canvas, ScaleStyle.Scale, ScaleStyle.Scale)
            .Graph.DrawLine(Canvas, Data.DataX, Data.DataY)

            ' In θS mode it shows the current peak, the three previous peaks in gray at stacked
            ' positions, and the previous curve.
            If Axis = CalibrationAxisXRD.ThetaS Then
                If Basic.isObject(Peak) Then
                    .Graph.FrameText(Canvas, Peak, 62)
                End If
                .Graph.FrameText(Canvas, Peak1, 64, basColor.ColorGray)
                .Graph.FrameText(Canvas, Peak2, 64, basColor.ColorGray, 0, 1)
                .Graph.FrameText(Canvas, Peak3, 64, basColor.ColorGray, 0, 2)
                If DataX0.Count <> 0 Then .Graph.DrawLine(Canvas, DataX0, DataY0, basColor.ColorGray)
            End If
        End With
    End Sub

    Private Sub Profile_DrawMarker(ByVal Canvas As cCanvas, ByVal Graph As cGraph) Handles Profile.DrawMarker
        ' The centre is drawn as a blue vertical line at the found angle.
        If Data.Center <> "" Then Graph.LineY(Canvas, Val(Data.Center), basColor.ColorBlue)
    End Sub

    Private Sub SaveButton_Action() Handles SaveButton.Action
        ' The new value is the old axis value minus the measured centre, e.g. AxisThetaS 1.00 and
        ' Center 0.12 give 0.88.
        Dim Theta2S As String = mSpectrum.spc.Theta2XRD.ValueToText(-Val(CDbl(Data.Center) - CDbl(str.AxisThetaS)))
        Dim Theta2D As String = mSpectrum.spc.Theta2XRD.ValueToText(-Val(CDbl(Data.Center) - CDbl(str.AxisThetaD)))

        ' Because θD was scanned mirrored, its correction adds the centre in θS-θD mode, e.g.
        ' AxisThetaD 2.00 and Center 0.12 give 2.12.
        If Axis = CalibrationAxisXRD.ThetaX Then
            Theta2S = mSpectrum.spc.Theta2XRD.ValueToText(-(Val(Data.Center) - Val(str.AxisThetaS)))
            Theta2D = mSpectrum.spc.Theta2XRD.ValueToText((Val(Data.Center) + Val(str.AxisThetaD)))
        End If

        Dim Label As String = ""
        ' The confirmation lists each axis as "new <= old"; θS appears only in θS-θD mode.
        If Axis = CalibrationAxisXRD.ThetaX Then Label &= spc.Angle1XRD.Title & " (" & Theta2S & " <= " & str.AxisThetaS & ")" & vbCrLf
        Label &= spc.Angle2XRD.Title & " (" & Theta2D & " <= " & str.AxisThetaD & ")" & vbCrLf

        If YesNoBox(Resource.msg.SaveCalibAxisXRD & vbCrLf & Label) Then
            ' Only θS-θD mode writes AxisThetaS, while AxisThetaD is written on every confirmed
            ' save.
            If Axis = CalibrationAxisXRD.ThetaX Then str.AxisThetaS = Theta2S
            str.AxisThetaD = Theta2D
            mSpectrum.SaveStoreValue()
        End If
    End Sub
End Class
