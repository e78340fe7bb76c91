''' <summary>
''' Turns the form's labels lbl001 to lbl111 into an indexed grid of buttons, each with an on/off
''' highlight. NewButton must run first, because it registers every label in order so that its list
''' position, its Tag and the index raised by ClickButton all agree. A click comes back to the host
''' as ClickButton with that index. The host reads or sets the highlight through the default Flag
''' property, where a yellow back colour means on. Clear switches off the first mAtom.AtomMax
''' entries, so that count must not exceed the number of registered buttons.
''' </summary>
Public Class ElementTable
    '=== ボタン ============================================================================
    Public Button As New List(Of Label)
    '----------------------------------------------------------------------------------------
    Public Sub NewButton()
        ' Call order fixes the indices: the first call gets 0, so lbl001 is index 0 and lbl111 is
        ' index 110.
        AddButton(lbl001)
        AddButton(lbl002)
        AddButton(lbl003)
        AddButton(lbl004)
        AddButton(lbl005)
        AddButton(lbl006)
        AddButton(lbl007)
        AddButton(lbl008)
        AddButton(lbl009)
        AddButton(lbl010)

        AddButton(lbl011)
        AddButton(lbl012)
        AddButton(lbl013)
        AddButton(lbl014)
        AddButton(lbl015)
        AddButton(lbl016)
        AddButton(lbl017)
        AddButton(lbl018)
        AddButton(lbl019)
        AddButton(lbl020)

        AddButton(lbl021)
        AddButton(lbl022)
        AddButton(lbl023)
        AddButton(lbl024)
        AddButton(lbl025)
        AddButton(lbl026)
        AddButton(lbl027)
        AddButton(lbl028)
        AddButton(lbl029)
        AddButton(lbl030)

        AddButton(lbl031)
        AddButton(lbl032)
        AddButton(lbl033)
        AddButton(lbl034)
        AddButton(lbl035)
        AddButton(lbl036)
        AddButton(lbl037)
        AddButton(lbl038)
        AddButton(lbl039)
        AddButton(lbl040)

        AddButton(lbl041)
        AddButton(lbl042)
        AddButton(lbl043)
        AddButton(lbl044)
        AddButton(lbl045)
        AddButton(lbl046)
        AddButton(lbl047)
        AddButton(lbl048)
        AddButton(lbl049)
        AddButton(lbl050)

        AddButton(lbl051)
        AddButton(lbl052)
        AddButton(lbl053)
        AddButton(lbl054)
        AddButton(lbl055)
        AddButton(lbl056)
        AddButton(lbl057)
        AddButton(lbl058)
        AddButton(lbl059)
        AddButton(lbl060)

        AddButton(lbl061)
        AddButton(lbl062)
        AddButton(lbl063)
        AddButton(lbl064)
        AddButton(lbl065)
        AddButton(lbl066)
        AddButton(lbl067)
        AddButton(lbl068)
        AddButton(lbl069)
        AddButton(lbl070)

        AddButton(lbl071)
        AddButton(lbl072)
        AddButton(lbl073)
        AddButton(lbl074)
        AddButton(lbl075)
        AddButton(lbl076)
        AddButton(lbl077)
        AddButton(lbl078)
        AddButton(lbl079)
        AddButton(lbl080)

        AddButton(lbl081)
        AddButton(lbl082)
        AddButton(lbl083)
        AddButton(lbl084)
        AddButton(lbl085)
        AddButton(lbl086)
        AddButton(lbl087)
        AddButton(lbl088)
        AddButton(lbl089)
        AddButton(lbl090)

        AddButton(lbl091)
        AddButton(lbl092)
        AddButton(lbl093)
        AddButton(lbl094)
        AddButton(lbl095)
        AddButton(lbl096)
        AddButton(lbl097)
        AddButton(lbl098)
        AddButton(lbl099)
        AddButton(lbl100)

        AddButton(lbl101)
        AddButton(lbl102)
        AddButton(lbl103)
        AddButton(lbl104)
        AddButton(lbl105)
        AddButton(lbl106)
        AddButton(lbl107)
        AddButton(lbl108)
        AddButton(lbl109)
        AddButton(lbl110)

        AddButton(lbl111)
    End Sub
    '----------------------------------------------------------------------------------------
    Private Sub AddButton(ByVal Label As Label)
        ' Tag is taken from the count before Add, so it equals the label's position in Button. A
        ' second NewButton call would append the same labels again from index 111 and attach a
        ' second Click handler to each.
        Label.Tag = Button.Count
        Button.Add(Label)
        AddHandler Label.Click, AddressOf LabelClick
    End Sub
    '=== イベント ==========================================================================
    Public Event ClickButton(ByVal Index As Integer)
    '----------------------------------------------------------------------------------------
    Private Sub LabelClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Label As Label = DirectCast(sender, Label)
        ' Tag holds the Integer stored by AddButton and is converted implicitly to the event's
        ' Index.
        RaiseEvent ClickButton(Label.Tag)
    End Sub
    '=== プロパティ ========================================================================
    Default Public Property Flag(ByVal no As Integer) As Boolean
        Get
            ' Index -1 means no button: the getter ends without a Return, so it yields False. Any
            ' other index outside the list throws from List.Item.
            If no <> -1 Then
                ' ToArgb compares the colour values alone, whereas comparing Color objects
                ' directly would also compare their names.
                Return (Button.Item(no).BackColor.ToArgb = Color.Yellow.ToArgb)
            Else
            End If
        End Get
        Set(ByVal value As Boolean)
            ' A write to index -1 is ignored, matching the getter.
            If no = -1 Then
            Else
                ' The back colour is assigned only when the state really changes, so setting a
                ' button to its current state does nothing.
                If Me.Flag(no) <> value Then
                    Button(no).BackColor = IIf(value, _
                                               Color.Yellow, _
                                               SystemColors.Control)
                End If
            End If
        End Set
    End Property
    '----------------------------------------------------------------------------------------
    Public Sub Clear()
        ' Goes through Flag rather than BackColor, so buttons that are already off are left
        ' untouched. For example, with AtomMax at 111, indices 0 to 110 are reset.
        For i As Integer = 0 To mAtom.AtomMax - 1
            Me.Flag(i) = False
        Next
    End Sub
End Class
