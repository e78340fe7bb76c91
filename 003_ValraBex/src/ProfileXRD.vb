''' <summary>
''' Form that runs an XRD profile measurement and can store the result as a machine offset. Load
''' creates Master and a name bar whose tool menu is ShowToolMenu. Master then raises Build with the
''' data object, which is kept in Data and laid out as a sample section plus one frame per XRF and
''' per XRD spectrum entry. Start and the Registry action both read that Data, so they depend on
''' Build having run first.
''' </summary>
Public Class ProfileXRD
    Public WithEvents Master As cMaster
    Public WithEvents MainFrame As cFrame
    Public WithEvents Data As cDataXRD

    Private Sub ProfileXRD_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Master = Program.NewMaster(Me, GetType(ProfileXRD))
        Master.SetNameBar(NameStrip, New cDataXRD, AddressOf ShowToolMenu, True, True, True)
    End Sub

    Private Sub Master_Build(ByVal Data As cData) Handles Master.Build
        ' Data must be assigned before SampleFrame and the loops below, because they read
        ' Me.Data.Spectrum.
        Me.Data = Data
        MainFrame = Master.NewFrame(MainFrame, MainPanel)
        With MainFrame
            Me.Data.SampleFrame(MainFrame)
            ' All XRF frames are added before any XRD frame, each group in spectrum order; an
            ' empty list adds no frames.
            For i As Integer = 0 To Me.Data.Spectrum.XRF.Count - 1
                .Frame(New cFrameXRF(Me.Data.Spectrum.XRF(i), Me.Data.Spectrum, Me.Data))
            Next
            For i As Integer = 0 To Me.Data.Spectrum.XRD.Count - 1
                .Frame(New cFrameXRD(Me.Data.Spectrum.XRD(i), Me.Data.Spectrum, Me.Data, False))
            Next
        End With
    End Sub

    Public Sub ShowToolMenu()

        With New cMenu
            With .Self
                .Item(Registry)
                .Show(Me)
            End With
        End With

    End Sub

    Private Sub StartButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles StartButton.Click
        ' Nothing runs unless Validate passes; the cWait is disposed at End Using even if Execute
        ' throws.
        If Data.Validate Then
            Using New cWait()
                Data.Execute()
                MainFrame.ControlTouch()
                MainFrame.ControlTopProfile()

                ' Reads XRD(0), so at least one XRD entry is required; the Registry menu item
                ' becomes usable only when that entry's WorkLine is an object.
                Registry.Active = isObject(Data.Spectrum.XRD(0).WorkLine)
            End Using
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub Button1_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Data.Preview()
    End Sub

    Public WithEvents Registry As New cAction("軸校正値登録")

    Private Sub Registry_Click(ByVal button As System.Windows.Forms.MouseButtons, ByVal [Control] As System.Windows.Forms.Control, ByVal Form As System.Windows.Forms.Form, ByVal Tag As Object) Handles Registry.Click
        ' The WorkLine is written to Machine.XRD.OffsetAngle only after the user answers Yes.
        If MsgBox(Resource.msg.askRegistry, MsgBoxStyle.YesNo, Resource.msg.Select) = MsgBoxResult.Yes Then
            Basic.SetSystemValue("Machine.XRD.OffsetAngle", Data.Spectrum.XRD(0).WorkLine)
        End If
    End Sub


End Class
