''' <summary>
''' ROI の入力（cDataSPC.InputROI）: 蛍光 X 線データ XRFData の ROI（"開始,終了" のチャンネル）
''' を書き換える。
''' </summary>
Public Class frmProfileROI
    Inherits Form
    Public XRFData As cDataSPC
    Public txtROI As New TextBox With {.Dock = DockStyle.Top}
    Public cmdOK As New Button With {.Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}

    Public Sub New()
        Text = "ROI"
        ClientSize = New Size(280, 64)
        cmdOK.Text = Resource.msg.OK
        Controls.Add(txtROI)
        Controls.Add(cmdOK)
        AcceptButton = cmdOK
    End Sub

    Public Property ROI As String
        Get
            Return txtROI.Text
        End Get
        Set(ByVal Value As String)
            txtROI.Text = Value
        End Set
    End Property
End Class

''' <summary>
''' スペクトルの拡大表示（cMachine の拡大）: DataXRF の最初の XRF の生カウントを窓一杯に描く。
''' </summary>
Public Class EXMZoomProfile
    Inherits Form
    Public DataXRF As cDataSPC

    Public Sub New()
        Text = MsgX("拡大", "Zoom")
        ClientSize = New Size(640, 400)
        DoubleBuffered = True
    End Sub

    Private Sub EXMZoomProfile_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles Me.Paint
        If isNothing(DataXRF) OrElse DataXRF.Spectrum.XRF.Count = 0 Then Exit Sub
        Dim Raw = DataXRF.Spectrum.XRF(0).Raw
        If Raw.Count < 2 Then Exit Sub
        Dim Max As Double = Math.Max(1, Raw.Max)
        Dim Points(Raw.Count - 1) As PointF
        For i = 0 To Raw.Count - 1
            Points(i) = New PointF(CSng(i * ClientSize.Width / (Raw.Count - 1)), CSng(ClientSize.Height * (1 - Raw(i) / Max)))
        Next
        e.Graphics.DrawLines(Pens.Blue, Points)
    End Sub

    Private Sub EXMZoomProfile_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        Invalidate()
    End Sub
End Class
