''' <summary>
''' Holds XRF analysis conditions (an element and a fitting setting) as a recipe found under the
''' "*.AnalysisXRF" path pattern, and supplies an editing frame for them. DataFrame builds that
''' frame around the same object, so its two input items write straight into the recipe's fields.
''' The frame's Check calls the recipe's Check and shows any message as a warning on the element
''' item.
''' </summary>
Public Class cAnalysisXRF
    Inherits cRecipe
    Public Shared Extension As String = ".AnalysisXRF"
    Public Element As String
    Public Fitting As String
    Public Sub New()
        MyBase.New(RecipePath("*" & Extension))
    End Sub

    Public Overrides Function Check() As String
        ' The check fails only when both fields are blank, so setting either one is enough.
        If Element = "" And Fitting = "" Then Return Resource.msg.err_AnaslysisXRF_Element
        Return Nothing
    End Function

    Public Overrides Function DataFrame() As cFrame
        Return New cAnalysisFrameXRF(Me)
    End Function

End Class

Public Class cAnalysisFrameXRF
    Inherits cFrame

    Public WithEvents Data As cAnalysisXRF
    Public WithEvents Element As cAction
    Public WithEvents Fitting As cAction
    Public Sub New(ByVal Data As cAnalysisXRF)
        MyBase.New("AnalysisFrameXRF", "解析条件")
        Me.Data = Data
        With Page.Block(0).Panel(1)
            Element = .Item(Data, spc.Element, ItemBoxStyle.Normal, True, False)
            Fitting = .Item(Data, spc.Fitting, ItemBoxStyle.Normal, True, False)
        End With
    End Sub

    Public Overrides Sub SetDialog(Dialog As cDialog)

    End Sub
    Public Overrides Function Check() As Boolean
        Dim msg As String = Data.Check()
        If isObject(msg) Then
            Element.Warning(msg, -1)
            ' True means a problem was found; with no message the function ends without a Return
            ' and gives the default False.
            Return True
        End If
    End Function
End Class
