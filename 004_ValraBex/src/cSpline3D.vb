''' <summary>
''' Stacks 2D splines, each tagged with a DataZ, into a surface. Build sorts them by ascending
''' DataZ, builds each, then the base class. Item relies on that order. It takes the first spline
''' with DataZ &gt;= dz and its predecessor, and passes their DataZ values and their values at dx to
''' CalcLine. With z 1, 3, 5 and dz 4, it uses 3 and 5. Outside the range, both sides are the end
''' spline.
''' </summary>
Public Class cSpline3D
    Inherits cCore
    Public Data As New List(Of cSpline)
    Public Sub Add(DataX As List(Of Double), DataY As List(Of Double), DataZ As Double)
        Data.Add(New cSpline(DataX, DataY, DataZ))
    End Sub
    Public Overrides Sub Build()
        'Sortieren
        Dim index As Integer
        Dim min As Double
        For x = 0 To Data.Count - 1
            min = Data(x).DataZ
            index = x
            For i = x + 1 To Data.Count - 1
                If Val(Data(i).DataZ) < min Then min = Data(i).DataZ : index = i
            Next
            Swap(Data(index), Data(x))
        Next

        For Each it In Data
            it.Build()
        Next
        MyBase.Build()
    End Sub
    <Xml.Serialization.XmlIgnore()>
    Default Public ReadOnly Property Item(dx As Double, dz As Double) As Double
        Get
            Dim last As cSpline = Data(0)
            Dim cur As cSpline = Data(0)
            For Each it In Data
                last = cur
                cur = it
                If it.DataZ >= dz Then GoTo Found
            Next
            last = cur
Found:
            Return CalcLine(last.DataZ, last.Item(dx), cur.DataZ, cur.Item(dx), dz)
        End Get
    End Property
End Class
