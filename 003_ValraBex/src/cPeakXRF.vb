''' <summary>
''' Turns a spectrum's balance list and fitted XRF atoms into percentage result peaks, then compares
''' them with certified values. Execute builds a working list, rescales the fitted peaks around the
''' fixed balance share and applies optional per-element corrections. It then moves the peaks into
''' the spectrum's Peak collection from largest to smallest value and calls MakeCertify, which fills
''' Certify and Difference from that collection. Values are kept as formatted strings and read back
''' with Val at each step.
''' </summary>
Public Class cPeakXRF
    Inherits cData
    Public Name As String
    Public Title As String
    Public Value As String
    Public Unit As String
    Public Profile As String

    ''' <summary>
    ''' These are set only in MakeCertify, and only on peaks whose name matches a certify or balance
    ''' entry.
    ''' </summary>
    Public Certify As String
    Public Difference As String


    Public Sub New(ByVal Name As String, ByVal Title As String, ByVal Value As String, ByVal Unit As String, ByVal Profile As String)
        Me.Name = Name
        Me.Title = Title
        Me.Value = Value
        Me.Unit = Unit
        Me.Profile = Profile
    End Sub

    Public Sub New()

    End Sub

    Shared Sub Execute(ByVal Technos As cSpectrum)
        Dim xTechnos = Technos
        Dim xPeaks As New List(Of cPeakXRF)

        If Trim(xTechnos.Balance) <> "" Then
            Dim xPeakBs = Split(mTool.TrimSpace(xTechnos.Balance), ",")
            For Each xPeakB In xPeakBs
                Dim xAtom As String = Nothing
                Dim xValue As String = Nothing
                SeparateAtomValue(xAtom, xValue, xPeakB)
                ' Balance peaks get profile XRF0, which later steps use to keep them out of
                ' normalisation.
                xPeaks.Add(New cPeakXRF(xAtom, xAtom, Format(Val(xValue), "0.0000"), "%", "XRF0"))
            Next
        End If

        For Each xXRF As cXRF In xTechnos.XRF
            For Each xAtom As cFPAtom In xXRF.Engine.Atom
                ' Balance and fitting atoms are skipped, and the raw FP weight stays in scientific
                ' notation until it is rescaled below.
                If Not xAtom.Balance And Not xAtom.Fitting Then
                    xPeaks.Add(New cPeakXRF(xAtom.Atom.Name, xAtom.Atom.Name, Format(Val(xAtom.WeightFP), "0.0000E+00"), "", xXRF.Name))
                End If
            Next
        Next

        Dim xTotal As Double = 0
        Dim xTotalBS As Double = 0
        For Each xPeak In xPeaks
            If xPeak.Profile <> "XRF0" Then
                xTotal += Val(xPeak.Value)
            Else
                xTotalBS += Val(xPeak.Value)
            End If
        Next
        For Each xPeak In xPeaks
            If xPeak.Profile <> "XRF0" Then
                ' Measured peaks share what the balance leaves: with a balance of 60 and raw
                ' weights 2 and 3, xTotal is 5 and they become 16 and 24.
                xPeak.Value = Format(Val(xPeak.Value) / xTotal * (100 - xTotalBS), "0.0000")
                xPeak.Unit = "%"
            End If
        Next

        Dim xCorrectFormula As String = GetSystemValue("XRF.System.ResultCorrect", "")
        ' A non-blank Curve on the spectrum replaces the system-wide correction setting.
        If Trim(xTechnos.Curve) <> "" Then
            xCorrectFormula = xTechnos.Curve
        End If
        If Trim(xCorrectFormula) <> "" Then
            Dim xCorrects As String() = Split(xCorrectFormula, ";")
            For Each xCorrect In xCorrects
                Dim xData As String() = Split(xCorrect, ",")
                'Name,Difference
                'Name,Slope,Intercept
                'Name,Curve,Slope,Intercept
                For Each xPeak In xPeaks
                    If Trim(xPeak.Name.ToUpper) = Trim(xData(0).ToUpper) Then
                        ' The field count picks the correction: two fields add an offset, three
                        ' apply a slope and intercept, and four apply a quadratic. Any other count
                        ' leaves the value unchanged, and balance peaks are corrected as well.
                        Select Case xData.Length - 2
                            Case 0
                                xPeak.Value = Format(Val(xPeak.Value) + xData(1), "0.0000")
                            Case 1
                                xPeak.Value = Format(Val(xPeak.Value) * xData(1) + xData(2), "0.0000")
                            Case 2
                                xPeak.Value = Format(Val(xPeak.Value) * Val(xPeak.Value) * xData(1) + xPeak.Value * xData(2) + xData(3), "0.0000")
                        End Select
                    End If
                Next
            Next
        End If

        xTechnos.Peak.Clear()
        ' Each pass moves the largest remaining value into Peak, so the results end up in
        ' descending order; on ties the earliest peak wins because the comparison is strict.
        Do While xPeaks.Count <> 0
            Dim xPeak As cPeakXRF = xPeaks(0)
            For Each xPeak0 In xPeaks
                If Val(xPeak.Value) < Val(xPeak0.Value) Then
                    xPeak = xPeak0
                End If
            Next
            xTechnos.Peak.Add(xPeak)
            xPeaks.Remove(xPeak)
        Loop
        xTechnos = Nothing


        MakeCertify(Technos)
    End Sub


    Shared Sub MakeCertify(ByVal Technos As cSpectrum)
        Dim xPeaks As New List(Of String)
        ' Holds the combined sum of certified and balance values, which is used below to rescale
        ' measured peaks.
        Dim xTotal As Double
        Dim xCertify As String = Technos.Certify
        Dim xBalance As String = Technos.Balance
        If xCertify <> "" Then
            For Each xP In Split(xCertify, ",")
                Dim xAtom, xValue As String
                xAtom = "" : xValue = ""
                SplitElementValue(xAtom, xValue, xP)
                xPeaks.Add(xP) : xTotal += xValue
            Next
        End If
        If xBalance <> "" Then
            For Each xP In Split(xBalance, ",")
                Dim xAtom, xValue As String
                xAtom = "" : xValue = ""
                SplitElementValue(xAtom, xValue, xP)
                xPeaks.Add(xP) : xTotal += xValue
            Next
        End If

        For Each xPeak In Technos.Peak
            For Each xP In xPeaks
                Dim xAtom, xValue As String
                xAtom = "" : xValue = ""
                SplitElementValue(xAtom, xValue, xP)
                If xPeak.Name = xAtom Then
                    ' Peaks are rescaled only when certified values exist and the combined sum is
                    ' not 100; for example, a sum of 98 turns 20 into 19.6.
                    If xTotal <> 100 And Technos.Certify <> "" Then
                        xPeak.Value = Format(Val(xPeak.Value) / 100 * xTotal, "0.0000")
                    End If
                    xPeak.Certify = Format(Val(xValue), "0.0000")
                    ' Difference is the certified value minus the measured value, so a positive
                    ' number means the measurement reads low.
                    Dim xDifference As Double = Val(xValue) - Val(xPeak.Value)
                    xPeak.Difference = Format(xDifference, "0.0000")
                End If
            Next
        Next
    End Sub
End Class
