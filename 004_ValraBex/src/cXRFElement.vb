Imports System.Threading
Imports System.Math

Partial Public Class cXRFElement
    Inherits cParameter3
    Public Correct As String
    ' TABLA CON LAS COMPOSICIONES DIFERENTES( multicomposiciones)
    Public Element() As cElement
    Public Marker As List(Of cElementMarker)
    ''' <summary>
    ''' Physical constant; it stays zero until assigned, since it has no initializer.
    ''' </summary>
    Public HC As Double
    Public AtomTable(,) As String
    Dim KLineTable(,) As String
    Dim L1LineTable(,) As String
    Dim L2LineTable(,) As String
    Dim L3LineTable(,) As String
    ''' <summary>
    ''' Object cells, unlike the String line tables, so entries may hold mixed types.
    ''' </summary>
    Dim AbsorptionBaseTable(,) As Object
    Public Thread As Thread
    ' NECESITO UN MOTOR POR CADA COMPOSICIÓN (MULTICOMPOSICIÓN)
    Public Engine() As cXRFEngine
End Class
