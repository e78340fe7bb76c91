' Measurement data type built on the recipe path pattern "*.MeasureJALRATO"; it displays through a
' cMeasureSPCFrame bound to itself.
Option Strict On

Public Class cMeasureJALRATO : Inherits cData
	Public Shared Extension As String = ".MeasureJALRATO"
	Public WithEvents Sample As New cSample
	Public Ghost As String

	Public Sub New()
		MyBase.New(Common.RecipePath("*" & Extension))
	End Sub

	Public Overrides Function DataFrame() As cFrame
		Return New cMeasureSPCFrame(Me)
	End Function
End Class
