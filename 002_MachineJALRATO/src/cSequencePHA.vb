''' <summary>
''' Sequence class whose constructor only passes a cMachinePHA to cSequenceXRD.
''' </summary>
Public Class cSequencePHA
    Inherits cSequenceXRD

#Region "Initialization"

    Public Sub New(ByVal Machine As cMachinePHA)
        MyBase.New(Machine)
    End Sub

#End Region

End Class
