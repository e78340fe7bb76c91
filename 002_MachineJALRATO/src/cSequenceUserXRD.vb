' Sequence subclass for cMachineUserXRD; it keeps a typed MachineUSR reference beside the base
' machine, and its Start, MeasureXRD and Dispose only defer to cSequenceXRD.
Imports System.Xml.Serialization
Public Class cSequenceUserXRD
    Inherits cSequenceXRD

    Public MachineUSR As cMachineUserXRD

    Sub New(ByVal Machine As cMachineUserXRD)
        MyBase.New(Machine)
        MachineUSR = Machine
    End Sub

    Overrides Sub Start()

        MyBase.Start()

    End Sub

    Overrides Sub MeasureXRD(ByVal Measure As iMeasureXRD)

        MyBase.MeasureXRD(Measure)

    End Sub

    Overrides Sub Dispose()
        MyBase.Dispose()
    End Sub

End Class
