''' <summary>
''' UserControl whose handlers can intercept key-down messages and decide whether the background is
''' painted. Setting Flag to True in PreviewKey consumes the key, and PaintBackground starts from
''' PaintBackgroundFlag, so by default the base background is skipped unless a handler sets Flag.
''' </summary>
Public Class cUserControl
    Inherits UserControl

    Public Event PreviewKey(ByRef Flag As Boolean, ByVal Key As Keys)

    Protected Overrides Function ProcessKeyPreview(ByRef m As System.Windows.Forms.Message) As Boolean
        ' &H100 is the Windows WM_KEYDOWN message, and all other messages go straight to the base.
        If m.Msg = &H100 Then
            Dim Flag As Boolean
            RaiseEvent PreviewKey(Flag, CInt(m.WParam))
            If Flag Then Return True
        End If
        Return MyBase.ProcessKeyPreview(m)
    End Function

    Private Sub cUserControl_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles Me.PreviewKeyDown
        e.IsInputKey = True
    End Sub

    Public Event PaintBackground(ByRef Flag As Boolean)
    Public PaintBackgroundFlag As Boolean = False
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim Flag As Boolean = PaintBackgroundFlag
        RaiseEvent PaintBackground(Flag)
        If Flag Then MyBase.OnPaintBackground(e)
    End Sub

    Public Sub RaiseResize()
        OnResize(Nothing)
    End Sub

    Public Sub RaiseKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        OnKeyDown(e)
    End Sub
End Class
