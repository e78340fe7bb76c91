''' <summary>
''' Holds a marker position in data units, and cMarker.Check converts both the marker and a query
''' point to pixels through Graph.CalcX/CalcY before comparing them, so the hit area stays the same
''' on screen at any zoom. A hit requires RangeCheck to report 0 on both axes within 4 pixels.
''' cGaussMarker keeps peak values as text, and its XmlIgnore fields are scratch state kept out of
''' XML serialization.
''' </summary>
Public Class cMarker
    Public Main As Boolean = True
    Public Mode As MarkerMode
    Public Flag As Boolean
    Public DataX As Double
    Public DataY As Double
    Public SizeX As Integer
    Public SizeY As Integer
    Public BackupX As Double
    Public BackupY As Double
    Public StartX As Double
    Public StartY As Double
    Public Data As Object
    Public Sub New(ByVal px As Double, ByVal py As Double, Optional ByVal Mode As MarkerMode = MarkerMode.Normal, Optional ByVal Data As Object = Nothing, Optional ByVal Main As Boolean = True)
        MyBase.New()
        Me.Mode = Mode
        DataX = px
        DataY = py
        BackupX = px
        BackupY = py
        Me.Data = Data
        Me.Main = Main
    End Sub
    Function Check(ByVal Canvas As cCanvas, ByVal Graph As cGraph, ByVal mx2 As Double, ByVal my2 As Double) As Boolean
        Dim x1, y1, x2, y2 As Integer, k As Integer = 4
        x1 = Graph.CalcX(Canvas, mx2) : y1 = Graph.CalcY(Canvas, my2)
        x2 = Graph.CalcX(Canvas, DataX) : y2 = Graph.CalcY(Canvas, DataY)

        Return RangeCheck(x2 - k, x1, x2 + k) = 0 And RangeCheck(y2 - k, y1, y2 + k) = 0
    End Function
End Class
Public Class cGaussMarker
    Inherits cCore
    'データ
    Public DataX As String
    Public DataY As String
    Public Memo As String
    Public Width As String '最大値位置から左右まで
    Public WidthL As String '最大値位置から左まで
    Public WidthR As String '最大値位置から右まで

    '一時情報
    <Xml.Serialization.XmlIgnore()> Public Flag As Boolean
    <Xml.Serialization.XmlIgnore()> Public SizeX As Integer
    <Xml.Serialization.XmlIgnore()> Public SizeY As Integer
    <Xml.Serialization.XmlIgnore()> Public BackupX As String
    <Xml.Serialization.XmlIgnore()> Public BackupY As String
End Class
