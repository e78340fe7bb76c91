' Hosts a scrollable drawing surface that paints nothing itself but raises events so handlers can
' draw into off-screen bitmaps. Build, Setup and Panel record the pending level in BuildFlag and
' invalidate. The paint handler then raises BuildEvent for a full build, repeating it until
' handlers stop changing the scroll maxima through SetScroll, and SetupEvent into a cleared
' ViewBitmap for a setup. On every paint it copies ViewBitmap into BaseBitmap for PanelEvent and
' draws the result to the screen. Scroll-bar changes trigger Setup and a resize triggers Build,
' while left-button drags raise drag events and auto-scroll through a timer when the pointer
' leaves the control.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Windows.Forms

Public Class cViewBox
    Inherits cUserControl

    ''' <summary>
    ''' ViewBitmap holds what BuildEvent and SetupEvent draw; ViewResize drops it and the next paint
    ''' recreates it at SizeX by SizeY. BaseBitmap gets a fresh copy of it on each paint, so
    ''' PanelEvent drawing never builds up in ViewBitmap.
    ''' </summary>
    Public WithEvents ViewBitmap As cBitmap
    Public WithEvents BaseBitmap As cBitmap
    Public WithEvents Timer As System.Windows.Forms.Timer

    Public DragFlag As Integer            'マウスドラッグ中を示す－１：ドラッグ中以外：ドラッグ終了
    Public DragX1 As Integer
    Public DragY1 As Integer
    Public DragX2 As Integer
    Public DragY2 As Integer
    ''' <summary>
    ''' SizeX and SizeY are the drawable area set during paint: the control size minus 3, then minus
    ''' 17 for each visible scroll bar. StepX and StepY are the per-tick auto-scroll amounts.
    ''' </summary>
    Public SizeX, SizeY As Integer
    Public StepX, StepY As Integer
    ''' <summary>
    ''' 2 means a full build is pending, 1 a setup, 0 only the panel overlay; the paint handler
    ''' lowers it step by step.
    ''' </summary>
    Public BuildFlag_ As Integer
        Public Property BuildFlag() As Integer
            Get
                Return BuildFlag_
            End Get
            Set(ByVal value As Integer)
                BuildFlag_ = value
            End Set
        End Property
    Public ScrollFlag As Boolean

    Public WithEvents ScrollXBar As System.Windows.Forms.HScrollBar
    Public WithEvents ScrollYBar As System.Windows.Forms.VScrollBar

    Public PopupMenu As cMenu

    Public Sub New()
        Timer = New Windows.Forms.Timer
        ScrollXBar = New System.Windows.Forms.HScrollBar
        Me.ScrollYBar = New System.Windows.Forms.VScrollBar
        Me.BorderStyle = Windows.Forms.BorderStyle.Fixed3D
        ScrollXBar.Visible = False
        ScrollYBar.Visible = False
        ScrollXBar.LargeChange = 1
        ScrollYBar.LargeChange = 1
        Me.Controls.Add(ScrollXBar)
        Me.Controls.Add(ScrollYBar)
        ' Makes the first paint take the full build path.
        Build()
    End Sub

    'コピー---------------------------------------------------------------------------------------------------------
    Public Sub CopyBitmap()
        Dim tBitmap, nBitmap As Bitmap
        '描画
        Dim r As New Rectangle(0, 0, Me.Width, Me.Height)
        tBitmap = New System.Drawing.Bitmap(Me.Width, Me.Height)
        Me.DrawToBitmap(tBitmap, r)
        ' Trims 3 pixels and shifts the image by 2 so the 3D border drawn by DrawToBitmap is left
        ' out.
        nBitmap = New System.Drawing.Bitmap(Me.Width - 3, Me.Height - 3)
        With Graphics.FromImage(nBitmap)
            .DrawImage(tBitmap, New Point(-2, -2))
            .Dispose()
        End With
        My.Computer.Clipboard.SetImage(nBitmap)
        ' When isShiftKey returns true, the image is also saved under WorkPath and opened in an
        ' external program.
        If isShiftKey() Then
            nBitmap.Save(WorkPath("Bitmap.bmp"))
            Call Shell("mspaint.exe """ & WorkPath("Bitmap.bmp") & """", vbNormalFocus)
        End If
        tBitmap.Dispose()
        nBitmap.Dispose()
    End Sub

    'スクロール関連－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－＝
    Private Sub ScrollX__ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ScrollXBar.ValueChanged
        Setup()
    End Sub

    Private Sub ScrollY__ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ScrollYBar.ValueChanged
        Setup()
    End Sub

    Public Property ScrollX() As Integer
        Get
            Return ScrollXBar.Value
        End Get
        Set(ByVal value As Integer)
            ' With a zero maximum the bar is hidden and the value is left alone. Otherwise the
            ' value is clamped, so Maximum 10 and value 15 give 9.
            If ScrollXBar.Maximum = 0 Then Exit Property
            ScrollXBar.Value = CInt(RangeLimit(0, value, ScrollXBar.Maximum - 1))
        End Set
    End Property

    Public Property ScrollY() As Integer
        Get
            Return ScrollYBar.Value
        End Get
        Set(ByVal value As Integer)
            If ScrollYBar.Maximum = 0 Then Exit Property
            ScrollYBar.Value = CInt(RangeLimit(0, value, ScrollYBar.Maximum - 1))
        End Set
    End Property

    Public Sub SetScroll(ByVal sx As Integer, ByVal sy As Integer)
        ' ScrollFlag records that either maximum changed, which makes the build loop in
        ' Frame_Paint2 raise BuildEvent again.
        If ScrollXBar.Maximum <> sx Or ScrollYBar.Maximum <> sy Then ScrollFlag = True
        ScrollXBar.Maximum = sx
        ScrollYBar.Maximum = sy
        ScrollXBar.Visible = ScrollXBar.Maximum <> 0
        ScrollYBar.Visible = ScrollYBar.Maximum <> 0
    End Sub

    'スクロールタイマー
    Public Event StepScroll(ByVal sx As Integer, ByVal sy As Integer)
    Private Sub Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer.Tick
        RaiseEvent StepScroll(StepX, StepY)
        ' The setter clamps, so steps past either end stop at the limit. The value change fires
        ' Setup and a repaint.
        ScrollX += StepX
        ScrollY += StepY
    End Sub

    'ビルトイベント-------------------------------------------------------------------------------------------
    Public Event BuildEvent(ByVal Canvas As cCanvas)
    Public Event SetupEvent(ByVal Canvas As cCanvas)
    Public Event PanelEvent(ByVal Canvas As cCanvas)

    Private Painting As Boolean
    Private Sub Frame_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles MyBase.Paint
        ' mono はスクロールバーの変更で描画を同期して呼ぶので、描画中の再入は描かない
        If Painting Then Exit Sub
        Painting = True
        Try
            Frame_Paint2(e)
        Finally
            Painting = False
        End Try
    End Sub
    Private Sub Frame_Paint2(ByVal e As PaintEventArgs)
        Dim gra As cGraphic
        ' The net result is the control size minus 3, so 200x100 gives 197x97.
        SizeX = Width + 1
        SizeY = Height + 1
        SizeX -= 4
        SizeY -= 4
        If isNothing(ViewBitmap) Then ViewBitmap = New cBitmap(SizeX, SizeY)
        If BuildFlag = 2 Then
            '２　スクロールが発生するまでバッファをリフレッシュ
            Dim sx As Integer = ScrollX
            Dim sy As Integer = ScrollY
            SetScroll(0, 0)
            ' Handlers call SetScroll to report the content size. If that changes a maximum, the
            ' content is built again with the new bars, and the loop ends only after a pass leaves
            ' both maxima unchanged.
            Do
                ScrollFlag = False
                RaiseEvent BuildEvent(ViewBitmap)
            Loop While ScrollFlag = True
            ' ViewResize shrinks SizeX and SizeY for the bars and discards ViewBitmap, so the next
            ' block recreates it and BaseBitmap at the final size.
            ViewResize()
            ' Restored through the setters, so the old positions are clamped to the new maxima.
            ScrollX = sx
            ScrollY = sy
            BuildFlag = 1
        End If
        If isNothing(ViewBitmap) Then
            '１　ログシートリサイズ後
            ViewBitmap = New cBitmap(SizeX, SizeY)
            If isObject(BaseBitmap) Then BaseBitmap.Dispose()
            BaseBitmap = Nothing
        End If
        If isNothing(BaseBitmap) Then
            BaseBitmap = New cBitmap(SizeX, SizeY)
        End If
        If BuildFlag = 1 Then
            'ビットマップのリフレッシュ
            ViewBitmap.Clear()
            RaiseEvent SetupEvent(ViewBitmap)
            BuildFlag = 0
        End If
        ' ViewBitmap is copied first so that PanelEvent draws on a fresh copy every time.
        BaseBitmap.Image(ViewBitmap, 0, 0)
        RaiseEvent PanelEvent(BaseBitmap)
        gra = New cGraphic(e.Graphics, SizeX, SizeY)
        gra.Image(BaseBitmap, 0, 0)
    End Sub

    'リサイズ―-----------------------------------------------------------------------------------------------
    Public Sub ViewResize()
        ' 17 is the scroll bar thickness in pixels.
        Dim sbs As Integer = 17

        If ScrollXBar.Maximum <> 0 Then
            ScrollXBar.Size = New Size(SizeX, sbs)
            ScrollXBar.Location = New Point(0, SizeY - sbs)
        End If

        If ScrollYBar.Maximum <> 0 Then
            ScrollYBar.Size = New Size(sbs, SizeY)
            ScrollYBar.Location = New Point(SizeX - sbs, 0)
        End If

        ' For example, 197x97 with both bars becomes 180x80.
        If ScrollXBar.Maximum <> 0 Then SizeY -= sbs
        If ScrollYBar.Maximum <> 0 Then SizeX -= sbs

        ' When both bars are shown, each is shortened by 17 so the bottom-right corner stays free.
        If ScrollXBar.Maximum <> 0 And ScrollYBar.Maximum <> 0 Then
            ScrollYBar.Height -= sbs
            ScrollXBar.Width -= sbs
        End If

        If isObject(ViewBitmap) Then
            ViewBitmap.Dispose()
            ViewBitmap = Nothing
        End If

    End Sub

    'リビルド・セットアップ・パネル--------------------------------------------------------------------------
    Public Sub Build()
        BuildFlag = 2
        Panel()
    End Sub

    Public Sub Setup()
        ' Math.Max keeps a pending full build from being lowered to a setup.
        BuildFlag = Math.Max(BuildFlag, 1)
        Panel()
    End Sub

    Public Sub Panel()
        Call Invalidate()
    End Sub

    'マウス関連イベント－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－＝
    Public Event DragStart(ByVal x1 As Integer, ByVal y1 As Integer, ByVal Button As Windows.Forms.MouseButtons)
    Public Event Drag(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer)
    Public Event DragEnd(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer)

    Public Event Mouse(ByVal px As Integer, ByVal py As Integer, ByVal InOut As Boolean)
    Public Event Wheel(ByVal Delta As Integer)

    Public Event ClickR(ByVal px As Integer, ByVal py As Integer, ByVal Special As Boolean)
    Public Event ClickD(ByVal px As Integer, ByVal py As Integer, ByVal Button As Windows.Forms.MouseButtons)

    'ドラッグ
    Private Sub Frame_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        ' Only the left button starts a drag. The first Drag event is a zero-size rectangle at the
        ' press point.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            DragFlag = -1
            DragX1 = e.X
            DragY1 = e.Y
            DragX2 = e.X
            DragY2 = e.Y
            RaiseEvent DragStart(DragX1, DragY1, e.Button)
            RaiseEvent Drag(DragX1, DragY1, DragX1, DragY1)
        End If
    End Sub

    Private Sub Frame_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        ' Any nonzero DragFlag counts as a drag in progress.
        If DragFlag Then
            DragX2 = e.X
            DragY2 = e.Y
            RaiseEvent Drag(DragX1, DragY1, DragX2, DragY2)
            '範囲外の時自動スクロールさせる
            StepX = 0
            StepY = 0
            ' For -1 the step is e.X / 10, and for 1 it is the distance past Width / 10. CInt
            ' rounds halves to even, so Width + 25 gives 2 and -35 gives -4.
            Select Case RangeCheck(0, e.X, Width)
                Case -1 : StepX = CInt(e.X / 10)
                Case 1 : StepX = CInt((e.X - Width) / 10)
            End Select
            Select Case RangeCheck(0, e.Y, Height)
                Case -1 : StepY = CInt(e.Y / 10)
                Case 1 : StepY = CInt((e.Y - Height) / 10)
            End Select
            ' While either step is nonzero the timer scrolls every 100 ms; moving back so both
            ' steps are zero stops it.
            If StepX <> 0 Or StepY <> 0 Then
                Timer.Interval = 100
                Timer.Enabled = True
            Else
                Timer.Stop()
            End If
        End If
        If isObject(ViewBitmap) Then
            RaiseEvent Mouse(e.X, e.Y, ViewBitmap.isRange(0, e.Y))
        End If
    End Sub

    Private Sub Frame_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        ' Any button release stops the timer, so auto-scroll ends with the drag.
        Timer.Stop()
        If DragFlag Then
            DragFlag = 0
            DragX2 = e.X
            DragY2 = e.Y
            RaiseEvent DragEnd(DragX1, DragY1, DragX2, DragY2)
        Else
            ' A right-click raises ClickR only when no drag was in progress, with the third
            ' argument true while Ctrl is held.
            If e.Button = Windows.Forms.MouseButtons.Right Then
                'ポップアップ
                RaiseEvent ClickR(e.X, e.Y, (Control.ModifierKeys And Keys.Control) = Keys.Control)
                If isObject(PopupMenu) Then PopupMenu.Show(Me)
            End If
        End If
    End Sub

    Private Sub Frame_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.MouseLeave
        RaiseEvent Mouse(0, 0, False)
    End Sub

    Private Sub Frame_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseWheel
        RaiseEvent Wheel(e.Delta)
    End Sub

    Private Sub Control_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.DoubleClick
        RaiseEvent ClickD(CType(e, MouseEventArgs).X, CType(e, MouseEventArgs).Y, CType(e, MouseEventArgs).Button)
    End Sub

    Private Sub Control_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' A size change needs a full build, because the bitmaps and scroll layout depend on the
        ' size.
        Build()
    End Sub

End Class
