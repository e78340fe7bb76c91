Public Class cControl : Inherits cCore
	Public WithEvents Action As new cAction( New cAccess( "", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing ), Nothing, True, True )
	Public Active0 As boolean = true
	Public Active_ As boolean = true
	Public Parent As cControl
	Public Member As new List( Of cControl )
	Public Ratio As double = 1

	Public Overridable Sub ShowPage
		For Each Control As cControl In Member
			Control.ShowPage
		Next Control
	End Sub
	''' <summary>
	''' The effective state needs both flags, and the setter changes only Active_, so Active0 can
	''' hold a control inactive.
	''' </summary>
	Public Overridable Property Active As boolean
		Get
			Return Active0 And Active_
		End Get
		Set( Active_ As boolean )
			Me.Active_ = Active_
		End Set
	End Property
	''' <summary>
	''' Stops at the first child that refuses; no children means true.
	''' </summary>
	Public Overridable Function Request As boolean
		For Each Item As cControl In Member
			If Not Item.Request Then Return false
		Next Item
		Return true
	End Function
	Public Overridable Function Check As boolean
		For Each Item As cControl In Member
			If Not Item.Check Then Return false
		Next Item
		Return true
	End Function
	Public Overridable Sub ActiveFrame( Active As boolean )
		For Each Control As cControl In Member
			Control.ActiveFrame( Active )
		Next Control
	End Sub
	''' <summary>
	'''  内容が更新されたことをフレームに通知する関数。
	''' </summary>
	Public Overridable Sub Touch
		' The top control must override this, because Parent is Nothing there; GetForm,
		' MasterSetup, ShowWarning and ClearWarning depend on the same override.
		Parent.Touch
	End Sub
	Public Overridable Sub StartFrame( Master As cMaster, FrameName As string )
		' Children resolve their titles before this control does.
		For Each Action As cControl In Member
			Action.StartFrame( Master, FrameName )
		Next Action
		If IsObject( Me.Action ) Then
			If Me.Action.AccessName <> "" Then
				' The frame-wide key goes first, then the form-specific key with that result as
				' the default, so a form entry overrides; for FrameName "Main" and AccessName
				' "Save" the keys are "Main.Save" then the form name plus "_Main.Save".
				Me.Action.Access.Title = Program.GetLanguage( FrameName & "." & Me.Action.AccessName, Me.Action.Access.Title, True )
				Me.Action.Access.Title = Program.GetLanguage( Master.Form.Name & "_" & FrameName & "." & Me.Action.AccessName, Me.Action.Access.Title, True )
			End If
		End If
	End Sub
	Public Overridable Sub MasterSetup
		Parent.MasterSetup
	End Sub
	Public Overridable Sub ControlStart
		For Each Control As cControl In Member
			Control.ControlStart
		Next Control
	End Sub
	Public Overridable Sub ControlTopProfile
		For Each Control As cControl In Member
			Control.ControlTopProfile
		Next Control
	End Sub
	Public Overridable Sub ControlTouch
		' Unlike Touch, this stops quietly at the top.
		If IsObject( Parent ) Then Parent.ControlTouch
	End Sub
	Public Overridable Function GetForm As Form
		Return Parent.GetForm
	End Function
	Public Overridable Sub ShowWarning( Text As String, CellBox As cCellBox )
		Parent.ShowWarning( Text, CellBox )
	End Sub
	Public Overridable Sub ClearWarning
		Parent.ClearWarning
	End Sub

	''' <summary>
	''' Tag points back from the UserControl to this object; the parents' layout switches Dock to
	''' None.
	''' </summary>
	Public WithEvents Control As new UserControl With { .Tag=Me, .Dock=DockStyle.Fill }
	Public SetupSize As integer

	Public Overridable Sub Dispose
		Control.Dispose()
	End Sub
	Private Sub Control_Resize( sender As Object, e As EventArgs ) Handles Control.Resize
		ControlResize()
	End Sub
	Public Overridable Sub ControlResize
	End Sub
	Public Overridable Function ControlSetup As integer
		Dim Size As integer
		For Each Action As cControl In Member
			' The children stack vertically, so their heights add up; cPage reads the total from
			' SetupSize.
			Size = Size + Action.ControlSetup
		Next Action
		SetupSize = Size
		ControlResize
		Return Size
	End Function
	Public Overridable Sub SetActive( Flag As boolean )
		For Each Action As cControl In Member
			Action.SetActive( Flag )
		Next Action
	End Sub
	Public Function isParent As boolean
		Return IsObject( Parent )
	End Function
	Public Overridable Sub Notice( Control As cControl )
		If isParent Then Parent.Notice( Me )
	End Sub

	''' <summary>
	''' Member order is the layout order used by ControlResize.
	''' </summary>
	Public Sub AddMember( Action As cControl )
		Action.Parent = Me
		Member.Add( Action )
	End Sub
	Public Sub RemoveMember( Action As cControl )
		Member.Remove( Action )
	End Sub
	''' <summary>
	''' This keeps the logical tree and the Windows Forms control tree in step.
	''' </summary>
	Public Sub AddControl( Control As cControl )
		AddMember( Control )
		Me.Control.Controls.Add( Control.Control )
	End Sub
	Public Sub RemoveControl( Control As cControl )
		RemoveMember( Control )
		Me.Control.Controls.Remove( Control.Control )
	End Sub
	Public Function Visible As boolean
		' A control collapsed to zero height counts as hidden.
		Return Control.Height <> 0
	End Function
	Public Overridable Sub ControlUpdate
		For Each Control As cControl In Member
			Control.ControlUpdate
		Next Control
	End Sub
End Class

Public Class cPage : Inherits cControl
	Sub New
	End Sub
	Sub New( Action As cAction )
		Me.Action = Action
	End Sub
	Public Function Block( Optional Size As integer = 0 ) As cBlock
		Dim Action As new cBlock( Size )
		AddControl( Action )
		Return Action
	End Function
	Public Overrides Sub ControlResize
		Dim W As integer = Control.Width
		Dim Y As integer
		For Each Data As cControl In Member
			Data.Control.Dock = DockStyle.None
			Data.Control.Location = New Point( 0, Y )
			Dim H As integer = Data.SetupSize
			' A child with no setup height takes the full page height, so children after it start
			' below the visible area.
			If H = 0 Then H = Control.Height
			Data.Control.Size = New Size( W, H )
			Y = Y + H
		Next Data
	End Sub
End Class
