''' <summary>
''' Lets the user type the two corner coordinates of a graph zoom and apply them to a profile. The
''' constructor binds four cAction inputs to the profile's X and Y scale accesses and its current
''' graph bounds, placing X1/Y1 and X2/Y2 in two half-width panels. CheckManual then validates the
''' entries, orders each pair, writes them back and passes them to SetGraph.
''' </summary>
Public Class cManualFrame
    Inherits cFrame

    Public WithEvents Profile As cProfile
    Public ActionX1 As cAction
    Public ActionY1 As cAction
    Public ActionX2 As cAction
    Public ActionY2 As cAction

    Public Sub New(ByVal Profile As cProfile)
        MyBase.New("ManualFrame", MsgX("手入力", "Manual Zoom"), Nothing, 300, 400, False)

        ' These are built from the Profile argument before the field is assigned, and each input
        ' starts from the graph's current bound.
        ActionX1 = New cAction(Profile.ScaleXAccess, Profile.Graph.GraphX1, True, True)
        ActionY1 = New cAction(Profile.ScaleYAccess, Profile.Graph.GraphY1, True, True)
        ActionX2 = New cAction(Profile.ScaleXAccess, Profile.Graph.GraphX2, True, True)
        ActionY2 = New cAction(Profile.ScaleYAccess, Profile.Graph.GraphY2, True, True)

        Me.Profile = Profile

        With Page.Block(0)
            With .Panel(0.5)
                .Item(ActionX1)
                .Item(ActionY1)
            End With
            With .Panel(0.5)
                .Item(ActionX2)
                .Item(ActionY2)
            End With
        End With
    End Sub

    ''' <summary>
    ''' Returns True on error. When the two X entries (or the two Y entries) are numerically equal
    ''' by Val, a warning goes on the first field and nothing is applied; otherwise the function
    ''' falls through and returns False. Val reads non-numeric text as 0, so two non-numeric
    ''' entries, or "1" and "1.0", count as equal.
    ''' </summary>
    Public Function CheckManual() As Boolean
        '２つの値を取得する
        Dim sx1 As String = ActionX1.Value(False)
        Dim sy1 As String = ActionY1.Value(False)
        Dim sx2 As String = ActionX2.Value(False)
        Dim sy2 As String = ActionY2.Value(False)

        '最大、最小のエラーとする
        If Val(sx1) = Val(sx2) Then
            ActionX1.Warning(msg.SameValue, -1)
            Return True
        End If
        If Val(sy1) = Val(sy2) Then
            ActionY1.Warning(msg.SameValue, -1)
            Return True
        End If

        '並び変える
        Sort(sx1, sx2)
        ' Each pair goes through Sort and the fields are rewritten from the result, so the dialog
        ' shows the pair in the same order that is passed to SetGraph.
        Sort(sy1, sy2)
        ActionX1.Value(True) = sx1
        ActionY1.Value(True) = sy1
        ActionX2.Value(True) = sx2
        ActionY2.Value(True) = sy2

        'グラフに設定する
        Profile.SetGraph(sx1, sy1, sx2, sy2, True, True)
    End Function

End Class
