Imports System.Windows.Forms
Imports System.Xml.Serialization

Public Class cData
  Inherits cCore

  Public Sub New(Optional ByVal Path As String = Nothing)
    Me.Path = Path
  End Sub

  <XmlIgnore()> Public Path As String

  ' 儲存資料
  Public Overrides Sub Save(ByVal Path As String)
    Using New cWait
      ' After saving, Path points to the written file. If SaveXML throws, Path stays Nothing.
      Me.Path = Nothing
      SaveXML(Path, Me)
      Me.Path = Path
    End Using
  End Sub

  ' 載入資料
  Public Overrides Function Load(ByVal Path As String) As cCore
    Using w As New cWait
      ' A bare name takes the current folder and extension: with Path C:\R\A.rcp, Load("B")
      ' opens C:\R\B.rcp.
      If Path.IndexOfAny("\/".ToCharArray) = -1 Then Path = IO.Path.Combine(IO.Path.GetDirectoryName(Me.Path), Path & IO.Path.GetExtension(Me.Path))
      Dim Obj As cData = MyBase.Load(Path)
      If isObject(Obj) Then
        Obj.Path = Path
      End If
      Return Obj
    End Using
  End Function

  <XmlIgnore()> Public Property DataName() As String
    Get
      Dim Name As String = IO.Path.GetFileNameWithoutExtension(Path)
      ' In the file name, "*" stands for an empty name, both ways.
      Return iif(Name = "*", "", Name)
    End Get
    Set(ByVal Value As String)
      If Value = "" Then Value = "*"
      Path = IO.Path.Combine(IO.Path.GetDirectoryName(Path), Value & IO.Path.GetExtension(Path))
      Update()
    End Set
  End Property

  Public Overridable Function DataFrame() As cFrame
    Return Nothing
  End Function

  ' 驗證資料事件
  Public Event ValidateEvent(ByRef Flag As Boolean)

  Public Function Validate() As Boolean
    ' The data is valid unless a ValidateEvent handler sets Flag to False. With no handlers, the
    ' result is True.
    Dim Flag As Boolean = True
    RaiseEvent ValidateEvent(Flag)
    Return Flag
  End Function

  Public Function ShowDialog(Optional ByVal Form As Form = Nothing) As Boolean
    Dim d As New cDialog(Me)
    Return d.ShowDialog(Form) = DialogResult.OK
  End Function

  Public Sub Show(Optional ByVal Form As Form = Nothing)
    Dim d As New cDialog(Me)
    d.Show(Form)
  End Sub

  ' 載入工作資料
  Public Overridable Function WorkLoad() As cData
    ' Falls back to Me when no work copy loads. The real path comes from the Path file.
    Dim Obj As cData = LoadXML(WorkPath("Default" & IO.Path.GetExtension(Path)), Me.GetType())
    If isObject(Obj) Then
      Obj.Path = My.Computer.FileSystem.ReadAllText(WorkPath("Path" & IO.Path.GetExtension(Path)))
      Return Obj
    Else
      Return Me
    End If
  End Function

  ' 儲存工作資料
  Public Sub WorkSave()
    Dim SPath As String = Path
    CreateDirectory(WorkPath(""), False)
    ' This is written before Save, which moves Path to the work copy. SPath restores it
    ' afterwards.
    My.Computer.FileSystem.WriteAllText(WorkPath("Path" & IO.Path.GetExtension(Path)), Path, False)
    Save(WorkPath("Default" & IO.Path.GetExtension(Path)))
    Path = SPath
  End Sub

  Public Function LoadMaster() As cData
    ' The master file sits beside Path with the same extension, and a missing one throws.
    Dim Obj As cData = Load(ChangePathName(Path, "Master"))
    If isNothing(Obj) Then
      Throw New Exception(Resource.msg.ErrMasterFile)
    End If
    Return Obj
  End Function

  ' 變更檔案名稱
  Public Function ChangePathName(ByVal Path As String, ByVal Name As String) As String
    Return IO.Path.Combine(IO.Path.GetDirectoryName(Path), Name & IO.Path.GetExtension(Path))
  End Function

End Class
