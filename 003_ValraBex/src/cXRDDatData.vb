''' <summary>
''' Loads a tab-separated, two-column text file into parallel X and Y lists, reports the file's name
''' and point count, sums squared Y differences against another loaded file, and writes the pairs
''' back in the same tab-separated layout. All reading happens in the constructor, so an instance
''' holds the file's contents as they were when it was built.
''' </summary>
Public Class cXRDDatData

	'-------------------------------------------------------------------------------
	'メンバー
	'-------------------------------------------------------------------------------
	Public Path As String				'ファイルパス
	Public DataX As New List(Of Double)	'X軸データ;現状ゴミデータ
	Public DataY As New List(Of Double)	'Y軸データ;生データ

	'-------------------------------------------------------------------------------
	'初期化
	'-------------------------------------------------------------------------------
	Public Sub New(ByVal Path As String)

		Me.Path = Path
		Using f As New cFile(Path, OpenMode.Input)
			Do Until f.Eof
				' Only the first two tab-separated fields are kept, and the strings are converted
				' to Double as they are added, so every line needs at least two numeric fields.
				Dim buf() As String = Split(f.Read, vbTab)
				DataX.Add(buf(0))
				DataY.Add(buf(1))
			Loop
		End Using
	End Sub

	'-------------------------------------------------------------------------------
	'名前取得
	'-------------------------------------------------------------------------------
	Function Name() As String
		Return IO.Path.GetFileNameWithoutExtension(Path)
	End Function

	'-------------------------------------------------------------------------------
	'個数取得
	'-------------------------------------------------------------------------------
	Public Function Count() As Integer
		' The count comes from DataX alone, which is enough because the constructor always adds to
		' DataX and DataY together.
		Return DataX.Count
	End Function

	'-------------------------------------------------------------------------------
	'残差計算
	'-------------------------------------------------------------------------------
	Function CalcR2(ByVal Data As cXRDDatData) As Double
		Dim R2 As Double = 0
		' Only the overlapping prefix is compared, index by index with no X alignment: with 100
		' and 80 points, indices 0 to 79 are summed and the rest are ignored.
		For i As Integer = 0 To Math.Min(DataY.Count, Data.Count) - 1
			R2 += (DataY(i) - Data.DataY(i)) ^ 2
		Next
		Return R2
	End Function

	'-------------------------------------------------------------------------------
	'保存
	'-------------------------------------------------------------------------------
	Sub Save(ByVal path As String)
		Using f As New cFile(path, OpenMode.Output)
			For i As Integer = 0 To Count() - 1
				' Each line has the same X-tab-Y layout the constructor reads.
				f.Write(DataX(i) & vbTab & DataY(i))
			Next
		End Using
	End Sub

End Class
