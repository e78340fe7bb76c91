''' <summary>
''' 蛍光 X 線装置（EDF, XEM）の基底: 管球、フィルター、カバー、カメラ、MCA の操作。ここは装置の
''' ない既定の動作で、各装置が上書きする。
''' </summary>
Public Class cDeviceXRF
    Inherits cDevice

    Public Sub New(ByVal Name As String, ByVal PortHID As cPortZALDEFEN)
        MyBase.New(Name, PortHID)
    End Sub

    Public Overridable Function Active2() As Boolean
        Return Active
    End Function

    Public Overridable Sub Initialize()
    End Sub

    ''' <summary>
    ''' 待機: X 線を切り、Buzzer なら終了を知らせる。
    ''' </summary>
    Public Overridable Sub Idle(ByVal Buzzer As Boolean)
        SwitchXG(False)
        If Buzzer Then PlayBuzzer()
    End Sub

    Public Overridable Sub ShowMaintenance()
    End Sub

    Public Overridable Function GetCamera() As Bitmap
        Return Nothing
    End Function

    ''' <summary>
    ''' カメラ像に照射位置の十字と円（装置設定 Target: 直径の並び）を描く。
    ''' </summary>
    Public Sub DrawTarget(ByVal Bitmap As Bitmap)
        Dim Value As String = Store("Target")
        If Value = "" Then Exit Sub
        Using Graphics As Graphics = Graphics.FromImage(Bitmap), Pen As New Pen(Color.White, 7)
            Dim X As Integer = Bitmap.Width \ 2, Y As Integer = Bitmap.Height \ 2
            Graphics.DrawLine(Pen, 0, Y, Bitmap.Width, Y)
            Graphics.DrawLine(Pen, X, 0, X, Bitmap.Height)
            For Each D As String In Split(Value, ",")
                Graphics.DrawEllipse(Pen, CSng(X - Val(D) / 2), CSng(Y - Val(D) / 2), CSng(Val(D)), CSng(Val(D)))
            Next
        End Using
    End Sub

    ''' <summary>
    ''' 計数率（cps）: 計数器のない装置では 0。
    ''' </summary>
    Public Overridable Function ReadSC(ByVal Time As String, ByVal Target As String) As Double
        Return 0
    End Function

    Public Overridable Sub Cover(ByVal Flag As Boolean)
    End Sub

    Public Overridable Function isCover() As Boolean
        Return False
    End Function

    Public Overridable Sub PlayBuzzer()
        Beep()
    End Sub

    Public Overridable Sub MoveFilter1(ByVal Pos As Integer)
    End Sub

    Public Overridable Sub MoveFilter2(ByVal Pos As Integer)
    End Sub

    Public Overridable Sub WaitFilter()
    End Sub

    Public Overridable Sub SwitchXG(ByVal Flag As Boolean)
    End Sub

    Public Overridable Sub SetVoltage(ByVal Voltage As Double)
    End Sub

    Public Overridable Sub SetCurrent(ByVal Current As Double)
    End Sub

    Public Sub SetXG(ByVal Voltage As Double, ByVal Current As Double)
        SetVoltage(Voltage)
        SetCurrent(Current)
    End Sub

    Public Overridable Sub GetXG(ByRef Voltage As Double, ByRef Current As Double)
    End Sub

    Public Overridable Sub WaitXG()
    End Sub

    Public Overridable Function MCAStart(ByVal Time As Double, ByVal Clear As Boolean) As cMCA
        Return New cMCA(Time)
    End Function

    Public Overridable Sub MCAStop(ByVal MCA As cMCA)
    End Sub

    ''' <summary>
    ''' 読み取りの続き: True は測定中、False は終わり。
    ''' </summary>
    Public Overridable Function MCARead(ByVal MCA As cMCA, ByVal XRF As Object, ByVal Flag As Boolean) As Boolean3
        Return Boolean3.False
    End Function
End Class
