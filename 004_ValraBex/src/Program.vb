' cXRD holds one diffraction pattern: a list of angles with parallel intensity stages, its
' measurement, analysis and identification recipes, and the peaks found. Check cascades to
' whichever recipes are present. Engine creates its cEngineXRD on the first call and reuses it
' afterwards. CalcAngle rebuilds the angle axis.
Imports ValraBex.Basic

Public Class cXRD : Inherits cData
    Public Name As String
    Public Angle As List(Of Double) = New List(Of Double)
    Public Raw As List(Of Double) = New List(Of Double)
        Public Smoothing As List(Of Double) = New List(Of Double)
    Public Background As List(Of Double) = New List(Of Double)
    Public Profile As List(Of Double) = New List(Of Double)
    Public Measure As List(Of cMeasureXRD) = New List(Of cMeasureXRD)
    Public Analysis As cAnalysisXRD
    Public Identify As cIdentifyXRD
    Public WithEvents Graph As New cGraph
    Public Peak As List(Of cPeakXRD) = New List(Of cPeakXRD)
    Public BaseAngle As List(Of Double) = New List(Of Double)
    Public Overrides Sub Check()
        For Each x In Measure : x.Check() : Next
        If isObject(Analysis) Then Analysis.Check()
        If isObject(Identify) Then Identify.Check()
    End Sub
    <Xml.Serialization.XmlIgnore()> Public Engine_ As cEngineXRD
    Public Function Engine() As cEngineXRD
        If isNothing(Engine_) Then Engine_ = New cEngineXRD(Me)
        Return Engine_
    End Function
    Public Shared Extension As String = ".xrd"
    ''' <summary>
    ''' Copies BaseAngle when it has entries; otherwise it derives channels from the first
    ''' measurement only, so Measure must be non-empty. For example, 10 to 20 in steps of 0.02 gives
    ''' floor(500) + 1 = 501 angles. With an analysis recipe, each angle x becomes a·x² + b·x + c,
    ''' with b of 0 treated as 1, so blank coefficients leave the angles unchanged.
    ''' </summary>
    Public Sub CalcAngle()
        Dim me_ = Me
        me_.Angle.Clear()
        If me_.BaseAngle.Count <> 0 Then
            For Each x In me_.BaseAngle : me_.Angle.Add(x) : Next
        Else
            Dim msStart, msStop, msStep As Double
            msStart = me_.Measure(0).Start
            msStop = me_.Measure(0).Stop
            msStep = me_.Measure(0).Step
            Dim msCount = CInt(Math.Floor((msStop - msStart) / msStep) + 1)
            For ch = 0 To msCount - 1
                me_.Angle.Add(spc.Theta2XRD.ValueToText(ch * msStep + msStart))
            Next
        End If
        If isObject(Analysis) Then
            Dim a = Val(Analysis.CurveA)
            Dim b = Val(Analysis.CurveB)
            Dim c = Val(Analysis.CurveC)
            If b = 0 Then b = 1
            For i = 0 To me_.Angle.Count - 1
                Dim x = me_.Angle(i)
                me_.Angle(i) = spc.Theta2XRD.ValueToText((x * x * a) + (x * b) + c)
            Next
        End If
        me_ = Nothing
    End Sub
End Class
