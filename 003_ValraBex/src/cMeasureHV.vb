Partial Public Class cMeasureHV : Inherits ValraBex.cData
#Region "Property"
    Public Const Extension As String = ".MeasureHV"
    Public HighVoltage As String
    Public HVStart As String, HVStop As String, HVStep As String
    Public PHALower As String, PHAWindow As String
    Public FixTime As String


    Public DataX As New List(Of Double)
    Public DataY As New List(Of Double)

    Public WithEvents Graph As New cGraph

#End Region

    Public Sub New()
        MyBase.New(Basic.RecipePath("*.MeasureHV"))
    End Sub

#Region "頻率量測資料"
    Public Sub ClearData()
        Graph.Clear()
        DataName = ""
        DataX.Clear()
        DataY.Clear()
        Update()
    End Sub
    Public Function Count() As Integer
        ' Both ends count: start 500, stop 1000, step 50 gives 11 steps; a Stop off the step grid
        ' is rounded down onto it (600-700 by 40 gives 3). A zero step makes CInt throw OverflowException.
        Return CInt(Math.Floor((Val(HVStop) - Val(HVStart)) / Val(HVStep) + 0.000001) + 1)
    End Function
#End Region

#Region "電壓的計算"

    Public Function CalcHV(ct As Integer) As String
        ' ct is zero-based: 0 gives HVStart, and Count - 1 gives the last step.
        Return mSpectrum.spc.HighVoltage.TextFormat(ct * Val(HVStep) + Val(HVStart))
    End Function

#End Region

End Class
