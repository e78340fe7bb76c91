Imports MachineJALRATO
Namespace Global.MachineSPC
''' <summary>
''' XRD scan range held as text and converted with CDbl, which follows the current culture.
''' Nonnumeric text throws. A zero Step makes CalcCount overflow when converting to Integer.
''' </summary>
Public Class iScanXRD
    Public Start As String
    ''' <summary>
    ''' Both ends count when the range divides evenly: 10 to 80 by 0.5 gives 141 points. Otherwise
    ''' the last point falls short of Stop: 0 to 1 by 0.3 gives 4 points. A Stop below Start gives a
    ''' count below 1.
    ''' </summary>
    Public [Stop] As String
    Public [Step] As String
    ''' <summary>
    ''' CalcTime divides Speed by 60, treating it as a per-minute rate. The format ".000000" drops
    ''' the leading zero: 0.6 is written ".600000".
    ''' </summary>
    Public Speed As String
    '===============================================================================================
    'Title：生成
    'Remarks  ： 範囲 + 速度 計算用
    '-----------------------------------------------------------------------------------------------
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Speed is optional; without it only CalcCount is usable.
    ''' </summary>
    Public Sub New(
        ByVal Start As String,
        ByVal [Stop] As String,
        ByVal [Step] As String,
        Optional ByVal Speed As String = Nothing)
        Me.Start = Start
        Me.Stop = [Stop]
        Me.Step = [Step]
        Me.Speed = Speed
    End Sub
    '===============================================================================================
    'Title    ：カウント計算
    'Parameter：なし
    'Return   ：カウント数
    'Remarks  ： 距離をステップで分割しカウント数を取得
    '-----------------------------------------------------------------------------------------------
    Public Function CalcCount() As Integer
        'スキャン数を返す（刻みの上にある Stop は浮動小数の誤差で落とさない）
        Return System.Math.Floor((CDbl([Stop]) - CDbl(Start)) / CDbl([Step]) + 0.000001) + 1
    End Function
    '===============================================================================================
    'Title    ：時間計算
    'Parameter：なし
    'Return   ：あたりの計測時間
    'Remarks  ： スピードからステップの計測時間を計算する
    '-----------------------------------------------------------------------------------------------
    Public Function CalcTime() As String
        'スピードとステップから測定時間を計算
        Return Format(CDbl([Step]) / (CDbl(Speed) / 60), ".000000")
    End Function
End Class
End Namespace
