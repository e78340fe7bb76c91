' Fields shared by this partial class's parts: element and marker data, string tables, a thread
' and engines.
Imports System.Threading

Partial Public Class cXRFElement
    Inherits cParameter3

    Public Correct As String
    Public Element() As cElement
    Public Marker As List(Of cElementMarker)
    Public HC As Double
    Public AtomTable(,) As String
    ''' <summary>
    ''' Private, so only this class's own code reaches the four line tables.
    ''' </summary>
    Private KLineTable(,) As String
    Private L1LineTable(,) As String
    Private L2LineTable(,) As String
    Private L3LineTable(,) As String

    Public Thread As Thread
    Public Engine() As cXRFEngine
End Class
