' Wraps a DataGridView as a grid whose cells are addressed by column px and row py. The
' constructor fixes the grid's setup, AddX and AddY build the columns and the header-titled rows,
' and the indexed properties read and write single cells. Every programmatic write lowers
' UpdateFlag around its assignment, so the grid's CellValueChanged handler stays silent. As a
' result, only user edits surface as CellUpdate, with the cell's text and coordinates.
Imports System.Windows.Forms

Public Class cDataGridView3

  Public WithEvents Control As DataGridView
  ''' <summary>
  ''' False only while a programmatic cell write runs; while it is False, CellValueChanged raises no
  ''' CellUpdate.
  ''' </summary>
  Public UpdateFlag As Boolean = True

  Public Sub New(ByVal Control As DataGridView, ByVal Name As String)

    Me.Control = Control
    With Control
      ' With no new-row placeholder, the last row is the one AddY just added, and RowCount counts
      ' only real rows.
      .AllowUserToAddRows = False
      .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders
      .Name = Name
    End With
  End Sub

  '列構造のクリア
  '-----------------------------------------------------------------------------------------------
  Public Sub Clear()
    With Control
      .Rows.Clear()
      .Columns.Clear()
    End With
  End Sub

  'コラムの追加
  '-----------------------------------------------------------------------------------------------
  Public Sub AddX(ByVal Name As String, ByVal Title As String, Optional ByVal Check As Boolean = False, Optional ByVal Enabled As Boolean = True)

    With Control
      If Not Check Then
        .Columns.Add(Name, Title)
        ' Each setting targets the column just appended at index Count - 1; Enabled = False makes
        ' the text column read-only.
        .Columns(.Columns.Count - 1).SortMode = DataGridViewColumnSortMode.NotSortable
        .Columns(.Columns.Count - 1).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        .Columns(.Columns.Count - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        .Columns(.Columns.Count - 1).ReadOnly = Not Enabled
      Else
        ' A check-box column gets a fixed 30-pixel width and its title through the header cell;
        ' the Enabled argument is not applied to it.
        Dim Box As New DataGridViewCheckBoxColumn
        With Box
          .Name = Name
          .Width = 30
          .HeaderCell.Value = Title
        End With
        .Columns.Add(Box)
      End If
    End With
  End Sub

  'ロウの追加
  '-----------------------------------------------------------------------------------------------
  Public Sub AddY(ByVal Name As String, ByVal Title As String)
    With Control
      .Rows.Add()
      ' The row is reachable only by its index and by the Title in its header cell, which TitleY
      ' returns.
      .Rows(.RowCount - 1).HeaderCell.Value = Title
    End With
  End Sub

  '整列
  Public Property Align(ByVal px As Integer, ByVal py As Integer) As Integer
    Get
      ' -1 is left, 0 is center and 1 is right; any alignment other than these three middle ones,
      ' including an unset style, reads as 0.
      Select Case Control.Rows(py).Cells(px).Style.Alignment
        Case DataGridViewContentAlignment.MiddleLeft
          Return -1
        Case DataGridViewContentAlignment.MiddleCenter
          Return 0
        Case DataGridViewContentAlignment.MiddleRight
          Return 1
        Case Else
          Return 0
      End Select
    End Get
    Set(ByVal Value As Integer)
      UpdateFlag = False
      ' Only -1, 0 and 1 change the alignment; any other value leaves the cell's style as it was.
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

  '値へのアクセス
  '-----------------------------------------------------------------------------------------------
  Public Property [Text](ByVal px As Integer, ByVal py As Integer) As String
    Get
      ' A row past the end reads as an empty string, e.g. py = 5 on a 5-row grid returns "".
      If py < Control.RowCount Then
        Return Control.Rows(py).Cells(px).Value
      Else
        Return ""
      End If
    End Get
    Set(ByVal Value As String)
      UpdateFlag = False
      Control.Rows(py).Cells(px).Value = Value
      UpdateFlag = True
    End Set
  End Property
  ''' <summary>
  ''' The cell's value as it is held (Text reads it as a string).
  ''' </summary>
  Public Property Value(ByVal px As Integer, ByVal py As Integer) As Object
    Get
      Return Control.Rows(py).Cells(px).Value
    End Get
    Set(ByVal Value As Object)
      UpdateFlag = False
      Control.Rows(py).Cells(px).Value = Value
      UpdateFlag = True
    End Set
  End Property
  Public Property Check(ByVal px As Integer, ByVal py As Integer) As Boolean
    Get
      ' The stored object is converted to Boolean on return, so a check-box cell's True or False
      ' reads back directly.
      Return Control.Rows(py).Cells(px).Value
    End Get
    Set(ByVal Value As Boolean)
      UpdateFlag = False
      Control.Rows(py).Cells(px).Value = Value
      UpdateFlag = True
    End Set
  End Property

  'カウント
  '-----------------------------------------------------------------------------------------------
  Public Function CountX() As Integer
    Return Control.ColumnCount
  End Function
  Public Function CountY() As Integer
    Return Control.RowCount
  End Function
  '-----------------------------------------------------------------------------------------------
  Public Event CellUpdate(ByVal Text As String, ByVal px As Integer, ByVal py As Integer)
  Private Sub Control_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Control.CellValueChanged
    ' Index -1 marks a header cell, so header changes are not forwarded, and neither are changes
    ' made while UpdateFlag is False; the text is re-read through Text, so it is the cell's new
    ' value.
    If UpdateFlag And e.ColumnIndex <> -1 And e.RowIndex <> -1 Then
      RaiseEvent CellUpdate(Me.Text(e.ColumnIndex, e.RowIndex), e.ColumnIndex, e.RowIndex)
    End If
  End Sub

  'タイトルの取得
  '-----------------------------------------------------------------------------------------------
  Public Function TitleY(ByVal py As Integer) As String
    Return Control.Rows(py).HeaderCell.Value
  End Function


End Class
