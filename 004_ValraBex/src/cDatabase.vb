''' <summary>
''' There is one tab-separated file per month. The first line holds the column names, and each
''' later line is one record keyed by its first column.
''' </summary>
Public Class cDatabase
  Public Path As String
  Public DateTime As String
  Public Name() As String = {}
  Public Value() As String
  Public Flag As Boolean

  Public Sub New(ByVal Path As String, ByVal DateTime As Date, ByVal FilePath As String, ByVal Judge As Boolean)
    Me.Path = Path & "\" & Format(DateTime, "yyyy_MM") & ".db"
    Me.DateTime = Format(DateTime, "yyyy/MM/dd HH:mm:ss")
    If IO.File.Exists(Me.Path) Then
      Dim fl As New cFile(Me.Path, OpenMode.Input, False)
      Try
        Me.Name = Split(fl.Read, vbTab)
        ' Values line up with the existing header, and columns left unset are written empty.
        ReDim Me.Value(Me.Name.Length - 1)
      Finally
        If fl IsNot Nothing Then fl.Dispose()
      End Try
    End If
    Me.Add("_DateTime", Me.DateTime)
    Me.Add("_FilePath", FilePath)
    Me.Add("_Judge", Judge)
  End Sub

  Public Sub Add(ByVal Name As String, ByVal Value As String)
    Dim i As Integer
    For i = 0 To Me.Name.Length - 1
      If Me.Name(i) = Name Then
        Me.Value(i) = Value
        Exit Sub
      End If
    Next
    ' An unknown name becomes a new column, and Flag is set so Flush rewrites the header.
    i = Me.Name.Length
    ReDim Preserve Me.Name(i)
    ReDim Preserve Me.Value(i)
    Me.Name(i) = Name
    Me.Value(i) = Value
    Me.Flag = True
  End Sub

  Public Sub Flush()
    If Me.Flag Then
      ' When the header has changed, the file is rebuilt in the work folder with the new header
      ' and the old rows unchanged, then copied back.
      Using fl As New cFile(Me.Path, OpenMode.Input, False), tmp As New cFile(WorkPath("Database.db"), OpenMode.Output, False)
        Dim Str As String
        fl.Read()
        tmp.Write(Me.JoinTab(Me.Name))
        For Each Str In fl
          tmp.Write(Str)
        Next
      End Using
      CreateDirectory(IO.Path.GetDirectoryName(Me.Path), False)
      FileCopy(WorkPath("Database.db"), Me.Path)
      Me.Flag = False
    End If
    Using fl As New cFile(Me.Path, OpenMode.Append, False)
      fl.Write(Me.JoinTab(Me.Value))
    End Using
  End Sub

  Public Sub Delete()
    If IO.File.Exists(Me.Path) Then
      Dim TmpFile As String = WorkPath("Database.db")
      Using fl As New cFile(Me.Path, OpenMode.Input, False), tmp As New cFile(TmpFile, OpenMode.Output, False)
        Dim Sel() As String
        Dim Str As String
        tmp.Write(fl.Read())
        For Each Str In fl
          Sel = Split(Str, vbTab)
          ' Records match by a timestamp with seconds resolution, so every row from the same
          ' second is removed.
          If Sel(0) <> Me.DateTime Then
            tmp.Write(Str)
          End If
        Next
      End Using
      FileCopy(TmpFile, Me.Path)
    End If
  End Sub

  Public Sub Replace()
    ' Delete, Replace and Flush all rebuild through the same temp file, so they must not
    ' overlap.
    Dim TmpFile As String = WorkPath("Database.db")
    Using fl As New cFile(Me.Path, OpenMode.Input, False), tmp As New cFile(TmpFile, OpenMode.Output, False)
      Dim Sel() As String
      Dim Str As String
      tmp.Write(fl.Read())
      For Each Str In fl
        Sel = Split(Str, vbTab)
        If Sel(0) = Me.DateTime Then
          tmp.Write(Me.JoinTab(Me.Value))
        Else
          tmp.Write(Str)
        End If
      Next
    End Using
    FileCopy(TmpFile, Me.Path)
  End Sub

  Public Function JoinTab(ByVal List() As String) As String
    Dim s As New System.Text.StringBuilder
    For Each Item As String In List
      s.Append(iif(s.Length <> 0, vbTab, "") & Item)
    Next
    Return s.ToString()
  End Function

End Class
