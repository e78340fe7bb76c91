Imports System.Math

Partial Public Class cXRFEngine
    Public Sub New(ByVal Path As String, ByVal Parameter As String)
        MyBase.New(Path, "FP", Parameter)
        ConstLog2 = Log(2)
        ConstSqrt2 = Sqrt(2)
        ConstSqrtPI = Sqrt(PI)
        Atom = New List(Of cFPAtom)
        Energy = New List(Of Double)
        Raw = New List(Of Integer)
        Profile = New List(Of Double)
        Fitting = New List(Of Double)
        Background = New List(Of Double)
        FilterList1 = New List(Of cFilter)
        FilterList2 = New List(Of cFilter)
        ReDim EdgeCorrect(3)
    End Sub
End Class
