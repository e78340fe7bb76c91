' Spectrum document that holds lists of XRF and XRD measurements. Save renames the XRF entries in
' order. Check requires at least one measurement and then checks each one. Build builds every
' measurement, builds each XRF's engine against this spectrum, and fills in a missing energy axis.
' Peak is excluded from XML and is filled by cPeakXRF.Execute.
Imports System.Xml.Serialization

Public Class cSpectrum : Inherits cData
    Public Overrides Sub Save(Path As String)
        For i As Integer = 0 To Me.XRF.Count - 1
            ' Names become XRF1, XRF2 and so on in list order. Peak profiles and result rows match
            ' XRF entries by these names.
            Me.XRF(i).Name = "XRF" & (i + 1)
        Next
        MyBase.Save(Path)
    End Sub

    Public Overrides Sub Check()
        MyBase.Check()
        ' Both counts are evaluated, so an empty document with no XRF and no XRD raises the
        ' "nothing" error.
        If ListCount(XRF) = 0 And ListCount(XRD) = 0 Then
            Throw New Exception(Resource.msg.errNothingTab)
        End If
        For Each DataXRF In Me.XRF
            DataXRF.Check()
        Next
        For Each DataXRD In Me.XRD
            DataXRD.Check()
        Next
    End Sub

    Public Overrides Sub Build()
        MyBase.Build()
        If isObject(Me.XRF) Then
            For Each DataXRF In Me.XRF
                DataXRF.Build()
                ' The engine is built after the XRF's own Build. The energy axis comes from the
                ' engine's calibration only when none was loaded, with one value per raw channel.
                DataXRF.Engine.BuildEngine(Me)
                If DataXRF.Energy.Count = 0 Then
                    For i As Integer = 0 To DataXRF.Raw.Count - 1
                        DataXRF.Energy.Add(DataXRF.Engine.ChannelToEnergy(i))
                    Next
                End If
            Next
        End If
        If isObject(Me.XRD) Then
            For Each DataXRD In Me.XRD
                DataXRD.Build()
            Next
        End If
    End Sub

    Public Overrides Sub Update()
        MyBase.Update()
        For Each a In Me.XRF
            a.Update()
        Next
    End Sub

    <XmlIgnore>
    Public Peak As New List(Of cPeakXRF)
    Public Comment As String
    Public Recipe As String
    Public Control As String
    Public Balance As String
    Public Curve As String
    Public Correct As String
    Public Certify As String
    Public XRF As New List(Of cXRF)
    Public XRD As New List(Of cXRD)

    Public Shared Extension As String = ".spectrum"

    Public Sub New()
        MyBase.New(Common.DataPath("*" + Extension))
    End Sub
End Class
