''' <summary>
''' XRF のタブ（解析画面）: スペクトル、元素の結果、測定条件、解析条件のページ。
''' </summary>
Public Class cFrameXRF
    Inherits cFrame
    Public DataSPC As cDataSPC
    Public Spectrum As cSpectrum
    Public XRF As cXRF
    Public Profile As cXRFProfile2

    Public Sub New(ByVal XRF As cXRF, ByVal Spectrum As cSpectrum, ByVal DataSPC As cDataSPC)
        MyBase.New("FrameXRF", XRF.Name)
        Me.XRF = XRF
        Me.Spectrum = Spectrum
        Me.DataSPC = DataSPC
        Profile = New cXRFProfile2(XRF.Name, XRF, Spectrum.Peak)
        Page("Profile", MsgX("スペクトル", "Spectrum")).AddControl(Profile.GraphView)
        With Page("Peak", MsgX("ピークリスト", "Peaks")).Block(0).List(Spectrum.Peak, GetType(cPeakXRF), Nothing, 1, False, 0)
            .Item(spc.ResultName)
            .Item(spc.ResultTitle)
            .Item(spc.ResultValue)
            .Item(spc.ResultUnit)
            .Item(spc.ResultProfile)
            .Item(spc.ResultCertify)
            .Item(spc.ResultDifference)
        End With
        With Page("Measure", MsgX("測定条件", "Measure")).Block(0)
            With .Panel(0.5)
                .Item(XRF, spc.XRFVoltage, ItemBoxStyle.Normal, False)
                .Item(XRF, spc.XRFCurrent, ItemBoxStyle.Normal, False)
                .Item(XRF, spc.Filter1, ItemBoxStyle.Normal, False)
                .Item(XRF, spc.Filter2, ItemBoxStyle.Normal, False)
                .Item(XRF, spc.ICR, ItemBoxStyle.Normal, False)
                .Item(XRF, spc.OCR, ItemBoxStyle.Normal, False)
            End With
            With .Panel(0.5)
                .Item(XRF, spc.MeasureTime, ItemBoxStyle.Normal, False)
                .Item(XRF, spc.LiveTime, ItemBoxStyle.Normal, False)
                .Item(XRF, spc.RealTime, ItemBoxStyle.Normal, False)
                .Item(XRF, spc.DeadRate, ItemBoxStyle.Normal, False)
                .Item(XRF, spc.CalibrateEA, ItemBoxStyle.Normal, False)
                .Item(XRF, spc.CalibrateEB, ItemBoxStyle.Normal, False)
            End With
        End With
        Page(New cTabRecipe(XRF, "Analysis", GetType(cAnalysisXRF)))
    End Sub
End Class
