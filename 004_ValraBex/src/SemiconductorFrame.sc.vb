' Keeps measurement settings as strings, looks for its files under the recipe path with the
' .MeasureSC extension, and returns a cMeasureSCFrame bound to itself.
Imports SynoNo
Imports ZalsaNia

Public Class cMeasureSC
    Inherits cData
    Public Recipe As String
    Public Theta2 As String
    Public Voltage As String
    Public Current As String
    Public ThetaS As String
    Public ThetaD As String
    Public PoleA As String
    Public PoleB As String
    Public Const Extension As String = ".MeasureSC"

    Sub New()
        MyBase.new(Common.RecipePath("*" & cMeasureSC.Extension))
    End Sub

    Public Overrides Function DataFrame() As cFrame
        Return New cMeasureSCFrame(Me)
    End Function
End Class
