''' <summary>
''' Holds the shared settings objects and numeric display formats, and starts a program session.
''' NewProgram checks the licence and creates the shared prg. If ProgramOne succeeds, it loads
''' options, parameters and stored values from ini files, then chooses which source values feed the
''' spectrum settings. Otherwise it disposes the instance and returns Nothing.
''' </summary>
Public Module mSpectrum
    ''' <summary>
    ''' Format strings for numeric ToString; the E+00 forms give scientific notation with fixed
    ''' mantissa digits.
    ''' </summary>
    Public Const CoefficientStyle As String = "0.000000E+00"
    Public Const ValueStyle As String = "0.0000E+00"
    Public Const PercentStyle As String = "0.0000"
    Public Const EnergyStyle As String = "0.000"
    Public Const AngleStyle As String = "0.000"
    Public Const XRFIntStyle As String = "0.000"
    Public Const XRDIntStyle As String = "0.000"

    Public prm As New ParameterSPC
    Public str As New StoreSPC
    Public spc As New cAccessSPC
    Public opt As New cOption
    Public Sub SaveStoreValue()
        prg.SaveGroup(SystemPath("Store.ini"), "Store", str)
    End Sub
    Public Function NewProgram() As cProgram
        Try
            cEngine.CheckLicense()
        Catch ex As Exception
            Common.MsgBox(ex.Message, Nothing)
            NewProgram = Nothing
            Exit Function
        End Try

        prg = New cProgram
        With prg
            If .ProgramOne() Then
                prg.LoadOption(SystemPath("License.ini"), opt)
                prg.LoadGroup(SystemPath("Parameter.ini"), "Paramter", prm)
                prg.LoadGroup(SystemPath("Store.ini"), "Store", str)
                If opt.BaseXRF Then
                    spc.VoltageSPC = spc.VoltageXRF
                    spc.CurrentSPC = spc.CurrentXRF
                    spc.TargetSPC = spc.TargetXRF
                End If
                ' When both flags are set, this block runs second, so the XRD values win.
                If opt.BaseXRD Then
                    spc.VoltageSPC = spc.VoltageXRD
                    spc.CurrentSPC = spc.CurrentXRD
                    spc.TargetSPC = spc.TargetXRD
                End If
                NewProgram = prg
            Else
                .Dispose()
                NewProgram = Nothing
            End If
        End With
    End Function
End Module
