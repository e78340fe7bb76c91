''' <summary>
''' Attaches to a DataGridView and gives it a right-click popup menu and text export of its cells.
''' On a right-button release over a grid with rows, it builds a cMenu and shows it on the grid. The
''' owner adds its own items through MakePopupMenu1 before the built-in CSV save entry and
''' MakePopupMenu2 after it. ExcelCopy and the CSV action walk every row and cell the same way,
''' joining cells with Basic.TSV or Basic.CSV and ending each row with CR LF. The first sends the
''' text to the clipboard, the second to a file chosen in a save dialog.
''' </summary>
Public Class cDataGridView

#Region " コントロール宣言 "
    Public WithEvents Control As DataGridView
    Public Event MakePopupMenu1(ByVal Menu As cMenu)                      'ポップアップメニューの項目を作成
    Public Event MakePopupMenu2(ByVal Menu As cMenu)                      'ポップアップメニューの項目を作成
#End Region
#Region " 初期設定 "
    Public Sub New(ByVal Control As DataGridView)

        Me.Control = Control

    End Sub
#End Region

    Private Sub Control_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Control.MouseUp

        ' Only the right button opens the menu, and an empty grid gets none.
        If e.Button = Windows.Forms.MouseButtons.Right And Control.RowCount <> 0 Then
            Dim Menu As New cMenu
            With Menu
                RaiseEvent MakePopupMenu1(Menu)
                .Item(Nothing, Nothing)
                .Item(CSVSave, Nothing)
                .Item(Nothing, Nothing)
                RaiseEvent MakePopupMenu2(Menu)
                .Show(Control)
            End With
        End If

    End Sub

#Region " Excel互換コピー「ExcelCopy」 "

    Public Sub ExcelCopy( _
        ByVal sender As Object, _
        ByVal e As EventArgs _
        )
        Dim sb As New Text.StringBuilder
        With Control
            For Each Row As DataGridViewRow In .Rows
                Dim Str As String = ""
                For Each Cell As DataGridViewCell In Row.Cells
                    ' Each call adds one cell to the running row text, so cells keep their column
                    ' order.
                    Str = Basic.TSV(Str, CStr(Cell.Value))
                Next
                sb.Append(Str + vbCrLf)
            Next
        End With
        Basic.SetClipboardText(sb.ToString)
    End Sub
#End Region

#Region " CSVファイル保存「CSVSave」 "

    'CSV保存
    Public WithEvents CSVSave As New cAction(Resource.acs.CSVSave, Nothing, True, True, Nothing)
    Private Sub CSVSave_Action() Handles CSVSave.Action
        Dim sb As New Text.StringBuilder
        With Control
            For Each Row As DataGridViewRow In .Rows
                Dim Str As String = ""
                For Each Cell As DataGridViewCell In Row.Cells
                    Str = Basic.CSV(Str, CStr(Cell.Value))
                Next
                sb.Append(Str + vbCrLf)
            Next
        End With
        ' The whole text is built before the dialog opens, so cancelling discards it unsaved.
        Dim Path As String = Common.SaveDialog(Common.DataPath("*.csv"), "DataGridView2.CSVSave")
        If Path <> "" Then
            SaveLine(Path, sb.ToString)
        End If
    End Sub
    Public Sub SaveLine(ByVal Path As String, ByVal Text As String)
        ' Using closes the file even if Write throws.
        Using File As New cFile(Path, OpenMode.Output, False)
            File.Write(Text)
        End Using
    End Sub
#End Region

End Class
