''' <summary>
''' Loads a 3D data grid from a file picked in a dialog and draws it into picImage through the
''' shared cls3DDraw instance. Every scroll bar move and every paint of the picture box calls
''' MyReDrowCtrl. That method reads the three bars, sets scale, rotation and eye angle on mo3DDraw,
''' then draws mfData3D. Until a file is loaded, mfData3D is Nothing and these redraws do nothing.
''' </summary>
Public Class Pole3D

    Public mo3DDraw As New cls3DDraw
    Private msCorfile As String     ' Corファイル
    Private mfData3D(,) As Single   ' 元となるmmxmmaxの3D表示用データ
#Region " コントロール関係 "

    '画面の再描画
    Private Function MyReDrowCtrl() As Boolean
        Dim fScaletime As Single    ' 拡大率
        Dim fRotate As Single       ' 回転
        Dim fViewPoint As Single    ' 表示点
        Dim fDrowData(,) As Single  ' 透視投影用データ

        ' The scale and view bars are read reversed from their maximum. For example, Maximum 20
        ' and Value 5 give 15, and PeakTimes then gets 11 below.
        fScaletime = ScaleBar.Maximum - ScaleBar.Value
        fRotate = RotateBar.Value
        fViewPoint = ViewBar.Maximum - ViewBar.Value

        ' Paint and scroll events can arrive before any file is loaded, so drawing is skipped
        ' while there is no data.
        If mfData3D Is Nothing Then Exit Function

        fDrowData = mfData3D
        mo3DDraw.PeakTimes = fScaletime - 4     'メモリ、ソースの大きさ
        mo3DDraw.AddAngle = fRotate             '回転値 0から360
        mo3DDraw.EyeAngle = fViewPoint - 8      'みる側からの角度
        '再描画
        mo3DDraw.MyReDrowCtrl(mfData3D, picImage)
    End Function

    '視点変更
    Private Sub ViewBar_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles ViewBar.Scroll
        MyReDrowCtrl()
    End Sub

    '拡大率
    Private Sub ScaleBar_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles ScaleBar.Scroll
        MyReDrowCtrl()
    End Sub

    '回転
    Private Sub RotateBar_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles RotateBar.Scroll
        MyReDrowCtrl()
    End Sub

    'クリック
    Private Sub picImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picImage.Click

    End Sub


    Private Sub picImage_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picImage.Paint
        MyReDrowCtrl()
    End Sub

    Private Sub Pole3D_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        picImage.Image = New Bitmap(picImage.Width, picImage.Height)

    End Sub
#End Region

#Region " ロード関係 "
    ' Load File ボタン
    Private Sub cmdLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLoad.Click
        Dim sPath As String

        ' File 選択ダイアログを開く
        sPath = Common.OpenDialog(Common.DataPath("*.pf3"), "Pole3D", "", Nothing)
        ' An empty path leaves the previous file name and data in place.
        If sPath = "" Then
            Exit Sub
        End If
        '今回選択されたファイルをメンバー変数へコピーしておく
        msCorfile = sPath
        '選択されたファイルからメモリデータを取得する
        mfData3D = mo3DDraw.ReadCorFile(msCorfile)

        ' Draws the new data at once instead of waiting for the next scroll or paint.
        MyReDrowCtrl()


    End Sub

#End Region

End Class
