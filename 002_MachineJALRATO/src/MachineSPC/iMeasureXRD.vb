Imports MachineJALRATO
Namespace Global.MachineSPC
''' <summary>
''' XRD command with optional scans for each axis, HV and PHA, plus per-axis offsets. Voltage and
''' Current come from SetXG, PHA values from SetPHA, and timing from SetTime.
''' </summary>
Public Class iMeasureXRD
    Inherits iMeasureSPC
    Public HighVoltage As String
    Public PHALower As String
    Public PHAWindow As String
    Public FixTime As String
    Public FixCount As String
    Public Count As Integer
    Public ThetaS As String
    Public ThetaD As String
    Public PoleA As String
    Public PoleB As String
    Public ScanTS As iScanXRD
    Public ScanTD As iScanXRD
    Public ScanPA As iScanXRD
    Public ScanPB As iScanXRD
    Public ScanHV As iScanXRD
    Public ScanPHA As iScanXRD
    Public OffsetTS As String
    Public OffsetTD As String
    Public OffsetPA As String
    Public OffsetPB As String
    '===============================================================================================
    'Title：生成
    '-----------------------------------------------------------------------------------------------
    Public Sub New()
    End Sub
    Public Sub New(
        ByVal Turret As String,
        Optional ByVal Buzzer As Boolean = False) '測定終了ブザー
        Me.Turret = Turret
        Me.Buzzer = Buzzer
    End Sub
    '===============================================================================================
    'Title    ：X線条件設定
    'Parameter：条件
    'Remarks  ：
    '-----------------------------------------------------------------------------------------------
    Public Sub SetXG(
        ByVal Voltage As String,
        ByVal Current As String)
        Me.Voltage = Voltage
        Me.Current = Current
    End Sub
    '===============================================================================================
    'Title    ：X線条件設定
    'Parameter：条件
    'Remarks  ：
    '-----------------------------------------------------------------------------------------------
    Public Sub SetPHA(
        Optional ByVal HV As String = Nothing,
        Optional ByVal Lower As String = Nothing,
        Optional ByVal Window As String = Nothing)
        Me.HighVoltage = HV
        Me.PHALower = Lower
        Me.PHAWindow = Window
    End Sub
    '===============================================================================================
    'Title    ：時間設定
    'Parameter：Scan      スキャン
    '          ：FixTime   固定時間
    '          ：FixCount  固定カウント
    'Remarks  ：
    '-----------------------------------------------------------------------------------------------
    Public Sub SetTime(
        ByVal Scan As iScanXRD,
        Optional ByVal FT As String = Nothing,
        Optional ByVal FC As String = Nothing)
        ' Count comes from the scan. Example: Start 10, Stop 80, Step 0.5 gives 141 points.
        Me.Count = Scan.CalcCount
        ' FixCount is taken as given, whether or not a speed is set.
        Me.FixCount = FC
        ' When the scan has a speed, FixTime is derived from it and FT is ignored. Example: Step
        ' 0.5 at Speed 2 gives "15.000000".
        If isObject(Scan.Speed) Then
            Me.FixTime = Scan.CalcTime
        Else
            Me.FixTime = FT
        End If
    End Sub
End Class
End Namespace
