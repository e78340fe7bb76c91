' Runs the X-ray diffraction analysis for one cXRD data set. Execute drives it: it rebuilds the
' angle axis, then AExecute smooths the raw counts, subtracts a background and an optional Ka2
' part to form Profile, and places peak markers. CalcPeak, CalcPeak2 and CalcIntegral then measure
' each peak from Profile, and IExecute matches peaks to reference angles and fits them. The Angle,
' Raw, Smoothing, Background and Profile lists of XRD are shared by channel index, so they must
' stay equal in length, and Angle must be ascending for GetChanel and CalcProfile. The remaining
' members write CSV or zip output, convert between angles and channels, and maintain the peak
' list.
Imports System.IO.Path

Public Class cEngineXRD
    Inherits cEngine
    Public XRD As cXRD
    ''' <summary>
    ''' XmlIgnore keeps this field and the other working fields below out of the engine's XML form,
    ''' so they are not stored with it.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> Public WorkProfile As List(Of Double)
    ''' <summary>
    ''' Filled by CalcKa2Sub with the subtracted Ka2 amount plus background at each channel, then
    ''' smoothed like the profile.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> Public WorkKa2 As New List(Of Double)
    ''' <summary>
    ''' IExecute fills this with the Answer0 result of the peak fit as text, and Execute resets both
    ''' lines to Nothing before each run.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> Public WorkLine As String
    <Xml.Serialization.XmlIgnore()> Public WorkLine2 As String
    <Xml.Serialization.XmlIgnore()> Public RefDataX As List(Of Double)
    <Xml.Serialization.XmlIgnore()> Public RefDataY As List(Of Double)
    ''' <summary>
    ''' Display settings kept as text; SetRatioY writes RatioY with four decimals.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> Public ShiftX As String = "0"
    <Xml.Serialization.XmlIgnore()> Public RatioY As String = "1"
    <Xml.Serialization.XmlIgnore()> Public PressW As String = "0"

    '***************************************************************************
    Public Function GetChanel(ByVal Angle As Double) As Integer
        ' Returns the first channel whose angle is at or above Angle, which is the nearest channel
        ' on the high side only because Angle is ascending; an angle past the last channel gives
        ' -1.
        For i As Integer = 0 To XRD.Angle.Count - 1
            If Angle <= XRD.Angle(i) Then Return i
        Next
        Return -1
    End Function

    Public Function CalcProfile(ByVal Angle As Double) As Double
        ' Angles outside the measured range take the first or last profile value; inside it, the
        ' two channels that bracket Angle go to CalcLine, so Angle need not fall on a channel.
        Select Case RangeCheck(XRD.Angle(0), Angle, XRD.Angle(XRD.Angle.Count - 1))
            Case -1 : Return XRD.Profile(0)
            Case 1 : Return XRD.Profile(XRD.Profile.Count - 1)
        End Select
        For i As Integer = 1 To XRD.Angle.Count - 1
            If Angle <= XRD.Angle(i) Then
                Return CalcLine(XRD.Angle(i - 1), XRD.Profile(i - 1), XRD.Angle(i), XRD.Profile(i), Angle)
            End If
        Next
        Return 0
    End Function
    '============================================================================Engine
    Public Sub New(ByVal XRD As cXRD)
        Me.XRD = XRD
    End Sub
    '***************************************************************************
    Public Sub Execute()
        ' The order matters: AExecute refills Profile and the markers, CalcPeak needs both,
        ' CalcPeak2 recentres from CalcPeak's widths, and IExecute drops unmatched peaks last.
        ' Without an Analysis, Profile and Peak stay empty and the peak steps do nothing.
        With XRD
            .CalcAngle()
            .Peak.Clear()
            .Smoothing.Clear()
            .Background.Clear()
            .Profile.Clear()
            If isObject(.Analysis) Then AExecute()
            WorkLine = Nothing
            WorkLine2 = Nothing
            CalcPeak()
            CalcPeak2()
            SortPeak()
            If isObject(.Identify) Then IExecute()
            .Graph.Build()
        End With
    End Sub
    '***************************************************************************
    Public Sub CalcPeak()
        With XRD
            For Each p As cPeakXRD In XRD.Peak
                Dim a As Double = p.DataX
                ' h is half the marker height; the search for the half-height crossings starts at
                ' the channel at or above the peak angle.
                Dim h As Double = p.DataY / 2
                Dim ch01 As Integer = .Engine.GetChanel(a)
                Dim i As Integer = 0, d As Integer
                ' Walks left until the profile drops to h, then passes channels d and d+1 to
                ' CalcLine with the profile as the first coordinate, so it yields the angle where
                ' the curve crosses h. The 10001-step cap bounds the walk.
                For j As Integer = 0 To 10000
                    d = ch01 - i
                    If .Profile(d) <= h Then
                        Dim wl As Double = CalcLine(.Profile(d), .Angle(d), .Profile(d + 1), .Angle(d + 1), h)
                        p.WidthL = spc.WidthXRD.ValueToText(a - wl)
                        Exit For
                    End If
                    i += 1
                Next
                i = 0
                ' Same walk to the right, using channels d-1 and d so the crossing lies on the
                ' falling side above the peak.
                For j As Integer = 0 To 10000
                    d = ch01 + i
                    If .Profile(d) <= h Then
                        Dim wr As Double = CalcLine(.Profile(d - 1), .Angle(d - 1), .Profile(d), .Angle(d), h)
                        p.WidthR = spc.WidthXRD.ValueToText(wr - a)
                        Exit For
                    End If
                    i += 1
                Next
                ' Width is the sum of both sides: WidthL 0.075 and WidthR 0.105 give 0.18.
                p.Width = spc.WidthXRD.ValueToText(Val(p.WidthL) + Val(p.WidthR))
            Next
            CalcIntegral()
        End With
    End Sub

    Public Sub CalcPeak2()
        For Each p As cPeakXRD In XRD.Peak
            ' Moves the centre to the midpoint of the two crossings and makes the widths
            ' symmetric. With DataX 30.00, WidthL 0.075 and WidthR 0.105, the crossings are 29.925
            ' and 30.105, so DataX becomes 30.015 and each side becomes 0.09.
            p.DataX = spc.WidthXRD.ValueToText((Val(p.DataX) - Val(p.WidthL) + (Val(p.DataX) + Val(p.WidthR))) / 2)
            p.WidthL = spc.WidthXRD.ValueToText(Val(p.Width) / 2)
            p.WidthR = spc.WidthXRD.ValueToText(Val(p.Width) / 2)
        Next
        CalcIntegral()
    End Sub
    '***************************************************************************
    Public Sub SortPeak()
        With XRD
            ' Selection sort by numeric angle: each pass swaps the smallest remaining DataX into
            ' place i. DeleteKa2Marker depends on this ascending order.
            For i As Integer = 0 To .Peak.Count - 1
                Dim h As Integer = i
                Dim p As Double = Val(.Peak(i).DataX)
                For j As Integer = i + 1 To .Peak.Count - 1
                    If Val(.Peak(j).DataX) < p Then
                        h = j
                        p = Val(.Peak(j).DataX)
                    End If
                Next
                Swap(.Peak(i), .Peak(h))
            Next
        End With
    End Sub
    '***************************************************************************
    Public Sub CalcIntegral()
        With XRD
            Dim Max As Double = 0
            For Each p As cPeakXRD In .Peak
                Max = Math.Max(Max, Val(p.DataY))
            Next
            For Each p As cPeakXRD In .Peak
                ' The tallest peak gets Ratio 1000, and one a quarter as high gets 250.
                p.Ratio = CInt(Val(p.DataY) / Max * 1000)
                Dim a As Double = p.DataX
                Dim h As Double = p.DataY / 2
                Dim ch01 As Integer = .Engine.GetChanel(a)
                ' The integral starts from the peak height and adds one Gaussian term per channel,
                ' from three left widths below the centre to three right widths above it. Channels
                ' below the centre channel use WidthL and the rest use WidthR, with h*2 restoring
                ' the full height as the scale.
                Dim Inte As Double = p.DataY
                Dim ch001 As Integer = .Engine.GetChanel(a - p.WidthL * 3)
                Dim ch002 As Integer = .Engine.GetChanel(a + p.WidthR * 3)
                For i As Integer = ch001 To ch002
                    If i < ch01 Then
                        Inte += SingleGauss(.Angle(i), a, p.WidthL * 2) * h * 2
                    Else
                        Inte += SingleGauss(.Angle(i), a, p.WidthR * 2) * h * 2
                    End If
                Next
                p.Integral = spc.IntensityXRD.ValueToText(Inte)
            Next
        End With
    End Sub

    '***************************************************************************
    Public Sub AExecute()

        ResetXRD()

        With XRD
            '   Smoothing ------------------------------------------------------
            .Smoothing.Clear()
            .Background.Clear()
            .Profile.Clear()

            ' Smoothing starts as a copy of Raw and is smoothed in place with SMPoint and
            ' SMNumber.
            For i As Integer = 0 To .Raw.Count - 1
                .Smoothing.Add(.Raw(i))
            Next
            CalcSmoothing(.Smoothing, CInt(.Analysis.SMPoint), CInt(.Analysis.SMNumber))

            '   Background -----------------------------------------------------
            If .Analysis.BGNumber <> 0 Then
                For i As Integer = 0 To .Smoothing.Count - 1
                    .Background.Add(.Smoothing(i))
                Next
                ' BGRange is read and converted, but Ch01 and Ch02 are then set to the first and
                ' last channel. The background therefore spans the whole scan, and the edge loops
                ' below rewrite only those two channels.
                Dim Range() As String = Split(GetSpecialValue("BGRange", "3,75"), ",")
                Dim Ch01 As Integer = AngleToChannel(Range(0))
                Dim Ch02 As Integer = AngleToChannel(Range(1))
                Ch01 = 0
                Ch02 = .Raw.Count - 1
                ' BGType 0 uses the moving-minimum filter on the copied smoothing; any other type
                ' fits a curve through anchor points at local minima.
                If .Analysis.BGType = 0 Then
                    For i As Integer = 0 To Ch01
                        .Background(i) = .Background(Ch01)
                    Next
                    For i As Integer = Ch02 To .Background.Count - 1
                        .Background(i) = .Background(Ch02)
                    Next
                    CalcBackgroundA(.Background, .Analysis)
                Else
                    CalcBackgroundB(XRD, Ch01, Ch02, .Analysis)
                End If

                ' The first and last channels are reset to the smoothed data, so the background
                ' meets the data at both ends.
                For i As Integer = 0 To Ch01
                    .Background(i) = .Smoothing(i)
                Next
                For i As Integer = Ch02 To .Background.Count - 1
                    .Background(i) = .Smoothing(i)
                Next
            Else
                ' With BGNumber 0 no background is removed, and the zeros keep Background the same
                ' length as the other lists.
                For i As Integer = 0 To .Smoothing.Count - 1
                    .Background.Add(0)
                Next
            End If

            ' Profile subtracts the background from Raw, not from Smoothing; it is smoothed later,
            ' after the optional Ka2 step.
            For i As Integer = 0 To .Smoothing.Count - 1
                .Profile.Add(.Raw(i) - .Background(i))
            Next

            '   Ka2Sub ---------------------------------------------------------
            If .Analysis.Ka2Ratio <> 0 Then
                CalcKa2Sub()
            End If

            '   Profile --------------------------------
            CalcSmoothing(.Profile, CInt(.Analysis.SMPoint), CInt(.Analysis.SMNumber))
            ' Negative counts left by subtraction and smoothing are clipped to zero before markers
            ' are placed.
            For i As Integer = 0 To .Profile.Count - 1
                .Profile(i) = Math.Max(0, .Profile(i))
            Next

            ' AutoMarkerLevel is a percentage, so 20 passes 0.2; Ka2 markers are pruned only after
            ' automatic marking.
            If .Analysis.AutoMarkerLevel <> 0 Then
                AutoMarker(.Analysis.AutoMarkerLevel / 100)
                If .Analysis.Ka2Width <> 0 Then DeleteKa2Marker(.Analysis.Ka2Width)
            End If
        End With
    End Sub

    '#ProfileKa2Sub
    Public Sub CalcKa2Sub()
        With XRD
            WorkKa2.Clear()
            ' Only the ratio of these two values is used, as the wavelength ratio in Bragg's law.
            Dim Ka1Width As Double = GetSystemValue("Machine.XRD.TargetKa1", "1.54056")
            Dim Ka2Width As Double = GetSystemValue("Machine.XRD.TargetKa2", "1.54439")
            For i As Integer = 0 To .Profile.Count - 1
                Dim TJ As Double = .Angle(i)
                ' KA is the angle where the other wavelength meets the same spacing, from
                ' sin(KA/2) = ratio * sin(TJ/2). With the defaults, TJ 40 gives KA about 39.90.
                ' Because KA lies below TJ, CalcProfile reads channels that this loop has already
                ' reduced.
                Dim SE As Double = Ka1Width / Ka2Width * Math.Sin(TJ / 2 * Math.PI / 180)
                Dim KA As Double = Math.Asin(SE) / Math.PI * 180 * 2
                Dim KV As Double = .Engine.CalcProfile(KA)
                ' The profile at KA, scaled by Ka2Ratio percent, is stored with the background and
                ' then taken off Profile(i), clipped at zero.
                WorkKa2.Add(KV * (.Analysis.Ka2Ratio / 100) + .Background(i))
                .Profile(i) = Math.Max(0, .Profile(i) - KV * (.Analysis.Ka2Ratio / 100))
            Next
            CalcSmoothing(WorkKa2, CInt(.Analysis.SMPoint), CInt(.Analysis.SMNumber))
        End With
    End Sub

    Public Sub CalcBackgroundA(ByVal Background As List(Of Double), ByVal Analysis As cAnalysisXRD)
        Dim c As Integer = Background.Count
        Dim y01(c - 1) As Double
        Dim y02(c - 1) As Double
        Dim Point As Integer
        ' Each of BGNumber passes replaces every interior channel with the smaller of its value
        ' and the mean of 2*Point+1 channels. The pass reads from the copy y01, so it sees only
        ' the previous pass's values. BGPoint 5 or 4 both give a five-channel window. Channels
        ' within Point of either end keep their value, and taking the minimum wears peaks down on
        ' each pass.
        For h As Integer = 0 To CInt(Analysis.BGNumber - 1)
            For i As Integer = 0 To c - 1
                y01(i) = Background(i)
            Next
            Point = CInt(Math.Floor(Analysis.BGPoint / 2))
            For i As Integer = Point To c - 1 - Point
                Dim ave As Double = 0
                For j As Integer = -Point To Point
                    ave += y01(i + j)
                Next
                Background(i) = Math.Min(y01(i), ave / (2 * Point + 1))
            Next
        Next
    End Sub

    Public Sub CalcBackgroundB(ByVal Data As cXRD, ByVal ch01 As Integer, ByVal ch02 As Integer, ByVal Analysis As cAnalysisXRD)
        Dim EQ As New cEquation
        ' BGParam lists angles separated by commas. Each consecutive pair marks an interval whose
        ' lowest smoothed point becomes an anchor, between fixed anchors at ch01 and ch02. For
        ' "10,20,30" the intervals are channels 1000 to 2000 and 2000 to 3000. A pair that maps to
        ' a single channel adds no anchor.
        Dim BGParam() As String = Split(Analysis.BGParam, ",")
        EQ.Add(ch01, Data.Smoothing(ch01))
        For h As Integer = 1 To BGParam.Length - 1
            Dim ch001 As Integer = AngleToChannel(Val(BGParam(h - 1)))
            Dim ch002 As Integer = AngleToChannel(Val(BGParam(h)))
            Dim m As Double = Data.Smoothing(ch001)
            Dim n As Integer = ch001
            If ch001 <> ch002 Then
                For i As Integer = ch001 To ch002
                    If m > Data.Smoothing(i) Then
                        n = i
                        m = Data.Smoothing(i)
                    End If
                Next
                EQ.Add(n, m)
            End If
        Next
        EQ.Add(ch02, Data.Smoothing(ch02))

        ' BGLine picks the curve through the anchors, evaluated at each channel index: 0 is a
        ' spline with NaN set to 0, 1 the Answer1 line, and 2 the Answer2 quadratic. Any other
        ' value leaves the smoothed copy.
        Select Case Analysis.BGLine
            Case 0
                EQ.ReadySpline()
                For i As Integer = 0 To Data.Smoothing.Count - 1
                    Data.Background(i) = EQ.Spline(i)
                    If Double.IsNaN(Data.Background(i)) Then Data.Background(i) = 0
                Next
            Case 1
                Dim a, b As Double
                EQ.Answer1(a, b)
                For i As Integer = 0 To Data.Smoothing.Count - 1
                    Data.Background(i) = a * i + b
                Next
            Case 2
                Dim a, b, c As Double
                EQ.Answer2(a, b, c)
                For i As Integer = 0 To Data.Smoothing.Count - 1
                    Data.Background(i) = a * i * i + b * i + c
                Next
        End Select
    End Sub

    '***************************************************************************
    Public Sub IExecute()
        With XRD
            '   ExecutePeak ----------------------------------------------------
            For Each p As cIdentifyItemXRD In .Identify.List
                Dim D As Double = Double.MaxValue
                Dim PK As cPeakXRD = Nothing
                For Each Peak As cPeakXRD In XRD.Peak
                    Dim Theta2 As Double = Math.Abs(Peak.DataX - Val(p.Theta2))
                    If Theta2 < D Then
                        D = Theta2
                        PK = Peak
                    End If
                Next
                If isObject(PK) Then
                    PK.Memo = p.HKL
                    PK.BaseX = p.Theta2
                End If
            Next

            ' Removes each peak no item labelled. Removing from a List during For Each breaks the
            ' enumeration, so each removal restarts the scan. In VB a Nothing Memo equals "", so
            ' unlabelled markers from SetMarker are dropped too.
            While True
                For Each Peak As cPeakXRD In XRD.Peak
                    If Peak.Memo = "" Then
                        XRD.Peak.Remove(Peak)
                        Continue While
                    End If
                Next
                Exit While
            End While

            '   ExecuteLine ----------------------------------------------------
            Dim EQ As New cEquation
            ' The remaining peaks pair the measured angle with the reference angle for the
            ' quadratic fit.
            For Each Peak As cPeakXRD In XRD.Peak
                EQ.Add(Peak.DataX, Peak.BaseX)
            Next
            Dim A, B, C As Double
            EQ.Answer2(A, B, C)
            WorkLine = spc.Theta2XRD.ValueToText(EQ.Answer0)
            WorkLine2 = "a=" & Format(A, "0.000000E+00") & " b=" & Format(B, "0.000000E+00") & " c=" & Format(C, "0.000000E+00")
        End With
    End Sub
    '***************************************************************************
    Public Function MakeDataX() As List(Of Double)
        ' Both return the live lists of XRD, not copies.
        Return XRD.Angle
    End Function
    Public Function MakeDataY() As List(Of Double)
        Return XRD.Profile
    End Function
    '*****************************************************************************
    Public Sub Save2(ByVal Path As String)
        ' XRD holds the new path by the time SaveZip receives the engine.
        XRD.Path = Path
        SaveZip(Path, Me)
    End Sub
    Public Sub CSVSave(ByVal Path As String)
        ' Forces the .csv extension and writes one row per channel. Profile, Raw, Smoothing and
        ' Background must be at least as long as Angle, because each row indexes all five.
        Using File As New cFile(ChangeExtension(Path, ".csv"), OpenMode.Output, False)
            Dim UnitY As String = GetSpecialValue("UnitY", "")
            File.Write("2Thita,Profile,Raw,Smoothing,Background")
            File.Write(CSV("deg", UnitY, UnitY, UnitY, UnitY))
            For i As Integer = 0 To XRD.Angle.Count - 1
                File.Write(CSV(XRD.Angle(i), XRD.Profile(i), XRD.Raw(i), XRD.Smoothing(i), XRD.Background(i)))
            Next
        End Using
    End Sub
    '***************************************************************************
    Public Sub SetRatioY(ByVal RatioY As Double)
        Me.RatioY = Format(RatioY, "0.0000")
    End Sub
    '*****************************************************************************
    Public Shared Function Range1() As Double
        Return Val(GetSpecialValue("Range1", "5"))
    End Function

    Public Shared Function Range2() As Double
        Return Val(GetSpecialValue("Range2", "30"))
    End Function

    Public Shared Function AngleToChannel(ByVal Angle As Double, Optional ByVal Range As Boolean = False) As Integer
        ' Channels are hundredths of a degree, optionally counted from Range1, rounded by CInt and
        ' clamped to 0 through 8000. For example, 12.34 gives 1234, or 734 with Range set and
        ' Range1 of 5.
        If Range Then Angle -= Range1()
        Return RangeLimit(0, CInt(Angle * 100), 8000)
    End Function

    Public Shared Function ChannelToAngle(ByVal ch As Integer, Optional ByVal Range As Boolean = False) As Double
        ' Inverse of AngleToChannel without clamping: 1234 gives 12.34.
        Dim a As Double = ch / 100
        If Range Then a += Range1()
        Return a
    End Function
    '*****************************************************************************
    Public Sub SaveCSV(ByVal Path As String, ByVal DataSPC As cDataSPC)
        With XRD
            If XRD.Angle.Count = 0 Then Exit Sub
            ' The data set name is appended, so data.txt for a set named S1 becomes data_S1.csv in
            ' the same folder.
            Path = System.IO.Path.Combine(GetDirectoryName(Path), GetFileNameWithoutExtension(Path) & "_" & XRD.Name & ".csv")
            Using File As New cFile(Path, OpenMode.Output, False)
                DataSPC.SaveCSVItem(File)
                If .Peak.Count <> 0 Then
                    cPeakXRD.SaveCSVTitle(File)
                    For Each p As cPeakXRD In .Peak
                        p.SaveCSVItem(File)
                    Next
                End If
                File.Write("")

                cMeasureXRD.SaveCSVTitle(File)
                For Each m As cMeasureXRD In XRD.Measure
                    m.SaveCSVItem(File)
                Next
                File.Write("")
                ' Data rows start with a comma, leaving the first column empty under the XRD
                ' label; without a Profile, only angle and raw counts are written.
                If .Profile.Count = 0 Then
                    File.Write("XRD,2Theta(deg),Raw(cps)")
                    For i As Integer = 0 To .Raw.Count - 1
                        File.Write("," & CSV(.Angle(i), .Raw(i)))
                    Next
                Else
                    File.Write("XRD,2Theta(deg),Profile(cps),Smoothing(cps),Background(cps),Raw(cps)")
                    For i As Integer = 0 To .Raw.Count - 1
                        File.Write("," & CSV(.Angle(i), .Profile(i), .Smoothing(i), .Background(i), .Raw(i)))
                    Next
                End If
            End Using
        End With
    End Sub
    '***************************************************************************
    Public Overridable Sub CalcBuild()
        XRD.Graph.CalcProfile(XRD.Angle, XRD.Raw, 1.2)
    End Sub

    '***************************************************************************
    'AutoMarker
    Public Sub AutoMarker(Optional ByVal Level As Double = -1)
        With XRD
            ' Level -1 takes the AutoMarker setting, read as a percentage.
            If Level = -1 Then Level = GetSpecialValue("AutoMarker", "") / 100

            Dim DataX As List(Of Double) = MakeDataX()
            Dim DataY As List(Of Double) = MakeDataY()

            .Peak.Clear()
            Dim Max As Double
            For i As Integer = 0 To DataY.Count - 1
                Max = Math.Max(Max, DataY(i))
            Next
            ' Scans at thresholds Level, 2*Level and so on up to 1.1 of the maximum. Each run
            ' above the threshold yields one marker at its top when the run ends, so higher
            ' thresholds split merged peaks, and AddMarker drops repeats. A run still open at the
            ' last point adds none. Level 0.2 scans at 20 to 100 percent.
            For Level = Level To 1.1 Step Level
                Dim v As Double = Max * Level
                Dim TopN As Integer = -1
                Dim TopV As Double
                For i As Integer = 0 To DataY.Count - 1
                    If v < DataY(i) Then
                        If TopV < DataY(i) Or TopN = -1 Then
                            TopN = i
                            TopV = DataY(i)
                        End If
                    Else
                        If TopN <> -1 Then
                            AddMarker(DataX(TopN), DataY(TopN))
                            TopN = -1
                        End If
                    End If
                Next
            Next
            .Graph.Update()
        End With
    End Sub

    Public Sub AddMarker(ByVal DataX As String, ByVal DataY As String)
        For Each v As cPeakXRD In XRD.Peak
            ' A marker whose angle and height text match an existing peak exactly is skipped.
            If v.DataX = DataX And v.DataY = DataY Then Exit Sub
        Next
        SetMarker(DataX, DataY, XRD.Name, basXRDMain.Theta2ToD(DataX), "")
        XRD.Graph.Update()
    End Sub

    Public Sub SetMarker(ByVal DataX As String, ByVal DataY As String, ByVal Title As String, ByVal Value As String, Optional ByVal Memo As String = Nothing)
        Dim p As New cPeakXRD
        With p
            .DataX = DataX
            .DataY = DataY
            .Value = Value
            .Memo = Memo
            ' Widths start at zero until CalcPeak measures them.
            .WidthL = 0
            .WidthR = 0
            .Width = 0
        End With
        XRD.Peak.Add(p)
    End Sub

    Public Sub DeleteKa2Marker(ByVal Width As Double)
        ' After sorting, a peak within Width of its lower neighbour and lower than it is removed,
        ' and the scan restarts because RemoveAt shifts indexes. With Width 0.1, peaks at 30.00
        ' height 800 and 30.08 height 400 lose the second; if the second were taller, both would
        ' stay.
        SortPeak()
DeleteKa2Marker:
        With XRD
            For i As Integer = 1 To .Peak.Count - 1
                Dim p0 As cPeakXRD = .Peak(i - 1)
                Dim p1 As cPeakXRD = .Peak(i)
                If p1.DataX - p0.DataX <= Width Then
                    If Val(p0.DataY) > Val(p1.DataY) Then
                        .Peak.RemoveAt(i)
                        GoTo DeleteKa2Marker
                    End If
                End If
            Next
        End With
    End Sub
    '*****************************************************************************
    Public Sub SingleMeasure()
        With XRD
            ' Leaves exactly one measure entry: one is added if the list is empty, and every entry
            ' after the first is removed.
            If .Measure.Count = 0 Then .Measure.Add(New cMeasureXRD)
            .Measure.RemoveRange(1, .Measure.Count - 1)
        End With
    End Sub
End Class
