''' <summary>
''' Timestamped text log kept as two parallel lists, where entry i of DateTime is the moment entry i
''' of List was added. Add appends to both and raises AddEvent for incremental listeners, while
''' Clear empties both and calls Build, raising BuildEvent so listeners rebuild from scratch.
''' </summary>
Public Class cStream
    Inherits cCore
    '-------------------------------------------------------------------------------
    Public DateTime As List(Of Date)
    '-------------------------------------------------------------------------------
    Public List As List(Of String)
    '-------------------------------------------------------------------------------
    Public Sub New()
        MyBase.New()
        DateTime = New List(Of Date)
        List = New List(Of String)
    End Sub
    '-------------------------------------------------------------------------------
    Public Sub Clear()
        List.Clear()
        DateTime.Clear()
        Build()
    End Sub
    '-------------------------------------------------------------------------------
    Public Event AddEvent(ByVal Text As String)
    Public Sub Add(ByVal Text As String)
        DateTime.Add(Now)
        List.Add(Text)
        RaiseEvent AddEvent(Text)
    End Sub
    '-------------------------------------------------------------------------------
    Public Function Count() As Integer
        Count = List.Count
    End Function
End Class
