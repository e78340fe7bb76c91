''' <summary>
''' Holds X and Y value lists with a text tag, and cData3D gathers several such series under one
''' text value.
''' </summary>
Public Class cData2D
    Public DataX As New List(Of Double)
    Public DataY As New List(Of Double)
    Public DataZ As String

End Class
Public Class cData3D
    Inherits cData


    Public Data As New List(Of cData2D)

    Public Value As String

End Class
