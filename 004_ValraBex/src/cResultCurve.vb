''' <summary>
''' Settings for one element's calibration curve. The Table functions return key-to-label
''' dictionaries for the option lists. The Visible functions decide which fields apply under the
''' current peak, scatter and correction modes. The Check functions validate a field through mSetup
''' only while it is visible and return Nothing otherwise. CalcCurve applies the quadratic
''' CurveA/B/C polynomial.
''' </summary>
Public Class cResultCurve
    Public Function CheckElement() As String
        Return mSetup.CheckString(Element, False)
    End Function

    Public Function TablePeakMode() As Dictionary(Of String, String)
        Dim Dictionary As New Dictionary(Of String, String)
        ' The keys are the stored option values and the values are the labels shown. The "FP" key
        ' is displayed as "%(FP)".
        Dictionary.Add("ROI", "ROI")
        Dictionary.Add("Ka", "ROI-Ka")
        Dictionary.Add("Kb", "ROI-Kb")
        Dictionary.Add("La", "ROI-La")
        Dictionary.Add("Lb", "ROI-Lb")
        Dictionary.Add("Net", "Net")
        Dictionary.Add("FP", "%(FP)")
        Return Dictionary
    End Function

    Public Function TablePeakXRF() As Dictionary(Of String, String)
        Dim Dictionary As New Dictionary(Of String, String)
        Dictionary.Add("XRF1", "XRF1")
        Dictionary.Add("XRF2", "XRF2")
        Dictionary.Add("XRF3", "XRF3")
        Dictionary.Add("XRF4", "XRF4")
        Return Dictionary
    End Function

    Public Function TableBGMode() As Dictionary(Of String, String)
        Dim Dictionary As New Dictionary(Of String, String)
        Dictionary.Add("Normal", "Normal")
        Dictionary.Add("Line1", "Line1")
        Dictionary.Add("Line3", "Line3")
        Dictionary.Add("Line5", "Line5")
        Dictionary.Add("Line7", "Line7")
        Dictionary.Add("Line9", "Line9")
        Dictionary.Add("None", "None")
        Return Dictionary
    End Function

    Public Function VisibleBGMode() As Boolean
        ' A background mode applies only to the ROI and line-based peak modes. Net and FP have no
        ' background setting.
        Select Case PeakMode
            Case GroupCurveMode.ROI, GroupCurveMode.Ka, GroupCurveMode.Kb, GroupCurveMode.La, GroupCurveMode.Lb
                Return True
            Case Else
                Return False
        End Select
    End Function

    Public Function TableScatterMode() As Dictionary(Of String, String)
        Dim Dictionary As New Dictionary(Of String, String)
        Dictionary.Add("None", "None")
        Dictionary.Add("BG", "BG")
        Dictionary.Add("NetBG", "NetBG")
        Return Dictionary
    End Function

    Public Function TableCorrectionMode() As Dictionary(Of String, String)
        Dim Dictionary As New Dictionary(Of String, String)
        Dictionary.Add("None", "None")
        Dictionary.Add("ROI1", "ROI1")
        Dictionary.Add("ROI12", "ROI12")
        Return Dictionary
    End Function

    Public Function VisiblePeakROI() As Boolean
        Return Me.PeakMode = GroupCurveMode.ROI
    End Function

    Public Function ActionPeakROI(Action As InputAction) As String
        ' The current PeakROI string is passed to the supplied InputAction, and that delegate's
        ' result is returned.
        Return Action(Me.PeakROI)
    End Function

    Public Function CheckPeakROI() As String
        ' A hidden field returns Nothing, so its validation is skipped even when the field is
        ' empty.
        If VisiblePeakROI() Then
            Return mSetup.CheckString(PeakROI, False)
        End If
        Return Nothing
    End Function

    Public Function VisiblePeakBGMode() As Boolean
        Return Me.PeakMode = GroupCurveMode.ROI
    End Function

    Public Function VisibleScatterROI() As Boolean
        Return Me.ScatterMode <> GroupScatterMode.None
    End Function

    Public Function CheckScatterROI() As String
        If VisibleScatterROI() Then
            Return mSetup.CheckString(ScatterROI, False)
        End If
        Return Nothing
    End Function

    Public Function VisibleCorrectionROI1() As Boolean
        ' ROI1 is needed for both ROI1 and ROI12 correction. ROI2 is needed only for ROI12.
        Return Me.CorrectionMode <> GroupCorrectionMode.None
    End Function

    Public Function CheckCorrectionROI1() As String
        If VisibleCorrectionROI1() Then
            Return mSetup.CheckString(CorrectionROI1, False)
        End If
        Return Nothing
    End Function

    Public Function VisibleCorrectionROI2() As Boolean
        Return Me.CorrectionMode = GroupCorrectionMode.ROI12
    End Function

    Public Function CheckCorrectionROI2() As String
        If VisibleCorrectionROI2() Then
            Return mSetup.CheckString(CorrectionROI2, False)
        End If
        Return Nothing
    End Function

    Public Function VisibleCorrectionA() As Boolean
        ' The A, B and C correction coefficients share one visibility rule: shown for any
        ' correction mode except None.
        Return Me.CorrectionMode <> GroupCorrectionMode.None
    End Function

    Public Function VisibleCorrectionB() As Boolean
        Return Me.CorrectionMode <> GroupCorrectionMode.None
    End Function

    Public Function VisibleCorrectionC() As Boolean
        Return Me.CorrectionMode <> GroupCorrectionMode.None
    End Function

    Public Function CalcCurve(value As Double) As Double
        ' Val turns empty or non-numeric coefficients into 0. Example: A=0, B=2, C=-5 with value 1
        ' gives -3, which the next line clamps to 0.
        value = Val(CurveA) * value * value + Val(CurveB) * value + Val(CurveC)
        Return Math.Max(0, value)
    End Function

    Public Element As String
    Public PeakXRF As GroupXRF
    Public PeakMode As GroupCurveMode
    Public PeakROI As String
    Public BGMode As GroupBGMode
    Public Color As String
    Public CurveA As String
    Public CurveB As String
    Public CurveC As String
    Public CurveTitle As String
    ''' <summary>
    ''' The defaults apply to newly created curves.
    ''' </summary>
    Public CurveStyle As String = "0"
    Public CurveUnit As String = "ppm"
    Public ScatterMode As GroupScatterMode
    Public ScatterROI As String
    Public CorrectionMode As GroupCorrectionMode
    Public CorrectionROI1 As String
    Public CorrectionROI2 As String
    Public CorrectionA As String
    Public CorrectionB As String
    Public CorrectionC As String
End Class
