''' <summary>
''' Shows a list of cXRDList items in a grid and raises Active with the matching item when a row is
''' double-clicked. On load it creates Master and View, then calls Build. Build refills dgvSample
''' from List in one of two layouts chosen by FileNameMode. The load and save handlers exchange List
''' with an XML file, and loading rebuilds the grid.
''' </summary>
Public Class TRDList
    Public Sub New()
        InitializeComponent()
    End Sub
    Public List As New List(Of cXRDList)
    Public WithEvents View As cDataGridView
    Public FileNameMode As Boolean
    Public WithEvents Master As cMaster
    Private Sub frmXRDList_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Master = New cMaster(Me, Nothing)
        View = New cDataGridView(dgvSample)
        Build()
    End Sub
    Public Event Active(ByVal Item As cXRDList)
    Private Sub dgvSample_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvSample.CellDoubleClick
        Dim index As Integer = e.RowIndex
        ' A RowIndex of -1 means the column header was double-clicked, and no item belongs to it.
        If index <> -1 Then RaiseEvent Active(List(index))

    End Sub
    Private Sub mnuFileLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim Path As String = OpenDialog(DataPath("*" & cXRDList.Extension), "frmXRDList.R2File", "", Nothing)
        If Path <> "" Then
            ' The file must hold a serialized List(Of cXRDList). It replaces the old List
            ' wholesale, and Build redraws it.
            List = LoadXML(Path, GetType(List(Of cXRDList)))
            Build()
        End If
    End Sub
    Private Sub mnuFileSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim Path As String = SaveDialog(DataPath("*" & cXRDList.Extension), "frmXRDList.R2File")
        If Path <> "" Then SaveXML(Path, List)
    End Sub
    Public Sub Build()
        Using wait As New cWait(Resource.msg.Processing, False)
            Dim Datas As List(Of String)
            Dim Items As New cList
            With Items
                If FileNameMode = False Then
                    Datas = cXRDList.MakeList(List)
                    .AddX("Value", Resource.msg.CorrelationCoefficient, Nothing, Nothing, True)
                    .AddX("Name", Resource.msg.FileName, Nothing, Nothing, True)
                    For I As Integer = 0 To Datas.Count - 1
                        .AddY("", I + 1, True)
                        ' Each entry is split at its colons. The first piece fills the correlation
                        ' column and the second fills the file-name column, so "0.95:a" gives 0.95
                        ' and a.
                        Dim P() As String = Split(Datas(I), ":")
                        .Add(P(0), 1, Nothing, Nothing, Nothing, Nothing, -1)
                        .Add(P(1), -1, Nothing, Nothing, Nothing, Nothing, -1)
                    Next
                Else
                    .AddX("Value", Resource.msg.FileName, Nothing, Nothing, True)
                    For I As Integer = 0 To List.Count - 1
                        .AddY("", I + 1, True)
                        ' Only the bare file name is shown, without its folder or extension.
                        .Add(IO.Path.GetFileNameWithoutExtension(List(I).Data.Path), -1, Nothing, Nothing, Nothing, Nothing, -1)
                    Next
                End If
                SetDataGridView(Items, dgvSample, Nothing)
                dgvSample.SelectionMode = DataGridViewSelectionMode.FullRowSelect
                dgvSample.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
                dgvSample.RowHeadersWidth = 55
            End With
        End Using
    End Sub
End Class
