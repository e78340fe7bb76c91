Imports System.Math

'004 の cXRF はデータだけを持つ。003 の cXRF が持っていた処理はエンジンが受け持ち、
'Data（エンジンを作ったデータ）を読み書きする。
Partial Public Class cXRFEngine
    Public Data As cXRF

    Public Shared Function NewEngine(ByVal XRF As cXRF) As cXRFEngine
        Dim Engine As New cXRFEngine(ProgramPath(""), "")
        With Engine
            .Data = XRF
            .MaxData = 0
            For i = 0 To XRF.Raw.Count - 1
                .Raw.Add(XRF.Raw(i))
                ' Highest raw count per second of live time.
                .MaxData = Max(.MaxData, Val(XRF.Raw(i)) / Val(XRF.LiveTime))
            Next i
            .SetData()
            .SetCalibrate(Val(XRF.CalibrateEA), Val(XRF.CalibrateEB), Val(XRF.CalibrateRA), Val(XRF.CalibrateRB), Val(XRF.DeadRate))
            If isObject(XRF.Analysis) Then
                .FitElement = XRF.Analysis.Element
                .FittingE = XRF.Analysis.Fitting
            End If
        End With
        Return Engine
    End Function

    ''' <summary>
    ''' Like NewEngine, but calibration is set before Raw is filled, and MaxData and FittingE are
    ''' not set.
    ''' </summary>
    Public Function NewEngine2(ByVal Spectrum As cSpectrum) As cXRFEngine
        Dim Engine As New cXRFEngine(ProgramPath(""), "")
        With Engine
            .Data = Data
            .SetCalibrate(Val(Data.CalibrateEA), Val(Data.CalibrateEB), Val(Data.CalibrateRA), Val(Data.CalibrateRB), Val(Data.DeadRate))
            For i = 0 To Data.Raw.Count - 1
                .Raw.Add(Data.Raw(i))
            Next i
            .SetData()
            If isObject(Data.Analysis) Then .FitElement = Data.Analysis.Element
        End With
        Return Engine
    End Function

    '測定条件の写し
    Private Sub SetData()
        Voltage = Data.Voltage
        Current = Data.Current
        Filter1 = Data.Filter1
        Filter2 = Data.Filter2
        LiveTime = Data.LiveTime
        RealTime = Data.RealTime
        DeadTime = Val(Data.DeadRate)
        DeadRate = Data.DeadRate
        ICR = Data.ICR
        OCR = Data.OCR
    End Sub

    Public Sub BuildEngine(ByVal Spectrum As cSpectrum)            'エンジン生成
        SetCalibrate(Val(Data.CalibrateEA), Val(Data.CalibrateEB), Val(Data.CalibrateRA), Val(Data.CalibrateRB), Val(Data.DeadRate))
    End Sub

    Public Function CPSRate() As Double
        ' This is the product of live time and tube current. The 0.1 floor keeps a blank or zero
        ' value (Val gives 0) from dividing by zero.
        Return Max(0.1, Val(LiveTime) * Val(Current))        'cps変換時の時間、電流の積
    End Function

    ''' <summary>
    ''' Raw counts become the data's cps Profile and smoothed Background (003 cXRF.Make), and the
    ''' engine reads its parameters (Make) before StartFP and Start.
    ''' </summary>
    Public Sub Make4()
        Raw.Clear()
        Raw.AddRange(Data.Raw)
        SetData()
        With Data
            .Profile = New List(Of Double)
            .Background = New List(Of Double)
            .Graph.GraphX1 = "0"             '処理データグラフ表示範囲計算
            .Graph.GraphY1 = "0"
            .Graph.GraphX2 = .Voltage
            .Graph.GraphY2 = "0"
            For i = 0 To .Raw.Count - 1      'データ除算処理
                .Profile.Add(.Raw(i) / CPSRate())
                .Background.Add(.Raw(i) / CPSRate())
                .Graph.GraphY2 = Max(Val(.Graph.GraphY2), .Profile(i))
            Next i
            ' Only channels 60 to Count-61 are smoothed; the rest keep the Profile values.
            Dim x(.Raw.Count - 1), y(.Raw.Count - 1) As Double
            .Background.CopyTo(y)
            For j = 0 To 1
                For Cutoff = 100 To 1 Step -1
                    y.CopyTo(x, 0)
                    BGSmoothing(x, y, 60, .Raw.Count - 61, Cutoff)
                Next Cutoff
            Next j
            .Background = y.ToList
        End With
        Make()
    End Sub

#Region "Calculate"
    Public Sub Calculate(ByVal DataSPC As cDataSPC)                'Shot毎の解析処理
        Dim Element As cXRFElement = DataSPC.NewElement
        Dim Engines(0) As cXRFEngine

        Engines(0) = NewEngine(Data)
        Element.Engine = Engines
        Element.Calculate()
        ResultEngine(Engines(0))
    End Sub

    ''' <summary>
    ''' The data keeps the calculated engine, so TABText can use its calibration and atom curves.
    ''' </summary>
    Public Sub ResultEngine(ByVal Engine As cXRFEngine)
        Data.Engine_ = Engine
        With Engine
            Data.Profile = New List(Of Double)
            Data.Fitting = New List(Of Double)
            Data.Background = New List(Of Double)
            For i = 0 To .Energy.Count - 1          'データ除算処理
                Data.Profile.Add(Format(.Profile(i), "0.000"))
                Data.Fitting.Add(Format(.Fitting(i), "0.000"))
                Data.Background.Add(Format(.Background(i), "0.000"))
            Next i

            For Each FPAtom As cFPAtom In .Atom
                ReDim FPAtom.LineData(.Count - 1)
                For Ch = 0 To .Count - 1
                    FPAtom.LineData(Ch) = (FPAtom.Gauss(Ch) + FPAtom.Gauss2(Ch)) * FPAtom.Height + .Background(Ch)
                Next Ch
            Next FPAtom
        End With
    End Sub
#End Region

#Region "Calibrate"
    ''' <summary>
    ''' A separate engine calibrates; its values and curves go to the data.
    ''' </summary>
    Public Sub Calibrate(ByVal DataSPC As cDataSPC)
        Dim Element As cXRFElement = DataSPC.NewElement
        Dim Engine As cXRFEngine = NewEngine(Data)

        Engine.Calibrate(Element)

        Data.CalibrateEA = Format(Engine.CalibrateEA1, "0.000000E+00")
        Data.CalibrateEB = Format(Engine.CalibrateEB1, "0.000000E+00")
        Data.CalibrateRA = Format(Engine.CalibrateRA1, "0.000000E+00")
        Data.CalibrateRB = Format(Engine.CalibrateRB1, "0.000000E+00")
        Data.CalibrateDate = Format(Now, "")

        Data.Profile = New List(Of Double)(Engine.Profile)
        Data.Fitting = New List(Of Double)(Engine.Fitting)
        Data.Background = New List(Of Double)(Engine.Background)

        DataSPC.Build()
    End Sub

    ''' <summary>
    ''' Calibrate runs before the prompt, so the new values stay on the data even when the answer
    ''' is No. Only the ini entries and the history line are skipped.
    ''' </summary>
    Public Sub DataEnergyCalibration(ByVal Prompt As Boolean, ByVal DataSPC As cDataSPC)
        Calibrate(DataSPC)
        If Prompt Then
            If Common.MsgBox(Resource.msg.AskRegisterCalibrationValue, MsgBoxStyle.YesNo, "Message") = MsgBoxResult.No Then
                Exit Sub
            End If
        End If
        Dim Ini As New cIniFile(SystemPath("Calibrate.ini"), GetCalibrationCode)
        Ini("CalibrateEA", "", Nothing) = Data.CalibrateEA
        Ini("CalibrateEB", "", Nothing) = Data.CalibrateEB
        Ini("CalibrateRA", "", Nothing) = Data.CalibrateRA
        Ini("CalibrateRB", "", Nothing) = Data.CalibrateRB
        Ini("CalibrateDate", "", Nothing) = Data.CalibrateDate
        HistoryOutput("EnergyCalibration", "Date,Code,EA,EB,RA,RB", Data.CalibrateDate, GetCalibrationCode(), Data.CalibrateEA, Data.CalibrateEB, Data.CalibrateRA, Data.CalibrateRB)
    End Sub

    Public Function GetCalibrationCode() As String
        Return "Calibrate"
    End Function

    Public Sub GetSystemCalibrate(ByVal Spectrum As cSpectrum)
        Dim Ini As New cIniFile(SystemPath("Calibrate.ini"), GetCalibrationCode)
        Data.CalibrateEA = Ini("CalibrateEA", "", Nothing)
        Data.CalibrateEB = Ini("CalibrateEB", "", Nothing)
        Data.CalibrateRA = Ini("CalibrateRA", "", Nothing)
        Data.CalibrateRB = Ini("CalibrateRB", "", Nothing)
        Data.CalibrateDate = Ini("CalibrateDate", "", Nothing)
        BuildEngine(Spectrum)
    End Sub
#End Region

    ''' <summary>
    ''' Times and rates are summed as numbers and stored back as strings; DeadRate is not combined.
    ''' XRF.Raw must have at least as many channels as the data.
    ''' </summary>
    Public Sub AddXRF(ByVal XRF As cXRF)
        With Data
            .MeasureTime = Val(.MeasureTime) + Val(XRF.MeasureTime)
            .LiveTime = Val(.LiveTime) + Val(XRF.LiveTime)
            .RealTime = Val(.RealTime) + Val(XRF.RealTime)
            .ICR = Val(.ICR) + Val(XRF.ICR)
            .OCR = Val(.OCR) + Val(XRF.OCR)
            For i = 0 To .Raw.Count - 1
                .Raw(i) = Val(.Raw(i)) + Val(XRF.Raw(i))
            Next i
        End With
    End Sub

    Public Overridable Sub CalcBuild()    '解析条件作成
    End Sub

    ''' <summary>
    ''' Clears measurement data and calibration so only settings such as Voltage, Current, filters
    ''' and MeasureTime remain.
    ''' </summary>
    Public Sub MakeRecipe() 'ファイル保存(ファイルが存在そうしたい場合、NothingではなくEmptyStringで)
        With Data
            .Raw = Nothing
            .Profile = Nothing
            .Fitting = Nothing
            .Background = Nothing
            .Graph.GraphX1 = Nothing             '処理データグラフ表示範囲計算
            .Graph.GraphY1 = Nothing
            .Graph.GraphX2 = Nothing
            .Graph.GraphY2 = Nothing
            .Graph.LogY = Nothing              'グラフ縦軸リニア/対数表示設定
            .LiveTime = Nothing
            .RealTime = Nothing
            .DeadRate = Nothing
            .ICR = Nothing
            .OCR = Nothing
            .CalibrateEA = Nothing
            .CalibrateEB = Nothing
            .CalibrateRA = Nothing
            .CalibrateRB = Nothing
            .CalibrateDate = Nothing
        End With
    End Sub

    ''' <summary>
    ''' Profile, Fitting and Background must be recreated before Make4 or ResultEngine use them.
    ''' </summary>
    Public Sub MakeRawData()
        With Data
            .Graph.GraphX1 = Nothing            'グラフ表示範囲リセット
            .Graph.GraphY1 = Nothing
            .Graph.GraphX2 = Nothing
            .Graph.GraphY2 = Nothing
            .Profile = Nothing
            .Fitting = Nothing
            .Background = Nothing
        End With
    End Sub

#Region "TXT"
    ''' <summary>
    ''' Output is a header block, a blank line, a name row and a unit row, then one row per Profile
    ''' channel with each atom's curve beside it.
    ''' </summary>
    Public Function TABText() As String
        With Data
            Dim Sen As New System.Text.StringBuilder
            Dim Line As String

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
            For I = 0 To Atom.Count - 1
                Sen.Append(vbTab & AtomBase(Atom(I).AtomIndex).Name)
                Line += vbTab & "(cps/mA)"
            Next I
            Sen.Append(vbCrLf)
            Sen.Append(Line & vbCrLf)
            For Cnt = 0 To .Profile.Count - 1
                Sen.Append(ChannelToEnergy(Cnt) & vbTab & .Profile(Cnt) & vbTab & .Fitting(Cnt) & vbTab & .Background(Cnt) & vbTab & .Raw(Cnt))
                For CH = 0 To Atom.Count - 1
                    Sen.Append(vbTab & Atom(CH).LineData(Cnt))
                Next CH
                Sen.Append(vbCrLf)
            Next Cnt
            Return Sen.ToString
        End With
    End Function

    ''' <summary>
    ''' Reads three files sharing one base name: header values from .txt, channel counts from Path
    ''' (third comma field), and times and energy calibration from .xml. CalibrateRA and CalibrateRB
    ''' keep their previous values.
    ''' </summary>
    Public Sub CSVLoad(ByVal Path As String, ByVal Spectrum As cSpectrum)
        With Data
            Using ReadFile As New cFile(IO.Path.ChangeExtension(Path, ".txt"), OpenMode.Input, False)
                For Each Text As String In ReadFile
                    SetLegacy(Text, .Voltage, "管電圧", "kV")
                    SetLegacy(Text, .Current, "管電流", "mA")
                    SetLegacy(Text, .DeadRate, "無効率", "%")
                    SetLegacy(Text, .Filter1, "一次フィルタ", "")
                    SetLegacy(Text, .Filter2, "二次フィルタ", "")
                Next Text
            End Using
            ' Legacy filter names are mapped to the current ones; unknown names pass through.
            Select Case .Filter1
                Case "primary1" : .Filter1 = "primaryA"
                Case "primary2" : .Filter1 = "primaryB"
                Case "primary3" : .Filter1 = "primaryC"
                Case "primary4" : .Filter1 = "primaryD"
            End Select
            Select Case .Filter2
                Case "secondary1" : .Filter2 = "secondaryA"
                Case "secondary2" : .Filter2 = "secondaryB"
                Case "secondary3" : .Filter2 = "secondaryC"
                Case "secondary4" : .Filter2 = "secondaryD"
            End Select

            .Raw.Clear()
            Using WorkFile As New cFile(Path, OpenMode.Input, False)
                WorkFile.Read()
                For Each Workline As String In WorkFile
                    .Raw.Add(CInt(Split(Workline, ",")(2)))
                Next Workline
            End Using

            Using XMLFile As New cFile(IO.Path.ChangeExtension(Path, ".xml"), OpenMode.Input, False)
                For Each Text0 As String In XMLFile
                    Dim Text As String = Trim(Text0)
                    Dim Ptr As Integer = InStr(Text, ">")
                    ' Tag keeps the ">" so it compares equal to the "<...>" literals; Val stops
                    ' at the closing tag after the number.
                    Dim Tag As String = Left(Text, Ptr)
                    Dim Para As String = Mid(Text, Ptr + 1)
                    Select Case Tag
                        Case "<mCalibration_B>" : .CalibrateEA = Val(Para) * 1000
                        Case "<mCalibration_C>" : .CalibrateEB = Val(Para) * 1000
                        Case "<sGotLiveTime>"
                            .LiveTime = Format(Val(Para), "0.00")
                            .MeasureTime = Format(Val(Para), "0")
                        Case "<sGotRealTime>" : .RealTime = Format(Val(Para), "0.00")
                        Case "<sGotDeadRate>" : .DeadRate = Format(Val(Para) * 100, "0.00")
                        Case "<lGotInputCount>" : .ICR = Val(Para)
                        Case "<lGotOutputCount>" : .OCR = Val(Para)
                    End Select
                Next Text0
            End Using
        End With
        BuildEngine(Spectrum)
    End Sub

    ''' <summary>
    ''' Access changes only when Text starts with Name. The unit is removed by length without
    ''' checking it, and "----" marks a missing value.
    ''' </summary>
    Private Sub SetLegacy(ByVal Text As String, ByRef Access As String, ByVal Name As String, ByVal Unit As String)
        If Left(Text, Len(Name)) = Name Then
            Text = Trim(Mid(Text, Len(Name) + 1))
            Text = Left(Text, Len(Text) - Len(Unit))
            If Text = "----" Then Text = ""
            Access = Trim(Text)
        End If
    End Sub
#End Region
End Class
