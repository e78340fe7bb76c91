' Input checks return a message string on failure and Nothing on success. CheckNumber also
' rewrites Value in place. RemoveDataPath turns a path under DataPath into a relative one.
Imports VB = Microsoft.VisualBasic

Public Module mSetup

    Function CheckNumber(ByRef Value As String, _
    Optional ByVal Style As String = "", _
    Optional ByVal Min As Double = Double.NaN, _
    Optional ByVal Max As Double = Double.NaN, _
    Optional ByVal Null As Boolean = False) As String

        ' Value is trimmed and converted from wide to narrow characters, so full-width digits pass
        ' the numeric test. The caller's variable gets the normalized text.
        Value = StrConv(Trim(Value), VbStrConv.Narrow)

        If Null And Value = "" Then
            Return Nothing
        End If
        If Not VB.IsNumeric(Value) Then
            Return Resource.msg.NotNumericalValue
        End If
        If Not Style = "" Then
            ' Formatting happens before the range checks. For example, with Style "0", "4.6"
            ' becomes "5" and fails a Max of 4.8.
            Value = Format(Val(Value), Style)
        End If

        If Not Double.IsNaN(Min) Then
            If Min > Val(Value) Then
                Return Resource.msg.SmallValue
            End If
        End If
        If Not Double.IsNaN(Max) Then
            If Max < Val(Value) Then
                Return Resource.msg.BigValue
            End If
        End If


        Return Nothing

    End Function

    Function CheckString(ByRef Value As String, Optional ByVal Null As Boolean = True) As String
        If Value = "" Then
            ' An empty value is accepted by default. An error is returned only when Null is False.
            If Null = True Then
                Return Nothing
            End If
            Return Resource.msg.errNullItem
        End If

        Return Nothing
    End Function

    Function RemoveDataPath(ByVal Path As String) As String
        Dim DataPath1 = DataPath()
        ' The prefix is removed only when a separator follows it. For example, DataPath "D:\Data"
        ' turns "D:\Data\a.txt" into "a.txt", but "D:\Data2\a.txt" stays unchanged.
        Dim Sep1 = Mid(Path, Len(DataPath1) + 1, 1)
        If DataPath1 = Left(Path, Len(DataPath1)) AndAlso (Sep1 = "\" OrElse Sep1 = "/") Then
            Path = Mid(Path, Len(DataPath1) + 2)
        End If
        Return Path
    End Function

End Module
