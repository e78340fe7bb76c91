' Holds one XRD measurement's settings as strings for XML serialization, with Rotate excluded.
' MakeItem fills unset values from another instance, and CheckMeasure sends the voltage, current
' and both scan ends to a progress object. Count and Angle derive the scan points from Start, Stop
' and Step. The CSV methods write a header row and a matching value row.
Imports System.Xml.Serialization

Public Class cMeasureXRD
    Inherits cData

#Region "Member"
    Public ThetaS As String
    Public Start As String
    Public [Stop] As String
    Public [Step] As String

    Public Voltage As String
    Public Current As String
    Public HighVoltage As String
    Public PHALower As String
    Public PHAWindow As String

    Public FixTime As String
    Public FixCount As String

    Public Move As MoveModeXRDEnum
    Public Speed As String

    Public Machine As String
    <XmlIgnore()> Public Rotate As String

    Public Target As String

    Public DSlit As String
    Public SSlit As String
    Public RSlit As String
#End Region

#Region "Initialize"
    Public Sub New()
        MyBase.New()
        ' Target starts from the system setting instead of being empty.
        Target = Basic.GetSystemValue("Machine.XRD.Target", "")
    End Sub
#End Region
    'end region

#Region "Method"
    Public Sub MakeItem(ByVal Item As cMeasureXRD)
        With Item
            ' Only members that are still Nothing take the other item's value; Machine, Target and
            ' the slit widths are never copied.
            If IsNothing(ThetaS) Then ThetaS = .ThetaS

            If IsNothing(Start) Then Start = .Start
            If IsNothing([Stop]) Then [Stop] = .Stop

            If IsNothing([Step]) Then [Step] = .Step

            If IsNothing(Voltage) Then Voltage = .Voltage
            If IsNothing(Current) Then Current = .Current
            If IsNothing(HighVoltage) Then HighVoltage = .HighVoltage
            If IsNothing(PHALower) Then PHALower = .PHALower
            If IsNothing(PHAWindow) Then PHAWindow = .PHAWindow

            If IsNothing(FixTime) Then FixTime = .FixTime
            If IsNothing(FixCount) Then FixCount = .FixCount

            ' For an enum, comparing with Nothing tests the zero value, so a Move already set to
            ' that value is also replaced.
            If Move = Nothing Then Move = .Move
            If IsNothing(Speed) Then Speed = .Speed
            If IsNothing(Rotate) Then Rotate = .Rotate
        End With
    End Sub

    Public Sub CheckMeasure(ByVal Progress As cProgressXRD)
        With Progress
            .CheckXG(Voltage, Current, -1)
            .MoveGonio(Start, ThetaS, Nothing, True)
            .MoveGonio([Stop], ThetaS, Nothing, True)
        End With
    End Sub
#End Region

#Region "Function"
    ''マルチメジャー計算
    Public Function Count() As Integer
        ' The strings convert implicitly to numbers: Start 10, Stop 80 and Step 0.02 give 70/0.02
        ' + 1 = 3501 points.
        Return (([Stop] - Start) / [Step] + 1)
    End Function

    Public Function Angle(ByVal ch As Integer) As String
        Return mSpectrum.spc.AngleXRD.TextFormat(ch * [Step] + Start)
    End Function
#End Region

#Region "Shared"
    Public Shared Sub SaveCSVTitle(ByVal File As cFile)
        File.Write("Measure,Start,Stop,Step,ThetaS,Voltage,Current,HV,LL,WW,FT,FC,Target,DS,SS,RS")
    End Sub

    Public Sub SaveCSVItem(ByVal File As cFile)
        ' Values follow the header order after its first column, and the leading comma places them
        ' after the Measure cell.
        File.Write("," + Basic.CSV(Start, [Stop], [Step], ThetaS, Voltage, Current, HighVoltage, PHALower, PHAWindow, FixTime, FixCount, Target, DSlit, SSlit, RSlit))
    End Sub
#End Region

End Class
