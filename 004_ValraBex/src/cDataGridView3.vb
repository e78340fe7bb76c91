' Wraps a DataGridView as a grid addressed by column px and row py. AddX builds the columns and
' AddY adds titled rows. The cell setters clear UpdateFlag while they write, so CellValueChanged
' raises CellUpdate only for edits made in the grid, not for values set from code.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.ComponentModel

Public Class cDataGridView3

    Public WithEvents Control As DataGridView
    ''' <summary>
    ''' While this is False, changes to cell values do not raise CellUpdate.
    ''' </summary>
    Public UpdateFlag As Boolean = True

    Sub New(ByVal Control As DataGridView, ByVal Name As String)

        Me.Control = Control

        With Control
            ' Without the blank new-row placeholder, RowCount and CountY equal the number of AddY
            ' calls.
            .AllowUserToAddRows = False
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders

            .Name = Name
        End With
    End Sub

    Sub Clear()
        With Control
            .Rows.Clear()
            .Columns.Clear()
        End With
    End Sub

    Sub AddX(ByVal Name As String, ByVal Title As String, Optional ByVal Check As Boolean = False, Optional ByVal Enabled As Boolean = True)
        With Control
            ' A text column is not sortable, which keeps rows in AddY order. Enabled=False makes
            ' the column read-only.
            If Not Check Then
                .Columns.Add(Name, Title)
                .Columns(.Columns.Count - 1).SortMode = DataGridViewColumnSortMode.NotSortable
                .Columns(.Columns.Count - 1).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                .Columns(.Columns.Count - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
                .Columns(.Columns.Count - 1).ReadOnly = Not Enabled
            Else
                ' A check column gets a fixed width of 30 and ignores Enabled.
                Dim Column As New DataGridViewCheckBoxColumn

                Column.Name = Name
                Column.Width = 30
                Column.HeaderCell.Value = Title

                .Columns.Add(Column)
            End If
        End With

    End Sub

    Sub AddY(ByVal Name As String, ByVal Title As String)

        With Control
            .Rows.Add()
            .Rows(.RowCount - 1).HeaderCell.Value = Title
        End With

    End Sub

    Public Property Align(ByVal px As Integer, ByVal py As Integer) As Integer
        Get
            ' Maps the cell alignment to -1, 0 or 1 for left, center or right. Any other alignment
            ' reads as 0.
            Select Case Control.Rows(py).Cells(px).Style.Alignment
                Case DataGridViewContentAlignment.MiddleLeft
                    Return -1
                Case DataGridViewContentAlignment.MiddleCenter
                    Return 0
                Case DataGridViewContentAlignment.MiddleRight
                    Return 1
            End Select
            Return 0
        End Get
        Set(ByVal Value As Integer)
            UpdateFlag = False

            ' A value other than -1, 0 or 1 leaves the alignment unchanged.
            Select Case Value
                Case -1
                    Control.Rows(py).Cells(px).Style.Alignment = DataGridViewContentAlignment.MiddleLeft
                Case 0
                    Control.Rows(py).Cells(px).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                Case 1
                    Control.Rows(py).Cells(px).Style.Alignment = DataGridViewContentAlignment.MiddleRight
            End Select

            UpdateFlag = True
        End Set
    End Property

    Public Property Text(ByVal px As Integer, ByVal py As Integer) As String
        Get
            ' A row past the end reads as "", but an out-of-range column is not checked.
            If py < Control.RowCount Then
                Return CType(Control.Rows(py).Cells(px).Value, String)
            End If
            Return ""
        End Get
        Set(ByVal Value As String)
            UpdateFlag = False
            Control.Rows(py).Cells(px).Value = Value
            UpdateFlag = True
        End Set
    End Property

    Public Property Check(ByVal px As Integer, ByVal py As Integer) As Boolean
        Get
            ' A cell with no value converts to False.
            Return CType(Control.Rows(py).Cells(px).Value, Boolean)
        End Get
        Set(ByVal Value As Boolean)
            UpdateFlag = False
            Control.Rows(py).Cells(px).Value = Value
            UpdateFlag = True
        End Set
    End Property

    Function CountX() As Integer
        Return Control.ColumnCount
    End Function

    Function CountY() As Integer
        Return Control.RowCount
    End Function

    Public Event CellUpdate(ByVal Text As String, ByVal px As Integer, ByVal py As Integer)

    Private Sub Control_CellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles Control.CellValueChanged
        ' A column or row index of -1 means a header cell, and such changes are ignored.
        If UpdateFlag And Not e.ColumnIndex = -1 And Not e.RowIndex = -1 Then
            ' The text is read back through Text, so a check cell reports "True" or "False".
            RaiseEvent CellUpdate(Text(e.ColumnIndex, e.RowIndex), e.ColumnIndex, e.RowIndex)
        End If
    End Sub

    Function TitleY(ByVal py As Integer) As String
        Return Control.Rows(py).HeaderCell.Value
    End Function

End Class
