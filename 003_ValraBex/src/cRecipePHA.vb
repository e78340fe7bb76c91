' Loads and saves recipe documents as .pha files in the PHA recipe folder, shown through a
' cRecipeFrame3RD. The master recipe falls back to in-memory defaults when it cannot be loaded,
' and timestamped copies are kept in a History subfolder.
Imports System.IO
Public Class cRecipePHA
  Inherits cDataXRD
  Public Shared Extension As String = ".pha"
  Sub New()
    Path = RecipePath("PHA\*" & Extension)
  End Sub
  Overrides Function DataFrame() As ValraBex.cFrame
    Return New cRecipeFrame3RD(Me)
  End Function
  Shared Function LoadMasterRecipePHA() As cRecipePHA
    Dim rad As String = RecipePath("PHA\Master" & Extension)
    Dim t As New cRecipePHA
    Dim pha As cRecipePHA = CType(t.Load(rad), cRecipePHA)
    ' If the master file cannot be loaded, the empty instance is given the master path and a first
    ' measure with FixCount 0 and FixTime 1.
    If isObject(pha) Then
      Return pha
    Else
      t.Path = rad
      t.Spectrum.XRD(0).Measure(0).FixCount = "0"
      t.Spectrum.XRD(0).Measure(0).FixTime = "1"
      Return t
    End If
  End Function
  Sub SaveHistory(ByVal Name As String)
    ' The copy goes into History beside the current file, named timestamp_Name.pha, so repeated
    ' saves under one Name stay separate.
    Dim rad As String = System.IO.Path.GetDirectoryName(Me.Path) & _
     "\History\" & Format(Now, "yyyyMMdd_HHmmss") & "_" & Name & Extension
    Me.Save(rad)
  End Sub
End Class
