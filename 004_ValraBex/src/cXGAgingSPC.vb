' Stores an X-ray generator aging recipe as a list of steps and runs it. Each step holds a voltage
' and current for a number of minutes, counted down one second at a time with status text and
' abort checks through cProgress. SetXG wraps the voltage and current in a measurement object for
' Progress.Action, and a run ends by setting both to zero.
Imports System.Windows.Forms

Public Class cXGAgingSPC
    Inherits cData
    Public Target As String
    Public List As List(Of cXGAgingItem)
    Public Const Extension As String = ".XGAging"

    Public Sub New()
        ' Recipes are looked up as *.XGAging files under the recipe path.
        MyBase.New(Common.RecipePath("*" & Extension))
        List = New List(Of cXGAgingItem)
    End Sub


    Public Overrides Sub Check()
        Common.CheckListZero(List)
    End Sub


    Public Sub Action(ByVal Progress As cProgress)
        Dim Started As Boolean
        Try
            With Progress
                Dim TotalTime As Integer
                ' The first pass sends each step with its index, so a bad step fails with its line
                ' number before Start. It also sums seconds, e.g. steps of 30 and 10 minutes give
                ' 2400.
                For I = 0 To List.Count - 1
                    SetXG(Progress, List(I).Voltage, List(I).Current, I)
                    TotalTime += Val(List(I).MinuteTime) * 60
                Next
                .Start()
                Started = True
                For I = 0 To List.Count - 1
                    With List(I)
                        SetXG(Progress, .Voltage, .Current)
                        ' MinuteTime is text turned into seconds, so "0.5" gives 30 one-second
                        ' ticks.
                        For J As Integer = 0 To .MinuteTime * 60 - 1
                            Progress.Status(.Voltage & " kV  " & .Current & " mA  " & J + 1 & "/" & .MinuteTime * 60 & "sec  (" & I + 1 & "/" & List.Count & ")  " & "Rest:" & Math.Ceiling(TotalTime / 60) & "min")
                            Progress.DoSleep(1)
                            TotalTime -= 1
                            If Progress.Abort() Then GoTo E
                        Next
                    End With
                Next
' Reached after the last step or through the abort jump, so both paths set voltage and current
' back to 0.
E:              SetXG(Progress, 0, 0)
            End With
        Catch ex As Exception
            Common.ErrorBox(ex)
            ' The reset is tried only after Start; its own failure is shown separately rather than
            ' replacing the first error.
            If Started Then
                Try
                    SetXG(Progress, 0, 0)
                Catch ex2 As Exception
                    Common.ErrorBox(ex2)
                End Try
            End If
        End Try
    End Sub

    Public Sub SetXG(ByVal Progress As cProgress, ByVal Voltage As String, ByVal Current As String, Optional ByVal Index As Integer = -1)
        Dim Value As iMeasureSPC = Nothing
        If mSpectrum.opt.BaseXRF Then Value = New iMeasureXRF
        If mSpectrum.opt.BaseXRD Then Value = New iMeasureXRD
        With Value
            .Voltage = Voltage
            .Current = Current
        End With
        Try
            Progress.Action(Value)
        Catch ex As Exception
            Dim Message As String = ex.Message
            ' Index is zero-based, so step index 2 is reported as Line=3.
            If Index <> -1 Then Message &= "(Line=" & CStr(Index + 1) & ")"
            Throw New Exception(Message)
        End Try
    End Sub

    Public Overrides Function DataFrame() As cFrame
        Return New cXGAgingFrame(Me)
    End Function

End Class
