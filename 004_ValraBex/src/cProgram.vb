' Holds application-wide state and services: it parses command-line switches, builds color
' palettes, allows a single interactive instance through a flag file, and opens the pile and
' database dialogs, dropping its reference when each raises its close event. Settings lookups
' funnel through GetLanguageValue, which tries the Engineer or Operator section, then Language,
' then Program, each resolved by GetSystemValueQ in the custom ini before the system ini.
' Reflection helpers walk an object's fields to fill or save them from ini files or these lookups.
' The constructor must run first, because it creates the folders, applies message and access
' customizations and builds the color tables.
Imports System.Reflection
Public Class cProgram

    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Public ColorTable2() As String

    Public ColorTable As New List(Of cColor)

    'Pile Dialog
    Public WithEvents PileForm As cPileDialog

    Public WithEvents DataBaseForm As cDataBaseDialog

    Public ProgramOneFlag As Boolean
    ''' <summary>
    ''' Read once when the object is built; CBool throws if the stored text is not a Boolean word or
    ''' number.
    ''' </summary>
    Public DebugMode As Boolean = CBool(GetDebugValue("Debug", "False"))

    Public Engineer As Boolean

    'CommandLine Argument
    Public isCommandLine As Boolean
    Public isAutoSave As Boolean
    Public isAutoClose As Boolean
    Public isShowRecipe As Boolean
    Public isShowAnalysis As Boolean
    Public CommandPath As New List(Of String)

    Public Sub New()

        Dim i As Integer
        ' Index 0 is the executable path, so only real arguments are scanned; any argument at all
        ' turns on command-line mode.
        For i = 1 To Environment.GetCommandLineArgs.Count - 1
            Dim Temp As String
            isCommandLine = True
            Temp = Trim(Environment.GetCommandLineArgs(i))
            ' Both sides are upper-cased, so switches match regardless of case; anything that is
            ' not a known switch is kept as a path.
            Select Case Temp.ToUpper
                Case "/AutoSave".ToUpper : isAutoSave = True
                Case "/AutoClose".ToUpper : isAutoClose = True
                Case "/ShowRecipe".ToUpper : isShowRecipe = True
                Case "/ShowAnalysis".ToUpper : isShowAnalysis = True
                Case Else
                    CommandPath.Add(Temp)
            End Select
        Next

        If Environment.GetCommandLineArgs.Count = 2 Then
            ' Here the loop has already added this argument to CommandPath; only an exact,
            ' case-sensitive match with it as the sole argument clears command-line mode and sets
            ' Engineer.
            If Environment.GetCommandLineArgs(1) = "/ZaldefenToEngineerZaldefenTo" Then
                isCommandLine = False
                Engineer = True
            End If
        End If

        CreateDirectory(RecipePath(""), False)
        CreateDirectory(WorkPath(""), False)

        ' Both run before MakeColorTable, so language and access overrides are in place before
        ' anything else reads them.
        CustomMessage("Message", msg)
        CustomAccess("Access", acs)

        MakeColorTable()

        'Program Within One Program
        NewProgramOne()

        Dim Path As String = SystemPath("Company.ico")
        ' The program image is replaced only when the icon file exists; otherwise the existing
        ' bitmap stays.
        If IO.File.Exists(Path) Then img.Program.Bitmap = New Icon(Path).ToBitmap

    End Sub

    Public Sub Dispose()
        If isObject(DataBaseForm) Then DataBaseForm.Form.Close()
        If isObject(PileForm) Then PileForm.Form.Close()
        ' Deletes the flag file only if this instance created it.
        DisposeProgramOne()

    End Sub

    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Sub ShowPile(ByVal Graph As cProfileSPC, ByVal Name As String)

        Dim Pile As New cPile
        Pile.Name = Name

        Dim tx = Graph.DataX
        Dim ty = Graph.DataY
        ' Copies only as many points as the shorter of the two lists, so mismatched X and Y never
        ' pair a value with nothing.
        Dim count = Math.Min(tx.Count, ty.Count)
        Dim i As Integer
        For i = 0 To count - 1
            Pile.DataX.Add(tx(i))
            Pile.DataY.Add(ty(i))
        Next

        ' The dialog is created once and reused; PileForm_FormClosed clears the reference so the
        ' next call builds a fresh one.
        If isNothing(PileForm) Then
            PileForm = New cPileDialog
            PileForm.CSVAppendButton.Visible = False
            PileForm.CSVLoadButton.Visible = False
            prg.PileForm.Show(Nothing)
        End If
        ' A minimized window is restored, while a maximized one stays maximized.
        If PileForm.WindowState <> FormWindowState.Maximized Then
            PileForm.WindowState = FormWindowState.Normal
        End If
        PileForm.Add(Pile, Graph)
        PileForm.Form.Invalidate()

        ' Setting TopMost on and then off brings the window to the front without leaving it pinned
        ' above other windows.
        prg.PileForm.Form.TopMost = True
        prg.PileForm.Form.TopMost = False

    End Sub

    Private Sub PileForm_FormClosed() Handles PileForm.CloseEvent
        PileForm = Nothing
    End Sub

    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Sub ShowToday(ByVal Form As Form)
        Dim Date1 = New Date(Now.Year, Now.Month, Now.Day)
        ' The range runs from 00:00:00 to 23:59:59 of the same day.
        Dim Date2 = Date1.AddDays(1).AddSeconds(-1)

        ShowDataBase(Form, Date1, Date2)

    End Sub

    Sub ShowThisWeek(ByVal Form As Form)
        Dim Date1 = New Date(Now.Year, Now.Month, Now.Day)
        ' DayOfWeek counts Sunday as 0, so the week starts on Sunday; on a Wednesday this steps
        ' back 3 days.
        Date1 = Date1.AddDays(-Date1.DayOfWeek)

        Dim Date2 = Date1.AddDays(7).AddSeconds(-1)

        ShowDataBase(Form, Date1, Date2)

    End Sub

    Sub ShowThisMonth(ByVal Form As Form)
        Dim Date1 = New Date(Now.Year, Now.Month, 1)
        Dim Date2 = Date1.AddMonths(1).AddSeconds(-1)

        ShowDataBase(Form, Date1, Date2)

    End Sub

    Sub ShowYesterday(ByVal Form As Form)
        Dim Date1 = New Date(Now.Year, Now.Month, Now.Day)
        Date1 = Date1.AddDays(-1)
        Dim Date2 = Date1.AddDays(1).AddSeconds(-1)

        ShowDataBase(Form, Date1, Date2)

    End Sub

    Sub ShowLastWeek(ByVal Form As Form)
        Dim Date1 = New Date(Now.Year, Now.Month, Now.Day)
        ' Goes to this week's Sunday and then 7 days further back; a Wednesday steps back 10 days.
        Date1 = Date1.AddDays(-Date1.DayOfWeek - 7)
        Dim Date2 = Date1.AddDays(7).AddSeconds(-1)

        ShowDataBase(Form, Date1, Date2)

    End Sub

    Sub ShowLastMonth(ByVal Form As Form)
        Dim Date1 = New Date(Now.Year, Now.Month, 1)
        Date1 = Date1.AddMonths(-1)
        ' From the first of last month to one second before the first of this month.
        Dim Date2 = Date1.AddMonths(1).AddSeconds(-1)

        ShowDataBase(Form, Date1, Date2)

    End Sub

    Sub ShowAllDay(ByVal Form As Form)
        ' A fixed wide range stands for all records, and the True flag is passed on as
        ' SqueezeFlag.
        ShowDataBase(Form, New Date(2000, 1, 1), New Date(3000, 1, 1), True)

    End Sub

    Sub ShowDataBase(ByVal Form As Form, ByVal Date1 As Date, ByVal Date2 As Date, Optional ByVal Flag As Boolean = False)

        ' Any open database dialog is closed and replaced, so only one exists at a time.
        If isObject(DataBaseForm) Then DataBaseForm.Form.Close()
        DataBaseForm = New cDataBaseDialog
        DataBaseForm.SqueezeFlag = Flag
        DataBaseForm.DateTime1 = Date1
        DataBaseForm.DateTime2 = Date2
        ' The constructor loaded the list before the dates were set; it is read again for them.
        DataBaseForm.Reload()
        DataBaseForm.Show(Form)

    End Sub

    Public Event DataLoadEvent(ByVal Path As String)

    Private Sub DataBaseForm_DataLoad(ByVal Path As String) Handles DataBaseForm.DataLoad2
        ' Passes the path chosen in the database dialog on to this object's own subscribers.
        RaiseEvent DataLoadEvent(Path)

    End Sub

    Private Sub DataBaseForm_FormClosed() Handles DataBaseForm.CloseEvent
        DataBaseForm = Nothing
    End Sub

    Public Sub UpdateDatabase()

        ' Does nothing when no database dialog is open; otherwise it reloads the dialog's current
        ' range.
        If isObject(DataBaseForm) Then
            DataBaseForm.LoadData(DataBaseForm.DateTime1, DataBaseForm.DateTime2)
            DataBaseForm.Squeeze()
        End If

    End Sub

    '------------------------------------------------------------------------------------------------Color2Color
    Sub MakeColorTable()

        Dim List As New List(Of String)
        ' Up to 101 keys, Color000 to Color100, are read; empty values are skipped, so gaps in the
        ' numbering are allowed.
        For i = 0 To 100
            Dim Temp = GetSystemValue("ColorTable.Color" & Format(i, "000"), "")
            If Temp <> "" Then List.Add(Temp)
        Next

        If List.Count = 0 Then
            List.Add("0,0,0")
            List.Add("0,0,255")
            List.Add("0,255,0")
            List.Add("0,255,255")
            List.Add("255,0,0")
            List.Add("255,0,255")
        End If

        ' Three passes over the same list give three blocks: the original colors, a light shade
        ' and a dark shade. For "0,0,255" the light pass gives "128,128,255" and the dark pass
        ' gives "0,0,128"; any part that is not exactly 255 counts as 0.
        For i = 0 To 2
            For Each Text As String In List
                Dim Temp = Split(Text, ",")
                Select Case i
                    Case 1
                        Temp(0) = iif(CDbl(Temp(0)) = 255, 255, 128)
                        Temp(1) = iif(CDbl(Temp(1)) = 255, 255, 128)
                        Temp(2) = iif(CDbl(Temp(2)) = 255, 255, 128)
                    Case 2
                        Temp(0) = iif(CDbl(Temp(0)) = 255, 128, 0)
                        Temp(1) = iif(CDbl(Temp(1)) = 255, 128, 0)
                        Temp(2) = iif(CDbl(Temp(2)) = 255, 128, 0)
                End Select
                ColorTable.Add(New cColor(CSV({Temp(0), Temp(1), Temp(2)})))
            Next
        Next

        ' After the clear the list is always empty, so this fixed table of six colors, each listed
        ' three times, is always used for ColorTable2.
        List.Clear()
        If List.Count = 0 Then
            List.Add("255,0,0")
            List.Add("255,0,0")
            List.Add("255,0,0")

            List.Add("0,255,255")
            List.Add("0,255,255")
            List.Add("0,255,255")

            List.Add("0,0,255")
            List.Add("0,0,255")
            List.Add("0,0,255")

            List.Add("0,255,0")
            List.Add("0,255,0")
            List.Add("0,255,0")

            List.Add("255,0,255")
            List.Add("255,0,255")
            List.Add("255,0,255")

            List.Add("255,255,0")
            List.Add("255,255,0")
            List.Add("255,255,0")

        End If

        ColorTable2 = ListToString(List)

    End Sub

    Function GetColorTable2(ByVal No As Integer) As String
        ' The index wraps around the table; with the 18 entries, No = 20 gives index 2, which is
        ' "255,0,0".
        Return prg.ColorTable2(No Mod prg.ColorTable2.Count)
    End Function

    Function GetColor(ByVal no) As cColor
        ' With the six default colors the table holds 18 entries, so no = 19 wraps to index 1,
        ' which is "0,0,255".
        Return ColorTable(no Mod ColorTable.Count)
    End Function

    '------------------------------------------------------------------------------------------------ProgramOne
    Public Sub NewProgramOne()
        Dim Processes() As Process
        ' When no other process runs under this executable's name, any flag file left behind by an
        ' earlier run is removed.
        Processes = Process.GetProcessesByName(IO.Path.GetFileNameWithoutExtension(Application.ExecutablePath))
        If Processes.Count <= 1 Then
            IO.File.Delete(WorkPath("ProgramOne.Flag"))
        End If

    End Sub

    Public Function ProgramOne() As Boolean

        'CommandLine Argument exist
        If Environment.GetCommandLineArgs.Count <> 1 Then Return True

        ' An existing flag file means another interactive instance is running, so False is
        ' returned.
        If IO.File.Exists(WorkPath("ProgramOne.Flag")) Then
            Return False
        Else
            ' Records that this instance owns the flag, so DisposeProgramOne deletes only a flag
            ' it created.
            ProgramOneFlag = True
            My.Computer.FileSystem.WriteAllText(WorkPath("ProgramOne.Flag"), "", False)
            Return True
        End If

    End Function

    Public Sub DisposeProgramOne()

        If ProgramOneFlag Then IO.File.Delete(WorkPath("ProgramOne.Flag"))

    End Sub

    '------------------------------------------------------------------------------------------------
    Public Sub CustomMessage(ByVal Name As String, ByVal Message As Object)

        Dim Type As Type = Message.GetType
        ' Only fields declared on the message type itself are visited; each one's current text
        ' acts as the default for the key "Name.FieldName".
        Dim Infos = Type.GetFields(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.DeclaredOnly)
        For Each Info As Reflection.FieldInfo In Infos
            Dim Field = Type.GetField(Info.Name, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance)
            Dim Temp As String = Field.GetValue(msg)
            Dim Text As String = GetLanguage(Name & "." & Info.Name, Temp)
            ' The field is written only when the lookup returned different text.
            If Temp <> Text Then Field.SetValue(msg, Text)
        Next

    End Sub

    Public Sub LoadOption(ByVal Path As String, ByVal Data As Object)

        Dim Type As Type = Data.GetType
        Dim Fields = Type.GetFields()
        For Each Field As Reflection.FieldInfo In Fields
            Dim Temp = Type.GetField(Field.Name)
            ' Every public field is set to a Boolean from the Option section of the given file; a
            ' missing key gives False.
            Temp.SetValue(Data, CBool(GetIniFileValue(Field.Name, "Option", Path, "False")))
        Next

    End Sub

    Public Sub LoadGroup(ByVal Path As String, ByVal Key As String, ByVal Data As Object)

        Dim Type As Type = Data.GetType
        Dim Fields = Type.GetFields()
        For Each Field As Reflection.FieldInfo In Fields
            Dim Temp = Type.GetField(Field.Name)
            Dim Value = Temp.GetValue(Data)
            ' The "!+!" marker tells a missing key apart from a stored empty value, so missing
            ' keys leave the field unchanged.
            Dim Text = GetIniFileValue(Field.Name, Key, Path, "!+!")
            If Text <> "!+!" Then
                ' The conversion follows the type of the field's current value. A field holding
                ' Nothing, or of a type not listed, matches no case and gets back the value it
                ' already had.
                Select Case VarType(Value)
                    Case VariantType.Boolean : Value = CBool(Text)
                    Case VariantType.Date : Value = CDate(Text)
                    Case VariantType.Integer : Value = CInt(Text)
                    Case VariantType.Double : Value = CDbl(Text)
                    Case VariantType.String : Value = Text
                End Select
                Temp.SetValue(Data, Value)
            End If

        Next

    End Sub

    Public Sub SaveGroup(ByVal Path As String, ByVal Key As String, ByVal Data As Object)

        Dim Type As Type = Data.GetType
        Dim Fields = Type.GetFields()
        For Each Field As Reflection.FieldInfo In Fields
            Dim Temp = Type.GetField(Field.Name)
            ' Every public field is written under the section Key, one entry per field name.
            SetIniFileValue(Field.Name, Key, Path, Temp.GetValue(Data))
        Next

    End Sub

    Public Sub SaveAccess(ByVal Name As String, ByVal Data As Object)

        Dim Type As Type = Data.GetType
        Dim Fields = Type.GetFields()
        For Each Field As Reflection.FieldInfo In Fields
            Dim Temp = Type.GetField(Field.Name)
            Dim Value = Temp.GetValue(Data)
            Dim Access As cAccess = TryCast(Value, cAccess)
            If isObject(Access) Then
                ' Only access entries marked Work have their current value stored, keyed by the
                ' group name and the field name.
                If Access.Work Then SetWorkValue(Name, Field.Name, Access.Value)
            End If
            Dim Action As cAction = TryCast(Value, cAction)
            If isObject(Action) Then
            End If
        Next
    End Sub

    Public Sub CustomAccess(ByVal Name As String, ByVal Data As Object)

        Dim Type As Type = Data.GetType
        Dim Fields = Type.GetFields()
        For Each Field As Reflection.FieldInfo In Fields
            Dim Temp = Type.GetField(Field.Name)
            Dim Value = Temp.GetValue(Data)
            Dim Access As cAccess = TryCast(Value, cAccess)
            If isObject(Access) Then
                ' Language overrides are applied first; for Work entries, a saved work value then
                ' replaces the configured value.
                GetCustom(Access, Name & "." & Field.Name)
                If Access.Work Then Access.Value = GetWorkValue(Name, Field.Name, Access.Value)
            End If
            Dim Action As cAction = TryCast(Value, cAction)
            ' Actions get the same overrides through the access object they hold.
            If isObject(Action) Then GetCustom(Action.Access, Name & "." & Field.Name)
        Next

    End Sub

    Sub GetCustom(ByVal Access As cAccess, ByVal Name As String, Optional ByVal Template As Boolean = True)

        ' Title goes through GetLanguage, so a missing title can be recorded in the template;
        ' Table and Visible are plain lookups.
        Access.Title = GetLanguage(Name, Access.Title, Template)
        Access.Table = GetLanguageValue(Name & ".Table", Access.Table)
        Access.Visible = CBool(GetLanguageValue(Name & ".Visible", Access.Visible))

        ' A Boolean value is converted back with CBool to keep its type; any other value comes
        ' back as the lookup's String.
        Select Case VarType(Access.Value)
            Case VariantType.Boolean
                Access.Value = CBool(GetLanguageValue(Name & ".Value", Access.Value))
            Case Else
                Access.Value = GetLanguageValue(Name & ".Value", Access.Value)
        End Select

    End Sub

    '------------------------------------------------------------------------------------------------
    Public Sub CustomAction(ByVal Name As String, ByVal Data As Object, ByVal Type As Type)

        Dim Fields = Type.GetFields(Reflection.BindingFlags.Static Or Reflection.BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
        For Each Field In Fields
            Select Case Field.FieldType.Name
                Case "cAction"
                    ' The key drops the field name's first character: a field named "_Open" under
                    ' "Main" is looked up as "Main.Open".
                    If Field.Name <> "" Then
                        Dim Temp As String = Field.Name
                        Dim Name2 As String = Name & "." & Temp.Substring(1)
                        Dim Temp2 = Type.GetField(Field.Name, Reflection.BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
                        Dim Action As cAction = Temp2.GetValue(Data)
                        If isObject(Action) Then
                            Action.Access.Title = GetLanguage(Name2, Action.Access.Title)
                            Action.Access.Visible = GetLanguageValue(Name2 & ".Visible", Action.Access.Visible)
                        End If

                    End If
            End Select
        Next

    End Sub

    Function GetLanguage(ByVal Name As String, ByVal Value As String, Optional ByVal Template As Boolean = True) As String
        Dim Text = GetLanguageValue(Name, Value)
        ' The value is recorded under "Template.Name" only when the lookup returned the default, a
        ' Template.ini file exists in the work folder and Template is True; an override equal to
        ' the default is recorded too.
        If Text = Value And IO.File.Exists(WorkPath("Template.ini")) And Template Then SetSystemValue("Template." & Name, Value, True)
        Return Text

    End Function

    Function GetLanguageActive(ByVal Name As String) As Boolean
        ' Missing keys give "True", which converts to True on return.
        Return GetLanguageValue(Name & ".Active", "True")
    End Function

    Function GetLanguageVisible(ByVal Name As String) As Boolean
        Return GetLanguageValue(Name & ".Visible", "True")
    End Function

    Function GetLanguageValue(ByVal Name As String, ByVal Value As String) As String
        Dim No As String = "!-!"
        Dim Text As String

        ' The role section comes first, so Engineer or Operator entries win over Language, which
        ' wins over Program; "!-!" marks a missing key.
        Text = GetSystemValueQ(iif(Engineer, "Engineer", "Operator") & "." & Name, No)
        If Text <> No Then Return Text

        Text = GetSystemValueQ("Language." & Name, No)
        If Text <> No Then Return Text

        Text = GetSystemValueQ("Program." & Name, No)
        If Text <> No Then Return Text

        Return Value

    End Function

    Function GetSystemValueQ(ByVal Name As String, Optional ByVal Value As String = "") As String
        Dim Text() As String = Split(Name, ".")
        Dim Key, File As String
        File = "System"
        Key = "System"

        ' Two parts give Key.Name in System.ini; three give File.Key.Name; four or five keep the
        ' remaining parts joined as the name, so "Operator.Main.Open.Visible" reads name
        ' "Open.Visible" from key Main of Operator.ini. Any other count matches no case, so the
        ' whole text is the name under key System in System.ini.
        Select Case Text.Count - 2
            Case 0
                Key = Text(0)
                Name = Text(1)
            Case 1
                File = Text(0)
                Key = Text(1)
                Name = Text(2)
            Case 2
                File = Text(0)
                Key = Text(1)
                Name = Text(2) & "." & Text(3)
            Case 3
                File = Text(0)
                Key = Text(1)
                Name = Text(2) & "." & Text(3) & "." & Text(4)
        End Select

        Dim _No = "!-!"

        Dim _Value As String
        ' The custom folder's file is checked before the system folder's, so a custom entry hides
        ' the system one.
        _Value = GetIniFileValue(Name, Key, CustomPath(File & ".ini"), _No)

        If _Value <> _No Then Return _Value

        _Value = GetIniFileValue(Name, Key, SystemPath(File & ".ini"), _No)

        If _Value <> _No Then Return _Value

        Return Value

    End Function

    '------------------------------------------------------------------------------------------------
    Public Event CheckSingleDialog(ByRef Flag As Boolean, ByVal Type As Type, ByVal TopOrder As Boolean)

    Sub ShowDialog(ByVal Type As Type, Optional ByVal [Single] As Boolean = True, Optional ByVal TopOrder As Boolean = True)

        Dim Flag As Boolean
        ' Handlers can set Flag to report that the dialog is already handled; holding the control
        ' key skips the check, so a new dialog is created.
        If Not isControlKey() Then RaiseEvent CheckSingleDialog(Flag, Type, TopOrder)

        If Not Flag Then
            Dim Dialog As cData = NewObject(Type, "")
            ' The dialog shown is the object WorkLoad returns, not the one NewObject created.
            Dialog = Dialog.WorkLoad()
            Dialog.Show(Nothing)
        End If

    End Sub

End Class
