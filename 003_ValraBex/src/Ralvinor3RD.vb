''' <summary>
''' Starts the program, sets up the shared 3RD device and opens the window that fits the mode, or
''' runs the XEM or EDF device. Main holds a cProgram for the whole run and calls Main3RD, which
''' calls StartDevice before choosing a form. StartDevice sets DeviceXRD to the same object as
''' Device3RD when one of its ports is active, and otherwise to a separate cDeviceXRD.
''' </summary>
Public Module Ralvinor
    Public WithEvents DeviceXRF As cDeviceXRF
    Public WithEvents DeviceXRD As cDeviceXRD
    Public WithEvents DeviceXEM As cDeviceXEM
    Public WithEvents DeviceEDF As cDeviceEDF
    Public WithEvents Device3RD As cDevice3RD

    Public Sub Main()
        Using New cProgram()
            Main3RD()
        End Using
    End Sub

    Public Sub Main3RD()
        If Not Program.ProgramOne Then Exit Sub
        If Program.DebugMode Then DebugCode.TestCode()
        StartDevice()

        If Program.ProgramMode = ProgramMode.Maintenance Then
            ' A device with PHA active but its HID port inactive gets the PHA maintenance dialog;
            ' every other device gets the general one.
            If DeviceXRD.ActivePHA And Not DeviceXRD.PortHID.Active Then
                With New MaintenancePHA()
                    .ShowDialog()
                End With
            Else
                With New Maintenance3RD()
                    .ShowDialog()
                End With
            End If

        Else
            If spc.SimpleCounterMode.Value Then
                With New Machine3RD
                    .PHAMode = True
                    .ShowDialog()
                End With
            Else
                With New Main3RD()
                    .ShowDialog()
                End With
            End If
        End If

    End Sub

    Public Function StartDevice() As cDevice
        ' In simulation mode an existing DeviceXRD is reused as is, so no cDevice3RD is built.
        If Program.SimulationMode And isObject(DeviceXRD) Then
            Return DeviceXRD
        End If

        ' 古いObjectの破壊
        If isObject(Device3RD) Then
            ' An old device is kept while either port is active; only a fully idle one is disposed
            ' and rebuilt.
            If Not Device3RD.PortHID.Active And Not Device3RD.PortPHA.Active Then
                Device3RD.Dispose()
                Device3RD = Nothing
            End If
        End If

        If IsNothing(Device3RD) Then
            Device3RD = New cDevice3RD()

            DeviceXRD = Device3RD

            ' If no port opened, the new device is discarded and DeviceXRD becomes a plain
            ' cDeviceXRD whose Active flags are true only in simulation mode.
            If Not Device3RD.PortHID.Active And Not Device3RD.PortPHA.Active Then
                Device3RD.Dispose()
                Device3RD = Nothing
                DeviceXRD = New cDeviceXRD("3RD", Nothing)
                DeviceXRD.Active = Program.SimulationMode
                DeviceXRD.ActivePHA = Program.SimulationMode
                Return DeviceXRD
            End If

        End If

        Return Device3RD
    End Function

    Public Sub MainGhost()

        Dim ghost As New cGhostPeak
        ghost.ShowWorkDialog()

    End Sub

    Public Sub MainEXM()
        Using XEM As New cDeviceXEM
            XEM.Run()
        End Using
    End Sub

    Public Sub MainEDF()
        Using XEM As New cDeviceEDF
            XEM.Run()
        End Using
    End Sub

End Module


Public Class cTestTest
    Public Jisseki As Object = Boolean3.True
    Public Sem As String = 0
    Public Calibration As TestEnum = TestEnum.True
    Public Code As String = "ABC"
    Public Param As Boolean3 = Boolean3.True


End Class
