''' <summary>
''' Result row built from one peak. For the XRF whose name matches the peak's profile, the engine
''' supplies the channel range of the element's lines. The matching atom's fitted line and the
''' engine background are then copied channel by channel. Judge starts as Invalid, which MakeJudge
''' shows as empty text and ColorJudge as black.
''' </summary>
Public Class cResultValue
    Public Sub New()
    End Sub

    Public Sub New(Result As cPeakXRF, Lorbevio As cSpectrum)
        For Each c In Lorbevio.XRF
            ' Balance peaks carry profile XRF0 and match no XRF, so their Range stays 0 and their
            ' Fitting and Background lists stay empty.
            If Not (Result.Profile = c.Name) Then Continue For
            Profile = c.Name
            Dim engine As cXRFEngine = c.Engine
            Dim energy1 As Double
            Dim energy2 As Double
            engine.CalcRange(energy1, energy2, basEngine.Element.AtomData2(Result.Name))
            ' CInt rounds the engine's channel to the nearest integer, so both range ends are
            ' included in the loop below.
            Range1 = CInt(engine.EnergyToChannel(energy1))
            Range2 = CInt(engine.EnergyToChannel(energy2))
            Dim a As cFPAtom = Nothing
            For Each candidate As cFPAtom In engine.Atom
                If candidate.AtomIndex = mAtom.AtomData(Result.Name).Index Then
                    a = candidate
                    Exit For
                End If
            Next
            ' If the engine has no atom with this element's index, the range is kept but no
            ' channel data is copied.
            If a Is Nothing Then Continue For
            For i As Integer = Range1 To Range2
                Me.Fitting.Add(a.LineData(i))
                Me.Background.Add(engine.Background(i))
            Next
        Next

        Title = Result.Title
        ' Name takes the peak's Title, and Weight repeats Value.
        Name = Result.Title
        Value = Result.Value
        Weight = Result.Value
        Unit = Result.Unit
    End Sub

    Public Function MakeJudge() As String
        If Judge = cResultCompare.Judge.Invalid Then Return ""
        ' Any judge other than OK or Invalid is reported as NG.
        Return Basic.iif(Judge = cResultCompare.Judge.OK, "OK", "NG")
    End Function

    Public Function ColorJudge() As cColor
        ' Red is used only for judges other than OK and Invalid.
        Return Basic.iif(Judge = cResultCompare.Judge.OK Or Judge = cResultCompare.Judge.Invalid, ColorBlack, ColorRed)
    End Function

    Public Name As String
    Public Title As String
    Public Value As String
    Public Unit As String
    Public Profile As String
    Public Print As Boolean = True
    Public Weight As String
    Public Color As String
    Public Range1 As Integer
    Public Range2 As Integer
    Public Fitting As New List(Of Double)
    Public Background As New List(Of Double)
    Public Net As String
    Public BG As String
    Public Main As Boolean = True
    Public Graph As Boolean
    Public Sigma As String
    Public Judge As Integer = cResultCompare.Judge.Invalid
    Public JudgeStandard As String
End Class

'判定（cResultValue.Judge の値）
Public Class cResultCompare
    ''' <summary>
    ''' Judge is stored as an Integer, so values outside these two members fall into the NG branches
    ''' above.
    ''' </summary>
    Public Enum Judge
        OK = 0
        Invalid = 3
    End Enum
End Class
