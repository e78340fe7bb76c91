''' <summary>
''' Builds a correction curve from a comma-separated parameter string and evaluates it as a cubic in
''' px. One value sets only the constant term. Four or six values are read as two or three points,
''' and cEquation's Answer fills the coefficients for degree 1 or 2. Any other count leaves every
''' coefficient zero, so the curve returns 0.
''' </summary>
Public Class cCorrectCurve
    Public ParamA, ParamB, ParamC, ParamD As Double

    ''' <summary>
    ''' 補正曲線を作る
    ''' </summary>
    ''' <param name="Text">パラメーター。0次は1件、1次は2点(4件)、2次は3点(6件)必要</param>
    Sub New(ByVal Text As String)
        Dim t() As String = Split(Text, ",")

        Select Case t.Length - 1
            Case 0     '0次
                ' Val turns non-numeric text into 0 here, whereas CDbl in the other cases throws.
                ParamD = Val(t(0))
            Case 3
                '1次
                Dim E As New cEquation
                E.Add(CDbl(t(0)), CDbl(t(1)))
                E.Add(CDbl(t(2)), CDbl(t(3)))
                E.Answer(ParamA, ParamB, ParamC, ParamD, 1)
            Case 5     '2次
                Dim E1 As New cEquation
                E1.Add(CDbl(t(0)), CDbl(t(1)))
                E1.Add(CDbl(t(2)), CDbl(t(3)))
                E1.Add(CDbl(t(4)), CDbl(t(5)))
                E1.Answer(ParamA, ParamB, ParamC, ParamD, 2)
        End Select
    End Sub
    ''' <summary>
    ''' 補正曲線を返す
    ''' </summary>
    Default Public ReadOnly Property Compute(ByVal px As Double) As Double
        Get
            Return ParamA * px * px * px + ParamB * px * px + ParamC * px + ParamD
        End Get
    End Property
End Class
