''' <summary>
''' Declares a class with no members.
''' </summary>
Public Class cProfileXRD

End Class
