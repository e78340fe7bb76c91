''' <summary>
''' Holds one measurement: the MeasureTime given to the constructor, live and real times, rate
''' values, an integer Data array, a Status defaulting to True and a creation timestamp.
''' </summary>
Public Class cMCA
    Public MeasureTime As Double
    Public LiveTime As Double
    Public RealTime As Double
    Public DeadRate As Double
    Public ICR As Double
    Public OCR As Double
    Public Data() As Integer
    Public Status As Boolean3 = Boolean3.True
    Public DateTime As DateTime = Now
    Public Quick As Boolean
    Public Recipe As String
    Public Index As Integer

    Sub New(Time As Double)
        MeasureTime = Time
    End Sub
End Class
