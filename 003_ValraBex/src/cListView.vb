''' <summary>
''' 一覧の欄（cBlock.List）: List の要素（Type の型）を行、Item で足した項目を列とする表。
''' セルの編集は要素のメンバー（Access.Name）に書き、最後の空の行への入力は新しい要素を足し、
''' 行の削除は要素を除く。Size 0 は残りの高さを使う。
''' </summary>
Public Class cListView
    Inherits cControl
    Public Size As Integer
    Public List As IList
    Public Type As System.Type
    Public Data As cCore
    Public Columns As New List(Of cAction)
    Public WithEvents Grid As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = True, .AllowUserToDeleteRows = True,
        .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill, .RowHeadersWidth = 24, .SelectionMode = DataGridViewSelectionMode.CellSelect}
    Private Filling, Editing As Boolean

    Public Sub New(ByVal Ratio As Double, ByVal Tag As Object)
        Me.Ratio = Ratio
        Control.Controls.Add(Grid)
    End Sub

    ''' <summary>
    ''' 列を足す。列の値は各要素のメンバー Access.Name。
    ''' </summary>
    Public Function Item(ByVal Access As cAccess, Optional ByVal Tag As Object = Nothing) As cAction
        Dim Action As New cAction(Access.Copy, Nothing, True, True)
        Columns.Add(Action)
        Dim Title As String = Access.Title & IIf(Access.Unit <> "", "(" & Access.Unit & ")", "")
        Grid.Columns(Grid.Columns.Add(Access.Name, Title)).SortMode = DataGridViewColumnSortMode.NotSortable
        Fill()
        Return Action
    End Function

    ''' <summary>
    ''' 要素から表を作り直す。
    ''' </summary>
    Public Sub Fill()
        ' 表からの書き込みが知らせた更新では、編集中の表を作り直さない
        If isNothing(List) Or Columns.Count = 0 Or Editing Then Exit Sub
        Filling = True
        Grid.Rows.Clear()
        For Each Element As Object In List
            Dim Row As Integer = Grid.Rows.Add()
            For Column As Integer = 0 To Columns.Count - 1
                With Columns(Column).Access
                    Grid.Rows(Row).Cells(Column).Value = .ValueToText(GetMember(Element, .Name))
                End With
            Next
        Next
        Filling = False
    End Sub

    Public Overrides Sub ControlUpdate()
        Fill()
        MyBase.ControlUpdate()
    End Sub

    Public Overrides Function ControlSetup() As Integer
        SetupSize = Size
        Return Size
    End Function

    Public Overrides Property Active As Boolean
        Get
            Return MyBase.Active
        End Get
        Set(ByVal Value As Boolean)
            MyBase.Active = Value
            Grid.ReadOnly = Not Value
            Grid.AllowUserToAddRows = Value
            Grid.AllowUserToDeleteRows = Value
        End Set
    End Property

    ''' <summary>
    ''' 入力の検査（Access の範囲・形式）: 不正な値では確定しない。
    ''' </summary>
    Private Sub Grid_CellValidating(ByVal sender As Object, ByVal e As DataGridViewCellValidatingEventArgs) Handles Grid.CellValidating
        If Filling Or Not Grid.IsCurrentCellDirty Then Exit Sub
        Dim Text As String = Columns(e.ColumnIndex).Access.CheckText(CStr(e.FormattedValue))
        Grid.Rows(e.RowIndex).ErrorText = Text
        e.Cancel = isObject(Text)
    End Sub

    ''' <summary>
    ''' セルの値は編集中の文（EditedFormattedValue）で読む: mono は新しい行への最初の入力を、セルに
    ''' 収める前に知らせる。
    ''' </summary>
    Private Sub Grid_CellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles Grid.CellValueChanged
        If Filling Or e.RowIndex < 0 Then Exit Sub
        ' 最後の空の行への入力は新しい要素
        Do While e.RowIndex >= List.Count
            List.Add(NewObject(Type))
        Loop
        With Columns(e.ColumnIndex).Access
            SetMember(List(e.RowIndex), .Name, .TextToValue(CStr(Grid.Rows(e.RowIndex).Cells(e.ColumnIndex).EditedFormattedValue)))
        End With
        Changed()
    End Sub

    ''' <summary>
    ''' 列の検査（列の cAction.Check の応答、例: PoleFigure の HKL）: 投げた文（"文|行"）をその行に
    ''' 出し、誤りの箱で知らせて False。
    ''' </summary>
    Public Overrides Function Check() As Boolean
        Try
            For Each Column As cAction In Columns
                Column.RaiseCheck()
            Next
        Catch ex As Exception
            Dim Part() As String = Split(ex.Message, "|")
            If Part.Length > 1 AndAlso Val(Part(1)) < Grid.Rows.Count Then Grid.Rows(CInt(Val(Part(1)))).ErrorText = Part(0)
            ErrorBox(Part(0), Grid.FindForm)
            Return False
        End Try
        Return True
    End Function

    Private Sub Grid_UserDeletingRow(ByVal sender As Object, ByVal e As DataGridViewRowCancelEventArgs) Handles Grid.UserDeletingRow
        If e.Row.Index < List.Count Then
            List.RemoveAt(e.Row.Index)
            Changed()
        End If
    End Sub

    Private Sub Changed()
        Editing = True
        If isObject(Data) Then Data.Update()
        Editing = False
        ControlTouch()
    End Sub
End Class
