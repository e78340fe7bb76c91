''' <summary>
''' Parses a certified composition string such as "Fe, Cr18, Ni8.5" into a table that maps each
''' element symbol to its value. At most one element may be given without a value, and that element
''' receives the remainder to 100. AnalysisCertify splits the text on commas, checks each entry and
''' passes every value to MakeStyle3, which keeps the decimal pattern of the most precise value.
''' </summary>
Public Module ToolXRF

    Public Function AnalysisCertify(ByRef err As String, ByVal Text As String) As Dictionary(Of String, String)
        Dim List As New Dictionary(Of String, String)
        Text = Trim(Text)
        If Text <> "" Then
            Dim BaseElement As String = Nothing
            Dim MasterValue As Double = 0
            Dim style3 As String = Nothing
            For Each ar As String In Split(Text, ",")
                ar = Trim(ar)
                Dim Element, Value As String
                ' A digit in the second position means a one-letter symbol, so "C0.5" gives C and
                ' 0.5. Otherwise the first two characters are the symbol, so "Fe" gives Fe with no
                ' value and "Cr18" gives Cr and 18.
                If IsNumeric(Mid(ar, 2, 1)) Then
                    Element = Left(ar, 1)
                    Value = Mid(ar, 2)
                Else
                    Element = Left(ar, 2)
                    Value = Mid(ar, 3)
                End If
                Element = Trim(Element) : Value = Trim(Value)
                If Not mAtom.isAtomName(Element) Then
                    err = Resource.msg.errAnalysisCertify_NotElementName
                    GoTo lblErr
                End If
                If List.ContainsKey(Element) Then
                    err = Resource.msg.errAnalysisCertify_DoubleElement
                    GoTo lblErr
                End If
                If Value = "" Then
                    If BaseElement <> "" Then
                        err = Resource.msg.errAnalysisCertify_DoubleBaseElement
                        GoTo lblErr
                    End If
                    BaseElement = Element
                Else
                    List.Add(Element, Value)
                    MasterValue += Val(Value)
                    style3 = MakeStyle3(style3, Value)
                End If
            Next
            If BaseElement <> "" Then
                ' For "Fe, Cr18, Ni8.5" the sum is 26.5, so Fe is added last with 73.5, but only
                ' when RangeCheck returns 0 for that remainder between 0 and 100.
                If RangeCheck(0, 100 - MasterValue, 100) = 0 Then
                    List.Add(BaseElement, CStr(100 - MasterValue))
                Else
                    err = Resource.msg.errAnalysisCertify_BaseValueRangeOut
                    GoTo lblErr
                End If
            End If
        End If
        Return List
' Every error path appends the input in parentheses to err and returns an empty table, dropping
' entries already parsed.
lblErr:
        err &= "(" & Text & ")"
        Return New Dictionary(Of String, String)
    End Function

    Public Function MakeStyle3(ByVal Style As String, ByVal Value As String) As String
        Dim Buff As String
        Dim ip As Integer = Value.IndexOf(".")
        If ip = -1 Then
            Buff = "0"
        Else
            Buff = "0." & New String("0"c, Value.Length - ip - 1)
        End If
        ' With Style "0.0" and Value "0.25" the pattern "0.00" is longer and wins. An integer
        ' value gives "0", which never replaces a longer pattern.
        Return CStr(IIf(Len(Buff) > Len(Style), Buff, Style))
    End Function

    Public Sub ToolTest()

    End Sub

End Module
