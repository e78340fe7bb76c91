''' <summary>
''' Links a value string to a file path and an XRD dataset, and turns a list of these into
''' right-aligned "value:name" lines sorted by value, largest first. MakeList is shared and works on
''' the list it is given.
''' </summary>
Public Class cXRDList

	'-------------------------------------------------------------------------------
	'定数
	'-------------------------------------------------------------------------------
	Public Shared Style As String = "0.000"
	Public Shared Extension As String = ".XRDList"		' v0.9.0.3 ファイル拡張子

	'-------------------------------------------------------------------------------
	'メンバー
	'-------------------------------------------------------------------------------
	Public Value As String
	Public Path As String
	Public Data As cXRD

	'-------------------------------------------------------------------------------
	'初期化
	'-------------------------------------------------------------------------------
	Sub New()

	End Sub

	'-------------------------------------------------------------------------------
	'初期化
	'-------------------------------------------------------------------------------
	Sub New(ByVal Value As String, ByVal Path As String, ByVal Data As cXRD)

		Me.Value = Value
		Me.Path = Path
		Me.Data = Data
	End Sub

	'-------------------------------------------------------------------------------
	'名前取得
	'-------------------------------------------------------------------------------
	Function Name() As String
		' The name is the path's file name without folder or extension.
		Return System.IO.Path.GetFileNameWithoutExtension(Path)
	End Function

	'-------------------------------------------------------------------------------
	'リスト作成
	'-------------------------------------------------------------------------------
	Shared Function MakeList(ByVal List As List(Of cXRDList)) As List(Of String)
		Dim Len As Integer

		'値が大きい順に並び替え
		For i As Integer = 0 To List.Count - 1
			'最大検索
			Dim d As Double = List(i).Value
			' A selection sort: each pass finds the largest remaining value and swaps it into
			' place. Value strings are compared as numbers, so each one must convert to Double.
			Dim n As Integer = i
			For j As Integer = i + 1 To List.Count - 1
				If d < List(j).Value Then
					n = j
					d = List(j).Value
				End If
			Next
			'交換
			Basic.Swap(List(i), List(n))
		Next
		'名前の長さ取得
		For Each v As cXRDList In List : Len = Math.Max(Len, Strings.Len(v.Value)) : Next
		'作成
		MakeList = New List(Of String)
		' Padding uses the longest Value string: "12.5" and "3.0" give a width of 4, so the lines
		' are "12.5:name" and " 3.0:name".
		For Each v As cXRDList In List
			Dim s As String = v.Value
			MakeList.Add(Space(Len - Strings.Len(s)) & s & ":" & v.Name)
		Next
	End Function

End Class
