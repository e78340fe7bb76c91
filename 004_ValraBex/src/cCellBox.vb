' A grid-cell style editor that paints its value as text and, depending on what Setup is given,
' hosts a drop-down list, a borderless text box, a comment marker with tooltip and an expand
' button. Setup must run first: it tears down any earlier child controls and builds new ones,
' asking its owner for a list through GetTable. Every edit from either child goes through
' SetValue, which raises Touch when the value differs, Change when an edit is committed, and Reset
' after each call. Flag mutes this while the code itself fills the list or sets Value.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Drawing2D

Public Class cCellBox
    Inherits cUserControl

#Region "Public Members "

    Public WithEvents TextBox As System.Windows.Forms.TextBox
    Public WithEvents ComboBox As System.Windows.Forms.ComboBox
    Public WithEvents ExpandBox As System.Windows.Forms.Button
    Public WithEvents CommentBox As System.Windows.Forms.Label

    ''' <summary>
    ''' Backing store for Value; SetValue updates it without touching Text, so the painted text and
    ''' the drop-down comparison keep the last Setup or Value text.
    ''' </summary>
    Public Value_ As String                         ' Value inside the PropertBox
    Public Align As Integer                         ' Align of PropertyBox
    Public ToolTip As System.Windows.Forms.ToolTip  ' for Setting roperty Comment to the object

    Public Flag As Boolean                          ' setting Set list box is starting, Changing text box, which than Resets Data Table
    ''' <summary>
    ''' Set when Touch is raised and cleared when Change is raised, so one Change follows any run of
    ''' Touch events.
    ''' </summary>
    Public ChangeFlag As Boolean                    ' Value has changed by clicking or tipping in textbox
    ''' <summary>
    ''' False only while Setup removes old children, so SetValue ignores any events they raise then;
    ''' true from construction so SetValue works before Setup.
    ''' </summary>
    Public ChangeFlag2 As Boolean                   ' Value has changed by clicking or tipping in textbox

#End Region

#Region " Destructor "

    ''' <summary>
    ''' Height 16 is the default cell height; the expand button later takes this as its side length.
    ''' </summary>
    Public Sub New()
        ChangeFlag2 = True
        BackColor = Color.White
        Height = 16
    End Sub

    ''' <summary>
    ''' Setting the WithEvents fields to Nothing detaches their handlers; the ToolTip is not in
    ''' Controls, so it is disposed here explicitly.
    ''' </summary>
    Private Sub cCellBox_Disposed(sender As Object, e As System.EventArgs) Handles Me.Disposed
        TextBox = Nothing
        ComboBox = Nothing
        ExpandBox = Nothing
        CommentBox = Nothing
        If isObject(ToolTip) Then ToolTip.Dispose()
        ToolTip = Nothing
    End Sub
#End Region
    
#Region " Get Table "

    ''' <summary>
    ''' The handler fills List by reference; with no handler List stays Nothing and the cell becomes
    ''' a text box or read-only painted text.
    ''' </summary>
    Public Event GetTable(ByRef List As List(Of String))                    ' Request Data table for List
    ''' <summary>
    ''' Align is -1, 0 or 1 for left, centre or right; Edit allows typing; Expand adds the button; a
    ''' non-empty Comment adds the marker and tooltip.
    ''' </summary>
    Public Sub Setup(Text As String, Edit As Boolean, Align As Integer, Expand As Boolean, Comment As String)
        If isObject(ToolTip) Then ToolTip.Dispose()
        ToolTip = New System.Windows.Forms.ToolTip
        ChangeFlag2 = False

        If isObject(TextBox) Then
            Controls.Remove(TextBox)
            TextBox.Dispose()
            TextBox = Nothing
        End If

        If isObject(ComboBox) Then
            Controls.Remove(ComboBox)
            ComboBox.Dispose()
            ComboBox = Nothing
        End If

        If isObject(ExpandBox) Then
            Controls.Remove(ExpandBox)
            ExpandBox.Dispose()
            ExpandBox = Nothing
        End If

        If isObject(CommentBox) Then
            Controls.Remove(CommentBox)
            CommentBox.Dispose()
            CommentBox = Nothing
        End If

        ChangeFlag2 = True
        Value_ = Text
        ' Me.Text is what Control_Paint draws, and what the drop-down and Value setter compare
        ' against.
        Me.Text = Text
        Me.Align = Align

        Dim List As List(Of String) = Nothing
        RaiseEvent GetTable(List)

        ' Interf receives the comment marker and tooltip; it stays the cell itself when there is
        ' neither list nor editing.
        Dim Interf As Control = Me
        If isObject(List) Then                          ' Get Table Event connected
            ' The local variable is not wired to the WithEvents handlers until it is stored in
            ' Me.ComboBox, so filling it here raises no SetValue calls.
            Dim ComboBox = New System.Windows.Forms.ComboBox
            Interf = ComboBox
            Controls.Add(ComboBox)
            With ComboBox
                ' The -2 offsets, with the +4 width in CellBox_Resize, push the combo's border
                ' outside the cell.
                .Top = -2
                .Left = -2
                .DropDownStyle = iif(Edit, ComboBoxStyle.DropDown, ComboBoxStyle.DropDownList)
                ' Only the current value is loaded now; the full list is fetched again on each
                ' drop-down. Appending "" turns a Nothing text into an empty string.
                .Items.Add(Text & "")
                .SelectedIndex = 0
                .Text = Text
                .SelectAll()
            End With
            Me.ComboBox = ComboBox
        Else
            If Edit Then
                ' Like the combo, the text box is wired to its handlers only once it is stored in
                ' Me.TextBox, so setting its text here raises no SetValue.
                Dim TextBox = New System.Windows.Forms.TextBox
                Controls.Add(TextBox)
                Interf = TextBox

                With TextBox
                    .Text = Text
                    .BorderStyle = System.Windows.Forms.BorderStyle.None
                    .Top = 2
                    ' Any other Align value leaves the text box at its default left alignment.
                    Select Case Align
                    Case -1
                        .TextAlign = HorizontalAlignment.Left
                    Case 0
                        .TextAlign = HorizontalAlignment.Center
                    Case 1
                        .TextAlign = HorizontalAlignment.Right
                    End Select
                End With

                Me.TextBox = TextBox
            End If
        End If

        If Comment <> "" Then
            CommentBox = New System.Windows.Forms.Label
            Interf.Controls.Add(CommentBox)
            With CommentBox
                .Cursor = Cursors.Arrow
                .Top = 1
                .Left = 2
                ' A single space with AutoSize makes the label a small dark square at the child's
                ' top-left corner.
                .Text = " "
                .BackColor = SystemColors.ControlDark
                .AutoSize = True
                .BorderStyle = BorderStyle.Fixed3D
                ToolTip.SetToolTip(CommentBox, Comment)
                ToolTip.SetToolTip(Interf, Comment)
            End With
        End If

        If Expand Then
            ExpandBox = New System.Windows.Forms.Button
            Controls.Add(ExpandBox)
            With ExpandBox
                .Text = "..."
            End With
        End If

        ' Lays out the new children now, since building them need not change the cell's size.
        CellBox_Resize(Nothing, Nothing)
    End Sub

#End Region

#Region " Events "

    ''' <summary>
    ''' Action comes from a click on the cell surface, Touch from any differing value, Change on
    ''' commit, Expand from the button, and Reset after every SetValue call.
    ''' </summary>
    Public Event Action()               ' Enter cell for Edit
    Public Event Touch()                ' Change Text
    Public Event Change()               ' Finish Edit
    Public Event Expand()               ' Click on Expand Box
    Public Event Reset()                ' ChangeEroor, Touch and Progress has happened. Reset events   

#End Region

#Region " Text Box "

    ''' <summary>
    ''' Touch only: typing raises Touch, and Change waits for Enter or loss of focus.
    ''' </summary>
    Private Sub TextBox_TextChanged(sender As Object, e As System.EventArgs) Handles TextBox.TextChanged  ' Must be cleaned Text
        SetValue(TextBox.Text, True)
    End Sub

    Private Sub TextBox_LostFocus(sender As Object, e As System.EventArgs) Handles TextBox.LostFocus
        SetValue(TextBox.Text)
    End Sub

    Private Sub TextBox_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles TextBox.KeyDown
        If e.KeyCode = Keys.Enter Then
            SetValue(TextBox.Text)
            ' Reselecting lets the next keystroke replace the whole committed value.
            TextBox.SelectAll()
        End If
    End Sub
#End Region

#Region " Combo Box "

    ''' <summary>
    ''' Reloads the list from the owner each time it opens; if the cell's Text is not in it, it is
    ''' appended and selected, e.g. list A, B with Text C gives items A, B, C and index 2.
    ''' </summary>
    Private Sub ComboBox_DropDown(sender As Object, e As System.EventArgs) Handles ComboBox.DropDown      ' Drop Down List List
        Dim List As List(Of String) = Nothing
        RaiseEvent GetTable(List)

        ' Blocks SetValue's Touch while Clear and SelectedIndex fire SelectedIndexChanged and
        ' TextChanged.
        Flag = True
        With ComboBox
            .Items.Clear()
            Dim SelectedIndex = -1
            For Row = 0 To List.Count - 1
                If List(Row) = Text Then SelectedIndex = Row
                .Items.Add(List(Row))
            Next
            If SelectedIndex <> -1 Then
                .SelectedIndex = SelectedIndex
            Else
                .Items.Add(Text & "")
                .SelectedIndex = .Items.Count - 1
            End If
            .Text = Text
        End With
        Flag = False
    End Sub

    Private Sub ComboBox_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles ComboBox.KeyDown     ' Enter edit mode or Set values
        If e.KeyCode = Keys.Enter Then  ' Call EditChange
            SetValue(ComboBox.Text)
        End If
    End Sub

    Private Sub ComboBox_LostFocus(sender As Object, e As System.EventArgs) Handles ComboBox.LostFocus
        SetValue(ComboBox.Text)
    End Sub

    ''' <summary>
    ''' Right-click opens a one-item menu whose title comes from Resource.acs and which calls
    ''' EditCut.
    ''' </summary>
    Private Sub ComboBox_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles ComboBox.MouseUp     ' Call Action
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim Menu As New cMenu
            Menu.Item(Resource.acs.EditCut.Title, AddressOf EditCut)
            Menu.Show(Me)
            Menu = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Passes the combo text to SetClipboardText; the combo text itself is not cleared.
    ''' </summary>
    Private Sub EditCut()       ' Cue Value to Clip Board
        SetClipboardText(ComboBox.Text)
    End Sub

    ''' <summary>
    ''' Picking an item commits at once, raising Change if the value differs.
    ''' </summary>
    Private Sub ComboBox_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles ComboBox.SelectedIndexChanged       ' Change Property Combo Box
        SetValue(ComboBox.Text)
    End Sub

    Private Sub ComboBox_TextChanged(sender As Object, e As System.EventArgs) Handles ComboBox.TextChanged
        SetValue(ComboBox.Text, True)
    End Sub

#End Region

#Region " Display "

    ''' <summary>
    ''' Paints Me.Text aligned per Align; it shows where no child covers it, such as read-only cells
    ''' or disabled cells with hidden editors.
    ''' </summary>
    Private Sub Control_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        With e.Graphics
            Using Brush As New SolidBrush(BackColor)
                .FillRectangle(Brush, 0, 0, Me.Width, Me.Height)
            End Using
            Dim Width = CInt(.MeasureString(Text, DefaultFont).Width)
            Dim Top = 2
            Dim Left As Integer
            Select Case Align
            Case -1
                Left = 0
            Case 0
                ' E.g. a cell 100 wide with text 40 wide gives Left 30; Align 1 would give 60.
                Left = CInt(Me.Width / 2 - Width / 2)
            Case 1
                Left = Me.Width - Width
            End Select
            .DrawString(Text, DefaultFont, Brushes.Black, Left, Top)
        End With
    End Sub

    ''' <summary>
    ''' Size stays 0 without an expand button, so editors span the full width; e.g. width 120,
    ''' height 16 gives the button Left 104, the text box 104 and the combo 108.
    ''' </summary>
    Private Sub CellBox_Resize(sender As Object, e As System.EventArgs) Handles Me.Resize
        Dim Size As Integer

        If isObject(ExpandBox) Then
            Size = Height
            ExpandBox.Size = New Size(Size, Size)
            ExpandBox.Left = Width - Size
        End If

        If isObject(TextBox) Then
            TextBox.Width = Width - Size
        End If

        If isObject(ComboBox) Then
            ComboBox.Width = Width - Size + 4
        End If
    End Sub
    ''' <summary>
    ''' Raised only by clicks on the cell surface itself, not on its child controls.
    ''' </summary>
    Private Sub cCellBox_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        RaiseEvent Action()
    End Sub

#End Region

#Region " XButtons  "

    Private Sub ExpandBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExpandBox.Click
        RaiseEvent [Expand]()       ' Clik on Expand Box
    End Sub

#End Region

#Region " Set Anki "

    ''' <summary>
    ''' Selects all text so typing replaces the value; the combo also gets keyboard focus.
    ''' </summary>
    Public Sub SetFocus()
        If isObject(ComboBox) Then
            ComboBox.SelectAll()
            ComboBox.Select()
            ComboBox.Focus()
        End If
        If isObject(TextBox) Then
            TextBox.SelectAll()
            TextBox.Select()
        End If
    End Sub
#End Region

#Region " Set "

    Public Property Value As String
        Get
            Return Value_
        End Get
        Set(value As String)
            ' Flag makes the child text changes below raise no Touch, so setting Value from code
            ' is silent.
            Flag = True                                     ' Used in GetProp
            Text = value                                     ' Align
            Value_ = value

            If isObject(TextBox) Then TextBox.Text = Value

            If isObject(ComboBox) Then
                With ComboBox
                    ' Resets the combo to the single current item, as Setup does; the full list
                    ' returns on the next drop-down.
                    .Items.Clear()
                    .Items.Add(Text & "")
                    .SelectedIndex = 0
                    .Text = Text
                    .SelectAll()
                End With
            End If

            Flag = False

            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' E.g. value A, user types AB: TextChanged stores AB and raises Touch with ChangeFlag set;
    ''' Enter then finds no difference but ChangeFlag set, so raises Change. Flag blocks only the
    ''' store and Touch, so a pending Change can still fire while Flag is set.
    ''' </summary>
    Public Sub SetValue(Value As String, Optional Touch As Boolean = False)
        If ChangeFlag2 Then
            If Me.Value <> Value And Not Flag Then
                Value_ = Value
                RaiseEvent [Touch]()
                ChangeFlag = True
            End If
            If ChangeFlag And Not Touch Then
                ChangeFlag = False
                RaiseEvent [Change]()
            End If
            ' Raised on every call while ChangeFlag2 is true, even when nothing changed.
            RaiseEvent [Reset]()
        End If
    End Sub

#End Region

#Region " Enabled "

    ''' <summary>
    ''' Disabling hides the editors so the painted text shows on a grey background; the expand
    ''' button is left as it is.
    ''' </summary>
    Private Sub cCellBox_EnabledChanged(sender As Object, e As System.EventArgs) Handles Me.EnabledChanged
        If Enabled Then
            BackColor = Color.White
            If isObject(TextBox) Then TextBox.Visible = True
            If isObject(ComboBox) Then ComboBox.Visible = True
        Else
            BackColor = SystemColors.Control
            If isObject(TextBox) Then TextBox.Visible = False
            If isObject(ComboBox) Then ComboBox.Visible = False
        End If
    End Sub
#End Region
End Class
