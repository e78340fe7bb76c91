' Builds a choice list from files in the folder named by Path, using Path's file-name part as the
' search pattern.
Imports System.IO

Public Class cFileExpand
    Inherits cExpand

    Public Path As String

    Public Sub New(Path As String)
        Me.Path = Path
    End Sub

    Public Overrides Function GetTable() As List(Of String)

        Dim out As New List(Of String)

        If Directory.Exists(IO.Path.GetDirectoryName(Me.Path)) Then

            Dim Files() As String = Directory.GetFiles(IO.Path.GetDirectoryName(Me.Path), IO.Path.GetFileName(Me.Path))

            ' A blank first entry lets nothing be chosen; for Path C:\r\*.rcp with a.rcp, the list
            ' is "", "a", and a missing folder returns an empty list.
            out.Add("")
            For Each File As String In Files
                out.Add(IO.Path.GetFileNameWithoutExtension(File))
            Next

        End If

        Return out
    End Function

End Class
