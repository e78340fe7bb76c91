''' <summary>
''' Converts between element-and-amount text such as "Al12,Si3" and arrays indexed by element, and
''' checks and normalizes composition strings. ChemicalFormula drives most of the work. It splits
''' entries, expands parenthesized formulas into per-element weight shares through SplitChemical and
''' ThrowChangeAtom, and validates plain entries with ThrowChangeAtom and ThrowChangeValue. Both of
''' those rewrite their ByRef text into a canonical form. Lookup and validation failures surface as
''' exceptions whose messages carry the offending text.
''' </summary>
Public Module mElement2
    Public Function SeparateDimAtomValue(ByVal Text As String) As String()
        ' The array has one slot per element, and blank input returns it with every slot Nothing.
        Dim Atom(AtomMax - 1) As String
        'No Value.
        If Not Trim(Text) <> "" Then Return Atom

        'Each "Al12" convert each Atom Value.
        For Each c As String In Split(Text, ",")
            Dim Name As String = ""
            Dim Value As String = ""
            SeparateAtomValue(Name, Value, c)
            ' The slot comes from the element's Index in AtomData, so "Al12" sets the Al slot to
            ' "12". A later entry for the same element overwrites an earlier one.
            Atom(AtomData(Name).Index) = Value
        Next

        Return Atom
    End Function
    Public Function MakeDimAtomValue(ByVal Atom() As String) As String
        Dim Text As String = ""
        For i As Integer = 0 To Atom.Length - 1
            ' In VB a Nothing string compares equal to "", so slots never filled are skipped too.
            If Atom(i) <> "" Then
                Text = CSV(Text, AtomBase(i).Name & Atom(i))
            End If
        Next
        Return Text
    End Function

    ''' <summary>
    ''' "HOOCa3" -> "H","O","O","Ca3"
    ''' </summary>
    Public Function SplitChemical(ByVal Text As String) As String()
        Dim List As New List(Of String)
        Dim ThisText As String = ""

        'Split before each upper case letter.
        For Each c As Char In Text
            Dim s As String = CStr(c)
            ' A new part starts at every capital letter except the first character. Lower-case
            ' letters and digits stay with the part before them.
            If Char.IsUpper(c) And (ThisText.Count <> 0) Then List.Add(ThisText) : ThisText = ""
            ThisText &= s
        Next
        If ThisText <> "" Then List.Add(ThisText)
        Return ListToString(List)
    End Function

    Public Function ThrowChangeAtom(ByRef Text As String) As cAtom
        Try
            ' Two-character input becomes a capital plus a lower-case letter ("CA" -> "Ca"), and
            ' anything else is upper-cased ("h" -> "H"). The caller sees the normalized name
            ' through ByRef.
            If Text.Length = 2 Then Text = Text.Substring(0, 1).ToUpper & Text.Substring(1, 1).ToLower Else Text = Text.ToUpper
            ' Any exception from the lookup is swallowed and replaced by the ErrNotElementName
            ' exception below.
            Return AtomData(Text)
        Catch ex As Exception
        End Try
        Throw New Exception("ErrNotElementName:" & Text)
    End Function
    ''' <summary>
    ''' Separate Hg85 -> Hg and 85
    ''' </summary>
    Public Sub SplitElementValue(ByRef Name As String, ByRef Value As String, ByVal Text As String)
        Text = TrimSpace(Text)
        ' If everything after the first character is numeric, the symbol has one letter. "Hg85"
        ' gives "Hg" and "85", and "C12" gives "C" and "12". Val then CStr normalize the number,
        ' so "C012" yields "12".
        If IsNumeric(Mid(Text, 2)) = False Then
            Name = Left(Text, 2)
            Value = CStr(Val(Mid(Text, 3)))
        Else
            Name = Left(Text, 1)
            Value = CStr(Val(Mid(Text, 2)))
        End If
    End Sub

    Public Function ChemicalFormula(ByVal Text As String) As String
        ' Only the text before the first ';' counts, and blank input returns an empty string.
        Text = TrimSpace(Split(Text, ";")(0))
        If Text = "" Then Return ""
        Dim Chemical() As String = Split(Text, ",")

        For i As Integer = 0 To Chemical.Count - 1
            Text = Chemical(i)
            If Microsoft.VisualBasic.Left(Text, 1) = "(" Then
                Dim cf As Integer = Text.IndexOf(")")
                If cf = -1 Then Throw New Exception(Text)
                ' An entry "(formula)percent" is replaced by each element's weight share of the
                ' percentage. With weights 28 and 16 and counts 1 and 2, SumWeight is 60, and a
                ' percentage of 60 becomes 28.0000 and 32.0000.
                Dim a As String = Text.Substring(1, cf - 1)
                Dim s As String = Text.Substring(cf + 1)
                ' The percentage must be numeric and lie between 0 and 100 inclusive.
                Call ThrowChangeValue(s, 0, 100)
                Dim c() As String = SplitChemical(a)
                ' The first pass totals weight times count so that the second pass can scale each
                ' element by its fraction.
                Dim SumWeight As Double = 0
                For Each aa As String In c
                    Dim an As String = ""
                    Dim av As String = ""
                    SeparateAtomValue(an, av, aa)
                    Dim aname As cElement = ThrowChangeAtom(an)
                    SumWeight += aname.Weight * Val(av)
                Next aa
                Text = ""
                For Each aa As String In c
                    Dim an$ = ""
                    Dim av$ = ""
                    SeparateAtomValue(an, av, aa)
                    Dim aname As cElement = ThrowChangeAtom(an)
                    Text = CSV(Text, an & Format(aname.Weight * Val(av) / SumWeight * s, "0.0000"))
                Next
                Chemical(i) = Text
            Else
                ' The symbol is one letter when the second character is a digit and two otherwise:
                ' "C5" gives "C", "Fe20" gives "Fe".
                Dim length As Integer = IIf(IsNumeric(Mid(Text, 2, 1)), 1, 2)
                Dim AtomName As String = Text.Substring(0, length)
                Dim Value As String = Text.Substring(length)
                Call ThrowChangeAtom(AtomName)
                Call ThrowChangeValue(Value, 0, 100)
                ' Both parts come back normalized through ByRef, so "fe020" is rewritten as
                ' "Fe20".
                Chemical(i) = AtomName & Value
            End If
        Next i
        Return Join(Chemical, ",")
    End Function

    Public Function ThrowChangeValue(ByRef Text As String, Optional ByVal Min As Double = Double.NaN, Optional ByVal Max As Double = Double.NaN) As Double
        ' Text is rewritten in its Val form so callers get a normalized number. A NaN bound means
        ' no check on that side, and both bounds are inclusive.
        If Not IsNumeric(Text) Then Throw New Exception("NotNumericalValue:" & Text)

        Dim V As Double = Val(Text)
        Text = CStr(V)

        If Not Double.IsNaN(Min) Then If Not (Min <= V) Then Throw New Exception("SmallValue:" & Text)
        If Not Double.IsNaN(Max) Then If Not (V <= Max) Then Throw New Exception("BigValue:" & Text)
    End Function
End Module
