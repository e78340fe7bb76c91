' Stores one XRD peak's values as strings for XML serialization and writes them as CSV; the
' XmlIgnore members are kept only in memory.
Imports System.Xml.Serialization

Public Class cPeakXRD
    Inherits cCore

#Region "Member"
    Public DataX As String
    Public DataY As String

    Public Title As String
    Public Value As String
    Public Memo As String

    Public BaseX As String
    Public BaseY As String
    Public Width As String
    Public WidthL As String
    Public WidthR As String
    Public Integral As String
    Public Ratio As String

    <XmlIgnore()> Public Flag As Boolean
    <XmlIgnore()> Public SizeX As Integer
    <XmlIgnore()> Public SizeY As Integer
    <XmlIgnore()> Public BackupX As String
    <XmlIgnore()> Public BackupY As String
#End Region

    Public Shared Sub SaveCSVTitle(ByVal File As cFile)
        File.Write("Peak," + Basic.CSV("HKL", "2Theta", "d", "Intensity", "I/I0", "FHWN", "HWHN(L)", "HWHM(R)", "Integral"))
    End Sub

    Public Sub SaveCSVItem(ByVal File As cFile)
        ' Columns map to the header in order: Memo is HKL, DataX is 2Theta, Value is d, and DataY
        ' is Intensity.
        File.Write("," + Basic.CSV(Memo, DataX, Value, DataY, Ratio, Width, WidthL, WidthR, Integral))
    End Sub

End Class
