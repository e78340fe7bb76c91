Option Strict On
Public Class cFormula
    Public Variable As FormulaVariable
    Sub New(ByVal Variable As FormulaVariable)
        Me.Variable = Variable
    End Sub
#Region "Calc"
    ''' <summary>
    ''' Errors come back as text ("message,input") instead of being thrown, so the result may be a
    ''' String, Boolean or Double.
    ''' </summary>
    Default ReadOnly Property Answer(ByVal Text As String) As Object
        Get
            Try
                Answer = Separete3(TrimSpace(Text))
            Catch ex As Exception
                Answer = ex.Message & "," & Text
            End Try
        End Get
    End Property
    Function Separete3(ByVal Text As String) As Object
        ' ">=" and "<=" must be tried before ">", "<" and "=", or "a>=b" would split at ">" into
        ' "a" and "=b".
        Dim Seps As String() = New String() {">=", "<=", ">", "<", "="}
        Dim Data() As String
        For Each Sep As String In Seps
            Data = Split(Text, Sep)
            ' Only exactly one occurrence counts; "a=b=c" falls through to plain arithmetic.
            If Data.Length = 2 Then : Return CalcBoolean(Data(0), Sep, Data(1))
            End If
        Next
        Return CalcDouble(Text)
    End Function
    Function CalcBoolean(ByVal Data1 As String, ByVal Op As String _
                         , ByVal Data2 As String) As Boolean
        Data1 = CStr(CalcDouble(Data1)) : Data2 = CStr(CalcDouble(Data2))
        Select Case Op
            Case ">=" : Return Val(Data1) >= Val(Data2)
            Case "<=" : Return Val(Data1) <= Val(Data2)
            Case ">" : Return Val(Data1) > Val(Data2)
            Case "<" : Return Val(Data1) < Val(Data2)
            Case "=" : Return Val(Data1) = Val(Data2)
        End Select
    End Function
    Function CalcDouble(ByVal Text As String) As Double
        While True
            ' The first ")" and the last "(" before it form an innermost pair. For "(2+(3*4))" the
            ' text becomes "(2+12)", then "14".
            Dim no2 As Integer = Text.IndexOf(")")
            If no2 = -1 Then Return CalcNumber(Text)
            Dim no1 As Integer = Text.LastIndexOf("(", no2) : If no1 = -1 Then mTool.ThrowMsg("() Error")
            Dim value As Double = CalcNumber(MidText(Text, no1 + 1, no2 - 1))
            Text = MidText(Text, 0, no1 - 1) & value.ToString & MidText(Text, no2 + 1, Text.Length - 1)
        End While
    End Function
    Function CalcNumber(ByVal Text As String) As Double
        ' Multiply and divide run in a pass before add and subtract, which gives them precedence.
        ' Each pass works left to right.
        Text = CalcOperator(Text, New String() {"*", "/"})
        Text = CalcOperator(Text, New String() {"+", "-"})
        Return CDbl(CalcVariable(Text))
    End Function
    Function CalcOperator(ByVal Text As String, ByVal Sep() As String) As String
        While True
            ' The search starts at 1 so that a leading "-" is read as a sign.
            Dim no2 As Integer = TextIndexOf(Text, Sep, 1) : If no2 = -1 Then Return Text
            Dim no1 As Integer = TextLastIndexOf(Text, New String() {"*", "/", "+", "-"}, no2 - 1)
            If no1 <> -1 Then
                ' A "-" at the start or right after another operator is a sign of the left
                ' operand, so the boundary moves before it.
                If Text.Chars(no1) = "-" Then
                    If no1 <> 0 Then
                        Select Case Text.Chars(no1 - 1)
                            Case "*"c, "/"c, "+"c, "-"c : no1 -= 1
                        End Select
                    Else : no1 = -1
                    End If
                End If
            End If
            ' Searching from no2+2 keeps a sign directly after the operator, as in "3*-2", inside
            ' the right operand.
            Dim no3 As Integer = TextIndexOf(Text, New String() {"*", "/", "+", "-"}, no2 + 2) : If no3 = -1 Then no3 = Text.Length
            Dim value1 As Double = CDbl(CalcVariable(MidText(Text, no1 + 1, no2 - 1)))
            Dim value2 As Double = CDbl(CalcVariable(MidText(Text, no2 + 1, no3 - 1)))
            Select Case CChar(Text.Chars(no2))
                Case "*"c : value1 *= value2
                Case "/"c : value1 /= value2
                Case "+"c : value1 += value2
                Case "-"c : value1 -= value2
            End Select
            Text = MidText(Text, 0, no1) & value1.ToString & MidText(Text, no3, Text.Length)
        End While
        Return ""
    End Function
    Function CalcVariable(ByVal Text As String) As String
        ' Numeric text is returned unchanged, so the minus handling below only applies to variable
        ' names such as "-x".
        If IsNumeric(Text) Then Return Text
        Dim value2 As Double = 1.0
        If Left(Text, 1) = "-" Then : Text = Mid(Text, 2) : value2 = -1.0
        End If
        Dim value As Double = Variable.Invoke(Text)
        If Not Double.IsNaN(value) Then Return CStr(value2 * value)
        ' A NaN from the variable lookup means the name is unknown.
        Throw New Exception("Err:" & Text)
    End Function
    ''' <summary>
    ''' Start and end are inclusive and are clamped to the text. An end one below the start gives
    ''' "".
    ''' </summary>
    Private Function MidText(ByVal Text As String, ByVal no1 As Integer _
                             , ByVal no2 As Integer) As String
        no1 = Math.Max(0, no1) : no2 = Math.Min(Text.Length - 1, no2)
        Return Text.Substring(no1, no2 - no1 + 1)
    End Function
    Private Function TextIndexOf(ByVal Text As String, ByVal Sep() As String _
                                 , ByVal Index As Integer) As Integer
        TextIndexOf = -1
        For Each value As String In Sep
            Dim no2 As Integer = Text.IndexOf(value, Index)
            If no2 <> -1 Then
                If TextIndexOf = -1 Then : TextIndexOf = no2
                Else : TextIndexOf = Math.Min(TextIndexOf, no2)
                End If
            End If
        Next
    End Function
    Private Function TextLastIndexOf(ByVal Text As String, ByVal Sep() As String _
                                     , ByVal Index As Integer) As Integer
        TextLastIndexOf = -1
        For Each value As String In Sep
            Dim no2 As Integer = Text.LastIndexOf(value, Index)
            If no2 <> -1 Then
                If TextLastIndexOf = -1 Then : TextLastIndexOf = no2
                Else : TextLastIndexOf = Math.Max(TextLastIndexOf, no2)
                End If
            End If
        Next
    End Function
    Function TrimSpace(ByVal Text As String) As String
        Dim bu As New Text.StringBuilder
        Dim value As String
        For Each value In Text
            ' Both the ASCII space and the full-width space U+3000 are removed; tabs and other
            ' whitespace are kept.
            If value <> " " And value <> "　" Then bu.Append(value)
        Next
        Return bu.ToString
    End Function
#End Region
End Class
