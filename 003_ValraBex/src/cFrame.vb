' Wraps a control in a tab page and lets a cMaster drive it: the master's close, check, request,
' setup, update, data-load, start and activate events are forwarded to this frame's members, while
' warnings, touch and setup requests go back up to the master when one is set. ShowDialog and Show
' host the frame in a new cDialog, and that dialog's Closeed event clears the Dialog field and is
' raised again from the frame. StartFrame uses reflection over the fields of the type held in Type
' to find cAction values and bind them to the master.
Option Strict On
Imports ValraBex.Basic
Imports System.Windows.Forms
Imports System.IO
Public Class cFrame
    Inherits cTabFrame
    Public Event ItemUpdate()

    Public Tag As Object
    Public Name As String
    Public WithEvents Master As cMaster
    Public CustomNameBar As Boolean
    Public CustomNameBarFullPath As Boolean
    Public Flush As Boolean
    Public SizeX, SizeY As Integer
    Public Resize2 As Boolean = True
    Public WithEvents Dialog As cDialog
    Public [Type] As System.Type

    Public Sub RaiseItemUpdater()
        RaiseEvent ItemUpdate()
    End Sub

    ''' <summary>
    ''' A SizeX of 0 makes the frame take both sizes from the control; for a 300x200 control,
    ''' passing SizeX 0 gives SizeX 300 and SizeY 200. A SizeY of 0 alone is kept as is.
    ''' </summary>
    Sub New(ByVal Name As String, ByVal Title As String, Optional ByVal Control As Control = Nothing, Optional ByVal SizeX As Integer = 600, Optional ByVal SizeY As Integer = 400, Optional ByVal Resize As Boolean = True)
        MyBase.New("")
        MyClass.Tab = New TabPage(Title)
        MyClass.Name = Name
        Me.Board = Control
        Me.SizeX = SizeX
        Me.SizeY = SizeY
        Me.Resize2 = Resize
        If isObject(Control) Then
            Me.Control.Controls.Add(Control)
            If Me.SizeX = 0 Then
                Me.SizeX = Control.Width
                Me.SizeY = Control.Height
            End If
        End If
    End Sub

    Public Overridable Sub Close()

    End Sub

    Public Overrides Sub ClearWarning()
        ' With a master, warnings go to it so they appear on the shared form; without one, the
        ' base class shows them.
        If Not isObject(Master) Then MyBase.ClearWarning() Else Master.ClearWarning()
    End Sub

    Public Overrides Function GetForm() As Form
        Return Master.Form
    End Function

    Public Overrides Sub ShowWarning(ByVal Text As String, ByVal CellBox As cCellBox)
        If Not isObject(Master) Then MyBase.ShowWarning(Text, CellBox) Else Master.ShowWarning(Text, CellBox)
    End Sub

    ''' <summary>
    ''' Docks the frame's own control to fill Panel and returns Me for chaining.
    ''' </summary>
    Public Function Make(ByVal Panel As Control) As cTabFrame
        Control.Dock = DockStyle.Fill
        Panel.Controls.Add(Control)
        Return Me
    End Function

    ''' <summary>
    ''' Storing the dialog in the WithEvents Master field hooks this frame's Master_ handlers to
    ''' that dialog's events.
    ''' </summary>
    Public Overridable Sub SetDialog(ByVal Dialog As cDialog)
        Master = Dialog
    End Sub
    ''' <summary>
    ''' Each flag's current value is the default for the lookup keyed by Name plus a suffix; CBool
    ''' throws if the returned text is not a boolean.
    ''' </summary>
    Public Sub GetCustom()
        CustomNameBar = CBool(mProgram.Program.GetLanguageValue(Name & ".CustomNameBar", CStr(CustomNameBar)))
        CustomNameBarFullPath = CBool(mProgram.Program.GetLanguageValue(Name & ".CustomNameBarFullPath", CStr(CustomNameBarFullPath)))
    End Sub

    Public Overrides Sub Touch()
        ' Unlike ControlTouch, this needs Master to be set.
        Master.SetTouch(True)
    End Sub

    Private Sub Master_Close() Handles Master.Close
        Close()
    End Sub

    ''' <summary>
    ''' The flag is ANDed, so once any handler sets it to False it stays False.
    ''' </summary>
    Private Sub Master_ControlCheck(ByRef Flag As Boolean) Handles Master.ControlCheck
        Flag = Flag And Check()
    End Sub

    Private Sub Master_ControlConfirm(ByRef Flag As Boolean) Handles Master.ControlRequest
        Flag = Flag And Request()
    End Sub

    Private Sub Master_ControlSetup() Handles Master.ControlSetup
        Dim S As Integer = ControlSetup()
        Dim A As Integer = Control.Height
    End Sub

    Private Sub Master_ControlUpdate() Handles Master.ControlUpdate
        ControlUpdate()
    End Sub

    ''' <summary>
    ''' Clearing Master detaches the WithEvents handlers, so the master's events no longer reach
    ''' this frame.
    ''' </summary>
    Private Sub Control_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Control.Disposed
        Master = Nothing
    End Sub


    Public Overrides Sub ControlTouch()
        If Not isObject(Master) Then MyBase.ControlTouch() Else Master.SetTouch(True)
    End Sub
    Public Function ShowDialog() As Boolean
        Dialog = New cDialog(Me, Nothing)
        Return (Dialog.ShowDialog) = DialogResult.OK
    End Function
    Public Sub Show(ByVal Data As cData)
        Dialog = New cDialog(Me, Data)
        Dialog.Show(Nothing)
    End Sub

    Public Sub Frame(ByVal Frame As cTabFrame)
        Page(Frame)
    End Sub

    ''' <summary>
    ''' Builds an unnamed child frame inside Panel that shares this frame's master, then reruns the
    ''' master's setup; Master must not be Nothing here.
    ''' </summary>
    Public Function Frame(ByVal Panel As Panel) As cFrame
        Dim F As cFrame = New cFrame("", "")
        F.SetPanel(Panel)
        F.Master = Master
        F.Master.MasterSetup()
        Return F
    End Function
    Public Sub SetPanel(ByVal Panel As Panel)
        Control.Dock = DockStyle.Fill
        Panel.Controls.Add(Control)
        ' The Tag lets code that holds only the panel reach the frame.
        Panel.Tag = Me
    End Sub

    Public Overrides Sub MasterSetup()
        If isObject(Master) Then Master.MasterSetup()
    End Sub
    Public Overridable Sub DataLoad(ByVal Path As String)

    End Sub

    Private Sub Master_DataLoadEvent(ByVal Path As String) Handles Master.DataLoadEvent
        DataLoad(Path)
    End Sub
    Public Event Closeed()

    Private Sub Dialog_Closeed() Handles Dialog.Closeed
        Dialog = Nothing
        RaiseEvent Closeed()
    End Sub

    Private Sub Master_StartFrame() Handles Master.StartFrame
        StartFrame(Master, Name)
    End Sub

    Public Overrides Sub StartFrame(ByVal Master As cMaster, ByVal FrameName As String)

        ' Without a Type, no fields are scanned and only the base start runs.
        If isObject(MyClass.Type) Then
            Dim IF1 As System.Reflection.FieldInfo
            Dim IF2 As Reflection.FieldInfo
            Dim N As String
            Dim A As Object
            For Each IF2 In MyClass.Type.GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static Or Reflection.BindingFlags.DeclaredOnly)
                N = IF2.Name
                IF1 = MyClass.Type.GetField(IF2.Name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static Or Reflection.BindingFlags.DeclaredOnly)
                A = IF1.GetValue(Me)
                ' A leading underscore is dropped, so a field "_Save" is bound under the name
                ' "Save".
                If N.Substring(0, 1) = "_" Then N = N.Substring(1)
                Dim Action As cAction = TryCast(A, cAction)
                If isObject(Action) Then
                    If isObject(Action.AccessName) Then
                        ' The custom lookup works on a copy of the action's access, keyed by the
                        ' form name and AccessName, and the copy then replaces the original.
                        Dim NAC As cAccess = New cAccess(Action.Access)
                        mProgram.Program.GetCustom(NAC, Master.Form.Name & "." & Action.AccessName, True)
                        Action.Access = NAC
                    End If
                    Action.SetMaster(Master, N)
                End If
            Next
        End If
        ' The base start gets the Name field, not the FrameName argument.
        MyBase.StartFrame(Master, Name)

    End Sub


    Private Sub Master_ActiveFrame(ByVal Active As Boolean) Handles Master.ActiveFrame
        ActiveFrame(Active)
    End Sub
End Class
