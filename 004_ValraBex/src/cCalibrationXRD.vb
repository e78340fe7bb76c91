' Holds the settings, measured X/Y points and graph for an XRD calibration recipe as string
' fields, with its base built from a recipe path pattern on this file extension and its editing
' frame supplied by DataFrame.
Option Explicit On
Option Strict On

Imports ValraBex.basCommon
Imports ValraBex.basMath
Imports ValraBex.basConvert

Public Class cCalibrationXRD
    Inherits cData


    Public Center As String
    Public Range As String
    Public [Step], Speed As String

    Public RoughStart, RoughStop As String
    Public RoughSpeed As String

    Public FixTime As String

    Public Voltage As String
    Public Current As String

    Public DataX, DataY As List(Of Double)

    Public WithEvents Graph As cGraph

    Public Const Extension = ".CalibrationXRD"


    Sub New()
        MyBase.New(Common.RecipePath("*" & Extension))


        DataX = New List(Of Double)
        DataY = New List(Of Double)

        Graph = New cGraph
    End Sub

    ''' <summary>
    ''' Empties the graph, the data name and both point lists together, so the plotted curve and the
    ''' stored data never disagree.
    ''' </summary>
    Sub ClearData()
        Graph.Clear()

        DataName = ""

        DataX.Clear()
        DataY.Clear()
    End Sub

    Public Overrides Function DataFrame() As cFrame
        Return New cCalibrationXRDFrame(Me)
    End Function
End Class
