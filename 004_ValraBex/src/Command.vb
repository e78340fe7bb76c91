''' <summary>
''' iCommand pairs a command code with an optional measurement request, keeping it in whichever of
''' the two typed fields it casts to; anything else, or Nothing, leaves both Nothing. iResult
''' carries a result code, texts and per-kind results; its string constructor sets Result to -1.
''' </summary>
Public Class iCommand

    Public Command As Integer
    Public MeasureXRF As iMeasureXRF
    Public MeasureXRD As iMeasureXRD

    Public Sub New()

    End Sub

    Public Sub New(ByVal Command As iCommandEnum, Optional ByVal MeasureJALRATO As iMeasureSPC = Nothing)

        Me.Command = Command
        MeasureXRF = TryCast(MeasureJALRATO, iMeasureXRF)
        MeasureXRD = TryCast(MeasureJALRATO, iMeasureXRD)

    End Sub

End Class

Public Class iResult
    Public Result As Integer
    Public Message As String
    Public Status As String
    Public ResultXRF As iResultXRF
    Public ResultXRD As iResultXRD
    Public Sub New()

    End Sub

    Public Sub New(ByVal Result As Integer)
        Me.Result = Result
    End Sub

    Public Sub New(ByVal Text As String)
        Result = -1
        Message = Text

    End Sub
End Class
