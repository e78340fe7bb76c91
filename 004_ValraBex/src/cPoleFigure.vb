' Loads X-ray pole figure measurements from a text file, optionally subtracts a matching
' background file, and renders the result as stacked intensity curves, a projected contour map, or
' an RGB overlay of three figures. LoadPoleFigure wraps LoadPoleFigure1, which reads header items
' and then the alpha rings (cPoleFigureData) that follow a data marker. BuildMeasure recomputes
' each ring's Value from Raw minus background, optionally dividing by a spline from an analysis
' recipe. It also sets Max, which DrawContour and CalcContourX use as their intensity scale; Max
' is assigned only there, so it must run before them. The contour code splits each grid cell into
' four triangles and draws level segments through DrawContour1 and DrawContour2, and CalcPos maps
' (beta, alpha) degrees onto the plotting plane for all of it.
Imports System.IO
Imports System.Drawing

Public Class cPoleFigure
    Inherits cData
    Public Sample As String
    Public Comment As String
    Public HKL As String
    Public DateTime As String
    Public Peak As String
    Public BG As String
    Public StartA As String
    Public StopA As String
    Public StepA As String
    Public StartB As String
    Public StopB As String
    Public StepB As String
    Public SpeedB As String
    Public Voltage As String
    Public Current As String
    ''' <summary>
    ''' Set by LoadPoleFigure when a ".spiral" file sits beside the data file; it changes how alpha
    ''' is aligned within a ring and how rings join at the beta wrap.
    ''' </summary>
    Public Spiral As Boolean
    Public Recipe As String
    ''' <summary>
    ''' One entry per alpha ring, in file order; the contour routines pair each entry with the
    ''' following one as neighbouring rings.
    ''' </summary>
    Public Data As List(Of cPoleFigureData) = New List(Of cPoleFigureData)
    ''' <summary>
    ''' Kept as text; BuildMeasure sets it to the largest processed intensity, and DrawContour and
    ''' CalcContourX read it as the top of the colour scale.
    ''' </summary>
    Public Max As String
    ''' <summary>
    ''' Subtracted from every beta angle before projection, which rotates the figure; it is parsed
    ''' with CDbl.
    ''' </summary>
    Public OffsetB As String
    Public Const Extension As String = ".PoleFigure"

    Public Sub New()
        MyBase.New(DataPath("*" & Extension))
    End Sub

    Public Sub New(ByVal Path As String)
        MyBase.New(Path)
    End Sub

    ''' <summary>
    ''' Reads the file in one pass, offering every line to LoadItem for each header key, so a later
    ''' match overwrites an earlier one. Only lines after the "[MESUREDATA]" marker are parsed as
    ''' data. A line starting "Alpha" opens a new ring, and other data lines must hold "beta,count"
    ''' and are appended to the current ring, so an "Alpha" line has to come before them.
    ''' </summary>
    Public Shared Function LoadPoleFigure1(ByVal Path As String) As cPoleFigure
        Dim PoleFigure As cPoleFigure = New cPoleFigure()
        Dim Data As cPoleFigureData = Nothing
        Dim MeasureData As Boolean
        Dim Split() As String
        Using File As cFile = New cFile(Path, OpenMode.Input, False)
            For Each Text As String In File
                If MeasureData = True Then
                    If Left(Text, 5) = "Alpha" Then
                        Data = New cPoleFigureData
                        ' Substring(6) skips "Alpha" and one separator character, e.g. "Alpha=15"
                        ' gives "15". BG starts at "0" so an unsubtracted ring still carries a
                        ' background value.
                        Data.PoleA = Text.Substring(6)
                        Data.BG = "0"
                        PoleFigure.Data.Add(Data)
                    Else
                        Split = Text.Split(","c)
                        ' Value and Raw start equal; Value is later changed by background
                        ' subtraction or BuildMeasure, while Raw keeps the counts as read.
                        Data.PoleB.Add(CDbl(Split(0)))
                        Data.Value.Add(CDbl(Split(1)))
                        Data.Raw.Add(CDbl(Split(1)))
                    End If
                End If
                ' The marker test runs after the data branch, so the marker line itself is never
                ' parsed as data.
                If Text = "[MESUREDATA]" Then MeasureData = True
                PoleFigure.Peak = CStr(LoadItem(Text, PoleFigure.Peak, "Reflection Angle 2Theta"))
                PoleFigure.DateTime = CStr(LoadItem(Text, PoleFigure.DateTime, "Date"))
                PoleFigure.Sample = CStr(LoadItem(Text, PoleFigure.Sample, "Sample Name"))
                PoleFigure.Voltage = CStr(LoadItem(Text, PoleFigure.Voltage, "X-Ray Tube Voltage"))
                PoleFigure.Current = CStr(LoadItem(Text, PoleFigure.Current, "X-Ray Tube Current"))
                PoleFigure.HKL = CStr(LoadItem(Text, PoleFigure.HKL, "Index of Reflection Plane"))
                PoleFigure.Peak = CStr(LoadItem(Text, PoleFigure.Peak, "Reflection Angle 2Theta"))
                PoleFigure.StartA = CStr(LoadItem(Text, PoleFigure.StartA, "Alpha axis start position"))
                PoleFigure.StopA = CStr(LoadItem(Text, PoleFigure.StopA, "Alpha axis stop position"))
                PoleFigure.StepA = CStr(LoadItem(Text, PoleFigure.StepA, "Alpha axis step"))
                PoleFigure.StartB = CStr(LoadItem(Text, PoleFigure.StartB, "Beta axis start position"))
                PoleFigure.StopB = CStr(LoadItem(Text, PoleFigure.StopB, "Beta axis stop position"))
                PoleFigure.StepB = CStr(LoadItem(Text, PoleFigure.StepB, "Beta axis step"))
                PoleFigure.SpeedB = CStr(LoadItem(Text, PoleFigure.SpeedB, "Beta axis rotation speed"))
            Next Text
        End Using
        Return PoleFigure
    End Function
    ''' <summary>
    ''' When the line starts with the key, returns the text after the key plus a two-character
    ''' separator; otherwise returns the previous value unchanged. Example: the key "Beta axis step"
    ''' has 14 characters, so on "Beta axis step: 5" Substring(16) gives "5".
    ''' </summary>
    Private Shared Function LoadItem(ByVal Text As String, ByVal Value As Object, ByVal Name As String) As Object
        If Left(Text, Len(Name)) = Name Then Return Text.Substring(Name.Length + 2)
        Return Value
    End Function

    ''' <summary>
    ''' Loads the peak file, then looks for a background file whose path is the peak path with its
    ''' last two characters replaced by "bg". When that file exists, each ring's BG becomes the
    ''' first count of the background ring at the same index, and that value is subtracted from
    ''' every Value of the ring while Raw stays untouched. The background file therefore needs at
    ''' least as many rings as the peak file.
    ''' </summary>
    Public Shared Function LoadPoleFigure(ByVal Path As String) As cPoleFigure
        Dim PoleFigure As cPoleFigure = LoadPoleFigure1(Path)
        Path = Path.Substring(0, Path.Length - 2) & "bg"
        If File.Exists(Path) Then
            Dim BGFigure As cPoleFigure = LoadPoleFigure1(Path)
            Dim Data As cPoleFigureData
            ' The figure-level BG holds the background file's 2θ; isCompleteBG treats a non-empty
            ' value as meaning a background is expected.
            PoleFigure.BG = BGFigure.Peak
            For i As Integer = 0 To PoleFigure.Data.Count - 1
                Data = PoleFigure.Data(i)
                Data.BG = CStr(BGFigure.Data(i).Value(0))
                ' The inner bound uses ring 0's point count for every ring, so all rings are taken
                ' to have equal length.
                For j As Integer = 0 To PoleFigure.Data(0).PoleB.Count - 1
                    Data.Value(j) -= Val(Data.BG)
                Next j
                Data = Nothing
            Next i
        End If
        ' Path now names the background file, but ChangeExtension replaces whatever extension it
        ' has, so this checks the ".spiral" file with the same base name.
        If File.Exists(IO.Path.ChangeExtension(Path, ".spiral")) Then PoleFigure.Spiral = True
        Return PoleFigure
    End Function

    ''' <summary>
    ''' Scans every Value for the largest intensity, starting from 0, so an all-negative set gives
    ''' 0. The graph spans beta 0–360 and 1.2 times that intensity, leaving headroom above the
    ''' highest curve. Each ring is drawn as Value against PoleB, with its alpha as a legend entry,
    ''' and ring i uses program colour i for both.
    ''' </summary>
    Public Sub DrawPile(ByVal Canvas As cCanvas)
        Dim MaxI As Double
        For Each Data As cPoleFigureData In Me.Data
            For Each Intensity As Double In Data.Value
                MaxI = Math.Max(MaxI, Intensity)
            Next
        Next
        Dim Graph As cGraph = New cGraph(0, 0, 360, MaxI * 1.2)
        Dim PictureEx As cProfileSPC = New cProfileSPC(Graph, Nothing)
        PictureEx.ScaleX = spc.PoleB
        PictureEx.ScaleY = spc.IntensityXRD
        ' Setup's returned canvas replaces the argument, and all later drawing uses it.
        Canvas = PictureEx.Setup(Canvas)
        PictureEx.DrawFrame(Canvas, ScaleStyle.Scale, ScaleStyle.Scale)
        For i As Integer = 0 To Data.Count - 1
            With Data(i)
                Graph.FrameText(Canvas, .PoleA, 64, Ralvinor.prg.GetColor(i), 0, i)
                Graph.DrawLine(Canvas, .PoleB, .Value, Ralvinor.prg.GetColor(i), False)
            End With
        Next i
        PictureEx = Nothing
    End Sub

    ''' <summary>
    ''' The y range ±110 fits the projected rim at radius 100 plus a margin, and x is widened by the
    ''' aspect ratio so circles stay round.
    ''' </summary>
    Public Sub DrawContour(ByVal Canvas As cCanvas, Optional ByVal Gray As Boolean = False)
        Dim AspectRatio As Double = Canvas.SizeX / Canvas.SizeY
        Dim Graph As cGraph = New cGraph(-110 * AspectRatio, -110, 110 * AspectRatio, 110)
        Dim c0 As Double = 0, c1 As Double = 75, c2 As Double = 90
        ' CalcPos turns alpha 75 into radius tan(37.5°)×100 ≈ 76.7 in c1, and the next call turns
        ' alpha 90 into 100 in c2; c0 only serves as the beta argument.
        CalcPos(c0, c1)
        Graph.DrawCircle(Canvas, 0, 0, c1, ColorYellow, False) '绘制黄色区域
        CalcPos(c0, c2)
        Graph.DrawCircle(Canvas, 0, 0, c2, ColorBlack, False)
        Dim Color As List(Of cColor) = New List(Of cColor)
        Dim Info As List(Of Double) = New List(Of Double)
        Dim PoleI As Double
        If Gray = False Then
            With Color '刻度颜色
                .Add(New cColor("0,255,255")) : .Add(New cColor("0,255,255")) : .Add(New cColor("0,255,255")) '天蓝
                .Add(New cColor("0,255,0")) : .Add(New cColor("0,255,0")) : .Add(New cColor("0,255,0")) '绿
                .Add(New cColor("0,0,255")) : .Add(New cColor("0,0,255")) : .Add(New cColor("0,0,255")) '蓝
                .Add(New cColor("255,0,255")) : .Add(New cColor("255,0,255")) : .Add(New cColor("255,0,255")) '紫
                .Add(New cColor("255,0,0")) : .Add(New cColor("255,0,0")) : .Add(New cColor("255,0,0")) '红
                ' There are fifteen levels, three per hue, and PoleI is half a level step. With
                ' Max = 300, PoleI = 300/15/2 = 10, so the levels run from 10 at index 0 to 290 at
                ' index 14, 20 apart, each sitting mid-band.
                PoleI = CDbl(Max) / .Count / 2
                For i As Integer = 0 To .Count - 1
                    Info.Add(CalcLine(0, PoleI, .Count - 1, Val(Max) - PoleI, i))
                Next i
            End With
        Else ' Gray = True
            Dim Count As Integer = 15
            Dim GrayLevel As Double
            PoleI = CDbl(Max) / Count / 2
            For i As Integer = 0 To Count - 1
                Info.Add(CalcLine(0, PoleI, Count - 1, Val(Max) - PoleI, i))
                ' Gray mode uses the same 15 levels, shading from 255 at the lowest level to 0 at
                ' the highest, so higher intensity draws darker.
                GrayLevel = CalcLine(0, 255, Count - 1, 0, i)
                Color.Add(New cColor(CSV(CStr(GrayLevel), CStr(GrayLevel), CStr(GrayLevel))))
            Next i
        End If

        ' The loop stops one ring short because each cell spans ring i and ring i+1; with a single
        ' ring nothing is drawn.
        For i As Integer = 0 To Data.Count - 1 - 1
            With Data(i)
                For j As Integer = 0 To .PoleB.Count - 1
                    ' x1 is the next beta index, clamped so that at the last index it equals x;
                    ' that closing cell is handled below.
                    Dim x As Integer = j, x1 As Integer = Math.Min(x + 1, .PoleB.Count - 1)
                    Dim r As Double, r1 As Double, a As Double, a1 As Double, pa As Double, pb As Double, pc As Double, pd As Double
                    r = Val(.PoleB(x))
                    r1 = Val(.PoleB(x1))
                    a = Val(.PoleA)
                    a1 = Val(Data(i + 1).PoleA)
                    ' The corners are pa at (beta r, alpha a), pd at (r1, a), pb at (r, a1) and pc
                    ' at (r1, a1).
                    pa = .Value(x)
                    pd = .Value(x1)
                    pb = Data(i + 1).Value(x)
                    pc = Data(i + 1).Value(x1)
                    If Spiral Then
                        ' In spiral mode alpha rises steadily across a ring, so both edges shift
                        ' by a_s − da/2, where a_s grows from 0 at the first beta index to da at
                        ' the last. For example, da = 5 moves the edges by −2.5 at the start and
                        ' +2.5 at the end.
                        Dim da As Double = a1 - a, a_s As Double = CalcLine(0, 0, .PoleB.Count - 1, da, x) '螺旋采样时,第二个Alpha值是微调的,要对齐
                        a += a_s - da / 2 : a1 += a_s - da / 2
                    End If
                    ' At the last beta index a full-turn scan closes the cell back to index 0 with
                    ' width StepB. In spiral mode the ring runs on into the next one, so the wrap
                    ' uses rings i+1 and i+2 and is skipped when no ring i+2 exists. Scans ending
                    ' below 360 leave the last gap open.
                    If x = x1 Then
                        If Val(StopB) >= 360 Then
                            r1 = r + CDbl(StepB) : pd = .Value(0) : pc = Data(i + 1).Value(0)
                            If Spiral Then
                                If i + 2 >= Data.Count Then Exit For
                                pd = Data(i + 1).Value(0) : pc = Data(i + 2).Value(0)
                            End If
                        Else
                            Exit For
                        End If
                    End If
                    r -= CDbl(OffsetB)
                    r1 -= CDbl(OffsetB)
                    ' The cell is fanned into four triangles around its centre, whose value is the
                    ' mean of the four corners, so level crossings are drawn as straight segments
                    ' inside each triangle.
                    Dim r_m As Double = (r + r1) / 2, a_m As Double = (a + a1) / 2, pa_m As Double = (pa + pb + pc + pd) / 4
                    DrawContour1(Canvas, Graph, r_m, a_m, pa_m, r, a, pa, r1, a, pd, Color, Info) '左上
                    DrawContour1(Canvas, Graph, r_m, a_m, pa_m, r1, a, pd, r1, a1, pc, Color, Info) '右上
                    DrawContour1(Canvas, Graph, r_m, a_m, pa_m, r1, a1, pc, r, a1, pb, Color, Info)  '右下
                    DrawContour1(Canvas, Graph, r_m, a_m, pa_m, r, a1, pb, r, a, pa, Color, Info)    '左下
                Next j
            End With : Next i

        ' Color.Count/3 − 1 = 4 gives five legend labels, each for the middle level of a hue
        ' triple (indices 1, 4, 7, 10, 13). Row 4 − i stacks them with the highest level at the
        ' top.
        For i As Integer = 0 To CInt(Color.Count / 3 - 1)
            Dim i3 As Integer = i * 3 + 1 : Color(i3).Align = ContentAlignment.TopRight
            Canvas.Text(Format(Info(i3), "0.00"), Canvas.SizeX - 10, Canvas.TextSizeY("0", Nothing) * (4 - i) + 8, Color(i3), 0, 0)
        Next i

        Canvas.Text(Me.Sample, 10, Canvas.TextSizeY("0", Nothing) * 0 + 8, Nothing, 0, 0) : Canvas.Text(Me.Comment, 10, Canvas.TextSizeY("0", Nothing) * 1 + 8, Nothing, 0, 0)
        Canvas.Text("HKL:" & Me.HKL, 10, Canvas.TextSizeY("0", Nothing) * 2 + 8, Nothing, 0, 0) : Canvas.Text("Max:" & Me.Max & "cps", 10, Canvas.TextSizeY("0", Nothing) * 3 + 8, Nothing, 0, 0)

        Dim Text As cColor
        Text = ColorBlack.Clone : Text.Size = 3 : Text.Bold = True : Text.Align = ContentAlignment.MiddleCenter
        ' RD and TD sit just inside the rim at radius 100; RD is on the positive y axis, where
        ' beta 0 projects.
        Graph.Text(Canvas, "RD", 0, 86, Text, 0, 0) : Graph.Text(Canvas, "TD", 88, 0, Text, 0, 0) '方向
    End Sub
    ''' <summary>
    ''' Projects the three (beta, alpha) corners, then for each level marks which triangle edges it
    ''' crosses, using RangeCheck on the level against each edge's two end values. A level crossing
    ''' two edges gives one segment, which DrawContour2 draws with the shared corner passed twice.
    ''' </summary>
    Public Sub DrawContour1(ByVal Canvas As cCanvas, ByVal Graph As cGraph, ByVal x1 As Double, ByVal y1 As Double, ByVal d1 As Double, _
                            ByVal x2 As Double, ByVal y2 As Double, ByVal d2 As Double, ByVal x3 As Double, ByVal y3 As Double, ByVal d3 As Double, _
                            ByVal Color As List(Of cColor), ByVal Value As List(Of Double))
        CalcPos(x1, y1) : CalcPos(x2, y2) : CalcPos(x3, y3)
        For i As Integer = 0 To Color.Count - 1
            Dim da As Double = Value(i)
            Dim l12 As Boolean = RangeCheck(d1, da, d2) = 0, l23 As Boolean = RangeCheck(d2, da, d3) = 0, l31 As Boolean = RangeCheck(d3, da, d1) = 0
            If l12 And l23 Then DrawContour2(Canvas, Graph, x1, y1, d1, x2, y2, d2, x2, y2, d2, x3, y3, d3, da, Color(i))
            If l23 And l31 Then DrawContour2(Canvas, Graph, x2, y2, d2, x3, y3, d3, x3, y3, d3, x1, y1, d1, da, Color(i))
            If l31 And l12 Then DrawContour2(Canvas, Graph, x3, y3, d3, x1, y1, d1, x1, y1, d1, x2, y2, d2, da, Color(i))
        Next i
    End Sub
    ''' <summary>
    ''' Interpolates, separately in x and y, the point on edge 1–2 and the point on edge 3–4 where
    ''' the value equals level da, then joins the two points. For example, d1=10, d2=30 and da=20
    ''' put the first point midway between corners 1 and 2.
    ''' </summary>
    Public Sub DrawContour2(ByVal Canvas As cCanvas, ByVal Graph As cGraph, ByVal x1 As Double, ByVal y1 As Double, ByVal d1 As Double, _
                            ByVal x2 As Double, ByVal y2 As Double, ByVal d2 As Double, ByVal x3 As Double, ByVal y3 As Double, ByVal d3 As Double, _
                            ByVal x4 As Double, ByVal y4 As Double, ByVal d4 As Double, ByVal da As Double, ByVal Color As cColor)
        Dim Dot1x As Double = CalcLine(d1, x1, d2, x2, da), Dot2x As Double = CalcLine(d3, x3, d4, x4, da)
        Dim Dot1y As Double = CalcLine(d1, y1, d2, y2, da), Dot2y As Double = CalcLine(d3, y3, d4, y4, da)
        Graph.Line(Canvas, Dot1x, Dot1y, Dot2x, Dot2y, Color)
    End Sub
    Public Sub CalcPos(ByRef px As Double, ByRef py As Double) '把0-360,0-360的东西转成-100,-100到100,100的平面
        Dim PR As Double = Math.Tan(DegToRad(py) / 2) * 100, PA As Double = px + 90 'py=0的话,PR=0.py=90的话,PR=100.PA很好理解.
        ' The radius grows as tan(alpha/2): alpha 45 gives about 41.4 and alpha 75 about 76.7.
        ' Turning the angle by 90° puts beta 0 on the positive y axis, where DrawContour writes
        ' RD.
        px = Math.Cos(DegToRad(PA)) * PR : py = Math.Sin(DegToRad(PA)) * PR
    End Sub
    ''' <summary>
    ''' Rasterises the figure into Data(beta, alpha) on a one-degree grid, storing intensity scaled
    ''' to 0–255 against Max, with negative values clamped to 0. Cells are built exactly as in
    ''' DrawContour, then filled by interpolating along beta on both rings and then along alpha
    ''' between them. The array must already be sized for every rounded alpha reached and for beta
    ''' up to 360.
    ''' </summary>
    Public Sub CalcContourX(ByVal Data(,) As Integer) '计算一个Pole Figure每一点的Pole密度.
        For i As Integer = 0 To Me.Data.Count - 1 - 1 'Alpha逻辑
            With Me.Data(i)
                For j As Integer = 0 To .PoleB.Count - 1 'Beta逻辑
                    Dim x As Integer = j, x1 As Integer = Math.Min(x + 1, .PoleB.Count - 1)
                    Dim r As Double, r1 As Double, a As Double, a1 As Double, pa As Double, pb As Double, pc As Double, pd As Double
                    r = Val(.PoleB(x))
                    r1 = Val(.PoleB(x1))
                    a = Val(.PoleA)
                    a1 = Val(Me.Data(i + 1).PoleA)
                    pa = .Value(x)
                    pd = .Value(x1)
                    pb = Me.Data(i + 1).Value(x)
                    pc = Me.Data(i + 1).Value(x1)
                    If Spiral Then
                        Dim da As Double = a1 - a, a_s As Double = CalcLine(0, 0, .PoleB.Count - 1, da, x) '螺旋采样时,第二个Alpha值是微调的,要对齐
                        a += a_s - da / 2 : a1 += a_s - da / 2
                    End If
                    If x = x1 Then
                        If Val(StopB) >= 360 Then
                            r1 = r + CDbl(StepB) : pd = .Value(0) : pc = Me.Data(i + 1).Value(0)
                            If Spiral Then
                                If i + 2 >= Me.Data.Count Then Exit For
                                pd = Me.Data(i + 1).Value(0) : pc = Me.Data(i + 2).Value(0)
                            End If
                        Else
                            Exit For
                        End If
                    End If
                    r -= CDbl(OffsetB)
                    r1 -= CDbl(OffsetB)
                    Dim r_m As Double = (r + r1) / 2, a_m As Double = (a + a1) / 2, pa_m As Double = (pa + pb + pc + pd) / 4
                    ' Steps one degree at a time from r; CInt later rounds fractional angles to
                    ' the nearest index.
                    For PoleB As Double = r To r1
                        Dim p1 As Double = CalcLine(r, pa, r1, pd, PoleB)
                        Dim p2 As Double = CalcLine(r, pb, r1, pc, PoleB)
                        For PoleA As Double = a To a1
                            Dim r_t As Double = PoleB, a_t As Double = PoleA
                            CalcPos(r_t, a_t) '求出位置
                            Dim PerData As Double = CalcLine(a, p1, a1, p2, PoleA)
                            Dim PerColor As Double = Math.Max(0, CalcLine(0, 0, Val(Max), 255, PerData))
                            ' Adding 3600 before Mod keeps a beta made negative by OffsetB in
                            ' range: −5 becomes 355.
                            Data(CInt((PoleB + 3600) Mod 360), CInt(PoleA)) = CInt(PerColor)
                        Next PoleA
                    Next PoleB
                Next j
            End With : Next i
    End Sub
    ''' <summary>
    ''' Composes an RGB image from three arrays filled by CalcContourX, one per channel, and labels
    ''' each figure's HKL and Max in the matching red, green or blue. The outer variable PoleA runs
    ''' over the arrays' first index, which CalcContourX fills with beta, and is passed to CalcPos
    ''' as the beta argument. PoleB covers alpha 0–75, so each array must allow indices up to 360
    ''' and 75, and only points inside the alpha-75 circle are plotted.
    ''' </summary>
    Public Sub DrawContour3(ByVal Canvas As cCanvas, ByVal Draw0(,) As Integer, ByVal Draw1(,) As Integer, ByVal Draw2(,) As Integer, ByVal Data0 As cPoleFigure, ByVal Data1 As cPoleFigure, ByVal Data2 As cPoleFigure)
        Dim AspectRatio As Double = Canvas.SizeX / Canvas.SizeY
        Dim Graph As cGraph = New cGraph(-110 * AspectRatio, -110, 110 * AspectRatio, 110)
        Dim c0 As Double = 0, c1 As Double = 75, c2 As Double = 90
        CalcPos(c0, c1)
        Graph.DrawCircle(Canvas, 0, 0, c1, ColorYellow, False)
        CalcPos(c0, c2)
        Graph.DrawCircle(Canvas, 0, 0, c2, ColorBlack, True)
        For PoleA As Double = 0 To 360
            For PoleB As Integer = 0 To 75
                Dim px As Double = PoleA, py As Double = PoleB
                CalcPos(px, py)
                Graph.Plot(Canvas, px, py, New cColor(CSV(CStr(Draw0(CInt(PoleA), PoleB)), CStr(Draw1(CInt(PoleA), PoleB)), CStr(Draw2(CInt(PoleA), PoleB)))))
            Next PoleB
        Next PoleA
        Canvas.Text(Me.Sample, 10, Canvas.TextSizeY("0", Nothing) * 0 + 8, Nothing, 0, 0) : Canvas.Text(Me.Comment, 10, Canvas.TextSizeY("0", Nothing) * 1 + 8, Nothing, 0, 0)
        Dim Color0 As cColor = ColorRed.Clone, Color1 As cColor = ColorGreen.Clone, Color2 As cColor = ColorBlue.Clone
        If isObject(Data0) Then Canvas.Text("HKL:" & Data0.HKL, 10, Canvas.TextSizeY("0", Nothing) * 2 + 8, Color0, 0, 0)
        If isObject(Data1) Then Canvas.Text("HKL:" & Data1.HKL, 10, Canvas.TextSizeY("0", Nothing) * 3 + 8, Color1, 0, 0)
        If isObject(Data2) Then Canvas.Text("HKL:" & Data2.HKL, 10, Canvas.TextSizeY("0", Nothing) * 4 + 8, Color2, 0, 0)
        Color0.Align = ContentAlignment.TopRight : Color1.Align = ContentAlignment.TopRight : Color2.Align = ContentAlignment.TopRight
        If isObject(Data0) Then Canvas.Text(Data0.Max & "cps", Canvas.SizeX - 10, Canvas.TextSizeY("0", Nothing) * 2 + 8, Color0, 0, 0)
        If isObject(Data1) Then Canvas.Text(Data1.Max & "cps", Canvas.SizeX - 10, Canvas.TextSizeY("0", Nothing) * 3 + 8, Color1, 0, 0)
        If isObject(Data2) Then Canvas.Text(Data2.Max & "cps", Canvas.SizeX - 10, Canvas.TextSizeY("0", Nothing) * 4 + 8, Color2, 0, 0)
        Dim C As cColor
        C = ColorWhite.Clone : C.Size = 3 : C.Bold = True : C.Align = ContentAlignment.MiddleCenter
        Graph.Text(Canvas, "RD", 0, 86, C, 0, 0) : Graph.Text(Canvas, "TD", 88, 0, C, 0, 0)
    End Sub

    ''' <summary>
    ''' Recomputes every Value from Raw minus the ring's BG, replacing any subtraction done at load.
    ''' When the named analysis recipe has points in Random, it builds a 3D spline over them and
    ''' divides each count by the spline at (ring alpha, Peak 2θ). Each result passes through
    ''' IntensityXRD's text form and back, so Value holds the number as that scale writes it. Max
    ''' becomes the largest such value and is never below 0.
    ''' </summary>
    Public Sub BuildMeasure(ByVal Name As String)
        Dim P3 As cPoleFigureANL = New cPoleFigureANL
        P3 = CType(P3.Load(RecipePath(Name & cPoleFigureANL.Extension)), cPoleFigureANL)
        Dim Spline As cSpline3D = Nothing
        If isObject(P3) AndAlso P3.Random.Data.Count <> 0 Then
            Spline = New cSpline3D
            For Each Data As cData2D In P3.Random.Data
                Spline.Add(Data.DataX, Data.DataY, CDbl(Data.DataZ))
            Next Data
            Spline.Build()
        End If
        Max = CStr(0)
        For Each Data As cPoleFigureData In Me.Data
            For j As Integer = 0 To Data.Raw.Count - 1
                Dim Count As Double = Val(Data.Raw(j)) - Val(Data.BG)
                If isObject(Spline) Then Count /= Spline(Val(Data.PoleA), CDbl(Peak))
                Dim Intensity As String = spc.IntensityXRD.ValueToText(Count)
                Data.Value(j) = CDbl(Intensity)
                ' Both sides go through Val because Max is stored as text.
                If Val(Max) < Val(Intensity) Then Max = Intensity
            Next j
        Next Data
    End Sub

    ''' <summary>
    ''' And evaluates both checks, and each reads Data(0), so the figure needs at least one ring.
    ''' </summary>
    Public Function isComplete() As Boolean
        isComplete = isCompletePeak() And isCompleteBG()
    End Function

    Public Function isCompletePeak() As Boolean
        isCompletePeak = Data(0).Raw.Count <> 0
    End Function

    Public Function isCompleteBG() As Boolean
        ' An empty figure-level BG means no background was expected, so the check passes;
        ' otherwise ring 0 must carry a background value.
        If BG = "" Then Return True
        isCompleteBG = Data(0).BG <> ""
    End Function
End Class

''' <summary>
''' One alpha ring: PoleB, Value and Raw are parallel lists indexed by beta point, while PoleA and
''' BG are text parsed with Val where they are used.
''' </summary>
Public Class cPoleFigureData
    Public PoleA As String
    Public PoleB As List(Of Double) = New List(Of Double)
    Public Value As List(Of Double) = New List(Of Double)
    Public Raw As List(Of Double) = New List(Of Double)
    Public BG As String
End Class

''' <summary>
''' Analysis recipe for a pole figure; BuildMeasure loads it by name and fits the spline it divides
''' by to the points in Random.
''' </summary>
Public Class cPoleFigureANL
    Inherits cRecipe
    Public Random As cData3D = New cData3D
    Public Const Extension As String = ".PoleFigureANL"

    Public Sub New()
        MyBase.New(RecipePath("*" & Extension))
    End Sub

    ''' <summary>
    ''' Supplies the frame for this recipe, passing the recipe itself.
    ''' </summary>
    Public Overrides Function DataFrame() As cFrame
        Return New cPoleFigureFrameANL(Me)
    End Function
End Class
