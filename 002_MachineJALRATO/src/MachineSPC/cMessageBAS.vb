Imports MachineJALRATO
Namespace Global.MachineSPC
''' <summary>
''' Every MsgX call runs once, when the instance is created. The texts reflect what MsgX returns at
''' that moment, so a language change needs a new instance.
''' </summary>
Public Class cMessageBAS
    '共通項目
    '-------------------------------------------------------------------------------------------
    Public [Error] As String = Basic.MsgX("エラー", Nothing)
    Public Information As String = Basic.MsgX("情報", Nothing)
    ''' <summary>
    ''' This entry, Error and Information pass Nothing as the second text.
    ''' </summary>
    Public AskComRetry As String = Basic.MsgX("通信エラーです。リトライしますか？", Nothing)
    '通信時のエラー
    '-------------------------------------------------------------------------------------------
    Public errRangeOutThetaS = (Basic.MsgX("θSが範囲外です。", Nothing))
    ''' <summary>
    ''' This field and errRangeOutThetaS have no As clause, so they are typed Object while holding
    ''' the message string. The parentheses do not change the value.
    ''' </summary>
    Public errRangeOutThetaD = (Basic.MsgX("θDが範囲外です。", Nothing))
    Public errUseDevice As String = Basic.MsgX("装置は使用中です。", "The device is used.")
    Public errCloseSampleDoor As String = Basic.MsgX("試料扉が開いています。", "A sample door is open.")
    'リミット
    '-------------------------------------------------------------------------------------------
    Public ErrLimitL As String = Basic.MsgX("下限リミットに到達しています。", "It arrives at the lower limit.")
    Public ErrLimitU As String = Basic.MsgX("上限リミットに到達しています。", "It arrives at the lower upper limit.")
    '測定時のエラー
    '-------------------------------------------------------------------------------------------
    Public errPanel23RD As String = Basic.MsgX("左扉が開いています。", "The left door is open.")
    ''' <summary>
    ''' This group covers interlock and cooling conditions found during measurement, per the heading
    ''' above.
    ''' </summary>
    Public errPanel33RD As String = Basic.MsgX("右扉が開いています。", "The right door is open.")
    Public errXGError3RD As String = Basic.MsgX("XGにエラーが発生しています。", "An error occurs in XG.")
    Public errEMButton3RD As String = Basic.MsgX("非常停止ボタンが押されています。", "An emergency stop button is pushed.")
    Public errTempCheck3RD As String = Basic.MsgX("水温が異常です。", "Water temperature is abnormal.")
    Public errFlowCheck3RD As String = Basic.MsgX("流量が異常です。", "Flow quantity is abnormal.")
    Public errSampleLock3RD As String = Basic.MsgX("試料台引出ドアが開いています。", "A sample stand drawer door opens.")
    Public errXrayMonitor3RD As String = Basic.MsgX("X線出力が異常です。", "The X-rays output is abnormal.")
    '画面メッセージ
    '-------------------------------------------------------------------------------------------
    Public ingXRayOn As String = Basic.MsgX("X線をONにしています。", "I turn on X-rays.")
    Public ingXRayOff As String = Basic.MsgX("X線をOFFにしています。", "I turn off X-rays.")
    Public errCommunication As String = Basic.MsgX("通信エラーが発生しました。", "A communication error occurred.")
    Public errNotMachineBoard As String = Basic.MsgX("ボードが接続されていません。", "A board is not connected.")
    Public StopEMButton As String = Basic.MsgX("非常停止", "Emergency stop")
    ''' <summary>
    ''' The short Stop texts suit status display; the err texts are full sentences.
    ''' </summary>
    Public StopXGError As String = Basic.MsgX("高圧電源エラー", "High pressure power supply error")
    Public StopXGFlow As String = Basic.MsgX("冷却流量：流量不足", "Cooling flow quantity: Flow quantity lack")
    Public StopXGTemp As String = Basic.MsgX("冷却水温度：温度異常", "Coolant temperature: Temperature abnormality")
    Public StopPanel As String = Basic.MsgX("扉が開いています", "A door is open")
    '--------------------------------------------------------------------------------------------------
    '           測定条件入力エラーメッセージ
    '-------------------------------------------------------------------------------------------
    Public ErrVoltageMin As String = Basic.MsgX("電圧が低いです。", "The voltage is low.")
    Public ErrVoltageMax As String = Basic.MsgX("電圧が高いです。", "The voltage is high.")
    Public ErrCurrentMin As String = Basic.MsgX("電流が低いです。", "An electric current is low.")
    Public ErrCurrentMax As String = Basic.MsgX("電流が高いです。", "An electric current is high.")
    ''' <summary>
    ''' Used when the voltage times current setting exceeds the allowed power.
    ''' </summary>
    Public ErrorPower As String = Basic.MsgX("電圧*電流を電力以下にしてください。", "Please make voltage * electric current lower than electricity.")
    Public Initialize As String = Basic.MsgX("初期化", "Initialize")
    Public AskInitialize As String = Basic.MsgX("装置の初期化を行いますか？", "Do you initialize the device?")
    Public [Select] As String = Basic.MsgX("選択してください。", "Select")
End Class
End Namespace
