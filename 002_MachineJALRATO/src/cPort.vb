''' <summary>
''' Wraps one numbered I/O channel of a cMachine3RD and adds itself to the machine's Port list on
''' construction. Reads and writes go to the PortHID link when it is active. Otherwise they use the
''' cached Value field.
''' </summary>
Public Class cPort
    Public WithEvents Device As cMachine3RD
    Public Port As Integer
    Public Active As Boolean = True
    Public Value As Integer

    Public Sub New(ByVal Device As cMachine3RD, Optional ByVal Text As String = "", Optional Port As Integer = -1, Optional Active As Boolean = True)
        Me.Device = Device
        Me.Active = Active
        If Port <> -1 Then
            Me.Port = Port
            ' An explicit port number moves the shared next-free counter past it without lowering
            ' it. For example, WorkPort 5 with Port 8 gives 9, and Port 2 keeps 5.
            Device.PortHID.WorkPort = Math.Max(Device.PortHID.WorkPort, Port + 1)
        Else
            Me.Port = Device.PortHID.WorkPort
            Device.PortHID.WorkPort += 1
        End If

        If Text <> "" Then
            Dim SplitText As String() = Split(Text, ",")
            ' Only the first comma-separated field is cached. The full Text is still what the INI
            ' command receives.
            Me.Value = CInt(SplitText(0))
            If Device.PortHID.Active Then
                ' Hardware setup is sent only while the link's Status is -1. Inactive ports skip
                ' INI and write a nonzero value directly.
                If Device.PortHID.Status = -1 Then
                    If Me.Active Then
                        Device.PortHID.Command("INI", Me.Port, Text)
                    Else
                        If Value <> 0 Then Device.PortHID.SetPort(Me.Port, Value)
                    End If
                End If
            End If
        End If
        Me.Device.Port.Add(Me)
    End Sub

    Public Function GetPort() As Integer
        If Device.PortHID.Active Then
            Return Device.PortHID.GetPort(Port)
        Else
            Return Value
        End If

    End Function

    Public Sub SetPort(ByVal Value As Integer)
        Device.PortPrint(CSV("Set", Port, Value))
        If Device.PortHID.Active Then
            Device.PortHID.SetPort(Port, Value)
        Else
            Me.Value = Value
        End If
    End Sub


    Public Sub Fix(Value As Integer)
        ' Unlike SetPort, this updates the cached Value even when the link is active.
        Me.Value = Value
        Device.PortHID.Command("FIX", Port, Value)
    End Sub

    Public Sub Fix()
        Device.PortHID.Command("FIX", Port)
    End Sub

End Class
