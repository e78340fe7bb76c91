' Defines a top-level frame control that holds its data object, a name and an access record built
' from its title. It also offers message boxes captioned with the form's text. When its close loop
' runs, the frame finds each cAction field on its concrete class by reflection. It applies the
' language settings keyed by the field's name to that action's access record and saves any action
' value as a system setting under the frame's name.
Imports System
Imports System.Reflection
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.VisualBasic
Imports System.IO
Imports System.Diagnostics.Debug
Imports Ralvinor

Public Class cFrame
    Inherits cControl
    Public ProfileFlag As Boolean
    Public LineSize As Integer = 20

    Public ToolMenu As New List(Of cAction)
    Public WithEvents FrameData As cData

    Public Name As String

    Public Access As cAccess
    Public Flush As Boolean
    Public SizeX As Integer, SizeY As Integer


    ''' <summary>
    ''' An omitted size counts as 0 and an omitted Flush as False, and the frame is a vertical panel
    ''' in block mode.
    ''' </summary>
    Public Sub New(Data As cData, Name As String, Title As String, Optional SizeX As Integer = Nothing, Optional SizeY As Integer = Nothing, Optional Flush As Boolean = Nothing)
        MyBase.New()
        FrameData = Data
        Me.Name = Name
        Access = New cAccess(Title, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, True, True)
        isPanelY = True
        Mode = ControlMode.Block
        Me.SizeX = SizeX
        Me.SizeY = SizeY
        Me.Flush = Flush

    End Sub

    Public Function MsgBox(Text As String) As MsgBoxResult
        Return Microsoft.VisualBasic.MsgBox(Text, MsgBoxStyle.OkOnly, ControlForm().Text)
    End Function

    Public Function YesNoBox(Text As String) As Boolean
        Return Microsoft.VisualBasic.MsgBox(Text, MsgBoxStyle.YesNo, ControlForm().Text) = MsgBoxResult.Yes
    End Function

    ''' <summary>
    ''' Yes, No and Cancel map to True, False and Null of Boolean3.
    ''' </summary>
    Public Function YesNoBoxCancel(Text As String) As Boolean3
        Select Case Microsoft.VisualBasic.MsgBox(Text, MsgBoxStyle.YesNoCancel, ControlForm().Text)

            Case MsgBoxResult.Yes
                Return Boolean3.True
            Case MsgBoxResult.No
                Return Boolean3.False

            Case MsgBoxResult.Cancel
                Return Boolean3.Null

        End Select

    End Function

    Public Overrides Sub StartLoop()
        MyBase.StartLoop()
    End Sub

    Public Overrides Sub CloseLoop()

        MyBase.CloseLoop()

        Dim t As Type, Field As FieldInfo, Fields As FieldInfo(), Action As cAction

        t = Me.GetType()
        ' Fields of the runtime type are read, so cAction fields declared on a subclass are found,
        ' and the type is matched by its name alone.
        Fields = t.GetFields(BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Static Or BindingFlags.Instance)

        For Each Field In Fields
            Select Case Field.FieldType.Name
                Case "cAction"

                    If Field.Name <> "" Then
                        Dim Path As String = Me.Name + "." + Field.Name.Substring(1)
                        Dim Fi As FieldInfo = t.GetField(Field.Name, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance)

                        Action = Fi.GetValue(Me)

                        Dim Key As String
                        If isObject(Action) Then
                            ' The key is the field name without its first character. For example,
                            ' a field _Save on the frame Main is stored as Frame.Main.Save.
                            Key = Field.Name.Substring(1)
                            GetCustom(Action.Access, Key)
                            ' Actions without a value still get their language settings but are
                            ' not saved.
                            If isObject(Action.Value) Then
                                SetSystemValue("Frame." + Me.Name + "." + Key, CType(Action.Value, String))
                            End If
                        End If

                    End If

            End Select

        Next

    End Sub


    ''' <summary>
    ''' Each property is read from a language entry, passing the property's current value along. The
    ''' title uses Name itself, and the other properties use Name.Table, Name.Visible and
    ''' Name.Value.
    ''' </summary>
    Public Sub GetCustom(Access As cAccess, Name As String, Optional Template As Boolean = True)
        Access.Title = prg.GetLanguage(Name, Access.Title, Template)
        Access.Table = prg.GetLanguageValue(Name + ".Table", Access.Table)
        Access.Visible = CBool(prg.GetLanguageValue(Name + ".Visible", Access.Visible))
        ' A Boolean value is converted back with CBool so it keeps its type, while any other value
        ' is stored as returned.
        Select Case VarType(Access.Value)
            Case VariantType.Boolean
                Access.Value = CBool(prg.GetLanguageValue(Name + ".Value", Access.Value))
            Case Else
                Access.Value = prg.GetLanguageValue(Name + ".Value", Access.Value)
        End Select
    End Sub

    Public Overrides Sub ProfileLoop()
        MyBase.ProfileLoop()
        ' Notice runs only for frames that have ProfileFlag set.
        If ProfileFlag Then Notice(Me)
    End Sub

    Public Sub Print(Paper As cPaper, Optional ByVal X1 As Double = 0.0, Optional ByVal X2 As Double = 1.0)
        ' Only a frame box is drawn, on the canvas taken from the paper at (1, 0).
        Dim Canvas As cCanvas = Paper.GetCanvas(1, 0)
        Canvas.FrameBox()

    End Sub

End Class
