' Loads a pf3 file into a two-dimensional Single array through cls3DDraw and draws it in
' PictureBox1, with three scroll bars for rotation, inclination and scale. Scroll bar changes,
' form resizes, file loads and cmdRun presses all go through MyReDrowCtrl, which copies the scroll
' positions into cls3DDraw's properties before drawing, so those properties hold the last drawn
' view. Window size, window state and scroll positions are read from the INI file on load and
' written back on close when SAVE_CHANGED_CONTENTS is on. btnSave redraws the same data with those
' properties into the off-screen pctPrint at the print size and saves it as a bitmap beside the
' source file.
Imports System.IO


Public Class frm3D
    Inherits frmParent
    ''' <summary>
    ''' Appended to the bare file name in the overwrite prompt of btnSave_Click.
    ''' </summary>
    Const C_MES_OVERWRITE As String = " is existing. Overwrite it?"
    ''' <summary>
    ''' Empty until a file is chosen; btnSave_Click exits while it is empty and otherwise derives
    ''' the bitmap name from it.
    ''' </summary>
    Private msCorfile As String '読込んだpf3ファイルのパス

    ''' <summary>
    ''' Nothing until btnFile_Click loads a file, and MyReDrowCtrl draws nothing while it is
    ''' Nothing.
    ''' </summary>
    Private mfData3D(,) As Single '３Ｄ形式の配列

    Private mspf3file As String

    Private mLog As clsLog

    Private mo3DDraw As cls3DDraw


    ''' <summary>
    ''' frm3D_SizeChanged sets this only in the Normal and Maximized states, so while the window is
    ''' minimized it still holds the state from before, which FormClosing saves.
    ''' </summary>
    Private mblnIsFormStateMaximized As Boolean

    ''' <summary>
    ''' Pixel size of the bitmap that btnSave_Click renders, read in frm3D_Load with defaults of 750
    ''' by 600.
    ''' </summary>
    Private mintPrintWidth As Integer
    Private mintPrintHeight As Integer

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub comEnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comEnd.Click
        Me.Close()
    End Sub

    Private Sub cmdRun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRun.Click

        On Error GoTo ErrorHandler
        Dim dtmOld As Date
        ' Redraws and repaints 100 times, then takes the span from the seconds and milliseconds
        ' parts of the start and end times.
        dtmOld = Now
        Dim ii As Integer
        For ii = 1 To 100
            MyReDrowCtrl()
            Me.Refresh()
        Next

        Dim dtmNew As Date
        Dim lngTIME As Integer
        dtmNew = Now
        lngTIME = (dtmNew.Second * 1000 + dtmNew.Millisecond) - (dtmOld.Second * 1000 + dtmOld.Millisecond)
        Exit Sub
ErrorHandler:
        WriteErrLog("cmdRun_Click", "")
    End Sub

    Private Sub frm3D_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        On Error GoTo ErrorHandler

        Dim sTemp As String = Nothing

        sTemp = GetProfileStr("SYSTEM", "SAVE_CHANGED_CONTENTS", "ON", gsINISetting)
        '----------------------------------------------------------------------------------------
        '最後のフォーム幅•高さを記録
        '----------------------------------------------------------------------------------------
        Select Case sTemp
            Case "ON", "On", "on"

                ' Width and height are stored only in the Normal state, so a maximized or
                ' minimized close keeps the last normal size for the next load.
                Select Case Me.WindowState
                    Case System.Windows.Forms.FormWindowState.Normal
                        WriteProfileStr("FORM_MAIN", "WIDTH", Me.Width.ToString, gsINISetting)
                        WriteProfileStr("FORM_MAIN", "HEIGHT", Me.Height.ToString, gsINISetting)
                        WriteProfileStr("FORM_MAIN", "FORM_STATE", "NORMAL", gsINISetting)
                    Case System.Windows.Forms.FormWindowState.Maximized
                        WriteProfileStr("FORM_MAIN", "FORM_STATE", "MAXIMIZED", gsINISetting)
                    Case System.Windows.Forms.FormWindowState.Minimized
                        If mblnIsFormStateMaximized Then
                            WriteProfileStr("FORM_MAIN", "FORM_STATE", "MAXIMIZED", gsINISetting)
                        Else
                            WriteProfileStr("FORM_MAIN", "FORM_STATE", "NORMAL", gsINISetting)
                        End If
                End Select
                WriteProfileStr("FORM_SCROLEBAR", "ROTATION_VALUE", scrRoute.Value.ToString, gsINISetting)
                WriteProfileStr("FORM_SCROLEBAR", "INCLINATION_VALUE", scrEye.Value.ToString, gsINISetting)
                ' Stores Maximum minus Value minus 4, the same number MyReDrowCtrl sends as
                ' PeakTimes; the strings are converted back to numbers for the subtraction. With
                ' Maximum 54 and Value 23 this writes 27.
                WriteProfileStr("FORM_SCROLEBAR", "SCALE_VALUE", CStr(scrValue.Maximum.ToString - scrValue.Value.ToString - 4), gsINISetting)

            Case Else
                '何もしない
        End Select
        Exit Sub
ErrorHandler:
        WriteErrLog("frm3D_FormClosing", "")
    End Sub

    Private Sub frm3D_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '----------------------------------------------------------------------------------------
        'ログ生成
        'DLLで生成するとログの粒度設定などができないために実行ファイル側で生成します
        '----------------------------------------------------------------------------------------
        On Error GoTo ErrorHandler

        mLog = New clsLog("PoleFigure3D")

        '----------------------------------------------------------------------------------------
        '３Ｄ描写クラスを生成
        '----------------------------------------------------------------------------------------
        mo3DDraw = New cls3DDraw()


        Dim sTemp As String = Nothing

        sTemp = GetProfileStr("FORM_MAIN", "FORM_STATE", "NORMAL", gsINISetting)
        Select Case sTemp
            Case "NORMAL"
                Me.WindowState = System.Windows.Forms.FormWindowState.Normal
                Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Case "MAXIMIZED"
                Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        End Select

        Me.Width = Val(GetProfileStr("FORM_MAIN", "WIDTH", "608", gsINISetting))
        Me.Height = Val(GetProfileStr("FORM_MAIN", "HEIGHT", "464", gsINISetting))
        scrRoute.Minimum = Val(GetProfileStr("FORM_SCROLEBAR", "ROTATION_MINIMUM", "0", gsINISetting))
        ' A scroll bar only reaches Maximum minus LargeChange plus 1, so adding 29 with a
        ' LargeChange of 30 lets the thumb reach exactly the configured 360.
        scrRoute.Maximum = Val(GetProfileStr("FORM_SCROLEBAR", "ROTATION_MAXIMUM", "360", gsINISetting)) + 29
        scrRoute.LargeChange = 30

        ' Maximum is set before Value, because an out-of-range Value raises an error that jumps to
        ' the handler and skips every remaining setting.
        scrRoute.Value = CInt(GetProfileStr("FORM_SCROLEBAR", "ROTATION_VALUE", "0", gsINISetting))

        scrEye.Minimum = Val(GetProfileStr("FORM_SCROLEBAR", "INCLINATION_MINIMUM", "0", gsINISetting))
        ' Same rule: 90 plus 8 with a LargeChange of 9 makes 90 reachable. MyReDrowCtrl reads this
        ' bar inverted, so EyeAngle equals 90 minus Value.
        scrEye.Maximum = Val(GetProfileStr("FORM_SCROLEBAR", "INCLINATION_MAXIMUM", "90", gsINISetting)) + 8
        scrEye.LargeChange = 9

        scrEye.Value = CInt(GetProfileStr("FORM_SCROLEBAR", "INCLINATION_VALUE", "45", gsINISetting))

        scrValue.Minimum = Val(GetProfileStr("FORM_SCROLEBAR", "SCALE_MINIMUM", "0", gsINISetting))
        ' 50 plus 4 with a LargeChange of 5 makes 50 the reachable top.
        scrValue.Maximum = Val(GetProfileStr("FORM_SCROLEBAR", "SCALE_MAXIMUM", "50", gsINISetting)) + 4
        scrValue.LargeChange = 5

        ' Inverts the saved scale. With the defaults, Maximum is 54 and the saved value is 27, so
        ' Value becomes 54 - 27 - 4 = 23, and MyReDrowCtrl turns that back into PeakTimes 27.
        ' Setting these Values raises ValueChanged, but MyReDrowCtrl exits because no data is
        ' loaded yet.
        scrValue.Value = scrValue.Maximum - CDbl(GetProfileStr("FORM_SCROLEBAR", "SCALE_VALUE", (scrValue.Maximum / 2).ToString, gsINISetting)) - 4


        '印刷サイズ
        mintPrintWidth = Val(GetProfileStr("FORM_SAVE_PICTURE", "PRINT_WIDTH", "750", gsINISetting))
        mintPrintHeight = Val(GetProfileStr("FORM_SAVE_PICTURE", "PRINT_HEIGHT", "600", gsINISetting))

        Exit Sub
ErrorHandler:
        WriteErrLog("frm3D_Load", "")
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click

        ' Nothing is saved before a file has been loaded.
        If msCorfile = "" Then Exit Sub

        Dim dir As String = Path.GetDirectoryName(msCorfile)
        Dim NewName As String = Path.GetFileName(msCorfile)
        ' a.pf3 becomes a_3D.pf3 and then a_3D.bmp, saved in the folder of the source file.
        NewName = NewName.Insert(NewName.LastIndexOf("."), "_3D")
        NewName = Path.ChangeExtension(NewName, ".bmp")
        Dim strSaveFullPath As String = Path.Combine(dir, NewName)

        If File.Exists(strSaveFullPath) Then
            If MessageBox.Show(NewName + C_MES_OVERWRITE, "Overwrite?", MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.Cancel Then
                Exit Sub
            End If
        End If

        pctPrint.Width = mintPrintWidth
        pctPrint.Height = mintPrintHeight
        ' A fresh bitmap at the print size gives the drawing a surface separate from PictureBox1.
        ' The angles and scale used are whatever MyReDrowCtrl last set on mo3DDraw.
        pctPrint.Image = New Bitmap(mintPrintWidth, mintPrintHeight)

        Dim n As Single(,) = mfData3D

        mo3DDraw.MyReDrowCtrl(n, pctPrint)

        '--------------------------------------------------------------------------------------
        '描画データをビットマップ作成
        '--------------------------------------------------------------------------------------
        pctPrint.Image.Save(strSaveFullPath)

    End Sub

    Private Function MyReDrowCtrl() As Boolean
        On Error GoTo ErrorHandler
        Dim intAngle As Single
        Dim data3D(,) As Single
        Dim lngEye As Single
        Dim lngValue As Single

        ' The scale and inclination bars are read inverted, so moving them toward Minimum raises
        ' the value. Subtracting the 4 and 8 padding added in frm3D_Load maps PeakTimes to 50 down
        ' to 0 and EyeAngle to 90 down to 0 across the reachable range.
        lngValue = scrValue.Maximum - scrValue.Value
        intAngle = scrRoute.Value
        lngEye = scrEye.Maximum - scrEye.Value

        ' Returns False before any file is loaded, which lets the scroll and resize handlers call
        ' this at any time.
        If mfData3D Is Nothing Then Exit Function


        data3D = mfData3D

        mo3DDraw.PeakTimes = lngValue - 4
        mo3DDraw.AddAngle = intAngle
        mo3DDraw.EyeAngle = lngEye - 8

        mo3DDraw.MyReDrowCtrl(data3D, PictureBox1)

        ' After logging, the error path falls through and returns the default False.
        Return True
ErrorHandler:
        WriteErrLog("MyReDrowCtrl", "")
    End Function
    '描画されているピクチャーボックスのエレメントが変わるとピクチャーボックスのクリアー後に再描写してくれないためピクチャーを張り直す

    Private Sub PictureBox1_SizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.SizeChanged
        ' ピクチャーが描ける大きさにして、ピクチャーを再生成する。
        Dim lX, lY As Integer
        ' Bitmap dimensions must be at least 1, and a minimized or collapsed box would otherwise
        ' give 0.
        lX = Math.Max(PictureBox1.Width, 1)
        lY = Math.Max(PictureBox1.Height, 1)
        PictureBox1.Image = New Bitmap(lX, lY)

    End Sub

    Private Sub btnFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFile.Click
        On Error GoTo ErrorHandler


        '3D表示データ作製
        Dim ofd As New OpenFileDialog()

        'ダイアログの設定
        ofd.RestoreDirectory = True
        ofd.Multiselect = False

        Dim spath As String
        ' An empty setting leaves the dialog to choose its own start folder.
        spath = GetProfileStr("SYSTEM", "COR_FOLDER", "", gsINISetting)
        ofd.InitialDirectory = spath


        ofd.Filter = _
            "pf3 files (*.pf3)|*.pf3"


        'ダイアログを表示する
        If ofd.ShowDialog() = DialogResult.OK Then
            '途中で落とす場合は、Cancelをクリックして下さい。
            'OKが選択されたとき
            'ファイル名を表示する
            msCorfile = ofd.FileName
            ' The file's folder is stored as the start folder for the next dialog.
            spath = Path.GetDirectoryName(msCorfile)
            WriteProfileStr("SYSTEM", "COR_FOLDER", spath, gsINISetting)

            ' Replaces the data and redraws at once with the current scroll settings.
            mfData3D = mo3DDraw.ReadCorFile(msCorfile)
            MyReDrowCtrl()
        End If
        Exit Sub
ErrorHandler:
        WriteErrLog("btnFile_Click", "")
    End Sub

    Private Sub frm3D_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        ' The redraw comes first. The flag below is left unchanged for Minimized, so it keeps the
        ' state from before minimizing.
        MyReDrowCtrl()
        '最大化かどうかのフラグの管理
        Select Case Me.WindowState
            Case System.Windows.Forms.FormWindowState.Normal
                mblnIsFormStateMaximized = False
            Case System.Windows.Forms.FormWindowState.Maximized
                mblnIsFormStateMaximized = True
        End Select
    End Sub

    ''' <summary>
    ''' Each of the three bars redraws on every value change, including the changes made in
    ''' frm3D_Load.
    ''' </summary>
    Private Sub scrRoute_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles scrRoute.ValueChanged
        MyReDrowCtrl()
    End Sub

    Private Sub scrEye_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles scrEye.ValueChanged
        MyReDrowCtrl()
    End Sub

    Private Sub scrValue_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles scrValue.ValueChanged
        MyReDrowCtrl()
    End Sub


End Class
