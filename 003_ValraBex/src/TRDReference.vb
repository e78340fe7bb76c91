' Loads a cXRD data file, draws its profile in ProfilePanel, and lets the user save it, export a
' CSV, run automatic peak marking and retitle all peaks. On load the form copies the global marker
' flags into the bk fields and forces them on. On close it copies them back. Opening a file goes
' through LoadData, which swaps in a new XRDData and rebuilds the graph. After that, saving,
' auto-marking and the CSV button become available.
Imports System.IO

Public Class TRDReference
    Public Title As String
    Public XRDData As New cXRD

    Public WithEvents Graph As cXRDProfile3

    ''' <summary>
    ''' Marker settings in effect before this form opened, kept so FormClosed can restore them.
    ''' </summary>
    Public bkTitle As Boolean
    Public bkValue As Boolean
    Public bkMemo As Boolean

    Public WithEvents Master As cDialog
    Public WithEvents FilePath As New cAction(Basic.MsgZ("ファイルパス"), Nothing, Nothing, "", False, True, Nothing, False, Nothing)

    Private Sub frmXRDProfile_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The copy must come before the flags are forced True, or the earlier settings would be
        ' lost and stay on after closing.
        bkTitle = MarkerTitle
        bkValue = MarkerValue
        bkMemo = MarkerMemo

        MarkerTitle = True
        MarkerValue = True
        MarkerMemo = True

        Master = New cMaster(Me, Nothing)

        Using vMenuBar As cBar = Master.MenuBar(True)
            With vMenuBar
                With .Menu(Master.FileMenu)
                    .Item(Master.FileOpen, True, True)
                    .Item(Master.FileSave, False, True)
                    .Item(Master.FileSaveAs, False, True)
                End With
            End With
        End Using
        Title = Me.Text

        Graph = New cXRDProfile3(Me.ProfilePanel, XRDData, Resource.msg.Spectrum, True)
        Me.txtLevel.Text = GetSpecialValue("AutoMarker", Me.txtLevel.Text)

        ' The graph's CSV tool button calls CSVSave.
        Graph.SetCSVButton(AddressOf CSVSave)

    End Sub

    Private Sub frmXRDProfile_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        MarkerTitle = bkTitle
        MarkerValue = bkValue
        MarkerMemo = bkMemo
    End Sub

    Private Sub MenuBar_FileOpenAction()
        Dim vPath As String = Basic.OpenDialog(DataPath("*" & cXRD.Extension), "frmXRDProfile.File", "", Nothing)

        If vPath <> "" Then
            LoadData(vPath)
            ' CSV export is enabled only once data is loaded, because CSVSave reads XRDData.Path
            ' and the graph series.
            Graph.ToolCSV.Enabled = True
        End If

    End Sub

    Private Sub MenuBar_FileSaveAction()
        ' Writes back to the path the data was loaded from.
        XRDData.Save(XRDData.Path)
    End Sub

    Private Sub MenuBar_FileSaveAsAction()
        Dim vPath As String = Basic.SaveDialog(XRDData.Path)

        If vPath <> "" Then
            XRDData.Save(vPath)
            FilePath.Text = Path.GetFileNameWithoutExtension(XRDData.Path)
        End If
    End Sub

    Public Sub LoadData(ByVal Path As String)
        ' Replaces the XRDData object outright, so the new instance must be handed to GraphBuild
        ' for the graph to show it.
        XRDData = cXRD.Load2(Path)
        FilePath.Text = IO.Path.GetFileNameWithoutExtension(XRDData.Path)

        Graph.GraphBuild(XRDData)
        Me.lblTitle.Text = XRDData.Title

        Master.FileSave.Active = True
        Master.FileSaveAs.Active = True
        Me.AutoMarkerButton.Enabled = True
    End Sub

    Public Sub CSVSave()
        ' Output order is a file-name row, a d-value row, a memo row, a blank line, a header, then
        ' one row per graph point.
        Dim vPath As String = SaveDialog(mTool.DataPath("*.csv"), "frmXRDReference.CSVSave")
        If FileWriteLock(vPath) Then
            Dim vFile As New cFile(vPath, OpenMode.Output, False)
            Try
                With vFile
                    .Write(CSV("ファイル名", Path.GetFileNameWithoutExtension(XRDData.Path)))

                    Dim vD As String = CSV("d値(Å)")
                    Dim vMemo As String = CSV("メモ")
                    For Each vPeak As cPeakXRD In XRDData.Peak
                        ' Each call appends one field, so with two peaks the row becomes the label
                        ' followed by both values.
                        vD = CSV(vD, vPeak.Value)
                        vMemo = CSV(vMemo, vPeak.Memo)
                    Next

                    .Write(vD)
                    .Write(vMemo)
                    .Write("")

                    Dim vUnit = "(" & Graph.ScaleYAccess.Unit & ")"
                    Dim vCSV As String = CSV("Angle(deg)", "Data" & vUnit)
                    .Write(vCSV)

                    ' DataX and DataY are read at the same index, pairing each angle with its data
                    ' value.
                    For vIndex As Integer = 0 To Me.Graph.DataX.Count - 1
                        .Write(CSV(Me.Graph.DataX.Item(vIndex), Me.Graph.DataY.Item(vIndex)))
                    Next

                End With
            Finally
                ' Runs even if a write throws, so the file is always released.
                vFile.Dispose()
            End Try
        End If
    End Sub

    Private Sub cmdAutoMarker_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AutoMarkerButton.Click
        ' The box holds a percentage, so 5 becomes 0.05 before it is passed to AutoMarker.
        XRDData.AutoMarker(Me.txtLevel.Text / 100)
    End Sub

    Private Sub lblTitle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblTitle.Click
        ' Retitling is offered only when a peak collection exists.
        If isObject(Me.XRDData.Peak) Then
            Dim vTitle As String = InputBox2(Resource.msg.InputMarkerTitle, Me.lblTitle.Text, Nothing)
            If vTitle <> "" Then
                Me.XRDData.Title = vTitle
                Me.lblTitle.Text = vTitle
                Me.XRDData.Title = vTitle

                ' Every peak receives the new title so all markers show the same label.
                For Each vPeak As cPeakXRD In Me.XRDData.Peak
                    vPeak.Title = Me.XRDData.Title
                Next

                XRDData.Graph.Update()
            End If
        End If
    End Sub

End Class
