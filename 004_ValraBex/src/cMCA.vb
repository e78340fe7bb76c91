''' <summary>
''' Holds one measurement: the counts in Data plus timing and rate figures. The constructor sets
''' only MeasureTime. DateTime takes the creation time and Status starts as Boolean3.True.
''' </summary>
Public Class cMCA

    Public MeasureTime As Double
    Public LiveTime As Double
    Public RealTime As Double
    Public DeadRate As Double
    Public ICR As Double
    Public OCR As Double

    Public Data As Integer()
    Public Status As Boolean3 = Boolean3.True

    Public DateTime As Date = Now
    Public Quick As Boolean

    Public Recipe As String
    Public Index As Integer

    Sub New(ByVal Time As Double)
        MeasureTime = Time
    End Sub

End Class
