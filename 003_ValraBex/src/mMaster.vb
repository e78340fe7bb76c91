' Lays out a form's group boxes left to right in rows, optionally packing each box's own controls
' first. ArrangeGroup collects the form's direct GroupBox children, passes each to ArrangeGroupSub
' when Flag is set, sorts them by top then left, then reassigns positions row by row and widens
' the form. ArrangeGroupSub sorts a box's children by Left, packs the visible ones, and sizes or
' hides the box.
Imports System.Windows.Forms

Public Module mMaster

    Public Sub ArrangeGroup(ByVal Form As Form, Optional ByVal Flag As Boolean = True)
        Dim List As New List(Of GroupBox)
        Dim X As Integer
        Dim Y As Integer
        Dim W As Integer
        Dim Group As GroupBox
        For Each Control As Control In Form.Controls
            Group = TryCast(Control, GroupBox)
            If isObject(Group) Then
                List.Add(Group)
                If Flag Then ArrangeGroupSub(Group)
            End If
        Next
        For I = 0 To List.Count - 1
            Group = List.Item(I)
            Y = Group.Top
            X = Group.Left
            W = I
            For J = I + 1 To List.Count - 1
                ' A later group replaces the pick when it is higher, or at the same top and
                ' further left.
                If List.Item(J).Top < Y OrElse (List.Item(J).Top = Y AndAlso List.Item(J).Left < X) Then
                    Group = List.Item(J)
                    Y = Group.Top
                    X = Group.Left
                    W = J
                End If
            Next
            With List
                Swap(.Item(I), .Item(W))
            End With
        Next
        ' X serves as the fixed 8-pixel gap from here on, and W as the running left edge within
        ' the current row.
        X = 8
        ' The width is zeroed so the running maximum below reflects only this layout.
        Form.Width = 0
        Y = List.Item(0).Top
        W = X
        For I = 0 To List.Count - 1
            With List.Item(I)
                If .Visible Then
                    ' Right-anchored groups keep their position but still count toward the form
                    ' width.
                    If Not (.Anchor And AnchorStyles.Right) = AnchorStyles.Right Then
                        ' A different top starts a new row, so the left edge resets to the gap.
                        ' For example, two same-row groups of widths 100 and 50 get lefts 8 and
                        ' 116, which makes the form 182 wide.
                        If Not Y = .Top Then
                            W = X
                            Y = .Top
                        End If
                        .Left = W
                        W += .Width + X
                    End If
                    Form.Width = Math.Max(Form.Width, W + X)
                End If
            End With
        Next
    End Sub

    Public Sub ArrangeGroupSub(ByVal Group As GroupBox)
        Dim List As New List(Of Control)
        For Each Control As Control In Group.Controls
            List.Add(Control)
        Next
        For I = 0 To List.Count - 1
            Dim Control As Control = List.Item(I)
            Dim X As Integer = Control.Left
            Dim W As Integer = I
            For J = I + 1 To List.Count - 1
                ' The strict comparison keeps the earlier control first when Left values tie.
                If X > List.Item(J).Left Then
                    Control = List.Item(J)
                    X = Control.Left
                    W = J
                End If
            Next
            With List
                Swap(.Item(I), .Item(W))
            End With
        Next
        Dim Gap As Integer = 6
        Dim Pos As Integer = Gap
        Dim V As Boolean
        For I = 0 To List.Count - 1
            With List.Item(I)
                If .Visible Then
                    .Left = Pos
                    Pos += (.Width + Gap)
                    ' Each visible control makes the box end one gap past its right edge. For
                    ' example, widths 40 and 30 give lefts 6 and 52 and a box width of 88.
                    Group.Width = Pos
                    V = True
                End If
            End With
        Next
        ' V stays False when no child is visible, so the box is hidden.
        Group.Visible = V
    End Sub

End Module
