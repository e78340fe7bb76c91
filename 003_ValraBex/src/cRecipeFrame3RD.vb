' Builds the settings frame for two recipe kinds. An XRD recipe gets measure and analysis sections
' for its first XRD spectrum. A PHA recipe gets a reference menu and a panel editing the high
' voltage, PHA lower, PHA window, fix time and fix count of the first measure of its first XRD
' spectrum.
Imports mSpectrum
Public Class cRecipeFrame3RD
  Inherits cFrameXRD

  Public Sub New(ByVal Data As cRecipeXRD)
    MyBase.New("RecipeXRD", "XRD設定", Nothing, 400, 300, True)
    Me.DataSPC = Data
    Me.Flush = True

    Me.NewMeasure(DataSPC.Spectrum.XRD(0), True, False)
    Me.NewAnalysis()
  End Sub

  Public Sub New(ByVal Data As cRecipePHA)
    MyBase.New("RecipePHA", "PHA設定", Nothing, 200, 300, False)
    Me.DataSPC = Data
    ' Every item in the panel below edits this one measure object.
    Dim Measure As cMeasureXRD = DataSPC.Spectrum.XRD(0).Measure(0)
    Me.Flush = True

    With MenuPage("")
      With .Menu()
        With .Menu(ReferenceMenu)
          .Item(ReferenceHVMenu, True, True)
          .Item(ReferencePHAMenu, True, True)
        End With
      End With

      With .Block()
        With .Panel(1.0)
          HighVoltage = .Item(Measure, spc.HighVoltage, ItemBoxStyle.Normal, True, False)
          PHALower = .Item(Measure, spc.PHALower, ItemBoxStyle.Normal, True, False)
          PHAWindow = .Item(Measure, spc.PHAWindow, ItemBoxStyle.Normal, True, False)
          FixTime = .Item(Measure, spc.FixTimeXRD, ItemBoxStyle.Normal, True, False)
          FixCount = .Item(Measure, spc.FixCountXRD, ItemBoxStyle.Normal, True, False)
        End With
      End With
    End With
  End Sub

End Class
