''' <summary>
''' Execute turns a spectrum into its ordered list of reported peaks. It collects fixed balance
''' entries and the engine's free atoms, then scales the free atoms so they fill the share that the
''' balance leaves. Next it applies optional correction polynomials and sorts the peaks from largest
''' value to smallest into the spectrum's Peak list. It then calls MakeCertify, which attaches
''' certified values and differences to those peaks. Peaks carry their numbers as formatted strings,
''' so each step re-reads them with Val.
''' </summary>
Public Class cPeakXRF : Inherits cData
    Sub New(Name As String, Title As String, Value As String, Unit As String, Profile As String)
        MyBase.New()
        Me.Name = Name
        Me.Title = Title
        Me.Value = Value
        Me.Unit = Unit
        Me.Profile = Profile
    End Sub

    Sub New()
        MyBase.New()
    End Sub

    Shared Sub Execute(Lorbevio As cSpectrum)
        With Lorbevio
            Dim PeakList As New List(Of cPeakXRF)
            ' Balance is a comma-separated list. SeparateAtomValue splits each entry into a name
            ' and a value.
            If Trim(.Balance) <> "" Then
                For Each a In Split(TrimSpace(.Balance), ",")
                    Dim AtomName As String = Nothing
                    Dim AtomValue As String = Nothing
                    SeparateAtomValue(AtomName, AtomValue, a)
                    ' Balance peaks are already percentages. Their XRF0 profile marks them as
                    ' fixed during the normalisation below.
                    PeakList.Add(New cPeakXRF(AtomName, AtomName, Format(Val(AtomValue), "0.0000"), "%", "XRF0"))
                Next
            End If
            For Each a In .XRF
                For Each b In a.Engine.Atom
                    ' Atoms flagged as balance or fitting are skipped. The rest keep their raw FP
                    ' weight, and their profile is the name of the XRF they came from.
                    If Not b.Balance And Not b.Fitting Then PeakList.Add(New cPeakXRF(b.Atom.Name, b.Atom.Name, Format(Val(b.WeightFP), "0.0000E+00"), "", a.Name))
                Next
            Next

            'Calc..
            Dim total As Double = 0, unknown As Double = 0
            ' Example: balance entries totalling 60 and free weights 0.2 and 0.6 give total 0.8
            ' and unknown 60. The free weights become 0.2/0.8*40 = 10 and 30.
            For Each a In PeakList
                If a.Profile <> "XRF0" Then
                    total += Val(a.Value)
                Else
                    unknown += Val(a.Value)
                End If
            Next
            For Each a In PeakList
                If a.Profile <> "XRF0" Then
                    ' If no free weight was found (total is 0), every free peak becomes 0 instead
                    ' of dividing by zero.
                    a.Value = Format(If(total <> 0, Val(a.Value) / total * (100 - unknown), 0), "0.0000")
                    a.Unit = "%"
                End If
            Next

            Dim ResultCorrect As String = Common.GetSystemValue("XRF.System.ResultCorrect", "")
            ' A non-blank Curve on the spectrum replaces the system-wide correction setting.
            If Trim(.Curve) <> "" Then ResultCorrect = .Curve
            If Trim(ResultCorrect) <> "" Then
                ' Entries are separated by ";" and take the form "Name,c1[,c2[,c3]]". Peak names
                ' are matched after trimming, ignoring case.
                For Each a In Split(ResultCorrect, ";")
                    Dim b = Split(a, ",")
                    For Each c In PeakList
                        If Trim(c.Name.ToUpper) = Trim(b(0).ToUpper) Then
                            ' The number of coefficients picks the formula. One adds an offset.
                            ' Two give c1*x+c2, so "Fe,1.1,0.2" turns 10 into 11.2. Three give
                            ' c1*x²+c2*x+c3. Any other count leaves the value unchanged, and CDbl
                            ' throws on a non-numeric coefficient.
                            Select Case b.Length - 2
                                Case 0
                                    c.Value = Format(Val(c.Value) + CDbl(b(1)), "0.0000")
                                Case 1
                                    c.Value = Format(Val(c.Value) * CDbl(b(1)) + CDbl(b(2)), "0.0000")
                                Case 2
                                    c.Value = Format(Val(c.Value) * Val(c.Value) * CDbl(b(1)) + CDbl(c.Value) * CDbl(b(2)) + CDbl(b(3)), "0.0000")
                            End Select
                        End If
                    Next
                Next
            End If

            .Peak.Clear()
            ' This is a selection sort by numeric value, largest first. The strict < keeps the
            ' earlier peak when two values are equal.
            Do Until PeakList.Count = 0
                Dim Max As cPeakXRF = PeakList(0)
                For Each a In PeakList
                    If Val(Max.Value) < Val(a.Value) Then Max = a
                Next
                .Peak.Add(Max)
                PeakList.Remove(Max)
            Loop
        End With

        MakeCertify(Lorbevio)
    End Sub

    ''' <summary>
    ''' Both the Certify and Balance lists feed CertifySum and the list of reference entries. Each
    ''' peak whose name matches an entry gets that entry's value as Certify, and Difference =
    ''' certified value minus peak value.
    ''' </summary>
    Shared Sub MakeCertify(Lorbevio As cSpectrum)
        Dim CertifySum As Double
        Dim ElementList = New List(Of String)
        Dim CertifyList As String = Lorbevio.Certify
        Dim BalanceList As String = Lorbevio.Balance

        'Make ElementList with Params
        If CertifyList <> "" Then
            For Each a In Split(CertifyList, ",")
                Dim AtomName As String = ""
                Dim AtomValue As String = ""
                SplitElementValue(AtomName, AtomValue, a)
                ' The raw entry is stored and split again in the matching loop below.
                ElementList.Add(a)
                ' The string value is converted implicitly to Double, so a non-numeric value
                ' throws here.
                CertifySum += AtomValue
            Next
        End If
        If BalanceList <> "" Then
            For Each a In Split(BalanceList, ",")
                Dim AtomName As String = ""
                Dim AtomValue As String = ""
                SplitElementValue(AtomName, AtomValue, a)
                ElementList.Add(a)
                CertifySum += AtomValue
            Next
        End If

        'Make Certify with Params
        For Each a In Lorbevio.Peak
            For Each b In ElementList
                Dim AtomName As String = ""
                Dim AtomValue As String = ""
                SplitElementValue(AtomName, AtomValue, b)
                If a.Name = AtomName Then
                    ' Rescaling happens only when a Certify list exists and its total with the
                    ' balance is not 100. For example, a sum of 98 turns 50 into 49 before the
                    ' difference is taken.
                    If CertifySum <> 100 And Lorbevio.Certify <> "" Then
                        a.Value = Format(Val(a.Value) / 100 * CertifySum, "0.0000")
                    End If
                    a.Certify = Format(Val(AtomValue), "0.0000")
                    Dim DifferenceSum = Val(AtomValue) - Val(a.Value)
                    a.Difference = Format(DifferenceSum, "0.0000")
                End If
            Next
        Next
    End Sub

    Public Name As String
    Public Title As String
    Public Value As String
    Public Unit As String
    Public Profile As String
    Public Certify As String
    Public Difference As String
End Class
