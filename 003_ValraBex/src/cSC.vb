''' <summary>
''' Accumulates a count and a time and derives a rate from them, alongside emulation settings. The
''' constructor stores the fixed time and count, the simulation setting and a starting emulation
''' angle. Reset zeroes Count, Time, Value, Angle and SimCount and sets Start back to True, but
''' leaves DiffCount and DiffTime unchanged. DiffValue2 returns counts per second since its previous
''' call and always moves the baseline to the current Count and Time. For example, Count 500,
''' DiffCount 200, Time 10 and DiffTime 4 give 300 / 6 = 50, while a zero time step gives 0.
''' </summary>
Public Class cSC
    Public FixTime As Double
    Public FixCount As Integer
    ' Спектральные и дифракционные режимы
    Public Count As Integer
    Public Time As Double
    Public Value As Double
    Public Angle As Integer
    Public DiffCount As Integer
    Public DiffTime As Double
    Public Start As Boolean = True

    '****************************************************************************************
    '*                        Эмуляция комплекса
    '****************************************************************************************

    Public Simulation As SimulationSC
    Public SimCount As Integer = 0

    '****************************************************************************************
    '*                        Эмуляция сканирования (без работы спектрометра)
    '****************************************************************************************

    Public SimAngle As Double
    Public SimScan As ScanXRDEnum

    Public Sub New(FixTime As Double, FixCount As Integer, Simulation As SimulationSC, Optional Angle As Double = 0)
        Me.FixTime = FixTime
        Me.FixCount = FixCount
        Me.Simulation = Simulation
        SimAngle = Angle
    End Sub

    ' Обнуление
    Sub Reset()
        Count = 0
        Time = 0
        Value = 0
        Angle = 0 ' Значение дифракционного угла = 0
        Start = True
        SimCount = 0
    End Sub

    ' Изменение наклона
    Function DiffValue2() As Double

        ' Счетчики
        Dim CountCur As Double = Count - DiffCount
        Dim TimeCur As Double = Time - DiffTime

        ' Обнуление
        DiffCount = Count
        DiffTime = Time

        ' Наклон
        If TimeCur = 0 Then Return 0
        Return CountCur / TimeCur ' cps

    End Function

End Class
