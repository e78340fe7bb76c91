''' <summary>
''' One XRD peak, with text fields for position, height, widths, d value, label, base point,
''' integral and ratio, plus unserialized editing state. SaveCSVTitle writes the header that
''' SaveCSVItem's rows follow. The leading Peak column is left for the caller, Memo fills the HKL
''' column, Value fills d and DataY fills Intensity.
''' </summary>
Public Class cPeakXRD : Inherits cCore '2018.12.04 メンバーの追加
    Public DataX As String ', Theta2XRD ex)36.599
    Public DataY As String ', cpsNormal ex)28456 ピークの高さし、半値幅などを推測する
    Public Width As String ', Theta2XRD ex)0.234 半値幅 FWHM
    Public WidthL As String
    Public WidthR As String
    Public Title As String ', Maxfound'
    Public Value As String ', d値 ex)2.46
    Public Memo As String ', HKL名 ex)220
    Public BaseX As String '2018.11.02
    Public BaseY As String '2018.11.02
    Public Integral As String '2018.12.04
    Public Ratio As String '2018.12.04 I/I0
    <Xml.Serialization.XmlIgnore()> Public Flag As Boolean
    <Xml.Serialization.XmlIgnore()> Public SizeX, SizeY As Integer
    <Xml.Serialization.XmlIgnore()> Public BackupX, BackupY As String    '★メンバ変数を追加した時は cCore.Clone()に追加が必要
    '--------------------------------------------------------------------------------------------------
    ' CSV ファイルに XRDリストを保存する
    '--------------------------------------------------------------------------------------------------
    Public Shared Sub SaveCSVTitle(ByVal File As cFile)
        File.Write("Peak," & CSV("HKL", "2Theta", "d", "Intensity", "I/I0", "FHWN", "HWHN(L)", "HWHM(R)", "Integral"))
    End Sub
    Public Sub SaveCSVItem(ByVal File As cFile)
        File.Write("," & CSV(Memo, DataX, Value, DataY, Ratio, Width, WidthL, WidthR, Integral))
    End Sub
End Class
