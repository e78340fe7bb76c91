''' <summary>
''' Recipe objects for XRD, with every value held as text. Measurement conditions (angle range, tube
''' settings, slits, the PHA fields inherited from cRecipePHA, and optional sub-ranges) sit beside
''' an analysis form and a table of HKL and 2θ rows used for identification. Text becomes numbers
''' through CDbl only in Count and Angle, so Start, Stop and Step must parse before either is
''' called. MakeItem fills blank fields from another measurement, and Check normalizes ranges after
''' the base checks.
''' </summary>
Public Class cMeasureXRD : Inherits cRecipePHA
    Public ThetaS As String
    Public Start As String '開始角
    Public [Stop] As String '終了角
    Public [Step] As String 'ステップ角
    Public Voltage As String 'kV
    Public Current As String 'mA
    Public Move As MoveModeXRDEnum
    Public Speed As String ' deg/sec
    Public Machine As String
    Public DSlit As String
    Public SSlit As String
    Public RSlit As String
    Public PoleA As String
    Public PoleB As String
    Public Item As List(Of cMeasureItemXRD) = New List(Of cMeasureItemXRD)
    <Xml.Serialization.XmlIgnore()> Public Rotate As String
    ''' <summary>
    ''' Fills only gaps: a field for which isNothing is true takes Item's value, so values already
    ''' set here are kept. Move is replaced only while it equals the enum's zero value. Machine, the
    ''' slits, the poles and the sub-range list are never copied.
    ''' </summary>
    Public Sub MakeItem(ByVal Item As cMeasureXRD)
        With Item
            If isNothing(ThetaS) Then ThetaS = .ThetaS
            If isNothing(Start) Then Start = .Start
            If isNothing([Stop]) Then [Stop] = .[Stop]
            If isNothing([Step]) Then [Step] = .Step
            If isNothing(Voltage) Then Voltage = .Voltage
            If isNothing(Current) Then Current = .Current
            If isNothing(HighVoltage) Then HighVoltage = .HighVoltage
            If isNothing(PHALower) Then PHALower = .PHALower
            If isNothing(PHAWindow) Then PHAWindow = .PHAWindow
            If isNothing(FixTime) Then FixTime = .FixTime
            If isNothing(FixCount) Then FixCount = .FixCount
            If Move = Nothing Then Move = .Move
            If isNothing(Speed) Then Speed = .Speed
            If isNothing(Rotate) Then Rotate = .Rotate
        End With
    End Sub
    ''' <summary>
    ''' The base checks run first. Then the main range and each sub-range go through ArrangeRange;
    ''' sub-ranges use this recipe's Step because items have none of their own.
    ''' </summary>
    Public Overrides Sub Check()
        MyBase.Check()
        ArrangeRange(Start, [Stop], [Step], spc.AngleXRD)
        For Each x In Item
            ArrangeRange(x.Start, x.Stop, [Step], spc.AngleXRD)
        Next
    End Sub
    ''' <summary>
    ''' Counts channels including both ends. For example, Start 10, Stop 20 and Step 0.02 give 500 +
    ''' 1 = 501. The Double is converted to Integer on return, so an inexact division is rounded,
    ''' not truncated.
    ''' </summary>
    Public Function Count() As Integer
        Return (CDbl([Stop]) - CDbl(Start)) / CDbl([Step]) + 1
    End Function
    ''' <summary>
    ''' Inverse of Count: channel ch maps to Start + ch × Step. With Start 10 and Step 0.02, ch 5
    ''' gives 10.1, formatted through spc.AngleXRD.
    ''' </summary>
    Public Function Angle(ByVal ch As Integer) As String
        Return spc.AngleXRD.TextFormat(ch * CDbl([Step]) + CDbl(Start))
    End Function
    Public Shared Sub SaveCSVTitle(ByVal File As cFile)
        File.Write("Measure,Start,Stop,Step,ThetaS,Voltage,Current,HV,LL,WW,FT,FC,DS,SS,RS")
    End Sub
    Public Sub SaveCSVItem(ByVal File As cFile)
        ' The leading comma leaves the Measure column for the caller's label. The rest follows
        ' SaveCSVTitle's order, with FixTime and FixCount under FT and FC.
        File.Write("," & CSV(Start, [Stop], [Step], ThetaS, Voltage, [Current], HighVoltage, PHALower, PHAWindow, FixTime, FixCount, DSlit, SSlit, RSlit))
    End Sub
End Class
'------------------------------------------------------------------------------------------------
Public Class cMeasureItemXRD : Inherits cCore
    Public Start As String '開始角
    Public [Stop] As String '終了角
End Class

Public Class cAnalysisXRD : Inherits cRecipe
    Public SMPoint As String
    Public SMNumber As String
    Public BGPoint As String
    Public BGNumber As String
    <Xml.Serialization.XmlIgnore()> Public BGType As String
    <Xml.Serialization.XmlIgnore()> Public BGLine As String
    <Xml.Serialization.XmlIgnore()> Public BGParam As String
    Public Ka2Width As String
    Public Ka2Ratio As String
    Public AutoMarkerLevel As String
    Public CurveA As String
    Public CurveB As String
    Public CurveC As String
    ''' <summary>
    ''' The background fields are not serialized, so every new instance, including one the XML
    ''' serializer creates, gets these defaults.
    ''' </summary>
    Public Sub New()
        MyBase.New(RecipePath("*" & Extension))
        BGType = "0"
        BGLine = "0"
        BGParam = "5,10,15,20,25,30"
    End Sub
    ''' <summary>
    ''' Two rows of half-width columns hold SMPoint/SMNumber beside BGPoint/BGNumber, and Ka2Ratio
    ''' beside AutoMarkerLevel and Ka2Width; then come three one-third panels for the curve
    ''' coefficients.
    ''' </summary>
    Public Overrides Function DataFrame() As cFrame
        Dim frame As New cFrame(Me, "AnalysisPageXRD", "解析条件")
        With frame
            With .FrameX()
                With .FrameY(, 0.5)
                    .Item(Me, spc.SMPoint, , True)
                    .Item(Me, spc.SMNumber, , True)
                End With
                With .FrameY(, 0.5)
                    .Item(Me, spc.BGPoint, , True)
                    .Item(Me, spc.BGNumber, , True)
                End With
            End With
            With .FrameX()
                With .FrameY(, 0.5)
                    .Item(Me, spc.Ka2Ratio, , True)
                End With
                With .FrameY(, 0.5)
                    .Item(Me, spc.AutoMarkerLevel, , True)
                    .Item(Me, spc.Ka2Width, , True)
                End With
            End With
            With .Block(0)
                With .Panel(0.33)
                    .Item(Me, spc.CurveAXRD, , True)
                End With
                With .Panel(0.33)
                    .Item(Me, spc.CurveBXRD, , True)
                End With
                With .Panel(0.33)
                    .Item(Me, spc.CurveCXRD, , True)
                End With
            End With
        End With
        Return frame
    End Function
    Public Shared Extension As String = ".AnalysisXRD"
End Class
Public Class cIdentifyXRD : Inherits cRecipe
    Public List As List(Of cIdentifyItemXRD)
    Public Sub New()
        MyBase.New(RecipePath("*" & Extension))
        List = New List(Of cIdentifyItemXRD)
    End Sub
    Public Overrides Function DataFrame() As cFrame
        Dim frame As New cFrame(Me, "IdentifyPageXRD", "同定条件")
        With frame
            With .List3(List, GetType(cIdentifyItemXRD), Me)
                .Item3(spc.HKL)
                .Item3(spc.Theta2XRD)
            End With
        End With
        Return frame
    End Function
    Public Shared Extension As String = ".IdentifyXRD"
End Class
Public Class cIdentifyItemXRD : Inherits cData
    Public HKL As String
    Public Theta2 As String
    Public Sub New()
        MyBase.New(Nothing)
    End Sub
End Class
