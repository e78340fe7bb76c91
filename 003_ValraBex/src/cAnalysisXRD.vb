' Turns a raw XRD scan into a background-free peak profile and optional peak markers, using the
' settings held on this recipe. Execute runs the chain: it collects angles and smooths a copy of
' the raw counts. It then estimates a background, either by repeated local-minimum filtering or by
' a curve through anchor minima. The profile is raw minus background, with an optional Ka2 part
' removed, smoothed again and clipped at zero. The helpers write straight into the lists of the
' cXRD passed in, so they need Execute to have filled Angle, Smoothing and Background first.
Option Explicit On
Imports System.Xml.Serialization
Imports Ionic.Zip
Public Class cAnalysisXRD
    Inherits cRecipe
    Public Shared Extension As String = ".AnalysisXRD"

    Public SMPoint As String
    Public SMNumber As String
    Public BGPoint As String
    Public BGNumber As String
    ''' <summary>
    ''' These are kept out of XML serialization, so a loaded recipe always has these defaults;
    ''' BGType "0" selects the filter background.
    ''' </summary>
    <XmlIgnore> Public BGType As String = "0" : <XmlIgnore> Public BGLine As String = "0" : <XmlIgnore> Public BGParam As String = "5,10,15,20,25,30"
    Public Ka2Width As String
    Public Ka2Ratio As String
    Public AutoMarkerLevel As String
    Public Sub New()
        MyBase.New(Basic.RecipePath("*" & Extension))
    End Sub
    ''' <summary>
    ''' CalcAngle must fill Angle before the Ka2 step reads it, and Background needs one entry per
    ''' channel before Profile is built.
    ''' </summary>
    Public Sub Execute(ByVal Data As cXRD)
        Call basXRDMain.ResetXRD()
        With Data
            .Analysis = Me 'これはここでよいのか
            Call CalcAngle(Data)
            'Smoothing
            .Smoothing.Clear()
            .Background.Clear()
            .Profile.Clear()
            For ch As Integer = 0 To .Raw.Count - 1
                .Smoothing.Add(.Raw(ch))
            Next
            Call basXRDMain.CalcSmoothing(.Smoothing, CInt(SMPoint), CInt(SMNumber))
            'BackGroundCalc
            If BGNumber <> 0 Then
                For ch As Integer = 0 To .Smoothing.Count - 1
                    .Background.Add(.Smoothing(ch))
                Next
                Dim work() As String = Split(GetSpecialValue("BGRange", "3,75"), ",")
                Dim St As Integer = cXRD.AngleToChannel(work(0), False)
                Dim Sp As Integer = cXRD.AngleToChannel(work(1), False)
                St = 0
                Sp = .Raw.Count - 1
                If BGType = 0 Then
                    ' Channels outside St..Sp are set to the edge value before the estimate and
                    ' restored from the smoothed data afterwards.
                    For ch As Integer = 0 To St
                        .Background(ch) = .Background(St)
                    Next
                    For ch As Integer = Sp To .Background.Count - 1
                        .Background(ch) = .Background(Sp)
                    Next
                    Call CalcBackgroundA(.Background)
                Else
                    Call CalcBackgroundB(Data, St, Sp)
                End If
                For ch As Integer = 0 To St
                    .Background(ch) = .Smoothing(ch)
                Next
                For ch As Integer = Sp To .Background.Count - 1
                    .Background(ch) = .Smoothing(ch)
                Next
            Else
                For ch As Integer = 0 To .Smoothing.Count - 1
                    .Background.Add(0)
                Next
            End If
            'Profile
            For ch As Integer = 0 To .Smoothing.Count - 1
                .Profile.Add(.Raw(ch) - .Background(ch))
            Next
            If Ka2Ratio <> 0 Then
                Call CalcKa2Sub(Data)
            End If
            ' Smoothing uses the same window as the raw data, and negative counts left by the
            ' subtraction are clipped to zero.
            Call basXRDMain.CalcSmoothing(.Profile, CInt(SMPoint), CInt(SMNumber))
            For ch As Integer = 0 To .Profile.Count - 1
                .Profile(ch) = CDbl(Math.Max(0, .Profile(ch)))
            Next
            ' The level is a percentage, so 10 is passed on as 0.1; Ka2Width only acts when
            ' markers are placed.
            If AutoMarkerLevel <> 0 Then
                Data.AutoMarker(AutoMarkerLevel / 100)
                If Ka2Width <> 0 Then Data.DeleteKa2Marker(Ka2Width)
            End If
        End With
    End Sub
    Public Sub CalcAngle(ByVal Data As cXRD)
        Data.Angle.Clear()
        For Each work As cMeasureXRD In Data.Measure
            Dim maxCount As Integer = work.Count()
            Dim ch As Integer
            Dim stX As Double
            For ch = 0 To maxCount - 1
                stX = CDbl(work.Angle(ch)) : Dim X As Double = 0 : X = stX : Data.Angle.Add(X)
            Next
        Next
    End Sub
    ''' <summary>
    ''' Each channel's 2θ is mapped through sin θ' = (Ka1/Ka2)·sin θ with the configured
    ''' wavelengths, so 40° gives about 39.90° with the defaults. The profile value at that angle,
    ''' scaled by Ka2Ratio percent (50 halves it), is subtracted and clipped at zero, and that
    ''' amount plus background is stored and smoothed in WorkKa2.
    ''' </summary>
    Public Sub CalcKa2Sub(ByVal Data As cXRD)
        Data.WorkKa2.Clear()
        Dim St1 As Double = GetSystemValue("Machine.XRD.TargetKa1", "1.54056")
        Dim St2 As Double = GetSystemValue("Machine.XRD.TargetKa2", "1.54439")
        For ch As Integer = 0 To Data.Profile.Count - 1
            Dim stX As Double = Data.Angle(ch)
            Dim work As Double = St1 / St2 * Math.Sin(stX / 2 * Math.PI / 180)
            Dim Theta2 As Double = Math.Asin(work) / Math.PI * 180 * 2
            Dim Y As Double = Data.CalcProfile(Theta2)
            Data.WorkKa2.Add(Y * (Ka2Ratio / 100) + Data.Background(ch))
            Data.Profile(ch) = CDbl(Math.Max(0, Data.Profile(ch) - Y * (Ka2Ratio / 100)))
        Next
        Call basXRDMain.CalcSmoothing(Data.WorkKa2, CInt(SMPoint), CInt(SMNumber))
    End Sub

    ''' <summary>
    ''' Runs BGNumber passes. With BGPoint 5 the half-width is 2, so each channel from 2 to Count-3
    ''' takes the smaller of itself and the mean of five neighbours read from the previous pass.
    ''' Peaks sink each pass, valleys stay, and the outer two channels never change.
    ''' </summary>
    Public Sub CalcBackgroundA(ByVal Background As List(Of Double))
        Dim smCount As Integer = Background.Count
        Dim Store(smCount - 1) As Double, work(smCount - 1) As Double
        For pt As Integer = 0 To CInt(BGNumber - 1)
            For ch As Integer = 0 To smCount - 1
                work(ch) = Background(ch)
            Next
            Dim point As Integer = Math.Floor(BGPoint / 2)
            For ch As Integer = point To smCount - 1 - point
                Dim Y As Double = 0
                For Work1 As Integer = -point To point
                    Y += work(ch + Work1)
                Next
                Background(ch) = Math.Min(work(ch), Y / (2 * point + 1))
            Next
        Next
    End Sub
    ''' <summary>
    ''' Anchors are in channel units: the start channel, the lowest smoothed point between each pair
    ''' of consecutive BGParam angles (six angles give up to five), and the end channel. An interval
    ''' that maps to a single channel adds nothing.
    ''' </summary>
    Public Sub CalcBackgroundB(ByVal Data As cXRD, ByVal ch01 As Integer, ByVal ch02 As Integer)
        Dim eq As New cEquation
        Dim work() As String = Split(BGParam, ",")
        eq.Add(ch01, Data.Smoothing(ch01))
        For mgr As Integer = 1 To work.Length - 1
            Dim Sch As Integer = cXRD.AngleToChannel(Val(work(mgr - 1)), False)
            Dim Fch As Integer = cXRD.AngleToChannel(Val(work(mgr)), False)
            Dim Ymin As Double = Data.Smoothing(Sch)
            Dim Xmin As Integer = Sch
            If Sch <> Fch Then
                For d As Integer = Sch To Fch
                    If Ymin > Data.Smoothing(d) Then
                        Xmin = d : Ymin = Data.Smoothing(d)
                    End If
                Next
                eq.Add(Xmin, Ymin)
            End If
        Next
        eq.Add(ch02, Data.Smoothing(ch02))
        ' "0" fits a spline with NaN set to zero, "1" a line and "2" a quadratic, each evaluated
        ' at the channel index; any other value leaves the copied smoothing.
        Select Case BGLine
            Case "0"
                eq.ReadySpline()
                For mgr As Integer = 0 To Data.Smoothing.Count - 1
                    Data.Background(mgr) = eq.Spline(mgr)
                    If Double.IsNaN(Data.Background(mgr)) Then
                        Data.Background(mgr) = 0
                    End If
                Next
            Case "1"
                Dim a As Double, b As Double
                eq.Answer1(a, b)
                For mgr As Integer = 0 To Data.Smoothing.Count - 1
                    Data.Background(mgr) = a * mgr + b
                Next
            Case "2"
                Dim a As Double, b As Double, c As Double
                eq.Answer2(a, b, c)
                For mgr As Integer = 0 To Data.Smoothing.Count - 1
                    Data.Background(mgr) = a * mgr * mgr + b * mgr + c
                Next
        End Select
    End Sub

    Public Overrides Function DataFrame() As cFrame
        Dim Frame As New cFrame("AnalysisFrameXRD", "解析条件", Nothing, 600, 400, True)
        With Frame.Page
            With .Block(0)
                With .Panel(0.5)
                    .Item(Me, spc.SMPoint, ItemBoxStyle.Normal, True, False)
                    .Item(Me, spc.SMNumber, ItemBoxStyle.Normal, True, False)
                End With
                With .Panel(0.5)
                    .Item(Me, spc.BGPoint, ItemBoxStyle.Normal, True, False)
                    .Item(Me, spc.BGNumber, ItemBoxStyle.Normal, True, False)
                End With
            End With
            With .Block(0)
                With .Panel(0.5)
                    .Item(Me, spc.Ka2Ratio, ItemBoxStyle.Normal, True, False)
                End With
                With .Panel(0.5)
                    .Item(Me, spc.AutoMarkerLevel, ItemBoxStyle.Normal, True, False)
                    .Item(Me, spc.Ka2Width, ItemBoxStyle.Normal, True, False)
                End With
            End With
        End With
        Return Frame
    End Function
End Class
