''' <summary>
''' Holds a main XRD dataset with its file path and a list of further datasets with their display
''' settings. Extension is a shared file-name suffix string.
''' </summary>
Public Class cXRDMain

	'-------------------------------------------------------------------------------
	'定数
	'-------------------------------------------------------------------------------
	Public Shared Extension As String = ".MainXRD"

	'-------------------------------------------------------------------------------
	'メンバー
	'-------------------------------------------------------------------------------
	Public Path As String
	Public Data As cXRD
	Public Item As New List(Of cXRDItem)
End Class
