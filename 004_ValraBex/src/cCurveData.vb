''' <summary>
''' Holds curve data: certify entries, per-page fit and graph settings, named values and hidden
''' names. MakeSampleElement derives the Sample and Element summary strings from Certify.
''' cCurveValue and cCurvePage are plain data holders that are kept in its lists.
''' </summary>
Public Class cCurveData

        Public Number As Integer = 1

        Public Sample As String
        Public Element As String
        Public Certify As New List(Of String)

        Public Page As New List(Of cCurvePage)
        Public Value As New List(Of cCurveValue)

        Public Hide As New List(Of String)

        Public Shared Extension As String = ".curve"

        ''' <summary>
        ''' This always returns Nothing, so it never reports a problem.
        ''' </summary>
        Function Validate() As String
            Return Nothing
        End Function

        ''' <summary>
        ''' Maps each stored unit name to its display symbol, for example "Percent" to "%".
        ''' </summary>
        Function TableUnit() As Dictionary(Of String, String)
            Dim Dictionary1 As New Dictionary(Of String, String)
            Dictionary1.Add("ppm", "ppm")
            Dictionary1.Add("Percent", "%")
            Return Dictionary1
        End Function

        Sub MakeSampleElement()
            ' Each flag is indexed by atom index. Elements that appear in several entries
            ' therefore collapse into one flag.
            Dim boolElement(mAtom.AtomMax - 1) As Boolean

            Sample = ""
            For Each Certify1 As String In Certify
                ' An entry is "sample; element ranges". Only an entry with exactly two fields
                ' contributes elements. An entry with one field, or with three or more, adds only
                ' its sample name.
                Dim Value() As String = Split(Certify1, ";")
                Sample = CSV(Sample, Trim(Value(0)))

                If Value.Length = 2 Then
                    Dim Message As String = Nothing
                    Dim Range As Dictionary(Of String, String) = ToolXRF.AnalysisCertify(Message, Value(1))
                    For Each Key2 As String In Range.Keys
                        boolElement(AtomData(Key2).Index) = True
                    Next
                End If
            Next

            Element = ""
            ' Element is listed in atom-index order, not in the order of Certify, and each element
            ' appears only once.
            For Index As Integer = 0 To mAtom.AtomMax - 1
                If boolElement(Index) Then
                    Element = CSV(Element, AtomBase(Index).Name)
                End If
            Next
        End Sub

    End Class


    Public Class cCurveValue
        Public Name As String
        Public Index As Integer
        Public Element As String
        Public Value As String
    End Class

    Public Class cCurvePage
        Public Element As String
        Public Order As Integer = 1
        Public Origin As Boolean = False
        Public CurveA As String
        Public CurveB As String
        Public CurveC As String
        Public CurveR2 As String
        Public GraphX1 As Double
        Public GraphY1 As Double
        Public GraphX2 As Double
        Public GraphY2 As Double

        Public DataX As New List(Of Double)
        Public DataY As New List(Of Double)

        Public Certify As New List(Of String)

    End Class
