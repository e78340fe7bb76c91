' One XRF measurement. It holds raw counts and the derived profile, fitting and background lists,
' acquisition conditions, and calibration strings. The engine is created on first request and
' cached in Engine_, which is excluded from XML. Check delegates to the analysis recipe only when
' one is attached.
Imports System.Xml.Serialization

Public Class cXRF : Inherits cData
    Public Overrides Sub Check()
        If isObject(Analysis) Then Analysis.Check()
    End Sub

    Function Engine() As cXRFEngine
        ' The cache is filled once, so every later call returns the same engine.
        If isNothing(Engine_) Then
            Engine_ = cXRFEngine.NewEngine(Me)
        End If
        Return Engine_
    End Function

    Public WithEvents Graph As cGraph

    Public Sub New()
        MyBase.New(Common.RecipePath("*" + Extension))
        ' A new graph is created with each instance, so Graph is never Nothing after construction.
        Me.Graph = New cGraph
    End Sub

    Public Function ChannelToEnergy(Channel As Double) As Double
        ' Val treats empty calibration strings as 0. With EA 10 and EB 0, channel 100 gives
        ' (100*10+0)/1000 = 1.
        Return (Channel * Val(CalibrateEA) + Val(CalibrateEB)) / 1000
    End Function

    <XmlIgnore>
    Public Engine_ As cXRFEngine

    Public Name As String
    Public Energy As New List(Of Double)
    Public Raw As New List(Of Integer)
    Public Profile As New List(Of Double)
    Public Fitting As New List(Of Double)
    Public Background As New List(Of Double)

    Public Voltage As String 'kV
    Public Current As String 'mA
    Public Filter1 As String
    Public Filter2 As String

    Public MeasureTime As String 'sec
    Public LiveTime As String 'sec
    Public RealTime As String 'sec
    Public DeadRate As String '%
    Public DeadRate5 As String
    Public ICR As String
    Public OCR As String

    Public CalibrateEA As String
    Public CalibrateEB As String
    Public CalibrateRA As String
    Public CalibrateRB As String
    Public CalibrateDate As String

    Public Peak As New List(Of cPeakXRF)
    Public Analysis As cAnalysisXRF

    Public Shared Extension As String = ".XRF"
End Class
