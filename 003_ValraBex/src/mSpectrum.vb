''' <summary>
''' Holds the shared spectrum access object spc, an element table and numeric format strings. The
''' module constructor registers spc with Program under the name "Spectrum" before the module is
''' first used.
''' </summary>
Public Module mSpectrum
    Public spc As New cAccessSPC()
    Public Element As New cXRFElement(ProgramPath(""), "")
    Public Const CoefficientStyle As String = "0.000000E+00"
    Public Const ValueStyle As String = "0.0000E+00"
    Public Const PercentStyle As String = "0.0000"
    Public Const EnergyStyle As String = "0.000"
    Public Const AngleStyle As String = "0.000"
    Public Const XRFIntStyle As String = "0.000"
    Public Const XRDIntStyle As String = "0.000"

    Sub New()
        Program.CustomAccess("Spectrum", spc)
    End Sub

End Module
