' Debug-only helpers: page callbacks that list or frame a cPaper, a routine that writes four
' synthetic Gaussian-sum series to a CSV file, and small scratch calls. TestCode is compiled in
' every build and converts a diffraction angle using two wavelengths read from system settings.
Imports System.IO

Module DebugCode
    ''' <summary>
    ''' PrintPage passes this one shared cList to every page it lists.
    ''' </summary>
    Private List As New cList
#If DEBUG Then
    Sub PrintPage(ByVal Paper As cPaper)
        Paper.List(List, 0.0, False)
    End Sub
    Sub MarginPage(ByVal Paper As cPaper)
        Paper.Canvas.FrameBox(ColorBlue, 0)
    End Sub
#End If
    Public WithEvents a As New cAction(New cAccess("", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing), Nothing, True, True)
#If DEBUG Then
    Public Sub Test2()
        Dim Sigma As Double = 3.0
        Dim Data1(80 * 1 - 1) As Double
        Dim Data2(80 * 1 - 1) As Double
        Dim Data3(80 * 1 - 1) As Double
        Dim Data4(80 * 1 - 1) As Double

        ' Each of the 80 samples sums two peaks centred at 40 and 50. Data2 holds the same peaks
        ' moved right by Sigma = 3 at half height, and Data3 and Data4 both start as Data1 +
        ' Data2.
        For I As Double = 0.0 To 80.0 - 1

            Dim Sigma2 As Double = 2.0
            Dim Hosei As Double = 0.0
            Dim Center1 As Double = 40.0
            Dim Temp1 As Double = 10
            Data1(I) = SingleGauss(I, Center1, Sigma2) * Temp1
            Data2(I) = SingleGauss(I, Center1 + Sigma, Sigma2) * Temp1 / 2.0


            Dim Temp2 As Double = 5
            Dim Center2 As Double = 50
            Dim Sigma1 As Double = 7
            Data1(I) += SingleGauss(I, Center2, Sigma1) * Temp2
            Data2(I) += SingleGauss(I, Center2 + Sigma, Sigma1) * Temp2 / 2.0

            Data3(I) = Data1(I) + Data2(I)


            Data4(I) = Data1(I) + Data2(I)


        Next I

        ' Starting at Sigma keeps I - Sigma from going negative. The loop runs upward, so Data4(6)
        ' subtracts half of Data4(3), which was already reduced by half of Data4(0).
        For I As Double = Sigma To 80.0 - 1

            Data4(I) -= Data4(I - Sigma) / 2.0


        Next I

        Using File As New cFile("C:\Data\Data.csv", OpenMode.Output, False)

            For I As Double = 0.0 To 80.0 - 1


                File.Write(CSV(Data1(I), Data2(I), Data3(I), Data4(I)))


            Next I

        End Using
    End Sub
    Public Sub Test()
        Dim Element As String = InputOrderElement("Fe")
        Dim Position As Integer = 0
        SetClipboardText("A")
    End Sub
    Public Sub DebugTest2()
        Dim ON_ As Boolean = Program.DebugMode

        Dim T As Double() = Matrix.CalcSmoothNorm(13)



    End Sub
#End If
    Public Sub TestCode()
        Dim Wave_A1 As Double = GetSystemValue("Machine.XRD.TargetKa1", "1.54056")
        Dim Wave_A2 As Double = GetSystemValue("Machine.XRD.TargetKa2", "1.54439")
        Dim Angle As Double = 137.6118
        ' Evaluates 2·asin((Ka1/Ka2)·sin(Angle/2)) in degrees. The quoted strings are the defaults
        ' used when the settings are absent.
        Dim Wave2 As Double = Wave_A1 / Wave_A2 * Math.Sin(Angle / 2.0 * Math.PI / 180.0)
        Dim Result As Double = Math.Asin(Wave2) / Math.PI * 180.0 * 2.0
    End Sub
  End Module
Class AAA

  Public bbb As String
End Class
Class cMeasureXRD2


End Class
