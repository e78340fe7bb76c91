''' <summary>
''' Exposes the license check as a module-level function.
''' </summary>
Public Module License
    Public Function CheckLicense(ByVal Path As String) As Boolean
        Return LicenseMaster.CheckLicense(Path)
    End Function
End Module
