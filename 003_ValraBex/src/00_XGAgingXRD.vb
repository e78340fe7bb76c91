' Holds an aging recipe: a target and a list of voltage, current and minute steps stored as text,
' and Check hands that list to CheckListZero.
Option Strict On
Option Explicit On


Public Class cXGAgingXRD : Inherits cData

    Public Target As String
    Public List As List(Of cXGAgingItemXRD)
    Public Const Extension As String = ".XGAgingXRD"
    Public Overrides Function Check() As String
        Return CheckListZero(List)
    End Function

    Public Sub New()
        MyBase.New(RecipePath("*" & Extension))
        List = New List(Of cXGAgingItemXRD)
    End Sub
End Class

Public Class cXGAgingItemXRD : Inherits cData
    Public Voltage As String
    Public Current As String
    Public MinuteTime As String
End Class
