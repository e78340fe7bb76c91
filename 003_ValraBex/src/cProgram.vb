''' <summary>
''' Holds the program object in the module-level Program field, which the constructor fills, and
''' runs startup, shutdown and settings lookup around it. Startup creates the recipe and work
''' folders, reads ProgramMode and may raise it to Maintenance. It then rebuilds the message and
''' access objects from layered ini overrides, loads the color table and clears a stale
''' single-instance flag file. Texts come through GetLanguageValue, which tries the mode-prefixed
''' key, then Language, then Program; GetSystemValueQ resolves each against the custom ini before
''' the system ini. Dispose closes the open forms and the camera process and deletes the flag file
''' only if this instance created it.
''' </summary>
Public Module mProgram
    Public WithEvents Program As cProgram
End Module
   
Public Class cProgram
    Inherits cCore
    Implements IDisposable

    '------------------------------------------------------
    '処理でシングルにしたいときは呼び出す
    '------------------------------------------------------
    Public Event CheckSingleDialog(ByRef Form As System.Windows.Forms.Form, ByVal Type As Type, ByVal TopOrder As Boolean)
    ''' <summary>
    ''' Unless Control is held, CheckSingleDialog handlers may hand back an existing form through
    ''' the ByRef argument. When none sets it, a new instance of Type is built with NewObject and
    ''' shown, so holding Control always opens a fresh form.
    ''' </summary>
    Public Function ShowDialog(ByVal Type As Type, Optional ByVal [Single] As Boolean = True, Optional ByVal TopOrder As Boolean = True) As Form
        Dim Form As Form = Nothing

        If Not isControlKey() Then
            RaiseEvent CheckSingleDialog(Form, Type, TopOrder)
        End If

        If IsNothing(Form) Then
            Form = NewObject(Type, "")
            Form.Show()
        End If
        Return Form
    End Function

    ''' <summary>
    ''' Builds a cMaster for the form, links it back to this program and calls SetOKButton before
    ''' returning it.
    ''' </summary>
    Public Function NewMaster(ByVal Form As Form, Optional ByVal Type As Type = Nothing) As cMaster
        Dim Master As New cMaster(Form, Type)
        Master.Program = Me
        Master.SetOKButton()
        Return Master
    End Function

    '------------------------------------------------------
    '複数作成するフォーム
    '------------------------------------------------------

    Public WithEvents PileForm As PileForm
    ''' <summary>
    ''' DataBaseForm is rebuilt on every ShowDataBase, while PileForm is reused until it is closed.
    ''' The FormClosed handlers set both back to Nothing.
    ''' </summary>
    Public WithEvents DataBaseForm As DataBaseForm

    '-------------------------------------------------------
    'プログラムのモード情報
    '-------------------------------------------------------
    Public ProgramMode As ProgramMode

    '-------------------------------------------------------
    'プログラムのカラーテーブル
    '-------------------------------------------------------
    Public ColorTable() As String

    '-------------------------------------------------------
    'カメラプロセス
    '-------------------------------------------------------
    Public CameraProcess As cProcess

    ''' <summary>
    ''' The module field is set first so that anything reached through mProgram.Program during the
    ''' rest of the constructor sees this instance.
    ''' </summary>
    Public Sub New()
        mProgram.Program = Me
        CreateDirectory(RecipePath(""), False)
        CreateDirectory(WorkPath(""), False)

        ' The default is Operator's numeric value as text. Enum.Parse accepts either a number or a
        ' member name, and throws on a name it does not know.
        Dim value As String = GetSystemValue("ProgramMode", CInt(ProgramMode.Operator))
        ProgramMode = System.Enum.Parse(Me.ProgramMode.GetType(), value)

        'コントロールキーが押された状態であれば、メンテナンスモードに入る
        If isControlKey() Then
            ' Maintenance needs Control held at startup and a passing password check. If no
            ' MaintenancePassword is stored, InputPassword passes without asking.
            If InputPassword(msg.inpMaintenancePassword, "MaintenancePassword") Then
                ProgramMode = Global.ValraBex.ProgramMode.Maintenance
            End If

        End If

        ' This must follow the mode decision, because GetLanguageValue uses ProgramMode as the
        ' first key prefix and the loaded overrides must belong to the final mode.
        BasicCustom()
        MakeColorTable()
        ' Deletes the flag file only when no other process with this executable name is running.
        NewProgramOne()

    End Sub

    Public Overridable Sub Dispose() Implements System.IDisposable.Dispose

        If IsObject(DataBaseForm) Then
            DataBaseForm.Close()
        End If

        If IsObject(PileForm) Then
            PileForm.Close()
        End If

        If IsObject(CameraProcess) Then
            CameraProcess.Dispose()
        End If

        DisposeProgramOne()
    End Sub

    Public Sub BasicCustom()
        ' New objects are built on each call, so after a mode change no override from the previous
        ' mode survives before the new ones are applied.
        msg = New cMessageBAS()
        acs = New cAccessBAS()
        CustomMessage("Message", msg)
        CustomAccess("Access", acs)
    End Sub

    ''' <summary>
    ''' メッセージを再設定する
    ''' </summary>
    Public Sub CustomMessage(ByVal Name As String, ByVal Message As Object)
        'messageの該当するフィールドを取得
        Dim t As Type = Message.GetType()
        ' Takes the fields declared directly on the message type, public or not.
        Dim fs() = t.GetFields(Reflection.BindingFlags.DeclaredOnly _
                                Or Reflection.BindingFlags.Instance _
                                Or Reflection.BindingFlags.Static _
                                Or Reflection.BindingFlags.Public _
                                Or Reflection.BindingFlags.NonPublic)

        For Each f In fs
            Dim ef As Reflection.FieldInfo = t.GetField(f.Name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic)
            ' The current string is read from the global msg object, looked up under Name.field
            ' and written back only when the result differs. For example, Name "Message" and field
            ' errPassword give Message.errPassword, which in Operator mode is first sought in
            ' Operator.ini, section Message, entry errPassword.
            Dim a As String = ef.GetValue(msg)
            Dim ans As String = GetLanguage(Name + "." + f.Name, a)
            If a <> ans Then
                ef.SetValue(msg, ans)
            End If
        Next
    End Sub

    ''' <summary>
    ''' アクセスを再設定する
    ''' </summary>
    Public Sub CustomAccess(ByVal Name As String, ByVal Data As Object)
        Dim t As Type = Data.GetType()
        ' GetFields with no arguments returns only public fields.
        Dim fs() As System.Reflection.FieldInfo = t.GetFields()
        'acsの該当するフィールドを取得


        For Each f In fs
            Dim fe As Reflection.FieldInfo = t.GetField(f.Name)
            Dim a = fe.GetValue(Data)

            'cAccess
            Dim acs1 As ValraBex.cAccess = TryCast(a, ValraBex.cAccess)
            ' A field holding a cAccess is customized directly, and a field holding a cAction has
            ' its Access customized, both under Name.field. Fields of other types are left alone.
            If IsObject(acs1) Then
                GetCustom(acs1, Name + "." + f.Name)
            End If

            'cAction
            Dim acs2 As ValraBex.cAction = TryCast(a, ValraBex.cAction)
            If IsObject(acs2) Then
                GetCustom(acs2.Access, Name + "." + f.Name)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Accessの再設定
    ''' </summary>
    ''' <param name="Access"></param>
    ''' <param name="Name"></param>
    ''' <param name="Template"></param>
    ''' <remarks></remarks>
    Public Sub GetCustom(ByVal Access As ValraBex.cAccess, ByVal Name As String, Optional ByVal Template As Boolean = True)
        ' Title goes through GetLanguage, so with Template set a missing override is recorded.
        ' Table, Visible and Value use plain lookups with the current value as the default.
        Access.Title = GetLanguage(Name, Access.Title, Template)
        Access.Table = GetLanguageValue(Name + ".Table", Access.Table)
        ' Visible round-trips through text, and an override that CBool cannot read throws
        ' InvalidCastException.
        Access.Visible = CBool(GetLanguageValue(Name + ".Visible", CStr(Access.Visible)))

        ' A Boolean value is parsed back to Boolean so its type is kept. Any other value receives
        ' the looked-up string.
        Select Case VarType(Access.Value)
            Case VariantType.Boolean
                Access.Value = CBool(GetLanguageValue(Name + ".Value", CStr(Access.Value)))
            Case Else
                Access.Value = GetLanguageValue(Name + ".Value", CStr(Access.Value))
        End Select
    End Sub

    Public Sub CustomAction(ByVal Name As String, ByVal Data As Object, ByVal Type As System.Type)

        ' Unlike CustomAccess, this reads the fields of the Type passed in, public or not, and
        ' takes their values from Data.
        Dim fs = Type.GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Static Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic)

        For Each f In fs

            Select Case f.FieldType.Name
                Case "cAction"
                    If Not f.Name = "" Then
                        ' The first character of the field name is dropped to form the key. A
                        ' field named xOK with Name "Main" uses Main.OK and Main.OK.Visible. Only
                        ' Title and Visible are overridden here.
                        Dim Name2 As String = Name + "." + f.Name.Substring(1)

                        Dim ef As Reflection.FieldInfo = Type.GetField(f.Name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic)
                        Dim Action As cAction = ef.GetValue(Data)

                        If IsObject(Action) Then
                            Action.Access.Title = GetLanguage(Name2, Action.Access.Title)
                            Action.Access.Visible = CBool(GetLanguageValue(Name2 + ".Visible", CStr(Action.Access.Visible)))
                        End If
                    End If

            End Select
        Next
    End Sub

    Public Function ChangeEngineerMode() As Boolean
        ' On success the mode switches and BasicCustom rebuilds msg and acs, so the Engineer
        ' overrides take effect. A failed or cancelled entry falls through and returns False, the
        ' Boolean default.
        If InputPassword(msg.inpEngineerPassword, "EngineerPassword") Then
            ProgramMode = ValraBex.ProgramMode.Engineer
            BasicCustom()
            Return True
        Else

        End If
    End Function

    Public Function ChangeOperatorMode() As Boolean
        ' Same pattern as ChangeEngineerMode, but for Operator mode and the Operator password.
        If InputPassword(msg.inpOperatorPassword, "OperatorPassword") Then
            ProgramMode = ValraBex.ProgramMode.Operator
            BasicCustom()
            Return True
        Else

        End If
    End Function


    Public Function InputPassword(ByVal Title As String, ByVal Password As String) As Boolean
        ' Password holds the settings key on entry and is then replaced by the stored password. An
        ' empty stored password skips the loop, so the method returns True without prompting.
        Password = GetSystemValue(Password, "")
        While Password <> ""
            Dim Ans As String = InputBox2("", Title, Nothing)
            ' A wrong entry shows errPassword and prompts again. The loop ends only on a match
            ' (True) or when IsObject rejects the answer (False).
            If IsObject(Ans) Then
                If Ans <> Password Then
                    MsgBox(msg.errPassword, MsgBoxStyle.OkOnly, "Message")
                Else
                    Return True
                End If
            Else
                Return False
            End If
        End While
        Return True
    End Function

    Public Function GetLanguage(ByVal Name As String, ByVal Value As String, Optional ByVal Template As Boolean = True) As String
        Dim Result As String = GetLanguageValue(Name, Value)

        ' When the result equals the default and Template.ini exists in the work folder, the
        ' default is saved under Template.Name. Running with that file present therefore collects
        ' the looked-up keys that have no differing override.
        If Result = Value And IO.File.Exists(WorkPath("Template.ini")) And Template Then
            SetSystemValue("Template." + Name, Value, True)
        End If
        Return Result
    End Function

    Public Function GetLanguageActive(ByVal Name As String) As Boolean
        ' A missing setting defaults to "True", so an item is active and visible unless an
        ' override says otherwise.
        Return CBool(GetLanguageValue(Name + ".Active", "True"))
    End Function


    Public Function GetLanguageVisible(ByVal Name As String) As Boolean
        Return CBool(GetLanguageValue(Name + ".Visible", "True"))
    End Function

    Public Function GetLanguageValue(ByVal Name As String, ByVal Value As String) As String
        ' "!-!" marks "not found", so an override that is an empty string still counts as found.
        Dim def As String = "!-!"
        'ユーザー→言語→プログラム→デフォルト初期値の優先順位調べる
        Dim ans As String = GetSystemValueQ(ProgramMode.ToString() + "." + Name, def)
        If ans <> def Then
            Return ans
        End If
        ans = GetSystemValueQ("Language." + Name, def)
        If ans <> def Then
            Return ans
        End If
        ans = GetSystemValueQ("Program." + Name, def)
        If ans <> def Then
            Return ans
        End If
        Return Value
    End Function

    Public Function GetSystemValueQ(ByVal Name As String, Optional ByVal Value As String = "") As String
        Dim Section As String
        ' Two parts give System.ini with a section and an entry. Three parts give file, section
        ' and entry. Four or five parts join the tail with dots as the entry, so
        ' Operator.Message.Start.Visible reads entry Start.Visible in section Message of
        ' Operator.ini. Any other count leaves file and section as System and Name whole.
        Dim ss As String() = Split(Name, ".")

        Dim File As String = "System"
        Section = "System"
        Select Case ss.Count - 2
            Case 0
                Section = ss(0)
                Name = ss(1)
            Case 1
                File = ss(0)
                Section = ss(1)
                Name = ss(2)
            Case 2
                File = ss(0)
                Section = ss(1)
                Name = ss(2) + "." + ss(3)
            Case 3
                File = ss(0)
                Section = ss(1)
                Name = ss(2) + "." + ss(3) + "." + ss(4)
        End Select

        Dim Def As String = "!-!"
        ' The custom folder's ini wins over the system folder's ini of the same name. The sentinel
        ' separates an absent entry from an empty one.
        Dim Ans As String = GetIniFileValue(Name, Section, CustomPath(File + ".ini"), Def)
        'カスタムになければ（！が返ってくれば）デフォルトの方を調べる
        If Ans <> Def Then
            Return Ans
        End If

        Ans = GetIniFileValue(Name, Section, SystemPath(File + ".ini"), Def)
        If Ans <> Def Then
            Return Ans
        End If
        Return Value
    End Function


#Region "外部プロセス関連"

#End Region

#Region "リソース(pile)シュリンク"

    Public Sub ShowPile(ByVal Graph As cProfile, ByVal Name As String)
        Dim Pile As New cPile()

        'もとをセーブする

        Pile.Name = Graph.DataName

        Dim x As List(Of Double) = Graph.DataX
        Dim y As List(Of Double) = Graph.DataY
        ' Only as many points as the shorter list holds are copied, so Pile ends up with X and Y
        ' of equal length.
        Dim c As Integer = Math.Min(x.Count, y.Count)
        For n As Integer = 0 To c - 1
            Pile.DataX.Add(x(n))
            Pile.DataY.Add(y(n))
        Next

        ' An open pile window is reused, so piles accumulate in it. A new one is built only after
        ' the old one has been closed.
        If IsNothing(Me.PileForm) Then
            Me.PileForm = New PileForm()
        End If

        Me.PileForm.Add(Pile, Graph)
        mProgram.Program.PileForm.Show()
        ' Turning TopMost on and back off brings the window to the front without keeping it above
        ' other windows.
        mProgram.Program.PileForm.TopMost = True
        mProgram.Program.PileForm.TopMost = False
    End Sub

    Private Sub PileForm_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles PileForm.FormClosed
        ' Clearing the reference makes the next ShowPile build a new form, since a closed form
        ' cannot be shown again.
        Me.PileForm = Nothing
    End Sub

    Public Sub ShowToday(ByVal Form As System.Windows.Forms.Form)
        ' Each range runs from midnight at its start to one second before the next period begins,
        ' here 00:00:00 to 23:59:59 today.
        Dim d As New Date(Now.Year, Now.Month, Now.Day)
        Dim d2 As Date = d.AddDays(1).AddSeconds(-1)
        ShowDataBase(Form, d, d2)
    End Sub
    Public Sub ShowThisWeek(ByVal Form As System.Windows.Forms.Form)
        Dim d As New Date(Now.Year, Now.Month, Now.Day)
        ' DayOfWeek counts Sunday as 0, so weeks start on Sunday. On a Wednesday (3) the start
        ' moves back three days and the end is Saturday 23:59:59.
        d = d.AddDays(-d.DayOfWeek)
        Dim d2 As Date = d.AddDays(7).AddSeconds(-1)
        ShowDataBase(Form, d, d2)
    End Sub
    Public Sub ShowThisMonth(ByVal Form As System.Windows.Forms.Form)
        Dim d As New Date(Now.Year, Now.Month, 1)
        ' Adding one month and subtracting one second lands on the last second of the month
        ' whatever its length.
        Dim d2 As Date = d.AddMonths(1).AddSeconds(-1)
        ShowDataBase(Form, d, d2)
    End Sub
    Public Sub ShowYesterday(ByVal Form As System.Windows.Forms.Form)
        Dim d As New Date(Now.Year, Now.Month, Now.Day)
        d = d.AddDays(-1)
        Dim d2 As Date = d.AddDays(1).AddSeconds(-1)
        ShowDataBase(Form, d, d2)
    End Sub

    Public Sub ShowLastWeek(ByVal Form As System.Windows.Forms.Form)
        Dim d As New Date(Now.Year, Now.Month, Now.Day)
        ' Steps back to this week's Sunday and then seven more days.
        d = d.AddDays(-d.DayOfWeek - 7)
        Dim d2 As Date = d.AddDays(7).AddSeconds(-1)
        ShowDataBase(Form, d, d2)
    End Sub
    Public Sub ShowLastMonth(ByVal Form As System.Windows.Forms.Form)
        Dim d As New Date(Now.Year, Now.Month, 1)
        d = d.AddMonths(-1)
        Dim d2 As Date = d.AddMonths(1).AddSeconds(-1)
        ShowDataBase(Form, d, d2)
    End Sub

    Public Sub ShowAllDay(ByVal Form As System.Windows.Forms.Form)
        ' Uses a fixed, very wide date range with Flag True, which is passed on as SqueezeFlag.
        ShowDataBase(Form, New Date(2000, 1, 1), New Date(3000, 1, 1), True)
    End Sub

    Public Sub ShowDataBase(ByVal Form As System.Windows.Forms.Form, ByVal Date1 As System.DateTime, ByVal Date2 As System.DateTime, Optional ByVal Flag As Boolean = False)

        ' An open database window is closed first. The flag and range are set before Show so the
        ' new form has them when it loads, and it is shown with Form as its owner.
        If IsObject(Me.DataBaseForm) Then
            Me.DataBaseForm.Close()
        End If

        Me.DataBaseForm = New DataBaseForm()
        Me.DataBaseForm.SqueezeFlag = Flag
        Me.DataBaseForm.DateTime1 = Date1
        Me.DataBaseForm.DateTime2 = Date2
        Me.DataBaseForm.Show(Form)

    End Sub
    Public Event DataLoadEvent(ByVal Path As String)

    Private Sub DataBaseForm_DataLoad(ByVal Path As String) Handles DataBaseForm.DataLoad
        ' Re-raising the event from the program lets listeners stay attached even though
        ' DataBaseForm is replaced on each ShowDataBase.
        RaiseEvent DataLoadEvent(Path)
    End Sub

    Private Sub DataBaseForm_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles DataBaseForm.FormClosed
        Me.DataBaseForm = Nothing
    End Sub

    Public Sub UpdateDatabase()
        If IsObject(Me.DataBaseForm) Then
            ' Reloads the range the form was opened with, then squeezes it. Nothing happens when
            ' no database window is open.
            Me.DataBaseForm.LoadData(Me.DataBaseForm.DateTime1, Me.DataBaseForm.DateTime2)
            Me.DataBaseForm.Squeeze()
        End If
    End Sub

#End Region

#Region "カラーの設定"
    Public Sub MakeColorTable()
        Dim c As New List(Of String)
        Dim t As String
        ' Reads the 101 keys ColorTable.Color000 through Color100. Blank entries are skipped and
        ' later colors shift down, so if Color001 is empty, Color002 becomes index 1.
        For n As Integer = 0 To 100
            t = GetSystemValue("ColorTable.Color" + Format(n, "000"), "")
            If t <> "" Then
                c.Add(t)
            End If
        Next
        ColorTable = ListToString(c)
    End Sub

    Public Function GetColor(ByVal no As Integer) As String
        ' An index past the end of the table falls back to mid-gray "127,127,127".
        If no < mProgram.Program.ColorTable.Count Then
            Return mProgram.Program.ColorTable(no)
        Else
            Return "127,127,127"
        End If
    End Function
#End Region

#Region "カメラ"
    Public Sub StartCamera()

    End Sub
#End Region

#Region "二重起動チェック"
    Public Sub NewProgramOne()
        '自分の名前を取得
        Dim p As System.Diagnostics.Process() = _
                 System.Diagnostics.Process.GetProcessesByName( _
                     System.IO.Path.GetFileNameWithoutExtension( _
                         System.Windows.Forms.Application.ExecutablePath))

        '同じ名前のプロセスが２つ以上あるか調べる
        If p.Count > 1 Then
            ' Another process with the same executable name is running, so its flag file is left
            ' in place.
            Return
        End If
        ' Only this process is running, so any flag left by an earlier run is removed.
        System.IO.File.Delete(WorkPath("ProgramOne.Flag"))
    End Sub

    Public ProgramOneFlag As Boolean
    Public Function ProgramOne() As Boolean
        ' An existing flag file means another instance holds the flag, so False is returned.
        ' Otherwise this instance creates the empty file, records ownership in ProgramOneFlag and
        ' returns True.
        If System.IO.File.Exists(WorkPath("ProgramOne.Flag")) Then
            Return False
        Else
            ProgramOneFlag = True
            My.Computer.FileSystem.WriteAllText(WorkPath("ProgramOne.Flag"), "", False)
            Return True
        End If
    End Function

    Sub DisposeProgramOne()
        ' The flag is deleted only if this instance created it, so a second instance never removes
        ' the first one's flag.
        If ProgramOneFlag Then
            System.IO.File.Delete(WorkPath("ProgramOne.Flag"))
        End If
    End Sub

#End Region

#Region "親フォームとの関連（Dialogチェック）"

#End Region

#Region "異なる振る舞いをする処理"

#End Region

    ''' <summary>
    ''' Field initializers run before the constructor body, and the debug setting text, defaulting
    ''' to "False", is converted to Boolean here.
    ''' </summary>
    Public SimulationMode As Boolean = GetDebugValue("Simulation", "False")
    Public DebugMode As Boolean = GetDebugValue("Debug", "False")

End Class
