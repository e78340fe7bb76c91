' Holds one X-ray fluorescence spectrum: integer channel counts, the measurement conditions and
' calibration values kept as strings, and per-channel profile, fitting and background lists
' derived from the counts. Make turns counts into a rate-scaled profile and estimates a background
' locally by repeated peak-clipping smoothing. For fitting, NewEngine copies the conditions and
' counts into a cXRFEngine; Calculate or Calibrate runs it and copies its curves back. Energy
' calibration values pass between this object, the engine and Calibrate.ini. The class also loads
' spectra from CSV, TXT and XML files and exports them as text.
Imports System.Math

Public Class cXRF '2
    Inherits cData
    ''' <summary>
    ''' Joined with "*" in the constructor to form the "*.XRF" pattern handed to the base class.
    ''' </summary>
    Public Shared Extension As String = ".XRF"

    Public Name As String               'ファイル名

    ''' <summary>
    ''' Raw and the three derived lists share one channel index; the derived lists are divided by
    ''' live time and tube current, matching the cps/mA units written by TABText.
    ''' </summary>
    Public Raw As New List(Of Integer)  'Raw現在データ(count)
    Public Profile As New List(Of Double)   '処理データ(cps)
    Public Fitting As New List(Of Double)   'フィットデータ(cps)
    Public Background As New List(Of Double)    'バックグラウンドデータ(cps)

    Public WithEvents Graph As New cGraph   'グラフ表示を安定するクラス

    Public Voltage As String            'X線管電圧(kV)
    Public Current As String            'X線管電流(mA)
    Public Filter1 As String            'X線一次フィルター
    Public Filter2 As String            'X線二次フィルター
    Public MeasureTime As String        '実測定時間(sec)
    Public LiveTime As String           'Live測定時間(sec)
    Public RealTime As String           'Real測定時間(sec)
    Public DeadRate As String           'Dead率(%)
    Public DeadRate5 As String           'Dead率(%)
    Public ICR As String                'Input Count Rate (入力計数率)(cps)
    Public OCR As String                'Output Count Rate (出力計数率)(cps)
    Public CalibrateEA As String        'エネルギー校正値EA(Fix)
    Public CalibrateEB As String        'エネルギー校正値EB(変数)
    Public CalibrateRA As String        '分解能校正値RA(Fix)
    Public CalibrateRB As String        '分解能校正値RB(変数)
    Public CalibrateDate As String      '校正日付

    Public Analysis As cAnalysisXRF      '解析

    ''' <summary>
    ''' Left out of XML, so after loading Engine is Nothing until BuildEngine, Calculate or
    ''' GetSystemCalibrate sets it; Energy, CalcNetROI, CalcBGROI and TABText all read it.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()>
    Public Engine As cXRFEngine          'リクライマー

    Public Sub New()
        MyBase.New(RecipePath("*" & Extension))
    End Sub

    ''' <summary>
    ''' Merges another spectrum into this one by adding the time and count-rate strings numerically
    ''' and summing counts channel by channel.
    ''' </summary>
    Public Sub AddXRF(Data As cXRF)
        MeasureTime = Val(MeasureTime) + Val(Data.MeasureTime)
        LiveTime = Val(LiveTime) + Val(Data.LiveTime)
        RealTime = Val(RealTime) + Val(Data.RealTime)
        ICR = Val(ICR) + Val(Data.ICR)
        OCR = Val(OCR) + Val(Data.OCR)
        ' Loops over this spectrum's length, so Data.Raw needs at least as many channels.
        For i = 0 To Raw.Count - 1
            Raw(i) = Val(Raw(i)) + Val(Data.Raw(i))
        Next i
    End Sub

    ''' <summary>
    ''' True once Profile holds at least one channel, that is after Make, Calculate or Calibrate has
    ''' filled it.
    ''' </summary>
    Public Function Active() As Boolean
        If IsObject(Profile) Then
            Return Not Profile.Count = 0
        End If
    End Function

    ''' <summary>
    ''' Rebuilds Profile and Background from Raw without the engine, sets the graph range, then
    ''' clips peaks out of Background.
    ''' </summary>
    Public Sub Make()
        Profile.Clear()                 '処理データクリア
        Background.Clear()

        Graph.GraphX1 = "0"             '処理データグラフ表示範囲計算
        Graph.GraphY1 = "0"
        ' The x-axis upper bound takes the tube voltage value, and GraphY2 tracks the running
        ' maximum of Profile as the loop runs.
        Graph.GraphX2 = Voltage
        Graph.GraphY2 = "0"
        ' With LiveTime "100" and Current "0.1", CPSRate is 10, so a raw count of 500 becomes 50
        ' in both lists.
        For i = 0 To Raw.Count - 1      'データ除算処理
            Profile.Add(Raw(i) / CPSRate())
            Background.Add(Raw(i) / CPSRate())
            Graph.GraphY2 = Max(Val(Graph.GraphY2), Profile(i))
        Next i
        ' Only channels 60 through Count - 61 are smoothed; the 60 channels at each end keep
        ' Background equal to Profile. With 2048 channels and Frame 50, the highest index read is
        ' 1987 + 50 = 2037, inside the array.
        MakeBackground(60, Count() - 61, 100, 2)

        Me.Update()
    End Sub

    Public Sub MakeBackground(Ch1 As Integer, Ch2 As Integer, Point As Integer, Repeat As Integer)
        ' Working buffers: x is the input of each smoothing step and y receives its output.
        Dim x(Count() - 1) As Double
        Dim y(Count() - 1) As Double

        For i = 0 To Count() - 1
            y(i) = Background(i)
        Next i
        ' Each repeat walks the cutoff down from Point to 1, so with Point 100 and Repeat 2 there
        ' are 200 steps, starting with 101-sample windows and shrinking to single samples. Because
        ' every step takes the minimum of the old value and the mean, the background can only
        ' fall.
        For j = 0 To Repeat - 1
            For Cutoff = Point To 1 Step -1
                ' Copies the last result into x so the next step smooths the already clipped curve
                ' instead of reading values it is overwriting.
                For ch = 0 To Raw.Count - 1
                    x(ch) = y(ch)
                Next ch
                BGSmoothing(x, y, Ch1, Ch2, Cutoff)
            Next Cutoff
        Next j

        For i = 0 To Raw.Count - 1
            Background(i) = y(i)
        Next i
    End Sub

    ''' <summary>
    ''' Each output channel is the mean of 2*Frame+1 inputs, then clipped so it never exceeds the
    ''' input. Peaks are cut down while the valley floor stays. For example, CutOff 4 gives
    ''' Frame 2, so five samples are averaged. Indices below ChL are
    ''' clamped to ChL, and ChH plus Frame must stay below the array length.
    ''' </summary>
    Public Sub BGSmoothing(ByRef x As Double(), ByRef y As Double(), ChL As Integer, ChH As Integer, CutOff As Double)
        ' Odd cutoffs round down, so CutOff 5 also gives Frame 2, and CutOff 1 gives Frame 0,
        ' which leaves y equal to x.
        Dim Frame As Integer = Math.Floor(CutOff / 2)
        Dim Acc As Double

        For ch = ChL To ChH
            Acc = 0
            For i = -Frame To Frame
                Acc += x(Max(ChL, ch + i))
            Next i
            y(ch) = Min(x(ch), Acc / (2 * Frame + 1))
        Next ch
    End Sub

    ''' <summary>
    ''' Creates the engine only when none exists, so an engine already set by Calculate is kept and
    ''' only receives the current calibration strings and dead rate, each read through Val.
    ''' </summary>
    Public Sub BuildEngine(Lorbevio As cSpectrum)            'エンジン生成
        If IsNothing(Engine) Then
            Engine = New cXRFEngine(ProgramPath(""), "")
        End If
        With Engine
            .SetCalibrate(Val(Me.CalibrateEA), Val(Me.CalibrateEB), Val(Me.CalibrateRA), Val(Me.CalibrateRB), Val(Me.DeadRate))
        End With
    End Sub

#Region "Util"
    Public Function Count() As Integer
        If IsObject(Raw) Then
            Return Raw.Count()
        End If
    End Function

    Public Function ChannelLimit(Channel As Integer) As Integer
        Return RangeLimit(0, Channel, Raw.Count - 1)
    End Function

    ''' <summary>
    ''' Converts both energies to channels with the engine, rounding to the nearest integer, and
    ''' sums Profile minus Background over that inclusive range. If Ch1 ends up above Ch2, the loop
    ''' does not run and the result is 0.
    ''' </summary>
    Public Function CalcNetROI(Energy1 As Double, Energy2 As Double) As Double
        Dim Ch1 As Integer = CInt(Engine.EnergyToChannel(Energy1))
        Dim Ch2 As Integer = CInt(Engine.EnergyToChannel(Energy2))

        For i = Ch1 To Ch2
            CalcNetROI += Profile(i) - Background(i)
        Next i
    End Function

    ''' <summary>
    ''' Same channel conversion as CalcNetROI, but it sums only the background under the range.
    ''' </summary>
    Public Function CalcBGROI(Energy1 As Double, Energy2 As Double) As Double
        Dim Ch1 As Integer = CInt(Engine.EnergyToChannel(Energy1))
        Dim Ch2 As Integer = CInt(Engine.EnergyToChannel(Energy2))

        For i = Ch1 To Ch2
            CalcBGROI += Background(i)
        Next i
    End Function

    ''' <summary>
    ''' Product of live time and tube current, with a floor of 0.1 so empty or zero strings, which
    ''' Val reads as 0, never cause a division by zero; in that case counts are multiplied by 10.
    ''' </summary>
    Public Function CPSRate() As Double
        Return Max(0.1, Val(LiveTime) * Val(Current))        'cps変換時の時間、電流の積
    End Function

    Public Function Energy(ch As Double) As Double
        Return Engine.ChannelToEnergy(ch)
    End Function
#End Region

#Region "Calculate"
    ''' <summary>
    ''' Runs one fit: the element object from Lorbevio receives a one-engine array built from this
    ''' spectrum, and afterwards ResultEngine adopts that engine as Me.Engine.
    ''' </summary>
    Public Sub Calculate(Lorbevio As cSpectrum)                'Shot毎の解析処理
        Dim Element As cXRFElement = Lorbevio.NewElement
        Dim Engines(0) As cXRFEngine

        Engines(0) = NewEngine()
        Element.Engine = Engines
        Element.Calculate()
        ResultEngine(Engines(0))
    End Sub

    ''' <summary>
    ''' Stores the fitted engine, so later Energy and ROI calls use its calibration, and replaces
    ''' the three derived lists with the engine's curves.
    ''' </summary>
    Public Sub ResultEngine(Engine As cXRFEngine)
        Me.Engine = Engine
        Dim Fix As Double
        Dim FPAtom As cFPAtom
        Dim Ch As Integer

        With Engine
            Profile.Clear()                         '処理データクリア
            Fitting.Clear()
            Background.Clear()

            For i = 0 To .Energy.Count - 1          'データ除算処理
                ' Format gives a string with three decimals that is converted back to Double on
                ' Add, so each stored value is rounded, for example 12.34567 becomes 12.346.
                Profile.Add(Format(.Profile(i), "0.000"))
                Fitting.Add(Format(.Fitting(i), "0.000"))
                Background.Add(Format(.Background(i), "0.000"))
            Next i

            Fix = 1
            ' Each atom's line curve is its two Gauss components scaled by Height and set on the
            ' engine background; TABText writes these as one column per atom.
            For Each FPAtom In Engine.Atom
                With FPAtom
                    ReDim .LineData(Engine.Count - 1)
                    For Ch = 0 To Engine.Count - 1
                        .LineData(Ch) = (.Gauss(Ch) + .Gauss2(Ch)) * .Height + Engine.Background(Ch)
                    Next Ch
                End With
            Next FPAtom
        End With
    End Sub

#End Region

#Region "Calibrate"
    ''' <summary>
    ''' Fits the calibration with a fresh engine, then writes its coefficients and curves back onto
    ''' this object before Lorbevio.Build runs.
    ''' </summary>
    Public Sub Calibrate(Lorbevio As cSpectrum)
        Dim Element As cXRFElement = Lorbevio.NewElement
        ' This local engine hides the Engine field, so Me.Engine is not replaced here; the new
        ' coefficients reach it only through a later BuildEngine or NewEngine.
        Dim Engine As cXRFEngine = NewEngine()

        Engine.Calibrate(Element)

        ' Scientific format keeps six decimals in the mantissa, for example 0.0123456789 becomes
        ' "1.234568E-02".
        Me.CalibrateEA = Format(Engine.CalibrateEA1, "0.000000E+00")
        Me.CalibrateEB = Format(Engine.CalibrateEB1, "0.000000E+00")
        Me.CalibrateRA = Format(Engine.CalibrateRA1, "0.000000E+00")
        Me.CalibrateRB = Format(Engine.CalibrateRB1, "0.000000E+00")
        Me.CalibrateDate = Format(Now, "")

        Profile.Clear()                         '処理データクリア
        Fitting.Clear()
        Background.Clear()

        ' Copies Count() channels, so the engine's curves need at least as many entries as Raw.
        For i = 0 To Count() - 1          'データ除算処理
            Profile.Add(Engine.Profile(i))
            Fitting.Add(Engine.Fitting(i))
            Background.Add(Engine.Background(i))
        Next i
        Engine = Nothing

        Lorbevio.Build()
    End Sub

    ''' <summary>
    ''' Builds an unfitted engine holding this spectrum's conditions, counts and calibration, plus
    ''' the analysis element settings when Analysis is set.
    ''' </summary>
    Public Function NewEngine() As cXRFEngine
        Dim File As String = ""
        Dim Engine As New cXRFEngine(ProgramPath(""), "")

        With Engine
            .Voltage = Voltage
            .Current = Current
            .Filter1 = Filter1
            .Filter2 = Filter2
            .LiveTime = LiveTime
            .DeadTime = DeadRate
            .MaxData = 0
            For i = 0 To Count() - 1
                .Raw.Add(Raw(i))
                ' MaxData ends as the largest count divided by live time only, without the
                ' current.
                .MaxData = Max(.MaxData, Val(Raw(i)) / Val(LiveTime))
            Next i

            .Voltage = Voltage
            .Current = Current
            .Filter1 = Filter1
            .Filter2 = Filter2
            .LiveTime = LiveTime
            .RealTime = RealTime
            .DeadRate = DeadRate
            .ICR = ICR
            .OCR = OCR
            .SetCalibrate(Val(CalibrateEA), Val(CalibrateEB), Val(CalibrateRA), Val(CalibrateRB), Val(DeadRate))
            ' Hands the analysis element list and fitting settings to the engine so
            ' Element.Calculate fits against them.
            If IsObject(Analysis) Then
                .FitElement = Analysis.Element
                .FittingE = Analysis.Fitting
            End If
        End With
        Return Engine
    End Function

    ''' <summary>
    ''' Like NewEngine, but it sets calibration first, leaves MaxData alone and passes only the
    ''' element list, not the fitting settings.
    ''' </summary>
    Public Function NewEngine2(Lorbevio As cSpectrum) As cXRFEngine
        Dim File As String = ""
        Dim Engine As New cXRFEngine(ProgramPath(""), "")

        With Engine
            .SetCalibrate(Val(CalibrateEA), Val(CalibrateEB), Val(CalibrateRA), Val(CalibrateRB), Val(DeadRate))

            .Voltage = Voltage
            .Current = Current
            .Filter1 = Filter1
            .Filter2 = Filter2
            .LiveTime = LiveTime
            .DeadTime = DeadRate
            For i = 0 To Count() - 1
                .Raw.Add(Raw(i))
            Next i

            .Voltage = Voltage
            .Current = Current
            .Filter1 = Filter1
            .Filter2 = Filter2
            .LiveTime = LiveTime
            .RealTime = RealTime
            .DeadRate = DeadRate
            .ICR = ICR
            .OCR = OCR
            If IsObject(Analysis) Then
                .FitElement = Analysis.Element
            End If
        End With
        Return Engine
    End Function

    ''' <summary>
    ''' Calibrate always runs first, so this object's coefficients and curves change even when the
    ''' user answers No; that answer only skips saving to Calibrate.ini and the history output.
    ''' </summary>
    Public Sub DataEnergyCalibration(Prompt As Boolean, Lorbevio As cSpectrum)
        Calibrate(Lorbevio)
        If Prompt Then
            If MsgBox(Resource.msg.AskRegisterCalibrationValue, vbYesNo, "Message") = vbNo Then
                Exit Sub
            End If
        End If
        ' Writes to the section named by GetCalibrationCode, the same section GetSystemCalibrate
        ' reads.
        Dim Ini As New cIniFile(SystemPath("Calibrate.ini"), GetCalibrationCode)
        Ini("CalibrateEA", "", Nothing) = Me.CalibrateEA
        Ini("CalibrateEB", "", Nothing) = Me.CalibrateEB
        Ini("CalibrateRA", "", Nothing) = Me.CalibrateRA
        Ini("CalibrateRB", "", Nothing) = Me.CalibrateRB
        Ini("CalibrateDate", "", Nothing) = Me.CalibrateDate
        HistoryOutput("EnergyCalibration", "Date,Code,EA,EB,RA,RB", Me.CalibrateDate, GetCalibrationCode(), Me.CalibrateEA, Me.CalibrateEB, Me.CalibrateRA, Me.CalibrateRB)
    End Sub

    Public Sub DataIntensityCalibration(Prompt As Boolean)
    End Sub

    Public Function GetCalibrationCode() As String
        Return "Calibrate"
    End Function

    ''' <summary>
    ''' Reloads the saved coefficients and date, then pushes them into the engine through
    ''' BuildEngine.
    ''' </summary>
    Public Sub GetSystemCalibrate(Lorbevio As cSpectrum)
        Dim Ini As New cIniFile(SystemPath("Calibrate.ini"), GetCalibrationCode)
        Me.CalibrateEA = Ini("CalibrateEA", "", Nothing)
        Me.CalibrateEB = Ini("CalibrateEB", "", Nothing)
        Me.CalibrateRA = Ini("CalibrateRA", "", Nothing)
        Me.CalibrateRB = Ini("CalibrateRB", "", Nothing)
        Me.CalibrateDate = Ini("CalibrateDate", "", Nothing)
        Me.BuildEngine(Lorbevio)
    End Sub

#End Region

    ''' <summary>
    ''' Returns an array of AtomMax strings, none of them assigned.
    ''' </summary>
    Public Function GetCoefficient() As String()
        Dim Code(AtomMax - 1) As String

        Return Code
    End Function

    ''' <summary>
    ''' Clears counts, curves, graph range, per-shot timing and calibration so a saved recipe keeps
    ''' only the tube voltage, current, filters, measure time and Analysis.
    ''' </summary>
    Public Sub MakeRecipe() 'ファイル保存(ファイルが存在そうしたい場合、NothingではなくEmptyStringで)
        Me.Raw = Nothing
        Me.Profile = Nothing
        Me.Fitting = Nothing
        Me.Background = Nothing
        Me.Graph.GraphX1 = Nothing             '処理データグラフ表示範囲計算
        Me.Graph.GraphY1 = Nothing
        Me.Graph.GraphX2 = Nothing
        Me.Graph.GraphY2 = Nothing
        Me.Graph.LogY = Nothing              'グラフ縦軸リニア/対数表示設定
        Me.LiveTime = Nothing           'Live測定時間(sec)
        Me.RealTime = Nothing           'Real測定時間(sec)
        Me.DeadRate = Nothing           'Dead率(%)
        Me.ICR = Nothing                'Input Count Rate (入力計数率)(cps)
        Me.OCR = Nothing                'Output Count Rate (出力計数率)(cps)
        Me.CalibrateEA = Nothing        'エネルギー校正値EA(Fix)
        Me.CalibrateEB = Nothing        'エネルギー校正値EB(変数)
        Me.CalibrateRA = Nothing        '分解能校正値RA(Fix)
        Me.CalibrateRB = Nothing        '分解能校正値RB(変数)
        Me.CalibrateDate = Nothing '校正日付
    End Sub

#Region "TXT"
    ''' <summary>
    ''' Builds the tab-separated text and turns every tab into a comma.
    ''' </summary>
    Public Sub SaveCSV(Path As String)
        Dim Text As String = TABText()

        Using File As New cFile(Path, OpenMode.Output, False)
            File.Write(Text.Replace(vbTab, ","))
        End Using
    End Sub

    ''' <summary>
    ''' Writes the condition lines, a blank line, a heading row and a unit row, then one row per
    ''' Profile channel. Fitting, Background and Raw need at least Profile.Count entries, and Engine
    ''' must be set for the Energy column, as it is after Calculate or Calibrate.
    ''' </summary>
    Public Function TABText() As String
        With Me
            Dim Sen As New System.Text.StringBuilder
            Dim Line As String
            Dim Cnt As Integer
            Dim CH As Integer

            Sen.Append(TSV("Voltage", .Voltage, "kV") & vbCrLf)
            Sen.Append(TSV("Current", .Current, "mA") & vbCrLf)
            Sen.Append(TSV("Filter1", .Filter1, "") & vbCrLf)
            Sen.Append(TSV("Filter2", .Filter2, "") & vbCrLf)
            Sen.Append(TSV("MeasureTime", .MeasureTime, "sec") & vbCrLf)
            Sen.Append(TSV("LiveTime", .LiveTime, "sec") & vbCrLf)
            Sen.Append(TSV("RealTime", .RealTime, "sec") & vbCrLf)
            Sen.Append(TSV("DeadRate", .DeadRate, "%") & vbCrLf)
            Sen.Append(TSV("ICR", .ICR, "cps") & vbCrLf)
            Sen.Append(TSV("OCR", .OCR, "cps") & vbCrLf)
            Sen.Append(vbCrLf)
            Sen.Append("Energy" & vbTab & "Profile" & vbTab & "Fitting" & vbTab & "Background" & vbTab & "Raw")
            Line = "(keV)" & vbTab & "(cps/mA)" & vbTab & "(cps/mA)" & vbTab & "(cps/mA)" & vbTab & "(count)"
            ' Adds one heading per engine atom, named from AtomBase, and the same atoms give the
            ' extra row values from their LineData.
            If IsObject(.Engine) Then
                For I = 0 To .Engine.Atom.Count - 1
                    Sen.Append(vbTab & AtomBase(.Engine.Atom(I).AtomIndex).Name)
                    Line += vbTab & "(cps/mA)"
                Next I
            End If
            Sen.Append(vbCrLf)
            Sen.Append(Line & vbCrLf)
            For Cnt = 0 To .Profile.Count - 1
                Sen.Append(.Energy(Cnt) & vbTab & .Profile(Cnt) & vbTab & .Fitting(Cnt) & vbTab & .Background(Cnt) & vbTab & .Raw(Cnt))
                If IsObject(.Engine) Then
                    For CH = 0 To .Engine.Atom.Count - 1
                        Sen.Append(vbTab & .Engine.Atom(CH).LineData(Cnt))
                    Next CH
                End If
                Sen.Append(vbCrLf)
            Next Cnt
            Return Sen.ToString
        End With
    End Function

    ''' <summary>
    ''' Reads three files with one base name: legacy condition lines from the .txt, channel counts
    ''' from the given file, and calibration and timing tags from the .xml, then builds the engine.
    ''' </summary>
    Public Sub CSVLoad(Path As String, Lorbevio As cSpectrum)
        Using ReadFile As New cFile(IO.Path.ChangeExtension(Path, ".txt"), OpenMode.Input, False)
            For Each Text As String In ReadFile
                SetLegacy(Text, Me.Voltage, "管電圧", "kV")
                SetLegacy(Text, Me.Current, "管電流", "mA")
                SetLegacy(Text, Me.DeadRate, "無効率", "%")
                SetLegacy(Text, Me.Filter1, "一次フィルタ", "")
                SetLegacy(Text, Me.Filter2, "二次フィルタ", "")
            Next Text
        End Using
        ' Numbered legacy filter names become their lettered names; any other value is kept as it
        ' is.
        Select Case Filter1
            Case "primary1"
                Filter1 = "primaryA"
            Case "primary2"
                Filter1 = "primaryB"
            Case "primary3"
                Filter1 = "primaryC"
            Case "primary4"
                Filter1 = "primaryD"
        End Select
        Select Case Filter2
            Case "secondary1"
                Filter2 = "secondaryA"
            Case "secondary2"
                Filter2 = "secondaryB"
            Case "secondary3"
                Filter2 = "secondaryC"
            Case "secondary4"
                Filter2 = "secondaryD"
        End Select

        Raw.Clear()
        Using WorkFile As New cFile(Path, OpenMode.Input, False)
            WorkFile.Read()
            For Each Workline In WorkFile
                Dim EDGArray As String() = Split(Workline, ",")
                ' The channel count is the third comma-separated field; a line without it, or with
                ' text that CInt cannot convert, throws.
                Raw.Add(CInt(EDGArray(2)))
            Next Workline
        End Using

        Using XMLFile As New cFile(IO.Path.ChangeExtension(Path, ".xml"), OpenMode.Input, False)
            For Each Line In XMLFile
                Dim Text As String = Trim(Line)
                ' When a line has no ">", InStr gives 0, so Tag is empty and none of the tag
                ' checks match.
                Dim Ptr As Integer = InStr(Text, ">")

                If Not Ptr = -1 Then
                    Dim Tag As String = Left(Text, Ptr)
                    Dim Para As String = Mid(Text, Ptr + 1)
                    If Tag = "<mCalibration_B>" Then
                        ' Para still holds the closing tag, but Val stops at the first non-numeric
                        ' character, so "0.01</mCalibration_B>" gives 0.01 and EA is stored as 10.
                        CalibrateEA = Val(Para) * 1000
                    End If
                    If Tag = "<mCalibration_C>" Then
                        CalibrateEB = Val(Para) * 1000
                    End If
                    If Tag = "<sGotLiveTime>" Then
                        LiveTime = Format(Val(Para), "0.00")
                        ' The same live time fills two fields: 99.6 gives LiveTime "99.60" and
                        ' MeasureTime "100".
                        MeasureTime = Format(Val(Para), "0")
                    End If
                    If Tag = "<sGotRealTime>" Then RealTime = Format(Val(Para), "0.00")
                    ' The tag holds a fraction, so 0.05 is stored as the percentage "5.00".
                    If Tag = "<sGotDeadRate>" Then DeadRate = Format(Val(Para) * 100, "0.00")
                    If Tag = "<lGotInputCount>" Then ICR = Val(Para)
                    If Tag = "<lGotOutputCount>" Then OCR = Val(Para)
                End If
            Next Line

            Me.BuildEngine(Lorbevio)
        End Using
    End Sub

    ''' <summary>
    ''' If Text begins with the label, strips it, trims, and drops as many trailing characters as
    ''' the unit has, so "40kV" after the label becomes "40"; a value of "----" becomes empty. Lines
    ''' without the label leave Access unchanged.
    ''' </summary>
    Private Sub SetLegacy(Text As String, ByRef Access As String, Name As String, Unit As String)
        If Left(Text, Len(Name)) = Name Then
            Text = Trim(Mid(Text, Len(Name) + 1))
            Text = Left(Text, Len(Text) - Len(Unit))
            If Text = "----" Then Text = ""
            Access = Trim(Text)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Drops the derived curves and the graph range but keeps Raw, so Make or Calculate must run
    ''' before those lists are used again.
    ''' </summary>
    Public Sub MakeRawData()
        Me.Graph.GraphX1 = Nothing            'グラフ表示範囲リセット
        Me.Graph.GraphY1 = Nothing
        Me.Graph.GraphX2 = Nothing
        Me.Graph.GraphY2 = Nothing
        Profile = Nothing
        Fitting = Nothing
        Background = Nothing
    End Sub

    ''' <summary>
    ''' Returns Nothing when voltage is within 10.5 to 48 kV and current within 0 to 0.15 mA, bounds
    ''' included; otherwise it returns the range message, for example at 50 kV.
    ''' </summary>
    Public Shared Function CheckXG(Voltage As Double, Current As Double) As String 'XG管出力確認
        If 10.5 <= Voltage AndAlso 0 <= Current AndAlso Voltage <= 48 AndAlso Current <= 0.15 Then
        Else
            Return Resource.msg.ErrRangeXG & "(10.5-48kV,0.15-0mA)"
        End If
    End Function

    Public Overridable Sub CalcBuild()    '解析条件作成
    End Sub

    ''' <summary>
    ''' Passes on the analysis check result when Analysis is set; with no Analysis it reports
    ''' Nothing.
    ''' </summary>
    Public Overrides Function Check() As String
        If IsObject(Analysis) Then
            Dim Result As String = Analysis.Check()
            If IsObject(Result) Then Return Result
        End If
        Return Nothing
    End Function
End Class
