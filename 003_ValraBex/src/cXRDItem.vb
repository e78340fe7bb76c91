Imports Ionic.Zip
Imports System.Drawing

''' <summary>
''' Pairs one XRD dataset with a display flag and a color name. The empty constructor lets
''' XmlSerializer create instances, and Code is marked XmlIgnore, so only the Color string is
''' written to XML.
''' </summary>
Public Class cXRDItem
	Public Show As Boolean				'表示
	Public Color As String				'色
	<Xml.Serialization.XmlIgnore()>
	Public Code As System.Drawing.Color	'色コード
	Public Data As cXRD					'XRDデータ

	'-------------------------------------------------------------------------------
	'空の初期化
	'-------------------------------------------------------------------------------
	Sub New()

	End Sub

	'-------------------------------------------------------------------------------
	'初期化
	'-------------------------------------------------------------------------------
	Sub New(ByVal Data As cXRD, Index As Integer)

		Me.Data = Data
	End Sub

End Class
