''' <summary>
''' Edits a list of strings as a multiline text box, one entry per line, on its own tab inside the
''' page's inner tab control. The list is rewritten only when ValidateEvent2 fires, which happens
''' after cSetup.Validate finds no message, so a failed validation leaves it unchanged.
''' </summary>
Public Class cSetupMulti
    Public WithEvents Setup As cSetup
    Public WithEvents Page As TabPage
    Public WithEvents Text As TextBox
    Public Data As List(Of String)

    Public Sub New(ByVal Setup As cSetupPage, ByVal Name As String, ByVal Title As String, ByVal Data As List(Of String))
        Dim Buffer As String
        Dim s As String

        Me.Setup = Setup.Setup
        Me.Data = Data

        Title = Program.GetLanguage("Grid_" & Setup.TabControl.Name & "." & Name, Title, True)
        Page = New TabPage(Title)
        Page.Name = Name
        Setup.TabControl.TabPages.Add(Page)

        Text = New TextBox
        Page.Controls.Add(Text)
        Text.Dock = DockStyle.Fill

        With Text
            .Multiline = True

            Buffer = ""
            ' Each entry ends with a line break, so the list "a", "b" gives "a", line break, "b",
            ' line break.
            For Each s In Data
                Buffer = Buffer & s & vbNewLine
            Next
            .Text = Buffer

        End With

    End Sub

    Private Sub Grid_Validate2Event() Handles Setup.ValidateEvent2
        Dim Cells As String()
        Dim Cell As String

        Data.Clear()

        ' Blank lines are dropped and the rest are stored trimmed, so the lines " a ", "" and "b"
        ' become "a" and "b".
        Cells = Split(Text.Text, vbNewLine)
        For Each Cell In Cells
            If Trim(Cell) <> "" Then
                Data.Add(Trim(Cell))
            End If
        Next

    End Sub

End Class
