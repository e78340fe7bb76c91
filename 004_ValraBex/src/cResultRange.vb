''' <summary>
''' Per-element range limits. The element is checked as a string through mSetup, and each of the
''' low, high and ND limits is checked as a number with the same arguments (0 and NaN). Print starts
''' as True.
''' </summary>
Public Class cResultRange
    Public Function CheckElement() As String
        Return mSetup.CheckString(Element, False)
    End Function

    Public Function CheckRangeLow() As String
        Return mSetup.CheckNumber(RangeLow, "", 0, Double.NaN, True)
    End Function

    Public Function CheckRangeHigh() As String
        Return mSetup.CheckNumber(RangeHigh, "", 0, Double.NaN, True)
    End Function

    Public Function CheckRangeND() As String
        Return mSetup.CheckNumber(RangeND, "", 0, Double.NaN, True)
    End Function

    Public Element As String
    Public RangeLow As String
    Public RangeHigh As String
    Public RangeND As String
    Public Print As Boolean = True
End Class
