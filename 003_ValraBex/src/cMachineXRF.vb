''' <summary>
''' XRF装置
''' </summary>
Public Class cMachineXRF
    Inherits cMachine

End Class
