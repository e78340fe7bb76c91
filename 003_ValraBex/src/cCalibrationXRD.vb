' Holds XRD calibration settings as text, plus measured X/Y points and a graph, and can reset the
' measured state.
Partial Public Class cCalibrationXRD
    Inherits cData

    Public Angle1 As String
    Public Angle2 As String
    Public Range As String
    Public [Step] As String
    Public Speed As String
    Public RoughStart As String
    Public RoughStop As String
    Public RoughSpeed As String
    Public Voltage As String
    Public Current As String
    Public DataX As New List(Of Double)
    Public DataY As New List(Of Double)

    Public WithEvents Graph As New cGraph

    Public Const Extension As String = ".CalibrationXRD"

    Public Sub New()
        ' The base class receives the recipe path for a wildcard pattern built on this class's
        ' extension.
        MyBase.New(RecipePath("*.CalibrationXRD"))
    End Sub

    ''' <summary>
    ''' Only the graph, name and point lists are reset, while settings such as Angle1 or Voltage
    ''' keep their values.
    ''' </summary>
    Public Sub ClearData()
        Graph.Clear()
        DataName = ""
        DataX.Clear()
        DataY.Clear()
    End Sub
End Class
