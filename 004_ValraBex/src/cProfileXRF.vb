''' <summary>
''' Spectrum profile using the shared XRF energy and intensity axis scales.
''' </summary>
Public Class cProfileXRF
    Inherits cProfileSPC

    Public Sub New(ByVal Graph As cGraph)
        MyBase.New(Graph)
        With Me
            .ScaleX = mSpectrum.spc.XRFEnergy
            .ScaleY = mSpectrum.spc.XRFIntensity
        End With
    End Sub
End Class
