''' <summary>
''' Wraps a read-only string action that holds a folder path and keeps it in a cWorkStore keyed by
''' "PathSelector" and Name. A left click picks a new folder and writes it to the store. A right
''' click offers a menu that opens the folder in Explorer.
''' </summary>
Public Class cActionPathSelector
    Inherits cAction

    Public Store As cWorkStore
    Public Sub New(ByVal Path As String, ByVal Title As String, Optional ByVal Name As String = Nothing)
        MyBase.New(New cAccess(Title, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessMode.Normal, AccessType.String, Path, Nothing, Nothing, Nothing), Nothing, True, True)
        Access.Edit = False
        Store = New cWorkStore("PathSelector", Name)
        ' The starting value comes from the store, with the constructor's Path passed to its
        ' indexer.
        Me.Path = Store(Path)
    End Sub
    Public Property Path As String
        Get
            Return CType(Me(True), String)
        End Get
        Set(ByVal Value As String)
            Me(True) = Value
        End Set
    End Property
    Public Overrides Sub RaiseClick(ByVal button As System.Windows.Forms.MouseButtons, ByVal Control As System.Windows.Forms.Control, ByVal Form As System.Windows.Forms.Form, ByVal Tag As Object)
        Select Case button
            Case Windows.Forms.MouseButtons.Left
                Dim sPath As String = ShowFolderDialog(Path)
                ' An empty result means the dialog was cancelled, so the path and the store stay
                ' unchanged.
                If sPath <> "" Then
                    Path = sPath
                    Store(Nothing) = sPath
                End If
            Case Windows.Forms.MouseButtons.Right
                Dim menu As New cMenu
                menu.Item(ShowExplorer, Nothing, True)
                menu.Show(Control)
        End Select
    End Sub
    Public WithEvents ShowExplorer As New cAction(Resource.acs.Explorer, Nothing, True, True)
    Private Sub ShowExplorer_Action() Handles ShowExplorer.Action
        ' The quotes keep a path that contains spaces as a single argument to Explorer.
        Shell("Explorer.exe " & """" & Path & """", AppWinStyle.NormalFocus)
    End Sub

End Class
