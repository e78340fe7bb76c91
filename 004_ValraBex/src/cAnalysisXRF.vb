''' <summary>
''' Recipe that holds the element and fitting settings for an XRF analysis. Check rejects it when
''' both settings are empty. DataFrame lays the two settings out as one column of editable items.
''' </summary>
Public Class cAnalysisXRF : Inherits cRecipe
    Public Sub New()
        MyBase.New(Common.RecipePath("*" + Extension))
    End Sub

    Public Overrides Sub Check()
        ' Both tests use non-short-circuit And. In VB an unset (Nothing) string compares equal to
        ' "", so a recipe with neither field set also fails.
        If Element = "" And Fitting = "" Then
            Throw New Exception(Resource.msg.err_AnaslysisXRF_Element)
        End If
    End Sub

    Public Overrides Function DataFrame() As cFrame
        Dim Frame As cFrame
        Frame = New cFrame(Me, "AnalysisXRF", "解析条件", 0, 0, False)
        With Frame
            With .FrameY(0, 1, 0)
                .Item(Me, mSpectrum.spc.Element, ActionBoxStyle.Normal, True, False, True)
                .Item(Me, mSpectrum.spc.Fitting, ActionBoxStyle.Normal, True, False, True)
            End With
        End With
        Return Frame
    End Function

    Public Element As String
    Public Fitting As String
    Public Shared Extension As String = ".AnalysisXRF"
End Class
