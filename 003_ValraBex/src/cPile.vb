''' <summary>
''' Holds one series of paired X and Y values, with a name, a Standard that defaults to 1 and a
''' visibility flag, for XML serialization. The four Work lists are marked XmlIgnore, so they are
''' neither saved nor restored.
''' </summary>
Public Class cPile
    '変数宣言
    Public Name As String                       'ファイル名
    Public DataX As New List(Of Double)         '保存するX軸データ
    Public DataY As New List(Of Double)         '保存するY軸データ
    Public Standard As Double = 1               '規格
    Public Visible As Boolean = True            'グラフ表示するかどうか
    <Xml.Serialization.XmlIgnore()>
    Public WorkX As New List(Of Double)         '作業用X軸
    <Xml.Serialization.XmlIgnore()>
    Public WorkY As New List(Of Double)         '作業用Y軸
    <Xml.Serialization.XmlIgnore()>
    Public WorkX2 As New List(Of Double)        '作業用X軸
    <Xml.Serialization.XmlIgnore()>
    Public WorkY2 As New List(Of Double)        '作業用Y軸
End Class
