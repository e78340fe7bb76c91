''' <summary>
''' Adds pulse-height settings, step counting and scan readout to cMachineXRD, all routed through
''' the cPortPHA built in the constructor. Except for BusyStepSC and GetScanSC, each override first
''' calls its base version and then drives the port. A scan needs this order: ReadyScanSC makes a
''' new DataBuffer, stores the gate time in ScanTime and writes it to ScanTimePort. GetScanSC then
''' selects an index, reads its count and divides it by ScanTime. Both step and scan counting end
''' with StopCounter.
''' </summary>
Public Class cMachinePHA
    Inherits cMachineXRD

    Public PortPHA As cPortPHA
    Public ScanTime As Double
    Public DataBuffer As List(Of Integer)
    ''' <summary>
    ''' Shared by every instance, so a change alters the text that both step and scan readings
    ''' return.
    ''' </summary>
    Public Shared IntensityFormat As String = "0.000"

#Region "Initialization"

    Public Sub New()
        MyBase.New()

        PortPHA = New cPortPHA(Me)
    End Sub

#End Region

#Region "Run Command"

    Public Overrides Sub SetPHA(ByVal HV As String, ByVal Lower As String, ByVal Window As String)
        MyBase.SetPHA(HV, Lower, Window)
        Status("Set PHA")
        Me.PortPHA.HV = CDbl(HV)
        Me.PortPHA.LLD = CDbl(Lower)
        ' A zero Window gives a fixed upper level of 5. Lower "1.2" with Window "0.8" gives ULD
        ' 2.2.
        Me.PortPHA.ULD = If(CDbl(Window) <> 0, Val(Lower) + Val(Window), 5)
    End Sub

    Public Overrides Sub StartStepSC(ByVal FT As String, ByVal FC As String)
        MyBase.StartStepSC(FT, FC)
        Me.PortPHA.StartCounter(CDbl(FT), CLng(FC))
    End Sub

    Public Overrides Function BusyStepSC(ByRef Value As String, ByRef Count As Integer, ByRef Time As Double) As Boolean
        Dim Result As Boolean
        Dim Intensity As Double

        Result = Me.PortPHA.ReadCounter(Count, Time)

        Intensity = 0
        ' A zero Time leaves the intensity at 0 instead of dividing. For example, Count 1500 over
        ' Time 2 gives "750.000".
        If Time <> 0 Then Intensity = Count / Time

        Value = Format(Intensity, IntensityFormat)
        ' Prints only while ReadCounter returns False.
        If Not Result Then Print("Step:" & Value)

        Return Result
    End Function

    Public Overrides Sub StopStepSC()
        MyBase.StopStepSC()
        Me.PortPHA.StopCounter()
    End Sub

#End Region

#Region "Run Command_Scan"

    Public Overrides Sub ReadyScanSC(ByVal FT As String, ByVal Count As Integer)
        MyBase.ReadyScanSC(FT, Count)
        Me.DataBuffer = New List(Of Integer)
        ClearSync()

        Me.ScanTime = CDbl(FT)
        ' The gate time is scaled by 1,000,000 before the integer conversion, so FT "0.5" is
        ' written as 500000.
        Me.PortPHA.SetPort(PortPHA.ScanTimePort, CInt(CDbl(FT) * 1000000))
    End Sub

    Public Overrides Function GetScanSC(ByVal Index As Integer) As String
        Dim Count As Double

        ' The index must be written before the value port is read, because the read returns the
        ' count for the index set last.
        Me.PortPHA.SetPort(PortPHA.ScanIndexPort, Index)
        Count = Me.PortPHA.GetPort(PortPHA.ScanValuePort)

        ' A count of -1 gives Nothing instead of an intensity.
        If Count <> -1 Then
            Dim Result As String
            Result = Format(Count / Me.ScanTime, IntensityFormat)
            Return Result
        End If

        Return Nothing
    End Function

    Public Overrides Sub StopScanSC()
        MyBase.StopScanSC()
        Me.PortPHA.StopCounter()
    End Sub

    Public Overridable Sub ClearSync()
        Print("CleatSync")
    End Sub

    Public Property DebugSyncPort() As Boolean3
        Get
            Return Me.PortPHA.GetPort(Me.PortPHA.ScanSyncPort)
        End Get
        Set(ByVal value As Boolean3)
            ' True writes 1 and False writes 0. Any other value sends FIX with only the port
            ' number.
            Select Case value
                Case Boolean3.True
                    Me.PortPHA.Command("FIX", Me.PortPHA.ScanSyncPort, 1)
                Case Boolean3.False
                    Me.PortPHA.Command("FIX", Me.PortPHA.ScanSyncPort, 0)
                Case Else
                    Me.PortPHA.Command("FIX", Me.PortPHA.ScanSyncPort)
            End Select
        End Set
    End Property

#End Region

End Class
