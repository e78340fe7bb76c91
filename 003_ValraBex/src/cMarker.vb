''' <summary>
''' Holds a point marker in data coordinates and tests whether a probe point lies within a few
''' pixels of it on screen. cLabelMarker keeps a label marker's texts and positions as strings and
''' writes them as CSV rows, with a header written once by SaveCSVTitle before each SaveCSVItem.
''' </summary>
Public Class cMarker
    Public Main As Boolean = True   '初期値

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


    Public Data As Object           'ユーザーが好きに設定する。

    ''' <summary>
    ''' Backup starts equal to the position, so it keeps the creation point. StartX and StartY are
    ''' not set here.
    ''' </summary>
    Public Sub New(ByVal px As Double, ByVal py As Double, Optional ByVal Mode As MarkerMode = MarkerMode.Normal, Optional ByVal Data As Object = Nothing, Optional ByVal Main As Boolean = True)
        Me.Mode = Mode
        Me.DataX = px
        Me.DataY = py
        Me.BackupX = px
        Me.BackupY = py
        Me.Data = Data
        Me.Main = Main
    End Sub


    Public Function Check(ByVal Canvas As cCanvas, ByVal Graph As cGraph, ByVal mx2 As Double, ByVal my2 As Double) As Boolean
        Dim x1 As Integer
        Dim y1 As Integer
        Dim x2 As Integer
        Dim y2 As Integer
        ' Hit tolerance in pixels, applied to each axis separately.
        Dim RANGE As Integer = 4

        ' The probe and the marker are both converted to canvas pixels through the same graph, so
        ' the tolerance does not depend on the data scale.
        x2 = Graph.CalcX(Canvas, mx2)
        y2 = Graph.CalcY(Canvas, my2)

        x1 = Graph.CalcX(Canvas, DataX)
        y1 = Graph.CalcY(Canvas, DataY)

        ' A hit needs RangeCheck to return 0 on both axes. For a marker at pixel x 100, the bounds
        ' passed are 96 and 104. And evaluates both sides.
        Return (RangeCheck(x1 - RANGE, x2, x1 + RANGE) = 0) And _
               (RangeCheck(y1 - RANGE, y2, y1 + RANGE) = 0)

    End Function


End Class

Public Class cLabelMarker
    Inherits cCore

    Public DataX As String
    Public DataY As String

    Public Title As String
    Public Value As String
    Public Memo As String
    Public BaseX As String
    Public BaseY As String
    Public DiffX As String
    Public DiffY As String
    Public Width As String
    Public WidthL As String
    Public WidthR As String
    Public Integral As String
    Public Ratio As String

    Public Shared Sub SaveCSVTitle(ByVal File As cFile)
        ' The header starts with a Marker column followed by the five field names.
        File.Write("Marker," & CSV("Title", "Value", "Memo", "DataX", "DataY"))
    End Sub

    Public Sub SaveCSVItem(ByVal File As cFile)
        ' The leading comma leaves the Marker column empty, so the five values line up under the
        ' header. Values are joined exactly as given.
        File.Write("," & Title & "," & Value & "," & Memo & "," & DataX & "," & DataY)
    End Sub

    ''' <summary>
    ''' The fields below are left out when the object is serialized to XML, so only the texts and
    ''' positions above are stored.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()>
    Public Flag As Boolean
    <System.Xml.Serialization.XmlIgnore()>
    Public SizeX As Integer
    <System.Xml.Serialization.XmlIgnore()>
    Public SizeY As Integer
    <System.Xml.Serialization.XmlIgnore()>
    Public BackupX As String
    <System.Xml.Serialization.XmlIgnore()>
    Public BackupY As String

End Class
