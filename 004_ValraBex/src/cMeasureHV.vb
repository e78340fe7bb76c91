''' <summary>
''' Holds one measurement's string settings (start, stop and step values among them), two point
''' lists and a graph; the recipe file pattern uses the .MeasureHV extension, and DataFrame returns
''' a cMeasureHVFrame bound to this object.
''' </summary>
Public Class cMeasureHV : Inherits cData
    Public Sample As String
    Public Comment As String
    Public HighVoltage As String
    Public HVStart As String
    Public HVStop As String
    Public HVStep As String
    Public PHALower As String
    Public PHAWindow As String
    Public FixTime As String
    Public Theta2 As String
    Public Voltage As String
    Public Current As String
    Public DataX As New List(Of Double)
    Public DataY As New List(Of Double)
    Public WithEvents Graph As New cGraph()

    Public Const Extension = ".MeasureHV"
    Sub New()
        MyBase.New(Common.RecipePath("*" & Extension))
    End Sub
    ''' <summary>
    ''' Empties the graph, name and both point lists, then calls Update so the cleared state is
    ''' shown.
    ''' </summary>
    Sub ClearData()
        Graph.Clear()
        DataName = ""
        DataX.Clear()
        DataY.Clear()
        Update()
    End Sub
    Public Overrides Function DataFrame() As cFrame
        Return New cMeasureHVFrame(Me)
    End Function
End Class
