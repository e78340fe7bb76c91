''' <summary>
''' Shows one tab of a setup dialog as a DataGridView and edits a data object through a list of
''' cSetupCell definitions. It works in one of two layouts. When Type is Nothing it is a panel: one
''' object, one column, and one row per cell definition. Otherwise Data is a list of Type items,
''' with one row per item and one column per cell definition. Cell edits are written straight into
''' Data. Menu actions from the row and corner headers change the list, then call Setup.RaiseBuild.
''' The Setup Build, Update and Validate events rebuild, refresh or check the grid.
''' </summary>
Public Class cSetupView

    Public WithEvents Setup As cSetup
    Public WithEvents Page As cSetupPage
    Public WithEvents TabPage As TabPage
    Public WithEvents View As DataGridView

    ''' <summary>
    ''' Cell definitions in the order Item was called. Their index is the row index in panel layout
    ''' and the column index in list layout, so grid and List must stay aligned.
    ''' </summary>
    Public List As New List(Of cSetupCell)

    ''' <summary>
    ''' The edited object in panel layout. In list layout it is an indexable list used late-bound
    ''' through Count, Insert, RemoveAt and add.
    ''' </summary>
    Public Data As Object
    Public Type As Type
    ''' <summary>
    ''' The most items the list may hold. Append, Insert and Duplicate are only offered while
    ''' Data.Count is below it.
    ''' </summary>
    Public Number As Integer
    ''' <summary>
    ''' Prefix for row header captions in list layout, followed by the 1-based row number.
    ''' </summary>
    Public TitleY As String

    Public Sub New(ByVal Page As cSetupPage, ByVal Name As String, ByVal Title As String, ByVal TitleY As String, ByVal Data As Object, ByVal Type As Type, ByVal Number As Integer)
        MyBase.New()
        Setup = Page.Setup
        Me.Page = Page
        Me.Data = Data

        Me.Type = Type
        Me.Number = Number
        Me.TitleY = TitleY

        ' The caption is looked up with a key built from the tab control name and this view's
        ' Name, and the given Title is also passed in.
        Title = Program.GetLanguage("Grid_" & Page.TabControl.Name & "." & Name, Title, True)

        TabPage = New TabPage(Title)
        TabPage.Name = Name
        Page.TabControl.TabPages.Add(TabPage)

        View = New DataGridView
        TabPage.Controls.Add(View)
        With View
            .Dock = DockStyle.Fill
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders
            ' Panel layout needs its single value column now, because Item adds no columns in that
            ' layout.
            If Panel() Then
                .Columns.Add("", "")
                .Columns(.Columns.Count - 1).SortMode = DataGridViewColumnSortMode.NotSortable
                .Columns(.Columns.Count - 1).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                .Columns(.Columns.Count - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            End If
        End With
    End Sub

    Public Function Panel() As Boolean
        Return IsNothing(Me.Type)
    End Function

    ''' <summary>
    ''' Registers one cell definition. Call it once per field in display order, because that order
    ''' fixes the column (list layout) or row (panel layout) the definition serves.
    ''' </summary>
    Public Sub Item(ByVal Name As String, ByVal Title As String, Optional ByVal Mode As CellMode = CellMode.TextBox, Optional ByVal Action As InputAction = Nothing)
        ' When isObject holds for Action, the cell becomes an ActionBox whatever Mode was passed.
        If isObject(Action) Then Mode = CellMode.ActionBox

        Title = Program.GetLanguage("Grid_" & Setup.Form.Name & "." & TabPage.Name & "_" & Name, Title, True)

        Dim Cell As New cSetupCell
        Cell.Setup = Setup
        Cell.Name = Name
        Cell.Mode = Mode
        Cell.Title = Title
        Cell.Action = Action
        List.Add(Cell)

        If Not Panel() Then
            With View
                .Columns.Add(Name, Title)
                .Columns(.Columns.Count - 1).SortMode = DataGridViewColumnSortMode.NotSortable
                .Columns(.Columns.Count - 1).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                .Columns(.Columns.Count - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            End With
        End If
    End Sub

    Private Sub View_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles View.CellMouseClick
        ' Only a right-click on the top-left corner header in list layout, with room below Number,
        ' offers Append. This is the only way to add a first row to an empty list.
        If e.RowIndex = -1 And e.ColumnIndex = -1 And e.Button = Windows.Forms.MouseButtons.Right And Not Panel() Then
            If Me.Data.Count < Me.Number Then
                Dim MenuStrip As New cMenu
                MenuStrip.Item(AppendList, Nothing, True)
                MenuStrip.Show(Me.View)
            End If
        End If
    End Sub

    Public WithEvents AppendList As New cAction(Resource.acs.Append, Nothing, True, True)
    ''' <summary>
    ''' Appends a fresh Type instance at the end, then has Setup rebuild so a row appears for it.
    ''' </summary>
    Private Sub AppendList_Action() Handles AppendList.Action
        Dim Data As Object = Basic.NewObject(Me.Type, "")
        Me.Data.add(Data)
        Setup.RaiseBuild()
    End Sub

    Public WithEvents InsertList As New cAction(Resource.acs.Insert, Nothing, True, True)
    Public WithEvents DuplicateList As New cAction(Resource.acs.Duplicate, Nothing, True, True)
    Public WithEvents UpList As New cAction(Resource.acs.ItemUp, Nothing, True, True)
    Public WithEvents DownList As New cAction(Resource.acs.ItemDown, Nothing, True, True)
    Public WithEvents DeleteList As New cAction(Resource.acs.Delete, Nothing, True, True)
    ''' <summary>
    ''' Each action gets the clicked row index. Up is disabled on row 0 and Down on the last row,
    ''' which keeps the swaps below within range.
    ''' </summary>
    Private Sub View_RowHeaderMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles View.RowHeaderMouseClick
        If Not Panel() Then
            Dim MenuStrip As New cMenu
            MenuStrip.Item(InsertList, e.RowIndex, Me.Data.Count < Me.Number)
            MenuStrip.Item(DuplicateList, e.RowIndex, Me.Data.Count < Me.Number)
            MenuStrip.Item()
            MenuStrip.Item(UpList, e.RowIndex, e.RowIndex <> 0)
            MenuStrip.Item(DownList, e.RowIndex, e.RowIndex <> Me.Data.Count - 1)
            MenuStrip.Item()
            MenuStrip.Item(Me.DeleteList, e.RowIndex, True)
            MenuStrip.Show(Me.View)
        End If
    End Sub

    Public Sub InsertList_Action() Handles InsertList.Action
        ' Tag is used as the row index given to the menu item in View_RowHeaderMouseClick. The new
        ' item is placed at that index and pushes the clicked row down.
        Dim Index As Integer = InsertList.Tag
        Dim Data As Object = Basic.NewObject(Me.Type, "")
        Me.Data.Insert(Index, Data)
        Setup.RaiseBuild()
    End Sub

    Public Sub DuplicateList_Action() Handles DuplicateList.Action
        Dim Index As Integer = DuplicateList.Tag
        ' The copy is inserted at the original's index, so it comes before it. For example,
        ' duplicating row 1 of A,B,C gives A,B',B,C.
        Dim Data As Object = mCore.CloneXML(Me.Data(Index))
        Me.Data.Insert(Index, Data)
        Setup.RaiseBuild()
    End Sub

    Public Sub DeleteList_Action() Handles DeleteList.Action
        Dim Index As Integer = DeleteList.Tag
        Me.Data.RemoveAt(Index)
        Setup.RaiseBuild()
    End Sub

    Public Sub UpList_Action() Handles UpList.Action
        Dim Index As Integer = UpList.Tag
        ' Swaps the item with the one above it. With Index 2, the items at 1 and 2 trade places.
        Dim Data As Object = Me.Data(Index - 1)
        Me.Data(Index - 1) = Me.Data(Index)
        Me.Data(Index) = Data
        Setup.RaiseBuild()
    End Sub

    Public Sub DownList_Action() Handles DownList.Action
        Dim Index As Integer = DownList.Tag
        ' Swaps the item with the one below it, the mirror of UpList_Action.
        Dim Data As Object = Me.Data(Index + 1)
        Me.Data(Index + 1) = Me.Data(Index)
        Me.Data(Index) = Data
        Setup.RaiseBuild()
    End Sub

    Private Sub Setup_ValidateEvent0() Handles Setup.ValidateEvent0
        ' Commits any cell still being edited so its value reaches Data through CellValueChanged
        ' before the checks run.
        View.EndEdit()
    End Sub

    ''' <summary>
    ''' Text is ByRef. A failing Check result is left in Text for the caller, and the offending cell
    ''' is shown and selected.
    ''' </summary>
    Private Sub Setup_ValidateEvent1(ByRef Text As String) Handles Setup.ValidateEvent1
        ' Skips this view's checks when isObject already holds for the incoming Text, leaving that
        ' Text as it is.
        If isObject(Text) Then Exit Sub

        ' Panel layout treats any non-empty Check result as failure, and row i belongs to List(i).
        If Panel() Then
            For i As Integer = 0 To List.Count - 1
                Text = List(i).Check(Me.Data)
                If Text <> "" Then
                    For j As Integer = 0 To Page.TabControl.TabPages.Count - 1
                        ' Brings this view's tab to the front so the selected cell is visible.
                        If Page.TabControl.TabPages(j) Is TabPage Then Page.TabControl.SelectedIndex = j
                    Next
                    With View
                        .ClearSelection()
                        .Rows(i).Cells(0).Selected = True
                    End With
                    Exit Sub
                End If
            Next
        Else
            ' List layout checks column by column, and row by row within each column, so the first
            ' failure reported is the leftmost one. Page.Notice is called before switching tabs.
            For i As Integer = 0 To View.ColumnCount - 1
                For j As Integer = 0 To View.Rows.Count - 1
                    Text = List(i).Check(Me.Data(j))
                    If isObject(Text) Then
                        Page.Notice()
                        For z As Integer = 0 To Page.TabControl.TabPages.Count - 1
                            If Page.TabControl.TabPages(z) Is TabPage Then Page.TabControl.SelectedIndex = z
                        Next
                        With View
                            .ClearSelection()
                            .Rows(j).Cells(i).Selected = True
                        End With
                        Exit Sub
                    End If
                Next
            Next
        End If
    End Sub

    Private Sub Setup_Build() Handles Setup.Build
        With View.Rows
            ' Rows are rebuilt from scratch. Any change in item count or order therefore appears
            ' here, and this is why every list action ends with RaiseBuild.
            .Clear()
            If Panel() Then
                For i As Integer = 0 To List.Count - 1
                    .Add()
                    .Item(.Count - 1).HeaderCell.Value = List(i).Title
                    List(i).Build(Me.View.Rows(i).Cells(0), Me.Data)
                Next
            Else
                For i As Integer = 0 To Me.Data.count - 1
                    .Add()
                    ' With TitleY "Item ", rows read "Item 1", "Item 2" and so on.
                    .Item(.Count - 1).HeaderCell.Value = Me.TitleY & (i + 1)
                    For j As Integer = 0 To List.Count - 1
                        List(j).Build(Me.View.Rows(i).Cells(j), Me.Data(i))
                    Next
                Next
            End If
        End With
    End Sub

    ''' <summary>
    ''' Refreshes cell contents in place without recreating rows. It relies on the row count
    ''' matching Data, as left by the last Build.
    ''' </summary>
    Private Sub Setup_Update() Handles Setup.Update
        If Panel() Then
            For i As Integer = 0 To List.Count - 1
                List(i).Update(Me.View.Rows(i).Cells(0), Me.Data)
            Next
        Else
            For i As Integer = 0 To Me.View.ColumnCount - 1
                For j As Integer = 0 To Me.View.Rows.Count - 1
                    List(i).Update(Me.View.Rows(j).Cells(i), Me.Data(j))
                Next
            Next
        End If
    End Sub

    Private Sub View_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles View.CellValueChanged
        Dim X As Integer = e.ColumnIndex
        Dim Y As Integer = e.RowIndex

        ' Index -1 means a header cell, which has no backing field.
        If X <> -1 And Y <> -1 Then
            Dim Text As String
            Dim Data As Object
            Dim Cell As cSetupCell
            If Panel() Then
                Text = Me.View.Rows(Y).Cells(0).Value
                Data = Me.Data
                Cell = Me.List(Y)
            Else
                Text = Me.View.Rows(Y).Cells(X).Value
                Data = Me.Data(Y)
                Cell = Me.List(X)
            End If
            ' ColorBox cells are skipped here.
            If Cell.Mode <> CellMode.ColorBox Then
                ' Writes back only when the text differs from the stored value. An update pass
                ' that writes the same text into a cell therefore causes no further write or
                ' update.
                If Text <> Cell.Text(Data) Then
                    Cell.Text(Data) = Text
                    Cell.Check(Data)
                    Setup.RaiseUpdate()
                End If
            End If
        End If
    End Sub

    Private Sub View_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles View.CellClick
        If Not e.RowIndex = -1 And Not e.ColumnIndex = -1 Then
            If Panel() Then
                ' Panel layout maps the clicked row to its cell definition. List layout maps the
                ' column to the definition and the row to the item.
                Me.List(e.RowIndex).Click(Me.Data)
            Else
                Me.List(e.ColumnIndex).Click(Me.Data(e.RowIndex))
            End If
        End If
    End Sub

    Private Sub View_CellMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles View.CellMouseUp
        ' Right-clicks on data cells go to ClickR with the same row and column mapping as
        ' View_CellClick.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If Not e.RowIndex = -1 And Not e.ColumnIndex = -1 Then
                If Panel() Then
                    Me.List(e.RowIndex).ClickR(Me.Data)
                Else
                    Me.List(e.ColumnIndex).ClickR(Me.Data(e.RowIndex))
                End If
            End If
        End If
    End Sub
End Class
