' Holds one omega scan's settings as text fields, the measured angle and intensity lists, and the
' graph that plots them. Files match the .OmegaScan pattern in the data folder.
Imports ValraBex.mSpectrum
Public Class cOmegaScan : Inherits cData

  Public Const Extension As String = ".OmegaScan"

  Public Sample As String
  Public DateTime As String

  Public Start As String
  Public [Stop] As String
  Public [Step] As String
  Public Speed As String
  Public Theta2 As String
  Public Voltage As String
  Public Current As String
  Public Machine As String

  Public DataX As List(Of Double) = New List(Of Double)
  Public DataY As List(Of Double) = New List(Of Double)

  Public Sub New()
    MyBase.New(mTool.DataPath("*" & Extension))
  End Sub

  Public WithEvents Graph As cGraph = New cGraph
  ''' <summary>
  ''' The lists are cleared in place, so references to them held elsewhere keep pointing at the
  ''' emptied lists.
  ''' </summary>
  Public Sub ClearData()
    Graph.Clear()
    DataName = ""
    DataX.Clear()
    DataY.Clear()
  End Sub


End Class
