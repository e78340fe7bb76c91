''' <summary>
''' Holds one title, value, unit and alignment. The cAccess constructor copies the title and unit
''' and sets Align from the access type: Table gives 0, Text, Password and Combo give -1, Number
''' gives 1, and other types keep 0.
''' </summary>
Public Class cValueItem
    Public Title As String
    Public Value As String
    Public Unit As String
    Public Align As Integer

    Public Sub New(ByVal Title As String, ByVal Value As String, Optional ByVal Align As Integer = -1, Optional ByVal Unit As String = "")
        Me.Title = Title
        Me.Value = Value
        Me.Align = Align
        Me.Unit = Unit
    End Sub

    Public Sub New(ByVal Value As String, ByVal Access As cAccess)
        Title = Access.Title
        Me.Value = Value
        Select Case Access.Type
            Case AccessType.Table : Align = 0
            Case AccessType.Text, AccessType.Password, AccessType.Combo : Align = -1
            Case AccessType.Number : Align = 1
        End Select
        Unit = Access.Unit
    End Sub
End Class
