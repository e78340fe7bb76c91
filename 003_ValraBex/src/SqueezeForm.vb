''' <summary>
''' Edits the filter settings of a DataBaseForm, which the caller must assign to DataBase, along
''' with Title, before the form loads. Load copies the two dates into the pickers and adds one grid
''' row per ListTitle entry, showing its current ListChoice. Clicking a row's third column opens a
''' pick list of the distinct values for that row's index in ListData. OK writes the dates and
''' choices back and then calls Squeeze; Cancel closes without writing anything back.
''' </summary>
Public Class SqueezeForm
    Public Title As String
    Public DataBase As DataBaseForm
    Public WithEvents Master As cMaster

    Private Sub frmDataBaseSearch_Load(sender As Object, e As EventArgs) Handles Me.Load
        '前処理
        Master = New cMaster(Me, Nothing)
        Me.Text = Title

        '日付設定
        DateTimePicker1.Value = DataBase.DateTime1
        DateTimePicker2.Value = DataBase.DateTime2

        '絞り込みリスト作成
        With dgvList


            '列の作成
            .Columns.Clear()
            .Rows.Clear()

            ' With adding rows turned off, the grid holds exactly one row per ListTitle entry, and
            ' cmdOK relies on this when it indexes ListChoice by row.
            .AllowUserToAddRows = False
            .Columns.Add("Title", Resource.msg.SqueezeName)
            With .Columns(.Columns.Count - 1)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
                .ReadOnly = True
            End With
            .Columns.Add("Value", Resource.msg.SqueezeInput)
            With .Columns(.Columns.Count - 1)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            End With
            .Columns.Add("Select", Resource.msg.SqueezeSelect)
            With .Columns(.Columns.Count - 1)
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
                .ReadOnly = True
            End With

            ' ListTitle and ListChoice are read with the same index, so ListChoice needs at least
            ' as many entries as ListTitle.
            For i As Integer = 0 To DataBase.ListTitle.Count - 1
                .Rows.Add()
                With .Rows(.RowCount - 1)
                    .Cells(0).Value = DataBase.ListTitle(i)
                    .Cells(1).Value = DataBase.ListChoice(i)
                End With
            Next
        End With
    End Sub

    Private Sub dgvList_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvList.CellClick
        Dim i As Integer = e.RowIndex
        ' RowIndex is -1 for a header click, and only column 2, the Select column, opens the
        ' picker.
        If i <> -1 And e.ColumnIndex = 2 Then
            '前処理
            Dim HS As New HashSet(Of String)
            ' The HashSet drops repeated values, so ListData values A, B, A give the pick list two
            ' entries.
            For Y As Integer = 0 To DataBase.ListData.LengthY - 1
                HS.Add(DataBase.ListData.Text(i, Y))
            Next

            '初期化
            Using listbox As New ListBoxForm()
            listbox.Text = DataBase.ListTitle(i)
            Dim text As String = DataBase.ListChoice(i)
            ' The blank first entry lets the user clear the row's choice.
            listbox.ListBox.Items.Add("")

            '値をコレクション
            For Each s As String In HS
                listbox.ListBox.Items.Add(s)
                ' The entry equal to the current choice is preselected; if none matches, nothing
                ' is selected.
                If s = text Then
                    listbox.ListBox.SelectedIndex = listbox.ListBox.Items.Count - 1
                End If
            Next

            If listbox.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                ' The value is stored only in the grid cell, and cmdOK later copies it into
                ' ListChoice.
                dgvList.Rows(i).Cells(1).Value = listbox.Item
            End If
            End Using
        End If
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        '確定ボタン
        DataBase.DateTime1 = DateTimePicker1.Value
        DataBase.DateTime2 = DateTimePicker2.Value
        For i As Integer = 0 To dgvList.Rows.Count - 1
            DataBase.ListChoice(i) = CStr(dgvList.Rows(i).Cells(1).Value)
        Next
        ' Squeeze runs after both dates and every choice have been stored, so it sees the new
        ' settings.
        DataBase.Squeeze()
        '終処理
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        '取消ボタン
        Me.Close()
    End Sub
End Class
