Imports System.IO

Public Class cDatabase
	Public Path As string
	Public DateTime As string
	Public Name() As string = {}
	Public Value() As string
	Public Flag As boolean
	Sub New( Path As string, DateTime As Date, FilePath As string, Judge As boolean )
		' One file per month, named by the date's year and month, so every row of a month lands in
		' the same file.
		Me.Path = Path & "\" & Format( DateTime, "yyyy_MM" ) & ".db"
		' This second-resolution text is the row key that Delete and Replace match against the
		' first field, so rows written within the same second share a key.
		Me.DateTime = Format( DateTime, "yyyy/MM/dd HH:mm:ss" )
		If IO.File.Exists( Me.Path ) Then
			Using Data As New cFile( Me.Path, OpenMode.Input, False )
				' The first line holds the column names; Value is sized to match and stays Nothing
				' until Add fills it.
				Name = Split( Data.Read, Chr(9) )
				ReDim Value( Name.Length - 1 )
			End Using
		End If
		' In a new file Name starts empty, so _DateTime becomes column 0, which Delete and Replace
		' rely on.
		Add( "_DateTime", Me.DateTime )
		Add( "_FilePath", FilePath )
		Add( "_Judge", cstr(Judge) )
	End Sub
	Public Sub Add( Name As string, Value As string )
		Dim Count as integer = 0
		' A known name only overwrites its value; an unknown one appends a column and sets Flag so
		' Flush rewrites the header.
		For s As integer = Count To Me.Name.Length - 1
			If Me.Name( s ) = Name Then
				Me.Value( s ) = Value
				Return
			End If
		Next s
		Dim length as integer = Me.Name.Length
		' Both arrays grow together so Name(i) and Value(i) stay paired.
		ReDim Preserve Me.Name( length ), Me.Value( length )
		Me.Name( length ) = Name
		Me.Value( length ) = Value
		Flag = True
	End Sub
	Public Sub Flush
		Dim Path_New As string = WorkPath( "Database.db" )
		If Flag Then
			' Old rows keep their shorter field lists; new columns only ever go at the end, so
			' their fields still line up by position.
			Using Reader As New cFile( Path, OpenMode.Input, False )
				Using Writer As New cFile( Path_New, OpenMode.Output, False )
					Reader.Read
					Writer.Write( JoinTab( Name ) )
					For Each Text As string In Reader
						Writer.Write( Text )
					Next Text
				End Using
			End Using
			CreateDirectory( IO.Path.GetDirectoryName( Path ), false )
			FileCopy( Path_New, Path )
			Flag = False
		End If
		Using Writer As New cFile( Path, OpenMode.Append, False )
			Writer.Write( JoinTab( Value ) )
		End Using
	End Sub
	Public Sub Delete
		If File.Exists( Path ) Then
			Dim Path_New As string = WorkPath( "Database.db" )
			Using Reader As New cFile( Path, OpenMode.Input, False )
				Using Writer As New cFile( Path_New, OpenMode.Output, False )
					Writer.Write( Reader.Read )
					For Each Line As string In Reader
						Dim Text() As string = Split( Line, Chr(9) )
						' Every row carrying this key is dropped, not just the first.
						If Text(0) <> DateTime Then Writer.Write( Line )
					Next Line
				End Using
			End Using
			FileCopy( Path_New, Path )
		End If
	End Sub
	Public Sub Replace
		Dim Path_New As string = WorkPath( "Database.db" )
		Using Reader As New cFile( Me.Path, OpenMode.Input, False )
			Using Writer As New cFile( Path_New, OpenMode.Output, False )
				Writer.Write( Reader.Read )
				For Each Line As string In Reader
					Dim Text() As String = Split( Line, Chr( 9 ) )
					' Every row with this key is replaced; if none matches, nothing is added.
					If Text(0) = DateTime Then
						Writer.Write( JoinTab( Value ) )
					Else
						Writer.Write( Line )
					End If
				Next Line
			End Using
		End Using
		FileCopy( Path_New, Me.Path )
	End Sub
	''' <summary>
	''' Values must not contain tabs or line breaks, or the fields shift; for example "a","b"
	''' becomes "a&lt;tab&gt;b".
	''' </summary>
	Public Function JoinTab( List() As string ) As string
		Dim Text As new System.Text.StringBuilder
		For Each Value As string In List
			Text.Append( IIf( Text.Length <> 0, vbTab, "" ) & Value )
		Next Value
		Return Text.ToString
	End Function
End Class
