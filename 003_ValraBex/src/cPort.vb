Public Class cPort

    Public WithEvents Device As cDevice 'Родительское устройство
    Public Port As Integer 'Номер порта
    Public Active As Boolean = True 'Порт работает (проверка на наличие Label при инициализации)
    Public Value As Integer 'Порт неактивен и находится в строке cPortHID

    ''' <summary>
    ''' Device.PortHID must not be Nothing. A Port of -1 means the number is assigned automatically.
    ''' </summary>
    Public Sub New(Device As cDevice, Optional Text As String = "", Optional Port As Integer = -1, Optional Active As Boolean = True)

        Me.Device = Device
        Me.Active = Active

        If Port <> -1 Then
            Me.Port = Port ' Номер порта задан пользователем
            ' Moves WorkPort past a manual number so automatic numbers never reuse it. For
            ' example, WorkPort 3 with manual 7 gives 8.
            Device.PortHID.WorkPort = Math.Max(Device.PortHID.WorkPort, Port + 1) ' Я использую ручной номер порта
        Else
            Me.Port = Device.PortHID.WorkPort ' Номер порта задается автоматически
            Device.PortHID.WorkPort += 1
        End If

        If Text <> "" Then

            ' Text is comma-separated, with the port value first. The whole Text is sent with INI.
            Dim Obj() As String = Split(Text, ",")

            ' Значение цифрового порта
            Value = Obj(0)

            ' Настройки порта
            If Device.PortHID.Active Then
                If Device.PortHID.Status = -1 Then ' Инициализация при передаче настройки устройству
                    If Me.Active Then
                        Device.PortHID.Command("INI", Me.Port, Text)
                    Else
                        ' An inactive port with a nonzero value is set directly instead of being
                        ' initialised.
                        If Value <> 0 Then Device.PortHID.SetPort(Me.Port, Value)
                    End If
                End If
            End If

        End If

        ' Each construction registers again, so building twice adds two entries.
        Me.Device.Port.Add(Me)

    End Sub

    Public Function GetPort() As Integer
        If Device.PortHID.Active Then
            Return Device.PortHID.GetPort(Port)
        Else
            ' Without hardware, the cached Value stands in for the port.
            Return Value
        End If
    End Function

    Public Sub SetPort(Value As Integer)
        If Device.PortHID.Active Then
            Device.PortHID.SetPort(Port, Value)
        Else
            Me.Value = Value
        End If
    End Sub

    ' Установка цифрового порта
    Public Sub Fix(Value As Integer)
        Device.PortHID.Command("FIX", Port, Value)
    End Sub


    ' Фиксация цифрового порта
    Public Sub Fix()
        Device.PortHID.Command("FIX", Port)
    End Sub

End Class
