' Scratch routines for debug runs: a print callback lists a module-level cList, a margin callback
' frames the canvas in blue, and Test2 builds synthetic peak data and writes it as CSV.
Imports ValraBex.Basic
Imports ValraBex.Common

Public Module DebugCode
    Private List As New cList
    Public Sub PrintPage(ByVal Paper As cPaper)
        Paper.List(List)
    End Sub
    Public Sub MarginPage(ByVal Paper As cPaper)
        Paper.Canvas.FrameBox(ColorBlue)
    End Sub
    Public WithEvents TestAction As New cAction(New cAccess)
    Public Sub Test2()
        Dim d As Double = 3
        ' Four 80-channel arrays: b has peaks at channels 40 and 50, c has the same peaks moved d
        ' channels right at half height, and f and g both start as b plus c.
        Dim b(79) As Double, c(79) As Double, f(79) As Double, g(79) As Double
        Dim x As Double = 0
        Do
            Dim p As Double = 0
            Dim pos As Double = 40
            Dim width As Double = 2
            Dim intensity As Double = 10
            b(x) = SingleGauss(x, pos, width) * intensity
            c(x) = SingleGauss(x, pos + d, width) * intensity / 2
            Dim pos2 As Double = 50
            Dim width2 As Double = 7
            Dim intensity2 As Double = 5
            b(x) += SingleGauss(x, pos2, width2) * intensity2
            c(x) += SingleGauss(x, pos2 + d, width2) * intensity2 / 2
            f(x) = b(x) + c(x)
            g(x) = b(x) + c(x)
            x += 1
        Loop While x <= 79
        ' g is changed in place, so from channel 2d onward the value subtracted has itself already
        ' been corrected.
        For i = d To 79
            g(i) -= g(i - d) / 2
        Next
        Using file As New cFile("C:\Data\Data.csv", OpenMode.Output)
            x = 0
            Do
                file.Write(CSV(b(x), c(x), f(x), g(x)))
                x += 1
            Loop While x <= 79
        End Using
    End Sub
    Public Sub Test()
        Dim rh = Common.InputOrderElement("Fe")
        Dim m As Integer = 0
        SetClipboardText("A")
    End Sub
    Public Sub DebugTest2()
        Dim m As Boolean = prg.DebugMode
    End Sub
End Module
