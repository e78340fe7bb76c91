' Connects a user-customisable XRF machine to the cMachineXRF base, and supplies a matching
' measurement sequence. Almost every override only forwards to the base class. The few that add
' logic validate the X-ray voltage in Check, record filter positions in MoveFilter, and clear the
' filter-busy flag in BusyFilter. NewSequence is how callers get a cSequenceUserXRF already bound
' to this machine. That sequence keeps a typed reference back to the machine.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Public Class cMachineUserXRF
    Inherits cMachineXRF



    Public Sub New()


        ' Starts the turret, X-ray settings and both filters at zero, so nothing holds a stale
        ' value before the first MoveTurret, SetXG or MoveFilter call.
        Turret = 0
        Voltage = 0
        Current = 0
        Target = 0

        Filter1 = 0
        Filter2 = 0
    End Sub

    ''' <summary>
    ''' Binds the new sequence to this instance, so the sequence drives this machine's overrides
    ''' rather than the plain XRF ones.
    ''' </summary>
    Public Overrides Function NewSequence() As cSequence
        Return New cSequenceUserXRF(Me)
    End Function

    Public Overrides Sub Check(Optional ByVal Voltage As String = Nothing, Optional ByVal Current As String = Nothing)
        MyBase.Check(Voltage, Current)
        ' Logs and validates if either value is non-zero. For example, Voltage "8" with Current
        ' Nothing gives Val 8, which passes this test. A blank or non-numeric string gives Val 0.
        If Val(Voltage) <> 0 Or Val(Current) <> 0 Then
            Print(CSV("CheckXG", Voltage, Current))
            If isObject(Voltage) Then
                ' For Voltage "8", the value 8 is below 10, so this throws and the caller's
                ' operation is stopped.
                If CDbl(Voltage) < 10 Then Throw New Exception("電圧が低いです。")
            End If
        End If
    End Sub

    Public Overrides Sub SetLock()
        MyBase.SetLock()
        ' Passes a new 500×500 bitmap to SaveBitmap each time the machine is locked.
        Dim bitmap As New Bitmap(500, 500)
        SaveBitmap(bitmap)

    End Sub

    Public Overrides Sub SetUnlock()
        MyBase.SetUnlock()
    End Sub

    Public Overrides Sub Buzzer()
        MyBase.Buzzer()
    End Sub

    Public Overrides Function GetCamera() As Bitmap
        Dim Image = MyBase.GetCamera
        Return Image
    End Function

    Public Overrides Sub Request()
        MyBase.Request()
    End Sub

    Public Overrides Sub SetXG(ByVal Voltage As String, ByVal Current As String, ByVal Target As String)
        MyBase.SetXG(Voltage, Current, Target)
    End Sub

    Public Overrides Sub MoveTurret(ByVal Turret As Integer)
        MyBase.MoveTurret(Turret)
    End Sub

    Public Overrides Function BusyTurret() As Boolean
        MyBase.BusyTurret()
        ' Nothing converts to False for a Boolean, so the turret is always reported as not busy.
        Return Nothing
    End Function

    Public Overrides Sub StopTurret()
        MyBase.StopTurret()
    End Sub

    Public Overrides Sub MoveFilter(ByVal Filter1 As String, ByVal Filter2 As String)
        MyBase.MoveFilter(Filter1, Filter2)
        ' CInt rounds fractional text to the nearest even integer, so "2.5" gives 2. Text that is
        ' not numeric throws here, after the base move has already been issued.
        Me.Filter1 = CInt(Filter1)
        Me.Filter2 = CInt(Filter2)
    End Sub

    Public Overrides Function BusyFilter() As Boolean
        MyBase.BusyFilter()
        ' Logs "BusyFilter" once per move, then clears the flag, so the next poll stays silent.
        ' The method still returns False.
        If WorkFilter Then
            Print("BusyFilter")
            WorkFilter = False
        End If

        Return Nothing
    End Function

    Public Overrides Sub StopFilter()
        MyBase.StopFilter()
    End Sub

    Public Overrides Sub StartMCA(ByVal Time As String)
        MyBase.StartMCA(Time)
    End Sub

    Public Overrides Function BusyMCA(ByVal Result As iResult) As Boolean
        Return MyBase.BusyMCA(Result)
    End Function

    Public Overrides Sub StopMCA()
        MyBase.StopMCA()
    End Sub


End Class

Public Class cSequenceUserXRF
    Inherits cSequenceXRF

    ''' <summary>
    ''' Typed reference to the user machine, kept so the sequence can reach cMachineUserXRF members
    ''' without casting the base class's machine.
    ''' </summary>
    Public MachineUSR As cMachineUserXRF

    Public Sub New(ByVal Machine As cMachineUserXRF)
        MyBase.New(Machine)
        MachineUSR = Machine


    End Sub

    Public Overrides Sub Start()
        MyBase.Start()


    End Sub



    Public Overrides Sub MeasureXRF(ByVal Measure As iMeasureXRF)
        MyBase.MeasureXRF(Measure)

    End Sub



    Public Overrides Sub Dispose()
        MyBase.Dispose()


    End Sub

End Class
