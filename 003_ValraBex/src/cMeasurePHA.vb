' Holds PHA measurement settings as strings, plus measured points in DataX and DataY and a Graph,
' and ClearData resets these results together.
Partial Public Class cMeasurePHA
    Inherits cData

    ''' <summary>
    ''' Extension for data files.
    ''' </summary>
    Public Const Extension As String = ".MeasurePHA"
    ''' <summary>
    ''' Initialize instance
    ''' </summary>
    Public Sub New()
        ' Hands the base class a RecipePath built from a wildcard and Extension, so a pattern such
        ' as "*.MeasurePHA".
        MyBase.New(RecipePath("*" & Extension))
    End Sub

    Public PHALower As String
    Public PHAWindow As String

    Public HighVoltage As String

    Public LLStart As String
    Public LLStop As String
    Public LLStep As String

    Public Window As String
    Public FixTime As String

    Public DataX As New List(Of Double)
    Public DataY As New List(Of Double)

    Public WithEvents Graph As New cGraph
    ''' <summary>
    ''' Empties the graph, the name and both point lists in one call.
    ''' </summary>
    Public Sub ClearData()
        Graph.Clear()
        DataName = ""
        DataX.Clear()
        DataY.Clear()
    End Sub
End Class
