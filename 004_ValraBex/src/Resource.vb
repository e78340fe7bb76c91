''' <summary>
''' Holds three shared instances; cCellBox reads acs for its menu titles.
''' </summary>
Public Module Resource
    Public msg As New cMessageBAS
    Public img As New cImageBAS
    Public acs As New cAccessBAS
End Module
