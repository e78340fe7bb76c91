Imports ValraBex

'ValraBex (004): 使用許諾の確認（cEngine.CheckLicense）の後ろから始める
Public Class ValraBexTests
    ''' <summary>
    ''' What NewProgram does after the licence check: the program and the settings it loads.
    ''' </summary>
    Friend Shared Sub StartProgram()
        If Ralvinor.prg IsNot Nothing Then Exit Sub
        Ralvinor.prg = New cProgram
        Ralvinor.prg.LoadOption(Common.SystemPath("License.ini"), mSpectrum.opt)
        Ralvinor.prg.LoadGroup(Common.SystemPath("Parameter.ini"), "Paramter", mSpectrum.prm)
        Ralvinor.prg.LoadGroup(Common.SystemPath("Store.ini"), "Store", mSpectrum.str)
        If mSpectrum.opt.BaseXRD Then
            mSpectrum.spc.VoltageSPC = mSpectrum.spc.VoltageXRD
            mSpectrum.spc.CurrentSPC = mSpectrum.spc.CurrentXRD
            mSpectrum.spc.TargetSPC = mSpectrum.spc.TargetXRD
        End If
    End Sub

    Private Shared Function OpenForms() As List(Of Form)
        Return Application.OpenForms.Cast(Of Form).ToList
    End Function

    <Fact>
    Public Sub MainMenu_OpensEachMenuDialog()
        StartProgram()
        Dim Menu As New cMainMenuDialog
        Menu.Show()
        Application.DoEvents()
        For Each Item In {Menu.NormalMeasure, Menu.OmegaScan, Menu.PoleFigure, Menu.NormalAnalysis, Menu.PileAnalysis,
                          Menu.XGAging, Menu.CalibrationXRD, Menu.MeasureSC, Menu.MeasureHV, Menu.MeasurePHA}
            Dim Before = OpenForms()
            Item.RaiseAction()
            Application.DoEvents()
            Dim Opened = OpenForms().Except(Before).ToList
            Assert.True(Opened.Count = 1, Item.Access.Title)
            Opened(0).Close()
        Next
        Menu.Form.Close()
    End Sub
End Class
