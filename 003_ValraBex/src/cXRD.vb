' Holds one XRD pattern as parallel per-channel lists (angle, raw, smoothed, background, profile),
' plus its peak markers and measurement settings, serialized to XML except for the XmlIgnore
' working fields. Execute rebuilds the derived lists through the analysis and identify objects,
' then measures, recentres and sorts the peaks. Peak widths and integrals are read from Profile
' through GetChanel, which expects Angle to be ascending. AutoMarker fills Peak from Profile
' levels, and two CSV writers export the lists row by row.
Imports System.Xml.Serialization

Public Class cXRD
    Inherits cData

    Public Shared Extension As String = ".xrd"
    Public Name As String
    Public Title As String
    Public Angle As New List(Of Double)
    Public Raw As New List(Of Double)
    Public Smoothing As New List(Of Double)
    Public Background As New List(Of Double)
    Public Profile As New List(Of Double)
    Public Analysis As cAnalysisXRD
    Public Identify As cIdentifyXRD

    <XmlIgnore> Public ShiftX As String = "0"
    <XmlIgnore> Public RatioY As String = "1"
    <XmlIgnore> Public PressW As String = "0"
    Public WithEvents Graph As New cGraph
    Public Marker As New List(Of cLabelMarker)
    Public Peak As New List(Of cPeakXRD)
    <XmlIgnore> Public WorkProfile As List(Of Double)
    <XmlIgnore> Public WorkKa2 As New List(Of Double)
    <XmlIgnore> Public WorkLine As String
    <XmlIgnore> Public RefDataX As List(Of Double)
    <XmlIgnore> Public RefDataY As List(Of Double)
    Public Scan As String

    'Measure
    Public Measure As New List(Of cMeasureXRD)

    Public Sub New()
        MyBase.New()
    End Sub
#Region "Measure"
    Public Sub CheckMeasure(ByVal Progress As cProgressXRD)
        For Each Item As cMeasureXRD In Measure
            Item.CheckMeasure(Progress)
        Next
    End Sub
#End Region
#Region "CSV"

    Public Sub SaveCSV(ByVal Path As String, ByVal DataSPC As cDataSPC)
        If Angle.Count = 0 Then Return
        ' The name gets the pattern's Name appended and its extension changed, e.g. "C:\a\run.ext"
        ' with Name "S1" becomes "C:\a\run_S1.csv".
        Path = IO.Path.Combine(IO.Path.GetDirectoryName(Path), IO.Path.GetFileNameWithoutExtension(Path) & "_" & Name & ".csv")
        Using Writer As New cFile(Path, OpenMode.Output, False)
            DataSPC.SaveCSVItem(Writer)
            If Peak.Count <> 0 Then
                cPeakXRD.SaveCSVTitle(Writer)
                For Each Item As cPeakXRD In Peak
                    Item.SaveCSVItem(Writer)
                Next
            End If
            Writer.Write("")
            cMeasureXRD.SaveCSVTitle(Writer)
            For Each Item As cMeasureXRD In Measure
                Item.SaveCSVItem(Writer)
            Next
            Writer.Write("")
            If Profile.Count = 0 Then
                Writer.Write("XRD,2Theta(deg),Raw(cps)")
                For ch = 0 To Angle.Count - 1
                    ' The leading comma leaves the first column empty under the "XRD" heading, so
                    ' data starts in the 2Theta column.
                    Writer.Write("," & CSV(CStr(Angle(ch)), CStr(Raw(ch))))
                Next
            Else
                Writer.Write("XRD,2Theta(deg),Profile(cps),Smoothing(cps),Background(cps),Raw(cps)")
                For ch = 0 To Angle.Count - 1
                    Writer.Write("," & CSV(CStr(Angle(ch)), CStr(Profile(ch)), CStr(Smoothing(ch)), CStr(Background(ch)), CStr(Raw(ch))))
                Next
            End If
        End Using
    End Sub
#End Region

    ''' <summary>
    ''' Returns the first channel whose angle is at or above the given one, or -1 past the last
    ''' channel; e.g. for angles {10, 10.02, 10.04}, 10.01 gives 1.
    ''' </summary>
    Public Function GetChanel(ByVal Angle As Double) As Integer
        For ch = 0 To Me.Angle.Count - 1
            If Angle <= Me.Angle(ch) Then Return ch
        Next
        Return -1
    End Function
    Public Sub Execute(ByVal Machine As cMachine)
        Me.Marker.Clear()
        With Me
            .Smoothing.Clear()
            .Background.Clear()
            .Profile.Clear()
        End With
        ' Derived lists are emptied first, so after this call Profile holds only what the analysis
        ' step put there, and an empty Profile leaves peak widths untouched.
        If isObject(Analysis) Then Analysis.Execute(Me)

        'Identify
        WorkLine = Nothing
        If isObject(Identify) Then Identify.Execute(Me)

        'Peak
        CalcPeak()
        ' CalcPeak must run first because CalcPeak2 recentres each peak from the half-widths that
        ' CalcPeak measured.
        CalcPeak2()
        SortPeak()
    End Sub

#Region "Check"
    Public Function MakeMeasure() As List(Of cMeasureXRD)
        Dim NewList As New List(Of cMeasureXRD)
        ' Index 0 must exist: an empty Measure list throws here. Every clone is built against that
        ' first measure.
        Dim First = Me.Measure.Item(0)
        For Each A As cMeasureXRD In Me.Measure
            Dim B = DirectCast(A.Clone, cMeasureXRD)
            B.MakeItem(First)
            NewList.Add(B)
        Next
        Return NewList
    End Function
    Public Overridable Sub CalcBuild()
        Graph.CalcProfile(Angle, Raw, 1.2)
    End Sub

    Public Function CalcProfile(ByVal Angle As Double) As Double
        ' Angles outside the scanned range return the profile value at the nearer end; inside it,
        ' the value is interpolated between the two channels around the angle.
        Select Case RangeCheck(Me.Angle(0), Angle, Me.Angle(Me.Angle.Count - 1))
            Case -1 : Return Profile(0)
            Case 1 : Return Profile(Profile.Count - 1)
        End Select
        For ch = 1 To Me.Angle.Count - 1
            If Angle <= Me.Angle(ch) Then Return CalcLine(Me.Angle(ch - 1), Profile(ch - 1), Me.Angle(ch), Profile(ch), Angle)
        Next
    End Function

    Public Sub CalcPeak()
        For Each Item As cPeakXRD In Peak
            Dim pX = CDbl(Item.DataX)
            ' The width is found at half the peak height (full width at half maximum), searched
            ' separately on each side of the peak channel.
            Dim Half = CDbl(Item.DataY) / 2

            Dim ch = GetChanel(pX)
            If ch = -1 Then Continue For
            For r = 0 To 10000
                Dim c = ch - r
                If c < 0 Then Exit For
                If c + 1 >= Profile.Count Then Continue For
                If Profile(c) <= Half Then
                    ' Profile and angle are swapped here compared with CalcProfile, so this
                    ' interpolates the angle where the profile crosses Half, between channel c and
                    ' the channel above it.
                    Dim cX = CalcLine(Profile(c), Angle(c), Profile(c + 1), Angle(c + 1), Half)
                    Item.WidthL = spc.WidthXRD.ValueToText(pX - cX)
                    Exit For
                End If
            Next
            For r = 0 To 10000
                Dim c = ch + r
                If c >= Profile.Count Then Exit For
                If c < 1 Then Continue For
                If Profile(c) <= Half Then
                    Dim cX = CalcLine(Profile(c - 1), Angle(c - 1), Profile(c), Angle(c), Half)
                    Item.WidthR = spc.WidthXRD.ValueToText(cX - pX)
                    Exit For
                End If
            Next
            ' If no crossing is found on one side, that side keeps its earlier value.
            Item.Width = spc.WidthXRD.ValueToText(Val(Item.WidthL) + Val(Item.WidthR))
        Next
        CalcIntegral()
    End Sub
    Public Sub CalcPeak2()

        'Update
        For Each Item As cPeakXRD In Peak
            ' Moves the centre to the midpoint of the two half-height crossings, e.g. DataX 20,
            ' WidthL 0.1, WidthR 0.3 gives 20.1 and Width 0.4. The two halves are then set equal
            ' (0.2 each).
            Item.DataX = spc.WidthXRD.ValueToText((Val(Item.DataX) - Val(Item.WidthL) + (Val(Item.DataX) + Val(Item.WidthR))) / 2)
            Item.WidthL = spc.WidthXRD.ValueToText(Val(Item.Width) / 2)
            Item.WidthR = spc.WidthXRD.ValueToText(Val(Item.Width) / 2)
        Next
        CalcIntegral()
    End Sub
    Public Sub SortPeak()
        ' Selection sort by ascending DataX, needed before DeleteKa2Marker, which only compares
        ' neighbours.
        For ch = 0 To Peak.Count - 1
            Dim mn As Integer = ch
            Dim mv = Val(Peak(ch).DataX)
            For a As Integer = ch + 1 To Peak.Count - 1
                If Val(Peak(a).DataX) < mv Then
                    mn = a
                    mv = Val(Peak(a).DataX)
                End If
            Next
            Swap(Peak(ch), Peak(mn))
        Next
    End Sub
    Public Sub CalcIntegral()
        '最大値取得
        Dim Max = 0.0
        For Each Item As cPeakXRD In Peak
            Max = System.Math.Max(Max, Val(Item.DataY))
        Next
        '再計算
        For Each Item As cPeakXRD In Peak
            ' Ratio is the height relative to the tallest peak on a 0–1000 scale, e.g. DataY 500
            ' against a maximum of 2000 gives 250.
            Item.Ratio = CInt(Val(Item.DataY) / Max * 1000)
            Dim pX = CDbl(Item.DataX)
            Dim pY = CDbl(Item.DataY) / 2
            Dim chM = GetChanel(pX)

            'Integral
            Dim Y = CDbl(Item.DataY)
            ' The sum covers three half-widths on each side. Channels below the peak channel use
            ' the left width, the rest use the right, so asymmetric peaks get asymmetric
            ' Gaussians. It starts from the peak height itself.
            Dim ch1 As Integer = GetChanel(pX - CDbl(Item.WidthL) * 3)
            Dim ch2 As Integer = GetChanel(pX + CDbl(Item.WidthR) * 3)
            ' Past the last angle, GetChanel gives -1, so the right limit is clamped to the final
            ' channel.
            If ch2 = -1 Then ch2 = Angle.Count - 1
            For ch = ch1 To ch2
                If ch < chM Then
                    Y += SingleGauss(Angle(ch), pX, CDbl(Item.WidthL) * 2) * pY * 2
                Else
                    Y += SingleGauss(Angle(ch), pX, CDbl(Item.WidthR) * 2) * pY * 2
                End If
            Next
            Item.Integral = spc.IntensityXRD.ValueToText(Y)
        Next
    End Sub
#End Region

    '特殊処理
    Public Sub AutoMarker(Optional ByVal Level As Double = -1)
        ' The stored setting is a percentage, e.g. "20" gives 0.2, so thresholds of 0.2, 0.4 … 1.0
        ' times the maximum are scanned.
        If Level = -1 Then Level = CDbl(GetSpecialValue("AutoMarker", "")) / 100
        Dim aX = MakeDataX()
        Dim aY = MakeDataY()
        ' Existing peaks are discarded, so only automatically found markers remain.
        Peak.Clear()
        Dim Max = 0.0
        For ch = 0 To aX.Count - 1
            Max = System.Math.Max(Max, aY(ch))
        Next
        For LevelC = Level To 1.1 Step Level
            Dim CY = Max * LevelC
            Dim MaxCh = -1
            Dim MaxY As Double
            For ch = 0 To aX.Count - 1
                ' Each run of channels above the current threshold gives one marker at its highest
                ' point. A run that reaches the last channel is closed after the loop.
                If CY < aY(ch) Then
                    If MaxY < aY(ch) Or MaxCh = -1 Then
                        MaxCh = ch
                        MaxY = aY(ch)
                    End If
                Else
                    If MaxCh <> -1 Then
                        AddMarker(CStr(aX(MaxCh)), CStr(aY(MaxCh)))
                        MaxCh = -1
                    End If
                End If
            Next
            If MaxCh <> -1 Then AddMarker(CStr(aX(MaxCh)), CStr(aY(MaxCh)))
        Next
        Graph.Update()
    End Sub
    Public Sub AddMarker(ByVal DataX As String, ByVal DataY As String)
        For Each Item As cPeakXRD In Me.Peak
            ' Matching is on the exact text of both values, so the same maximum found at several
            ' thresholds is added only once.
            If Item.DataX = DataX And Item.DataY = DataY Then Return
        Next
        ' The marker's title is the pattern's Title, and its value is the d-spacing from Theta2ToD
        ' of the angle.
        SetMarker(DataX, DataY, Title, Theta2ToD(CDbl(DataX)), "")
        Graph.Update()
    End Sub

    Public Sub SetMarker(ByVal DataX As String, ByVal DataY As String, ByVal Title As String, ByVal Value As String, ByVal Memo As String)
        Dim cMarker As New cPeakXRD
        With cMarker
            .DataX = DataX
            .DataY = DataY
            .Title = Title
            .Value = Value
            .Memo = Memo
            ' New markers start with zero widths until CalcPeak measures them.
            .WidthL = CStr(0)
            .WidthR = CStr(0)
            .Width = CStr(0)
        End With
        Peak.Add(cMarker)
    End Sub

    Public Sub DeleteKa2Marker(ByVal Width As Double)
        Do
            For ch = 1 To Peak.Count - 1
                Dim m1 = Peak(ch - 1)
                Dim m2 = Peak(ch)
                ' Expects Peak sorted by DataX. When a neighbour lies within Width of the previous
                ' peak and is lower, it is removed and the scan restarts from the start. The loop
                ' exits only after a full pass removes nothing; a taller second peak is kept.
                If CDbl(m2.DataX) - CDbl(m1.DataX) <= Width Then
                    If CDbl(m1.DataY) > CDbl(m2.DataY) Then
                        Peak.RemoveAt(ch)
                        GoTo NEXT_MARKER
                    End If
                End If
            Next
            Exit Do
NEXT_MARKER:
        Loop
    End Sub

    '読み込み
    Public Shared Function Load2(ByVal Path As String) As cXRD
        Dim Result As cXRD = LoadZip(Path, GetType(cXRD))
        ' The graph is built from Smoothing here, while CalcBuild uses Raw.
        Result.CalcFullGraph()
        Result.Path = Path
        If Result.Title = "" Then
            Dim Parts = Split(IO.Path.GetFileNameWithoutExtension(Path), "_")
            ' With no stored title, the part before the first underscore is used, e.g.
            ' "Quartz_01.xrd" gives "Quartz". A name without an underscore leaves the title blank.
            If Parts.Length >= 2 Then Result.Title = Parts(0)
        End If
        Return Result
    End Function
    Public Sub Save2(ByVal Path As String)
        ' SaveZip receives the object already carrying the new path.
        Me.Path = Path 'Saveの前に変更
        SaveZip(Path, Me)
    End Sub

    Public Sub CSVSave(ByVal Path As String)
        Using Writer As New cFile(IO.Path.ChangeExtension(Path, ".csv"), OpenMode.Output, False)
            Dim Units = GetSpecialValue("UnitY", "")
            Writer.Write("2Thita,Profile,Raw,Smoothing,Background")
            ' The second row gives units: degrees for angle and the "UnitY" setting for all four
            ' intensity columns.
            Writer.Write(CSV("deg", Units, Units, Units, Units))
            For ch = 0 To Angle.Count - 1
                ' Unlike SaveCSV, all five lists are written for every channel.
                Writer.Write(CSV(CStr(Angle(ch)), CStr(Profile(ch)), CStr(Raw(ch)), CStr(Smoothing(ch)), CStr(Background(ch))))
            Next
        End Using
    End Sub
    Public Sub CalcFullGraph()
        Graph.CalcProfile(Angle, Smoothing, 1.2)
    End Sub

    Public Shared Function Range1() As Double
        Return Val(GetSpecialValue("Range1", "5"))
    End Function
    Public Shared Function Range2() As Double
        Return Val(GetSpecialValue("Range2", "30"))
    End Function

    Public Shared Function AngleToChannel(ByVal Angle As Double, Optional ByVal Range As Boolean = False) As Integer
        If Range Then Angle -= Range1()
        ' One channel is 0.01 degree, limited to 0–8000. With Range the Range1 start (default 5)
        ' is subtracted first, e.g. 12.34 gives 734.
        Return CInt(RangeLimit(0, CInt(Angle * 100), 8000))
    End Function
    Public Shared Function ChannelToAngle(ByVal ch As Integer, Optional ByVal Range As Boolean = False) As Double
        Dim Angle = ch / 100
        ' Inverse of AngleToChannel: channel 734 with Range gives 7.34 + 5 = 12.34.
        If Range Then Angle += Range1()
        Return Angle
    End Function

    Public Function MakeDataX() As List(Of Double)
        ' These return the live lists, not copies, so changes made through them change this
        ' object.
        Return Angle
    End Function
    Public Function MakeDataY() As List(Of Double)
        Return Profile
    End Function
    Public Sub SetRatioY(ByVal RatioY As Double)
        ' Stored as text with four decimals; like ShiftX and PressW it is not serialized.
        Me.RatioY = Format(RatioY, "0.0000")
    End Sub
    Public Sub SingleMeasure()
        If Measure.Count = 0 Then Measure.Add(New cMeasureXRD)
        ' Keeps only the first measure, creating one if none exists, so exactly one remains.
        Measure.RemoveRange(1, Measure.Count - 1)
    End Sub
End Class
