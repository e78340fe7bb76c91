Imports MachineJALRATO
Namespace Global.MachineSPC
''' <summary>
''' One recorded XRD measurement. Conditions are kept as text, and points are kept in Angle and Raw.
''' </summary>
Public Class iDataXRD
    Public Sample As String
    Public Comment As String
    Public Recipe As String
    Public Turret As String
    Public Number As String
    ''' <summary>
    ''' Defaults to the local time at creation, not the measurement time, unless overwritten.
    ''' </summary>
    Public DateTime As DateTime = Now
    Public Custom01 As String
    Public Custom02 As String
    Public Custom03 As String
    Public Custom04 As String
    Public Custom05 As String
    Public Custom06 As String
    Public Custom07 As String
    Public Custom08 As String
    Public Custom09 As String
    Public Custom10 As String
    Public Custom11 As String
    Public Custom12 As String
    Public Custom13 As String
    Public Custom14 As String
    Public Custom15 As String
    Public Custom16 As String
    Public Custom17 As String
    Public Custom18 As String
    Public Custom19 As String
    Public Custom20 As String
    Public ThetaS As String
    Public Start As String
    Public [Stop] As String
    Public [Step] As String
    Public HighVoltage As String
    Public PHALower As String
    Public PHAWindow As String
    Public Voltage As String
    Public Current As String
    Public Target As String
    Public Move As MoveModeXRDEnum
    Public Speed As String
    Public FixTime As String
    Public FixCount As String
    Public DSlit As String
    Public SSlit As String
    Public RSlit As String
    ''' <summary>
    ''' Lists exist from construction, so points can be added without a Nothing check.
    ''' </summary>
    Public Angle As New List(Of Double)
    Public Raw As New List(Of Double)
End Class
End Namespace
