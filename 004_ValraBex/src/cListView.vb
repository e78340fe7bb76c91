''' <summary>
''' Shows a list of records as an editable grid and writes edits back to the record list. MakeList
''' reads every record in List through the visible actions in Items and fills ListWork, the grid
''' model. View raises build, setup and panel events, and the handlers here answer them with sizing
''' and scrolling, cell drawing and the cursor box. MoveCursor commits any pending CellBox edit into
''' ListWork, moves the cursor, and places CellBox over the new cell. RequestLoop rebuilds List from
''' the non-blank grid rows, and CheckLoop validates those rows. Refresh discards ListWork so the
''' grid is rebuilt from List whenever the data, page or active state changes.
''' </summary>
Public Class cListView
    Inherits cControl
    ''' <summary>
    ''' List may be Nothing, in which case the first build event calls MakeList to create the grid.
    ''' The Item calls add the popup entries in menu order, and each entry's click goes to the
    ''' matching handler further down.
    ''' </summary>
    Sub New(ByVal Control As cControl, Optional ByVal Ratio As Double = 1, Optional ByVal List As cListViewYY = Nothing)
        MyBase.New(Control)

        View = New cViewBox
        Me.Control.Controls.Add(View)
        View.Dock = DockStyle.Fill
        Me.Control.Dock = DockStyle.Fill
        ListWork = List
        CellBox = New cCellBox
        View.Controls.Add(CellBox)
        View.PopupMenu = New cMenu
        With View.PopupMenu

            .Item(CutButton, Nothing)
            .Item(CopyButton, Nothing)
            .Item(PasteButton, Nothing)
            .Item(Nothing, Nothing)
            .Item(InsertButton, Nothing)
            .Item(DeleteButton, Nothing)
            .Item(Nothing, Nothing)
            .Item(CursorButton, Nothing)
            .Item(MoveButton, Nothing)
            .Item(Nothing, Nothing)
            .Item(ExcelButton, Nothing)
            .Item(Nothing, Nothing)
            .Item(RangeAppendButton, Nothing)

        End With


    End Sub
    ' =============================================================================================
    Sub ShowList(ByVal List As cList)

        ' Builds a fresh grid from a cList: one column per X title, one row per Y title, and each
        ' cell's text from the row's cell value. ListWork is then set, so the build handler skips
        ' MakeList.
        ListWork = New cListViewYY
        Dim X, Y As Integer
        With List
            For X = 0 To .CountX() - 1
                ListWork.AddX(.TitleX(X, 0))
            Next
            For Y = 0 To .CountY() - 1
                ListWork.AddY(.TitleY(0, Y))
                For X = 0 To .CountX() - 1
                    ListWork.Text(X, Y) = .Rows(Y).Cell(X).Value
                Next
            Next
        End With
        View.Build()

    End Sub

    ' =============================================================================================
    Public ListMember As New List(Of cAction)
    Public SIze3 As Integer
    ' =============================================================================================


    Public ListActive0 As Boolean = True

    ' =============================================================================================
    Public WithEvents Data As cCore
    Public WithEvents Action As cAction
    Public WithEvents CellBox As cCellBox
    Public DataActive As Boolean = True
    Public PanelActive As Boolean = True
    Public ListActive1 As Boolean = True
    Public WithEvents View As cViewBox
    ''' <summary>
    ''' Widths and heights per column and row, with the title columns or rows at the start;
    ''' MoveScrollX indexes data columns as SizeX(index + TitleLengthX).
    ''' </summary>
    Public SizeX, SizeY As New cDim(Of Integer)
    ''' <summary>
    ''' Pixel boundaries of the cells currently laid out; the last element is the far edge of the
    ''' last cell.
    ''' </summary>
    Public CellX, CellY As New cDim(Of Integer)
    Public CellLengthX As Integer
    Public CellLengthY As Integer
    ''' <summary>
    ''' CursorX/CursorY is the anchor cell and SelectX/SelectY the opposite corner; when both pairs
    ''' are equal the selection is a single cell.
    ''' </summary>
    Public CursorX, CursorY As Integer
    Public SelectX, SelectY As Integer
    ''' <summary>
    ''' Cell under the mouse at drag start, and DragList is a snapshot of the grid taken at that
    ''' moment.
    ''' </summary>
    Public DragX, DragY As Integer
    Public DragList As cListViewYY
    Public WithEvents ListWork As cListViewYY
    ''' <summary>
    ''' Popup commands; their Active flags are recalculated by EditActive.
    ''' </summary>
    Public WithEvents CutButton As New cAction(Resource.acs.Cut, Nothing, True, True, Nothing)
    Public WithEvents CopyButton As New cAction(Resource.acs.Copy, Nothing, True, True, Nothing)
    Public WithEvents PasteButton As New cAction(Resource.acs.Paste, Nothing, True, True, Nothing)
    Public WithEvents InsertButton As New cAction(Resource.acs.Insert, Nothing, True, True, Nothing)
    Public WithEvents DeleteButton As New cAction(Resource.acs.Delete, Nothing, True, True, Nothing)
    Public WithEvents CursorButton As New cAction(Resource.acs.CursorButton, Nothing, True, True, Nothing)
    Public WithEvents MoveButton As New cAction(Resource.acs.MoveButton, Nothing, True, True, Nothing)
    Public WithEvents ExcelButton As New cAction(Resource.acs.ExcelButton, Nothing, True, True, Nothing)
    Public WithEvents RangeAppendButton As New cAction(Resource.acs.RangeAppend, Nothing, True, True, Nothing)

    ''' <summary>
    ''' Late-bound record collection; the code here needs Count, an indexer, Clear and Add. [Type]
    ''' is the record type NewObject creates when new rows are written back.
    ''' </summary>
    Public List As Object
    Public [Type] As Type
    Public Items As New List(Of cAction)
    Public Group3 As String
    Public GroupList As New List(Of String)

    ''' <summary>
    ''' Creates an action for one field and appends it to Items. Items order decides column order
    ''' for the visible actions.
    ''' </summary>
    Public Function Item3(ByVal Access As cAccess) As cAction
        Dim X As New cAction(Access, Nothing, True, True, Nothing)
        Items.Add(X)
        Return X
    End Function

    Public Sub MakeGroup()

    End Sub

    Public Function isCursor() As Boolean
        Return CursorX = SelectX And CursorY = SelectY
    End Function

    ''' <summary>
    ''' Copy needs a range, paste needs a single cell, and cut and delete need a range. Every
    ''' command except copy also needs ListActive. Insert also needs at least one flagged column or
    ''' row, which the two loops look for.
    ''' </summary>
    Public Sub EditActive()
        Dim X, Y As Integer, Flag As Boolean
        CopyButton.Active = Not isCursor()
        PasteButton.Active = isCursor() And ListActive()
        CutButton.Active = ListActive() And Not isCursor()
        RangeAppendButton.Active = ListActive()
        For X = 0 To ListWork.LengthX() - 1
            If ListWork.FlagX(X) Then
                Flag = True
                Exit For
            End If
        Next
        For Y = 0 To ListWork.LengthY() - 1
            If ListWork.FlagY(Y) Then
                Flag = True
                Exit For
            End If
        Next

        InsertButton.Active = Flag And ListActive()
        DeleteButton.Active = ListActive() And Not isCursor()
    End Sub

    ' =============================================================================================
    Public Sub FlushList()
        ' ControlTouch runs first, then Build rebuilds the layout and redraws from the edited
        ' ListWork.
        ControlTouch()
        View.Build()
    End Sub
    ' =============================================================================================

    Private Sub cListControl_FrameSetup(ByVal Canvas As cCanvas) Handles View.BuildEvent
        ' Handles the build event. After computing sizes, the loops find the smallest start column
        ' and row from which the rest of the grid fits on the canvas, and SetScroll uses them as
        ' the scroll limits.
        Dim XX, YY As Integer
        If isNothing(ListWork) Then MakeList(False)
        ListWork.CalcSizeX(Canvas, SizeX, False)
        ListWork.CalcSizeY(Canvas, SizeY)
        For XX = 0 To ListWork.LengthX() - 1
            ListWork.CalcCellX(Canvas, CellX, SizeX, XX, -1)
            ' For example, with a canvas 400 wide and 10 columns of 100, the loop stops at the
            ' first start column whose far edge falls under 400. If no start fits, XX ends at
            ' LengthX.
            If CellX(CellX.Length - 1) < Canvas.SizeX Then Exit For
        Next
        For YY = 0 To ListWork.LengthY() - 1
            ListWork.CalcCellY(Canvas, CellY, SizeY, YY, -1)
            If CellY(CellY.Length - 1) < Canvas.SizeY Then Exit For
        Next
        View.SetScroll(XX, YY)
        ' Every rebuild puts the cursor back at the first cell.
        MoveCursor(0, 0)

    End Sub

    ''' <summary>
    ''' True when column px lies between the scroll position and the last laid-out data column, so
    ''' the cursor cell is on screen.
    ''' </summary>
    Public Function isShowCursorX(ByVal px As Integer) As Boolean
        Return isRange(0, px - View.ScrollX, CellX.Length - ListWork.TitleLengthX() - 1)
    End Function

    Public Function isShowCursorY(ByVal py As Integer) As Boolean
        Return isRange(0, py - View.ScrollY, CellY.Length - ListWork.TitleLengthY() - 1)
    End Function

    ''' <summary>
    ''' Clamps px to a valid column, changing the caller's variable through ByRef, and scrolls so
    ''' that column is visible. Moving left scrolls straight to it. Moving past the visible window,
    ''' with a margin of two columns, walks back from px subtracting widths until the space runs
    ''' out.
    ''' </summary>
    Public Function MoveScrollX(ByRef px As Integer) As Integer
        px = Math.Max(0, Math.Min(px, ListWork.LengthX() - 1))
        If View.ScrollX > px Then
            View.ScrollX = px
        Else
            If Not isRange(0, px - View.ScrollX, CellX.Length - ListWork.TitleLengthX() - 3) Then
                Dim X, Y, Width As Integer
                Width = View.Width
                For X = 0 To ListWork.TitleLengthX() - 1
                    Width -= SizeX(X)
                Next
                ' Example: view width 300, title width 50, columns 100 wide, px = 5. The remaining
                ' width goes 250, 150, 50, then -50 at Y = 3, so ScrollX becomes 4 and columns 4
                ' and 5 are shown.
                For Y = px To 0 Step -1
                    Width -= SizeX(Y + ListWork.TitleLengthX())
                    If Width < 0 Then
                        View.ScrollX = Y + 1
                        Return px
                    End If
                Next
                ' Every column from 0 to px fits, so scrolling starts at the first column.
                View.ScrollX = 0
            End If

        End If
        Return px
    End Function

    ''' <summary>
    ''' Same as MoveScrollX but for rows, measured against the control height and the row heights in
    ''' SizeY.
    ''' </summary>
    Public Function MoveScrollY(ByRef py As Integer) As Integer
        py = Math.Max(0, Math.Min(py, ListWork.LengthY() - 1))
        If View.ScrollY > py Then
            View.ScrollY = py
        Else
            If Not isRange(0, py - View.ScrollY, CellY.Length - ListWork.TitleLengthY() - 3) Then
                Dim X, Y, Height As Integer
                Height = Control.Height
                For X = 0 To ListWork.TitleLengthY() - 1
                    Height -= SizeY(X)
                Next
                For Y = py To 0 Step -1
                    Height -= SizeY(Y + ListWork.TitleLengthY())
                    If Height < 0 Then
                        View.ScrollY = Y + 1
                        Return py
                    End If
                Next

                View.ScrollY = 0
            End If
        End If
        Return py
    End Function


    ''' <summary>
    ''' Handles the setup event: lays out the visible cells from the current scroll position, then
    ''' draws the grid.
    ''' </summary>
    Private Sub cListControl_FrameDraw(ByVal Canvas As cCanvas) Handles View.SetupEvent
        CellLengthX = ListWork.CalcCellX(Canvas, CellX, SizeX, View.ScrollX, -1)
        CellLengthY = ListWork.CalcCellY(Canvas, CellY, SizeY, View.ScrollY, -1)
        ListWork.Draw(Canvas, CellX, CellY, View.ScrollX, View.ScrollY)
    End Sub

    ''' <summary>
    ''' A change in flags only needs a redraw, while a content change needs a full rebuild.
    ''' </summary>
    Private Sub List_FlagUpdate() Handles ListWork.FlagUpdate
        View.Setup()
    End Sub

    Private Sub List_Update() Handles ListWork.Update
        View.Build()
    End Sub


    ''' <summary>
    ''' Records the pressed cell and clears the selection corner. A press that resolves to -1 on
    ''' both axes toggles all flags. Any other press without Ctrl clears the flags, so Ctrl adds to
    ''' the existing marks. The snapshot lets each drag step start again from this state.
    ''' </summary>
    Private Sub cListControl_DragStart(ByVal x1 As Integer, ByVal y1 As Integer, ByVal Button As System.Windows.Forms.MouseButtons) Handles View.DragStart
        DragX = ListWork.CalcMouseX(CellX, x1, View.ScrollX)
        DragY = ListWork.CalcMouseY(CellY, y1, View.ScrollY)
        SelectX = -1
        SelectY = -1
        If DragX = -1 And DragY = -1 Then
            ListWork.FlagXY = Not ListWork.FlagXY
        Else
            If (Control.ModifierKeys And Keys.Control) = 0 Then
                ListWork.FlagXY = False
            End If
        End If
        DragList = ListWork.Clone()
    End Sub
    ' =============================================================================================
    Private Sub cListControl_Drag(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer) Handles View.Drag
        ' These locals hide the CursorX and CursorY fields, so dragging never moves the edit
        ' cursor.
        Dim CursorX As Integer = ListWork.CalcMouseX(CellX, x2, View.ScrollX)
        Dim CursorY As Integer = ListWork.CalcMouseY(CellY, y2, View.ScrollY)
        If Not (DragX = -1 And DragY = -1) Then
            ' Each drag step restores the snapshot before filling, so shrinking the drag unmarks
            ' cells marked earlier.
            ListWork = DragList.Clone()
            If DragX = -1 Then
                ListWork.FillFlagX(DragY, CursorY, True)
            ElseIf DragY = -1 Then
                ListWork.FillFlagY(DragX, CursorX, True)
            Else
                ' Negative results are clamped to 0 so the rectangle starts inside the data area.
                CursorX = Math.Max(0, CursorX)
                CursorY = Math.Max(0, CursorY)
                ListWork.FillFlag(DragX, DragY, CursorX, CursorY, True)
            End If
        End If
    End Sub
    ' =============================================================================================
    Private Sub cListControl_DragEnd(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer) Handles View.DragEnd
        ' Refreshes the command states for the new marks. A press and release on the same data
        ' cell counts as a click and moves the cursor there.
        EditActive()
        Dim CursorX As Integer = ListWork.CalcMouseX(CellX, x2, View.ScrollX)
        Dim CursorY As Integer = ListWork.CalcMouseY(CellY, y2, View.ScrollY)
        If DragX <> -1 And DragY <> -1 Then
            If DragX = CursorX And DragY = CursorY Then MoveCursor(DragX, DragY)

        End If
    End Sub

    ' =============================================================================================
    Private Sub Cell_PreviewKey(ByRef Flag As Boolean, ByVal Key As System.Windows.Forms.Keys) Handles CellBox.PreviewKey
        ' Setting Flag claims the key from the edit box. Arrows are claimed only while the cursor
        ' option is on, and Enter is always claimed and handled by KeyAction.
        If CursorButton.Value Then
            Select Case Key
                Case Keys.Left
                    Flag = True
                Case Keys.Up
                    Flag = True
                Case Keys.Right
                    Flag = True
                Case Keys.Down
                    Flag = True
            End Select
        End If
        Select Case Key
            Case Keys.Enter
                Flag = True
        End Select
        If Flag Then
            KeyAction(Key)
        End If
        ' Ctrl+C/V/X run whether or not the key was claimed.
        KeyAction2(Key)
    End Sub

    Public Sub KeyAction2(ByVal Key As Keys)
        If (Control.ModifierKeys And Keys.Control) <> 0 Then
            Select Case Key
                Case Keys.C
                    EditCopy_Action()
                Case Keys.V
                    EditPaste_Action()
                Case Keys.X
                    EditCut_Action()
            End Select
        End If
    End Sub
    Public Sub KeyAction(ByVal Key As Keys)
        Dim S As Integer = 1
        ' A Ctrl step of 1000000 runs past any edge, and MoveScrollX/Y clamp it, so Ctrl+arrow
        ' jumps to the first or last row or column.
        If (Control.ModifierKeys And Keys.Control) <> 0 Then S = 1000000
        ' Without Shift the arrows move the cursor. With Shift they move only the selection
        ' corner, which extends the marked range.
        If (Control.ModifierKeys And Keys.Shift) = 0 Then
            Select Case Key
                Case Keys.Left
                    MoveCursor(CursorX - S, CursorY)
                Case Keys.Up
                    MoveCursor(CursorX, CursorY - S)
                Case Keys.Right
                    MoveCursor(CursorX + S, CursorY)
                Case Keys.Down
                    MoveCursor(CursorX, CursorY + S)
            End Select
        Else
            Select Case Key
                Case Keys.Left
                    SelectCursor(SelectX - S, SelectY)
                Case Keys.Up
                    SelectCursor(SelectX, SelectY - S)
                Case Keys.Right
                    SelectCursor(SelectX + S, SelectY)
                Case Keys.Down
                    SelectCursor(SelectX, SelectY + S)
            End Select
        End If
        Select Case Key
            Case Keys.Enter
                ' With the move option on, Enter goes down. Otherwise it goes right and wraps from
                ' the last column to the first column of the next row.
                If MoveButton.Value Then
                    MoveCursor(CursorX, CursorY + 1)
                ElseIf CursorX = ListWork.LengthX - 1 Then
                    MoveCursor(0, CursorY + 1)
                Else
                    MoveCursor(CursorX + 1, CursorY)
                End If
        End Select
    End Sub
    ' =============================================================================================
    Private Sub EditCut_Action() Handles CutButton.Action
        ' Clearing Action before delete stops the next MoveCursor from writing the old edit-box
        ' text back into the deleted cells.
        ControlForm.ActiveControl = Nothing
        Action = Nothing
        EditCopy_Action()
        EditDelete_Action()
    End Sub
    ' =============================================================================================
    Private Sub EditCopy_Action() Handles CopyButton.Action
        SetClipboardText(ListWork.LineCopy())
    End Sub
    ' =============================================================================================
    Private Sub EditPaste_Action() Handles PasteButton.Action
        ControlForm.ActiveControl = Nothing
        ' Pastes the clipboard text at the cursor cell, and FlushList then rebuilds the view.
        ListWork.LinePaste(My.Computer.Clipboard.GetText(), CursorX, CursorY)
        FlushList()
    End Sub
    ' =============================================================================================
    Private Sub EditInsert_Action() Handles InsertButton.Action
        ControlForm.ActiveControl = Nothing
        ListWork.LineInsert()
        FlushList()


    End Sub
    ' =============================================================================================
    Private Sub EditDelete_Action() Handles DeleteButton.Action
        ControlForm.ActiveControl = Nothing
        ' Same reason as in cut: the pending cell edit is dropped, not committed.
        Action = Nothing

        ListWork.LineDelete()
        FlushList()

    End Sub
    ' =============================================================================================
    Private Sub EditExcel_Action() Handles ExcelButton.Action
        ' Puts the grid text from LineList on the clipboard.
        SetClipboardText(ListWork.LineList())
    End Sub
    ' =============================================================================================
    Private Sub RangeAppendButton_Action() Handles RangeAppendButton.Action
        ' Finds the first row with every cell blank and fills it from the clipboard, split on
        ' commas. Extra words beyond the column count are dropped, so "a,b,c" over two columns
        ' gives a and b. Only one row is filled.
        Dim X, Y As Integer, Flag As Boolean
        ControlForm.ActiveControl = Nothing
        For Y = 0 To ListWork.LengthY() - 1
            Flag = True
            For X = 0 To ListWork.LengthX() - 1
                If Trim(ListWork.Text(X, Y)) <> "" Then Flag = False
            Next
            If Flag Then
                Dim Words = Split(GetClipboardText(), ",")
                For X = 0 To Math.Min(Words.Length, ListWork.LengthX) - 1
                    ListWork.Text(X, Y) = Words(X)
                Next
                FlushList()

                Return
            End If
        Next
    End Sub
    ' =============================================================================================

    Private Sub cListControl_FrameMarker(ByVal Canvas As cCanvas) Handles View.PanelEvent
        ' Draws a frame 1 pixel inside the cursor cell, and shows the edit box, only for a
        ' single-cell selection that is on screen and editable.
        If isCursor() And isShowCursorX(CursorX) And isShowCursorY(CursorY) And ListActive() Then
            Dim X1 As Integer = ListWork.GetCellX(CellX, CursorX, View.ScrollX) + 1
            Dim Y1 As Integer = ListWork.GetCellY(CellY, CursorY, View.ScrollY) + 1
            Dim X2 As Integer = ListWork.GetCellX(CellX, CursorX + 1, View.ScrollX) - 1
            Dim Y2 As Integer = ListWork.GetCellY(CellY, CursorY + 1, View.ScrollY) - 1
            Canvas.Box(X1, Y1, X2, Y2, basColor.ColorControlDark, False)
            CellBox.Visible = True
        Else
            CellBox.Visible = False
        End If
    End Sub
    ' =============================================================================================
    Public Sub MoveCursor(ByVal cx As Integer, ByVal cy As Integer)

        ' ListMember is empty until MakeList has found visible actions, and with no columns there
        ' is nothing to edit.
        If ListMember.Count = 0 Then Return
        EditActive()
        ' A set Action means the edit box holds an edit for the old cell. It is converted with
        ' TextToValue and stored there before the cursor moves.
        If isObject(Action) Then
            ListWork.Setup(CursorX, CursorY, Action.Access.TextToValue(CellBox.Value), Action.Access.Alignment())
            CellBox.Visible = False
        End If
        ' The cursor gets the clamped value, while SelectX and SelectY keep the requested value as
        ' passed.
        CursorX = MoveScrollX(cx)
        SelectX = cx
        CursorY = MoveScrollY(cy)
        SelectY = cy

        If ListActive() And Items.Count <> 0 Then
            Action = ListMember(CursorX)


            ' A blank cell sets the value to Nothing, so the edit box opens empty.
            If ListWork.Text(CursorX, CursorY) <> "" Then
                Action.Value = ListWork.Text(CursorX, CursorY)
            Else
                Action.Value_ = Nothing
            End If
            Dim X As cAccess = Action.Access
            CellBox.Setup(Action.Value, X.Edit, X.Alignment(), isObject(X.Expand), X.Comment)
            X = Nothing

            Dim pX1 As Integer = ListWork.GetCellX(CellX, CursorX, View.ScrollX) + 1
            Dim pY1 As Integer = ListWork.GetCellY(CellY, CursorY, View.ScrollY) + 1
            Dim pX2 As Integer = ListWork.GetCellX(CellX, CursorX + 1, View.ScrollX) - 1
            Dim pY2 As Integer = ListWork.GetCellY(CellY, CursorY + 1, View.ScrollY) - 1

            ' The +1 and -1 on the bounds plus the inset in SetArea place the edit box 2 pixels
            ' inside the cell lines.
            SetArea(pX1 + 1, pY1 + 1, pX2 - 1, pY2 - 1)
            CellBox.Visible = True
            CellBox.SetFocus()
        End If
        ' Clears all marks so only the single cursor cell remains selected.
        ListWork.FlagXY = False
        View.Setup()
    End Sub
    ' =============================================================================================
    Public Sub SelectCursor(ByVal cx As Integer, ByVal cy As Integer)
        ' Moves only the selection corner, clamped and scrolled into view. It then marks the
        ' rectangle from the cursor to that corner.
        SelectX = MoveScrollX(cx)
        SelectY = MoveScrollY(cy)

        EditActive()
        ListWork.FlagXY = False
        ListWork.FillFlag(CursorX, CursorY, SelectX, SelectY, True)
    End Sub

    ' =============================================================================================
    Public Sub SetArea(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer)
        CellBox.Location = New Point(x1, y1)
        CellBox.Size = New Size(x2 - x1 + 1, y2 - y1 + 1)
    End Sub
    ' =============================================================================================
    ' Function
    ' =============================================================================================
    Public Sub MakeList(Optional ByVal Print As Boolean = False)
        Dim ShowUnit As Boolean
        ' Creates an empty grid even when List is Nothing, so the draw handlers always have a
        ' model.
        If isNothing(ListWork) Then ListWork = New cListViewYY
        If isNothing(List) Then Return


        ListMember.Clear()
        ListActive1 = False
        Dim Action As cAction
        ' Only visible actions become columns. The grid is editable when at least one visible
        ' action is active.
        For Each Action In Items
            If Action.Visible Then
                ListMember.Add(Action)
                If ShowUnit Then
                    ListWork.AddX(Action.Access.Title, Action.Access.Unit)
                Else
                    ListWork.AddX(Action.Access.Title)

                End If
                If Action.Active Then ListActive1 = True
            End If
        Next


        For I As Integer = 0 To List.Count - 1

            ' Row titles are 1-based, so record 0 is labelled 1.
            ListWork.AddY(Format(I + 1, "  0"))
            Dim X As Object = List(I)
            Dim J As Integer = 0
            For Each Action In Items
                If Action.Visible Then
                    ' Reads the record field named by the action and converts it to display text.
                    ' J counts only visible actions, so it matches the column index.
                    Dim Value As Object = GetMember(X, Action.Access.Name)
                    ListWork.Text(J, I) = Action.Access.ValueToText(Value)
                    ListWork.Align(J, I) = Action.Access.Alignment()
                    J += 1
                End If
            Next
        Next
        ' An editable grid gets 51 extra blank rows, from 0 To 50, below the records for new
        ' entries.
        If ListActive() And ListWork.LengthX() <> 0 Then
            Dim L As Integer = ListWork.LengthY
            For I As Integer = 0 To 50
                ListWork.AddY(Format(I + L + 1, "  0"))
                For J As Integer = 0 To Items.Count - 1
                    ListWork.Text(J, I + L) = ""
                Next
            Next
        End If

    End Sub
    ' =============================================================================================
    Public Sub Refresh()
        ' Drops the pending edit without committing it and discards the grid, so MakeList rebuilds
        ' both from List.
        Action = Nothing
        ListWork = Nothing
        MakeList(False)
        View.Build()
    End Sub
    ''' <summary>
    ''' Commits the edit box value to the cursor cell and ends the edit, unlike Refresh, which
    ''' discards it.
    ''' </summary>
    Public Sub Flush()
        If isObject(Action) Then
            ListWork.Setup(CursorX, CursorY, Action.Value, 0)
            Action = Nothing
        End If
    End Sub

    Public Overrides Sub ShowPage()
        MyBase.ShowPage()
        Refresh()
    End Sub

    Public Overrides Sub UpdateLoop()
        MyBase.UpdateLoop()
        Refresh()
    End Sub

    ''' <summary>
    ''' Writes the grid back to List first. Count is one past the last row with any non-blank text,
    ''' so blank rows below it are ignored. The first failing cell gets the cursor and a warning,
    ''' and the empty exception stops the caller.
    ''' </summary>
    Public Overrides Sub CheckLoop()
        Dim Count, X, Y As Integer
        If isNothing(ListWork) Then Return
        RequestLoop()
        For Y = 0 To ListWork.LengthY() - 1
            For X = 0 To ListWork.LengthX() - 1
                If Trim(ListWork.Text(X, Y)) <> "" Then Count = Math.Max(Count, Y + 1)
            Next
        Next
        For Y = 0 To Count - 1
            For X = 0 To ListMember.Count - 1
                Dim Member As cAction = ListMember(X)
                If Member.Active Then
                    Dim Message As String = Member.Access.CheckText(ListWork.Text(X, Y))
                    If isObject(Message) Then
                        MoveCursor(X, Y)
                        ControlWarning(Message, CellBox)
                        Throw New Exception("")
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Count is found the same way as in CheckLoop. The first existing record is reused for row 0
    ''' and a new record is created for each later row. Every ListMember column converts its text
    ''' with TextToValue into the field of the same name. List ends up with exactly Count records,
    ''' so blank trailing rows are not kept.
    ''' </summary>
    Public Sub RequestLoop()
        Dim Count, X, Y As Integer
        Dim Record As cCore
        If Not ListActive() And isNothing([Type]) Then Return
        If isNothing(ListWork) Then Return
        For Y = 0 To ListWork.LengthY() - 1
            For X = 0 To ListWork.LengthX() - 1
                If Trim(ListWork.Text(X, Y)) <> "" Then Count = Math.Max(Count, Y + 1)
            Next
        Next
        If List.Count <> 0 Then
            Record = List(0)
        Else
            Record = NewObject([Type], "")
        End If
        List.Clear()
        For Y = 0 To Count - 1
            List.add(Record)
            For X = 0 To ListMember.Count - 1
                Dim Member As cAction = ListMember(X)
                SetMember(Record, Member.Access.Name, Member.Access.TextToValue(ListWork.Text(X, Y)))
            Next
            Record = NewObject([Type], "")
        Next
    End Sub

    ''' <summary>
    ''' Editing needs all four flags: data active, panel active, the list option and at least one
    ''' active visible column.
    ''' </summary>
    Public Function ListActive() As Boolean
        Return DataActive And PanelActive And ListActive0 And ListActive1
    End Function

    Public Overrides Sub ActiveLoop(ByVal Active As Boolean)
        PanelActive = Active
        Refresh()
    End Sub
    Private Sub Data_Active(ByVal Active As Boolean) Handles Data.CoreSetActiveEvent
        DataActive = Active
        Refresh()
    End Sub

    Private Sub CellBox_Touch() Handles CellBox.Touch
        ControlTouch()
    End Sub

    ''' <summary>
    ''' Writes each edit-box change into the grid at once, so the grid matches what is typed before
    ''' the cursor moves.
    ''' </summary>
    Private Sub CellBox_Change() Handles CellBox.Change
        If isObject(Action) Then
            ListWork.Setup(CursorX, CursorY, Action.Access.TextToValue(CellBox.Value), Action.Access.Alignment())
        End If
    End Sub

    Private Sub Data_UpdateEvent() Handles Data.UpdateEvent
        Refresh()
    End Sub

    Private Sub CellBox_Reset() Handles CellBox.Reset
        ControlReset()
    End Sub

End Class
' =============================================================================================
