''' <summary>
''' Wraps a bordered user control into a scrollable, double-buffered drawing view whose content
''' comes from event handlers. Each paint runs up to three stages chosen by BuildFlag. Stage 2 is
''' set by Build at construction and on resize: it raises BuildEvent until the handler's SetScroll
''' calls stop changing the scroll ranges, then lays out the scroll bars. Stage 1 is set by Setup,
''' including on every scroll change: it clears ViewBitmap and raises SetupEvent. Every paint then
''' copies ViewBitmap onto BaseBitmap, raises PanelEvent for overlays and draws the result.
''' Left-button drags, timer auto-scroll, right clicks, wheel and hover are reported as events.
''' </summary>
Public Class cView

    Public WithEvents Control As New cUserControl
    Public WithEvents ViewBitmap As cBitmap
    Public WithEvents BaseBitmap As cBitmap

    Public WithEvents Timer As New System.Windows.Forms.Timer
    Public DragFlag As Integer
    Public DragX1 As Integer
    Public DragY1 As Integer
    Public DragX2 As Integer
    Public DragY2 As Integer
    Public SizeX As Integer
    Public SizeY As Integer
    Public StepX As Integer
    Public StepY As Integer
    Public BuildFlag_ As Integer
    Public ScrollFlag As Boolean
    Public PopupMenu As cMenu

    Public WithEvents ToolBar As New ToolStrip

    Public WithEvents ScrollXBar As New HScrollBar
    Public WithEvents ScrollYBar As New VScrollBar


    Public Sub New()
        MyBase.New()

        Control.BorderStyle = BorderStyle.Fixed3D
        With ScrollXBar
            .Visible = False
        End With
        With ScrollYBar
            .Visible = False
        End With

        ' With LargeChange 1, each scroll value maps to one step of content, and Maximum is the
        ' number of steps a build handler asks for.
        ScrollXBar.LargeChange = 1
        ScrollYBar.LargeChange = 1

        With Control
            .Controls.Add(ScrollXBar)
            .Controls.Add(ScrollYBar)
            .Controls.Add(ToolBar)
        End With


        With ToolBar
            .Dock = DockStyle.Bottom
            .GripStyle = ToolStripGripStyle.Hidden
        End With

        Build()

    End Sub

    Public Property BuildFlag() As Integer
        Get
            Return BuildFlag_
        End Get
        Set(ByVal value As Integer)
            BuildFlag_ = value
        End Set
    End Property

    Public Sub CopyBitmap()

        Dim newBitmap As Bitmap
        Dim newGraphics As Graphics

        Dim srcR As Rectangle
        Dim destR As Rectangle

        ' The whole control is captured, including the 3D border and toolbar; the crop below
        ' removes them.
        srcR = New Rectangle(0, 0, Control.Width, Control.Height)

        newBitmap = New Bitmap(Control.Width, Control.Height)

        Control.DrawToBitmap(newBitmap, srcR)

        ' Width minus 3 and height minus toolbar minus 3 match the drawing area computed in
        ' Frame_Paint. Drawing at (-2, -2) skips the two-pixel Fixed3D border.
        Dim cBMP As New Bitmap(Control.Width - 2 - 1, Control.Height - IIf(ToolBar.Visible, ToolBar.Height, 0) - 2 - 1)

        Dim mg As Graphics = Graphics.FromImage(cBMP)
        mg.DrawImage(newBitmap, New Point(-2, -2))
        mg.Dispose()
        mg = Nothing

        My.Computer.Clipboard.SetImage(cBMP)

        ' With Shift held, the copy is also saved under the work path and opened in mspaint.
        If isShiftKey() Then
            cBMP.Save(WorkPath("Bitmap.bmp"))
            Shell("mspaint.exe """ & WorkPath("Bitmap.bmp") & """", AppWinStyle.NormalFocus)

        End If

        newBitmap.Dispose()
        cBMP.Dispose()

    End Sub

    Private Sub ScrollX__ValueChanged(
    ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles ScrollXBar.ValueChanged

        Setup()

    End Sub

    Private Sub ScrollY__ValueChanged(
    ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles ScrollYBar.ValueChanged

        Setup()

    End Sub

    Public Property ScrollX() As Integer

        Get
            Return ScrollXBar.Value
        End Get
        Set(ByVal nValue As Integer)

            ' A zero maximum means the bar is hidden and there is no range, so the request is
            ' ignored. Otherwise the value is bounded by RangeLimit between 0 and Maximum-1.
            If ScrollXBar.Maximum = 0 Then Exit Property

            ScrollXBar.Value = RangeLimit(0, nValue, ScrollXBar.Maximum - 1)

        End Set
    End Property

    Public Property ScrollY() As Integer

        Get
            Return ScrollYBar.Value
        End Get
        Set(ByVal nValue As Integer)

            If ScrollYBar.Maximum = 0 Then Exit Property

            ScrollYBar.Value = RangeLimit(0, nValue, ScrollYBar.Maximum - 1)

        End Set
    End Property

    ''' <summary>
    ''' Build handlers call this during BuildEvent. A change in either maximum sets ScrollFlag,
    ''' which makes Frame_Paint repeat the build so the handler can react to the new scroll state. A
    ''' zero maximum hides its bar.
    ''' </summary>
    Public Sub SetScroll(ByVal sx As Integer, ByVal sy As Integer)

        If ScrollXBar.Maximum <> sx Or _
        ScrollYBar.Maximum <> sy Then ScrollFlag = True

        ScrollXBar.Maximum = sx
        ScrollYBar.Maximum = sy

        ScrollXBar.Visible = ScrollXBar.Maximum <> 0
        ScrollYBar.Visible = ScrollYBar.Maximum <> 0

    End Sub

    Public Event StepScroll(ByVal sx As Integer, ByVal sy As Integer)
    Private Sub Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer.Tick

        ' Listeners see the step before it is applied. Each change of ScrollX or ScrollY fires
        ' ValueChanged, which calls Setup and repaints.
        RaiseEvent StepScroll(StepX, StepY)

        ScrollX += StepX
        ScrollY += StepY

    End Sub


    Public Event BuildEvent(ByVal Canvas As cCanvas)
    Public Event SetupEvent(ByVal Canvas As cCanvas)
    Public Event PanelEvent(ByVal Canvas As cCanvas)
    Public Event DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)

    Private Sub Control_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Control.DoubleClick
        RaiseEvent DoubleClick(sender, e)
    End Sub

    Private Sub Frame_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles Control.Paint

        ' Width + 1 - 4 gives the drawing width, so a 200-pixel control yields SizeX 197. With a
        ' 150-pixel height and a 25-pixel visible toolbar, SizeY is 150 + 1 - 4 - 25 = 122.
        SizeX = Control.Width + 1
        SizeY = Control.Height + 1

        SizeX = SizeX - 2 - 2
        SizeY = SizeY - 2 - 2
        If ToolBar.Visible Then SizeY = SizeY - ToolBar.Height
        If IsNothing(ViewBitmap) Then ViewBitmap = New cBitmap(SizeX, SizeY)

        If BuildFlag = 2 Then

            Dim oCX As Integer
            Dim oCY As Integer

            ' Positions are saved before SetScroll(0, 0) resets the ranges, so they can be
            ' reapplied, bounded to the new ranges, after the build.
            oCX = ScrollX
            oCY = ScrollY

            SetScroll(0, 0)

            ' Example: the first pass calls SetScroll(100, 0), which changes the maximum from 0
            ' and sets ScrollFlag, so BuildEvent runs again. The second pass sends the same
            ' values, leaves ScrollFlag False and ends the loop.
            Do
                ScrollFlag = False
                RaiseEvent BuildEvent(ViewBitmap)
            Loop Until ScrollFlag = False


            ' ViewResize shrinks SizeX and SizeY for the visible bars and disposes ViewBitmap. The
            ' block below then recreates ViewBitmap at the reduced size and drops BaseBitmap so it
            ' is rebuilt to match.
            ViewResize()

            ScrollX = oCX
            ScrollY = oCY

            BuildFlag = 1

        End If


        If IsNothing(ViewBitmap) Then
            ViewBitmap = New cBitmap(SizeX, SizeY)

            If isObject(BaseBitmap) Then
                BaseBitmap.Dispose()
                BaseBitmap = Nothing
            End If

        End If

        If IsNothing(BaseBitmap) Then BaseBitmap = New cBitmap(SizeX, SizeY)

        If BuildFlag = 1 Then

            ViewBitmap.Clear()
            RaiseEvent SetupEvent(ViewBitmap)
            BuildFlag = 0

        End If

        ' ViewBitmap keeps the built content; PanelEvent draws overlays on the BaseBitmap copy, so
        ' overlays can be redrawn each paint without a new setup.
        BaseBitmap.Image(ViewBitmap, 0, 0)

        RaiseEvent PanelEvent(BaseBitmap)

        Dim Cnv As New cGraphic(e.Graphics, SizeX, SizeY)
        Cnv.Image(BaseBitmap, 0, 0)

    End Sub

    Public Sub ViewResize()

        ' 17 is the bar thickness. Bars sit along the bottom and right edges of the drawing area.
        Dim sS As Integer = 17

        If ScrollXBar.Maximum <> 0 Then
            ScrollXBar.Size = New Size(SizeX, sS)
            ScrollXBar.Location = New Point(0, SizeY - sS)
        End If
        If ScrollYBar.Maximum <> 0 Then
            ScrollYBar.Size = New Size(sS, SizeY)
            ScrollYBar.Location = New Point(SizeX - sS, 0)
        End If

        If ScrollXBar.Maximum <> 0 Then SizeY = SizeY - sS
        If ScrollYBar.Maximum <> 0 Then SizeX = SizeX - sS

        ' When both bars show, each is shortened by 17 so they do not overlap in the bottom-right
        ' corner.
        If ScrollXBar.Maximum <> 0 And ScrollYBar.Maximum <> 0 Then
            ScrollYBar.Height -= sS
            ScrollXBar.Width -= sS
        End If

        If isObject(ViewBitmap) Then
            ViewBitmap.Dispose()
            ViewBitmap = Nothing
        End If

    End Sub

    Public Sub Build()
        BuildFlag = 2
        Panel()
    End Sub

    Public Sub Setup()
        ' Math.Max keeps a pending full build (2) from being downgraded to a setup.
        BuildFlag = Math.Max(BuildFlag, 1)
        Panel()
    End Sub

    Public Sub Panel()
        Control.Invalidate()
    End Sub


    Public Event DragStart(ByVal x1 As Integer, ByVal y1 As Integer, ByVal Button As System.Windows.Forms.MouseButtons)
    Public Event Drag(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer)
    Public Event DragEnd(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer)
    Public Event Mouse(ByVal px As Integer, ByVal py As Integer, ByVal InOut As Boolean)
    Public Event Wheel(ByVal Delta As Integer)
    Public Event ClickR(ByVal px As Integer, ByVal py As Integer, ByVal Special As Boolean)

    Private Sub Frame_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Control.MouseDown

        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' -1 is True for the If DragFlag tests in MouseMove and MouseUp. Only the left button
            ' starts a drag.
            DragFlag = -1
            DragX1 = e.X
            DragY1 = e.Y
            DragX2 = e.X
            DragY2 = e.Y
            RaiseEvent DragStart(DragX1, DragY1, e.Button)
            RaiseEvent Drag(DragX1, DragY1, DragX1, DragY1)
        End If
    End Sub


    Private Sub Frame_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Control.MouseMove

        If DragFlag Then

            DragX2 = e.X
            DragY2 = e.Y
            RaiseEvent Drag(DragX1, DragY1, DragX2, DragY2)

            StepX = 0
            StepY = 0

            ' When RangeCheck reports the pointer past an edge (-1 or 1), the step is a tenth of
            ' the overshoot. For example, e.X = -35 gives -3.5, which Integer assignment rounds to
            ' -4 per timer tick.
            Select Case RangeCheck(0, e.X, Control.Width)
                Case -1 : StepX = e.X / 10
                Case 1 : StepX = (e.X - Control.Width) / 10
            End Select

            Select Case RangeCheck(0, e.Y, Control.Height)
                Case -1 : StepY = e.Y / 10
                Case 1 : StepY = (e.Y - Control.Height) / 10
            End Select

            ' While the pointer stays outside during a drag, the timer scrolls by StepX and StepY
            ' every 100 ms; returning inside stops it.
            If StepX <> 0 Or StepY <> 0 Then
                Timer.Interval = 100
                Timer.Enabled = True
            Else
                Timer.Stop()
            End If
        End If

        ' ViewBitmap is Nothing between ViewResize and the next paint, so hover reports are
        ' skipped then.
        If isObject(ViewBitmap) Then

            RaiseEvent Mouse(e.X, e.Y, ViewBitmap.isRange(e.X, e.Y))

        End If

    End Sub

    Private Sub Frame_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Control.MouseUp

        Timer.Stop()

        ' Right presses never set DragFlag, so a right release reaches the else branch unless a
        ' left drag is in progress.
        If DragFlag Then
            DragFlag = 0
            DragX2 = e.X
            DragY2 = e.Y
            RaiseEvent DragEnd(DragX1, DragY1, DragX2, DragY2)
        Else

            If e.Button = Windows.Forms.MouseButtons.Right Then

                ' The Special flag is True when Ctrl is held at release.
                RaiseEvent ClickR(e.X, e.Y, (System.Windows.Forms.Control.ModifierKeys And Keys.Control) = Keys.Control)

                If isObject(PopupMenu) Then PopupMenu.Show(Control)

            End If

        End If

    End Sub

    Private Sub Frame_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Control.MouseLeave
        RaiseEvent Mouse(0, 0, False)
    End Sub

    Private Sub Frame_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Control.MouseWheel
        RaiseEvent Wheel(e.Delta)
    End Sub

    Private Sub Control_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Control.Resize
        ' Any size change forces a full rebuild, because scroll ranges and bitmap sizes depend on
        ' the control size.
        Build()
    End Sub

End Class
