''' <summary>
''' A sample record built on cData, with identifying fields, twenty free custom text fields and a
''' print comment. The constructor gives the base class a "*.sample" pattern. SaveCSVItem writes the
''' fields as key/value rows through CSV into a cFile. NewFrame builds an editing form from blocks
''' of proportional panels. Neither method writes Turret, Number or PrintComment.
''' </summary>
Public Class cSample
    Inherits cData

    ''' <summary>
    ''' Shared, so every instance uses the same extension, and changing it changes the pattern given
    ''' to instances created afterwards.
    ''' </summary>
    Public Shared Extension As String = ".sample"

    Public Sub New()

        ' Joins "*" and Extension into the wildcard "*.sample" and passes it to the cData
        ' constructor.
        MyBase.New("*" & Extension)

    End Sub

    Public Sample As String
    Public Comment As String

    Public Recipe As String
    Public Turret As String

    Public Number As String
    Public DateTime As String

    ''' <summary>
    ''' The custom fields follow different rules in the two methods: SaveCSVItem writes only those
    ''' that pass isObject, while NewFrame always places all twenty.
    ''' </summary>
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

    ''' <summary>
    ''' Rows appear in a fixed order: Sample, Comment, Recipe and DateTime always, then a blank
    ''' line, then the custom block, then a closing blank line.
    ''' </summary>
    Public Overloads Sub SaveCSVItem(File As cFile)

        With File
            .Write(CSV("Sample", Sample))
            .Write(CSV("Comment", Comment))
            .Write(CSV("Recipe", Recipe))
            .Write(CSV("DateTime", DateTime))
        End With
        ' This blank line separates the fixed rows from the custom rows.
        File.Write("")
        ' Fields that fail isObject are skipped. If all twenty fail, the two blank lines end up
        ' next to each other.
        If isObject(Custom01) Then File.Write(CSV("Custom01", Custom01))
        If isObject(Custom02) Then File.Write(CSV("Custom02", Custom02))
        If isObject(Custom03) Then File.Write(CSV("Custom03", Custom03))
        If isObject(Custom04) Then File.Write(CSV("Custom04", Custom04))
        If isObject(Custom05) Then File.Write(CSV("Custom05", Custom05))
        If isObject(Custom06) Then File.Write(CSV("Custom06", Custom06))
        If isObject(Custom07) Then File.Write(CSV("Custom07", Custom07))
        If isObject(Custom08) Then File.Write(CSV("Custom08", Custom08))
        If isObject(Custom09) Then File.Write(CSV("Custom09", Custom09))
        If isObject(Custom10) Then File.Write(CSV("Custom10", Custom10))
        If isObject(Custom11) Then File.Write(CSV("Custom11", Custom11))
        If isObject(Custom12) Then File.Write(CSV("Custom12", Custom12))
        If isObject(Custom13) Then File.Write(CSV("Custom13", Custom13))
        If isObject(Custom14) Then File.Write(CSV("Custom14", Custom14))
        If isObject(Custom15) Then File.Write(CSV("Custom15", Custom15))
        If isObject(Custom16) Then File.Write(CSV("Custom16", Custom16))
        If isObject(Custom17) Then File.Write(CSV("Custom17", Custom17))
        If isObject(Custom18) Then File.Write(CSV("Custom18", Custom18))
        If isObject(Custom19) Then File.Write(CSV("Custom19", Custom19))
        If isObject(Custom20) Then File.Write(CSV("Custom20", Custom20))
        File.Write("")

    End Sub

    ''' <summary>
    ''' Returns a frame captioned "Sample" and "サンプル" with four blocks, and gives every item the
    ''' same Active flag. SubFrame is ByRef and receives the right-hand panel of the first block, so
    ''' the caller can add more items to it afterwards.
    ''' </summary>
    Public Overloads Function NewFrame(List As List(Of cAccess), Optional Active As Boolean = True, Optional ByRef SubFrame As cControl = Nothing) As cFrame

        NewFrame = New cFrame(Me, "Sample", "サンプル")
        With NewFrame
            With .Block
                ' The first block is split 0.7 / 0.3: this wider panel holds Sample, Comment and
                ' Custom01 to Custom06, and the narrower one holds the access items.
                With .Panel(0.7)
                    .Item(Me, spc.Sample, ActionBoxStyle.Normal, Active)
                    .Item(Me, spc.Comment, ActionBoxStyle.Normal, Active)
                    .Item(Me, spc.Custom01, ActionBoxStyle.Normal, Active)
                    .Item(Me, spc.Custom02, ActionBoxStyle.Normal, Active)
                    .Item(Me, spc.Custom03, ActionBoxStyle.Normal, Active)
                    .Item(Me, spc.Custom04, ActionBoxStyle.Normal, Active)
                    .Item(Me, spc.Custom05, ActionBoxStyle.Normal, Active)
                    .Item(Me, spc.Custom06, ActionBoxStyle.Normal, Active)
                End With
                ' SubFrame is assigned before the list check, so the caller still gets the panel
                ' when List is Nothing or empty. The panel is then left without items.
                SubFrame = .Panel(0.3)
                With SubFrame
                    ' A Nothing list is skipped. An empty list also adds nothing.
                    If isObject(List) Then
                        For Each Item As cAccess In List
                            .Item(Me, Item, ActionBoxStyle.Normal, Active)
                        Next
                    End If
                End With
            End With
            ' Four equal quarter panels, holding one of Custom07 to Custom10 each.
            With .Block
                With .Panel(0.25)
                    .Item(Me, spc.Custom07, ActionBoxStyle.Normal, Active)
                End With
                With .Panel(0.25)
                    .Item(Me, spc.Custom08, ActionBoxStyle.Normal, Active)
                End With
                With .Panel(0.25)
                    .Item(Me, spc.Custom09, ActionBoxStyle.Normal, Active)
                End With
                With .Panel(0.25)
                    .Item(Me, spc.Custom10, ActionBoxStyle.Normal, Active)
                End With
            End With
            ' The two half panels are filled column by column: the left holds 11 and 13, the right
            ' holds 12 and 14. Read row by row, the numbers therefore run 11, 12, 13, 14.
            With .Block
                With .Panel(0.5)
                    .Item(Me, spc.Custom11, ActionBoxStyle.Normal, Active)
                    .Item(Me, spc.Custom13, ActionBoxStyle.Normal, Active)
                End With
                With .Panel(0.5)
                    .Item(Me, spc.Custom12, ActionBoxStyle.Normal, Active)
                    .Item(Me, spc.Custom14, ActionBoxStyle.Normal, Active)
                End With
            End With
            ' There are three panels at 0.33 each, which sum to 0.99. Each column steps by three:
            ' the left holds 15 and 18, the middle 16 and 19, the right 17 and 20.
            With .Block
                With .Panel(0.33)
                    .Item(Me, spc.Custom15, ActionBoxStyle.Normal, Active)
                    .Item(Me, spc.Custom18, ActionBoxStyle.Normal, Active)
                End With
                With .Panel(0.33)
                    .Item(Me, spc.Custom16, ActionBoxStyle.Normal, Active)
                    .Item(Me, spc.Custom19, ActionBoxStyle.Normal, Active)
                End With
                With .Panel(0.33)
                    .Item(Me, spc.Custom17, ActionBoxStyle.Normal, Active)
                    .Item(Me, spc.Custom20, ActionBoxStyle.Normal, Active)
                End With
            End With
        End With

    End Function

End Class
