Public Class cBlock : Inherits cControl
    ''' <summary>
    ''' Measured in 16-pixel rows, so a Size of 3 asks for at least 48 pixels of height.
    ''' </summary>
    Public Size As integer
	Sub New( Optional Size As integer = 0 )
		Me.Size = Size
	End Sub
	Public Function Panel( Optional Ratio As double = 1 ) As cPanelView
		Dim Action As new cPanelView : Action.Ratio = Ratio
		AddControl( Action )
		Return Action
	End Function
	Public Function List( List_ As Object, Optional Type As System.Type = Nothing, Optional Data As cCore = Nothing, Optional Ratio As double = 1, Optional Active As boolean = true, Optional Size As integer = 0 ) As cListView
		Dim Action As new cListView( Ratio, Nothing )
		Action.Size = Size
		Action.List = List_
		Action.Type = Type
		Action.Data = Data
		Action.Active = Active
		AddControl( Action )
		Return Action
	End Function
	Public Function Stream( Stream_ As cStream, Optional Ratio As double = 1 ) As cStreamView
		Dim Action As new cStreamView( Stream_, Ratio )
		AddControl( Action )
		Return Action
	End Function
	Public Function Graph( Graph_ As cGraph, Optional Ratio As double = 1 ) As cGraphView
		Dim Action As new cGraphView( Graph_, Ratio )
		AddControl( Action )
		Return Action
	End Function
    Public Overrides Sub ControlResize
        Dim X As integer
        Dim W As integer = Control.Width
        Dim H As integer = Control.Height
        For Each Data As cControl In Member
            ' Ratios are fractions of the full width and are not normalised: at a width of 600,
            ' ratios 0.5 and 0.25 give 300 at x=0 and 150 at x=300, while two ratios of 1 push the
            ' second child off the edge.
            Dim W_ As integer = CInt( W * Data.Ratio )
            Data.Control.Dock = DockStyle.None
            Data.Control.Left = X
            Data.Control.Size = New Size( W_, H )
            X = X + W_
        Next Data
    End Sub
	Public Overrides Function ControlSetup As integer
		Dim Size As integer
		For Each Action As cControl In Member
			' The children sit side by side, so the tallest one sets the height.
			Size = Math.Max( Size, Action.ControlSetup )
		Next Action
		SetupSize = Math.Max( Me.Size * 16, Size )
		ControlResize
		Return Size
	End Function
End Class
