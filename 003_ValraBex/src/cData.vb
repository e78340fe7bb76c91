Option Explicit On

Public Class cData : Inherits cCore
   '   ====================================================================================================
   '   Data定義
   '   ----------------------------------------------------------------------------------------------------

   Public Sub New(Optional ByVal Path As String = Nothing)
      Me.Path = Path
   End Sub

   ''' <summary>
   ''' After saving, Path names the file just written, so later loads and renames work from that
   ''' file.
   ''' </summary>
   Public Overrides Sub Save(ByVal Path As String)
      Using New cWait(Nothing, False)
         Me.Path = Nothing
         SaveXML(Path, Me)
         Me.Path = Path
      End Using
   End Sub
   ''' <summary>
   ''' A bare name with no "\" uses the folder and extension of the current Path; with Path
   ''' "C:\R\A.rcp", Load("B") reads "C:\R\B.rcp". Path must be set for this.
   ''' </summary>
   Public Overrides Function Load(ByVal Path As String) As cCore
      Using New cWait(Nothing, False)
         If (Path.IndexOfAny("\/".ToCharArray) = -1) Then Path = IO.Path.Combine(IO.Path.GetDirectoryName(Me.Path), Path & IO.Path.GetExtension(Me.Path))
         Load = CType(MyBase.Load(Path), cData)
         ' Path is set only when a load returned an object.
         If isObject(Load) Then CType(Load, cData).Path = Path
      End Using
   End Function

   '   ====================================================================================================
   '   Path関連定義
   '   ----------------------------------------------------------------------------------------------------

   <Xml.Serialization.XmlIgnore()> _
   Public Path As String
   ''' <summary>
   ''' "*" stands for an unnamed data. Setting "" gives "C:\R\*.rcp", and reading it back gives "".
   ''' </summary>
   <Xml.Serialization.XmlIgnore()> _
   Public Property DataName() As String
      Get
         Dim Name As String = IO.Path.GetFileNameWithoutExtension(Path)
         Return IIf(Name = "*", "", Name)
      End Get
      Set(value As String)
         If (value = "") Then value = "*"
         Path = IO.Path.Combine(IO.Path.GetDirectoryName(Path), value & IO.Path.GetExtension(Path))
         Update()
      End Set
   End Property

   '   ====================================================================================================
   '   Accessor定義
   '   ----------------------------------------------------------------------------------------------------

   Public Overridable Function DataFrame() As cFrame

   End Function
   Public Overridable Function DataPage() As cPage

   End Function

   ''' <summary>
   ''' Flag starts True, so with no handler Validate returns True; any handler may set it False.
   ''' </summary>
   Public Event ValidateEvent(ByRef Flag As Boolean)
   Public Function Validate() As Boolean
      Validate = CBool(True)
      RaiseEvent ValidateEvent(Validate)
   End Function
   ''' <summary>
   ''' Returns Nothing by default, and callers treat Nothing as passing.
   ''' </summary>
   Public Overridable Function Check() As String

   End Function

   Public Overridable Function DataDialog() As cDialog
      Return New cDialog(Me.DataFrame(), Me)
   End Function
   Public Function ShowDialog() As Boolean
      Dim Dialog As cDialog = DataDialog()
      Return Dialog.ShowDialog() = DialogResult.OK
   End Function
   Public Function ShowWorkDialog() As Boolean
      Dim Data As cData = WorkLoad()
      Dim Dialog As cDialog = Data.DataDialog()
      Return Dialog.ShowDialog() = DialogResult.OK
   End Function
   ''' <summary>
   ''' The work copy is "Default&lt;ext&gt;" in WorkPath, with its real path kept in
   ''' "Path&lt;ext&gt;". With no work copy, this object is returned.
   ''' </summary>
   Public Overridable Function WorkLoad() As cData
      WorkLoad = LoadXML(WorkPath("Default" & IO.Path.GetExtension(Path)), Me.GetType())
      If (isObject(WorkLoad)) Then
         WorkLoad.Path = My.Computer.FileSystem.ReadAllText(WorkPath("Path" & IO.Path.GetExtension(Path)))
      Else
         Return Me
      End If
   End Function
   Public Sub WorkSave()
      Dim Path As String = Me.Path
      CreateDirectory(WorkPath(""), False)
      ' This must come before Save, because Save points Me.Path at the work file.
      My.Computer.FileSystem.WriteAllText(WorkPath("Path" & IO.Path.GetExtension(Me.Path)), Me.Path, False)
      Save(WorkPath("Default" & IO.Path.GetExtension(Me.Path)))
      ' Restores the object to its own file after Save has pointed it at the work copy.
      Me.Path = Path
   End Sub
End Class
