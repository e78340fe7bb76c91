''' <summary>
''' Holds one sample record as plain strings: identifying fields, twenty user-defined custom slots
''' and a print comment. NewCustomFrame lays out an editing frame whose items are each bound to this
''' instance and one of the twenty custom slots. SaveCSVItem writes the record to an open cFile as
''' name/value CSV lines, fixed fields first and then the custom slots. The constructor hands the
''' base class a wildcard pattern built from the shared Extension.
''' </summary>
Public Class cSample
    Inherits cData
    ''' <summary>
    ''' Shared and assignable, and read only when an instance is constructed, so changing it affects
    ''' only instances created afterwards.
    ''' </summary>
    Public Shared Extension As String = ".sample"
    Public Sub New()
        ' With the default value the base constructor receives "*.sample".
        MyBase.New("*" & Extension)
    End Sub

    Public Sample As String
    Public Comment As String
    Public Recipe As String
    Public Slot As String
    Public Number As String
    Public DateTime As String
    'ユーザー定義
    Public Custom01 As String
    Public Custom02 As String
    Public Custom03 As String
    Public Custom04 As String
    Public Custom05 As String
    Public Custom06 As String
    Public Custom07 As String
    Public Custom08 As String
    Public Custom09 As String
    Public Custom10 As String
    Public Custom11 As String
    Public Custom12 As String
    Public Custom13 As String
    Public Custom14 As String
    Public Custom15 As String
    Public Custom16 As String
    Public Custom17 As String
    Public Custom18 As String
    Public Custom19 As String
    Public Custom20 As String

    Public PrintComment As String

    Public Function NewCustomFrame() As cFrame
        ' Each call builds a fresh frame, so edits made through one frame's items reach this
        ' instance rather than a copy.
        Dim ef As New cFrame("CustomFrame", "カスタム", Nothing, 600, 400, True)
        With ef
            With .Page
                ' The first block holds one full-width panel, so Custom01 to Custom06 are stacked
                ' in a single column.
                With .Block(0)
                    With .Panel(1.0)
                        .Item(Me, spc.Custom01, ItemBoxStyle.Normal, True, False)
                        .Item(Me, spc.Custom02, ItemBoxStyle.Normal, True, False)
                        .Item(Me, spc.Custom03, ItemBoxStyle.Normal, True, False)
                        .Item(Me, spc.Custom04, ItemBoxStyle.Normal, True, False)
                        .Item(Me, spc.Custom05, ItemBoxStyle.Normal, True, False)
                        .Item(Me, spc.Custom06, ItemBoxStyle.Normal, True, False)
                    End With
                End With
                With .Block(0)
                    ' Four quarter-width panels with one item each put Custom07 to Custom10 side
                    ' by side on one row.
                    With .Panel(0.25)
                        .Item(Me, spc.Custom07, ItemBoxStyle.Normal, True, False)
                    End With
                    With .Panel(0.25)
                        .Item(Me, spc.Custom08, ItemBoxStyle.Normal, True, False)
                    End With
                    With .Panel(0.25)
                        .Item(Me, spc.Custom09, ItemBoxStyle.Normal, True, False)
                    End With
                    With .Panel(0.25)
                        .Item(Me, spc.Custom10, ItemBoxStyle.Normal, True, False)
                    End With
                End With
                With .Block(0)
                    ' The left half takes Custom11 and Custom13 and the right half takes Custom12
                    ' and Custom14, so reading across the rows gives 11, 12 and then 13, 14.
                    With .Panel(0.5)
                        .Item(Me, spc.Custom11, ItemBoxStyle.Normal, True, False)
                        .Item(Me, spc.Custom13, ItemBoxStyle.Normal, True, False)
                    End With
                    With .Panel(0.5)
                        .Item(Me, spc.Custom12, ItemBoxStyle.Normal, True, False)
                        .Item(Me, spc.Custom14, ItemBoxStyle.Normal, True, False)
                    End With
                End With
                With .Block(0)
                    ' Three panels of 0.33 each fill 0.99 of the width; the columns hold 15/18,
                    ' 16/19 and 17/20, so the rows read 15, 16, 17 and then 18, 19, 20.
                    With .Panel(0.33)
                        .Item(Me, spc.Custom15, ItemBoxStyle.Normal, True, False)
                        .Item(Me, spc.Custom18, ItemBoxStyle.Normal, True, False)
                    End With
                    With .Panel(0.33)
                        .Item(Me, spc.Custom16, ItemBoxStyle.Normal, True, False)
                        .Item(Me, spc.Custom19, ItemBoxStyle.Normal, True, False)
                    End With
                    With .Panel(0.33)
                        .Item(Me, spc.Custom17, ItemBoxStyle.Normal, True, False)
                        .Item(Me, spc.Custom20, ItemBoxStyle.Normal, True, False)
                    End With
                End With
            End With
        End With

        Return ef
    End Function

    Public Sub SaveCSVItem(ByVal File As cFile)
        ' The four fixed fields are written unconditionally, unlike the custom slots below, so
        ' they always produce lines in this order.
        File.Write(Basic.CSV("Sample", Sample))
        File.Write(Basic.CSV("Comment", Comment))
        File.Write(Basic.CSV("Recipe", Recipe))
        File.Write(Basic.CSV("DateTime", DateTime))
        ' A blank line separates the fixed fields from the custom section.
        File.Write("")
        ' A slot is written only when Basic.isObject accepts it, so a skipped slot leaves no line
        ' at all and the custom lines present can have gaps in numbering.
        If Basic.isObject(Custom01) Then File.Write(Basic.CSV("Custom01", Custom01))
        If Basic.isObject(Custom02) Then File.Write(Basic.CSV("Custom02", Custom02))
        If Basic.isObject(Custom03) Then File.Write(Basic.CSV("Custom03", Custom03))
        If Basic.isObject(Custom04) Then File.Write(Basic.CSV("Custom04", Custom04))
        If Basic.isObject(Custom05) Then File.Write(Basic.CSV("Custom05", Custom05))
        If Basic.isObject(Custom06) Then File.Write(Basic.CSV("Custom06", Custom06))
        If Basic.isObject(Custom07) Then File.Write(Basic.CSV("Custom07", Custom07))
        If Basic.isObject(Custom08) Then File.Write(Basic.CSV("Custom08", Custom08))
        If Basic.isObject(Custom09) Then File.Write(Basic.CSV("Custom09", Custom09))
        If Basic.isObject(Custom10) Then File.Write(Basic.CSV("Custom10", Custom10))
        If Basic.isObject(Custom11) Then File.Write(Basic.CSV("Custom11", Custom11))
        If Basic.isObject(Custom12) Then File.Write(Basic.CSV("Custom12", Custom12))
        If Basic.isObject(Custom13) Then File.Write(Basic.CSV("Custom13", Custom13))
        If Basic.isObject(Custom14) Then File.Write(Basic.CSV("Custom14", Custom14))
        If Basic.isObject(Custom15) Then File.Write(Basic.CSV("Custom15", Custom15))
        If Basic.isObject(Custom16) Then File.Write(Basic.CSV("Custom16", Custom16))
        If Basic.isObject(Custom17) Then File.Write(Basic.CSV("Custom17", Custom17))
        If Basic.isObject(Custom18) Then File.Write(Basic.CSV("Custom18", Custom18))
        If Basic.isObject(Custom19) Then File.Write(Basic.CSV("Custom19", Custom19))
        If Basic.isObject(Custom20) Then File.Write(Basic.CSV("Custom20", Custom20))
        ' A closing blank line ends the custom section, even when no custom slot was written.
        File.Write("")
    End Sub

End Class
