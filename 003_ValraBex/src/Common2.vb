' Shared helpers for the Windows Forms program: file open and save dialogs, message, error, input
' and yes/no boxes, settings and licence lookups, small text and maths utilities, a recursive file
' walker, and zip packing of XML data. SaveZip and LoadZip both work through the same "ZipFile"
' work folder and call MakeZipFile, which extracts or compresses depending on the path it is
' given. The dialog helpers run modal when no owner form is passed. With an owner form, they
' disable that form and show the box modeless.
Imports System.IO
Imports System.IO.Path
Imports Ionic.Zip


Public Module Common2

    Public Function CheckListZero(ByVal List As Object) As String
        ' Count is late-bound, so any object with a Count member works. The result is the
        ' empty-list error text when Count is 0, otherwise Nothing.
        CheckListZero = IIf(List.count = 0, Resource.msg.errListZero, Nothing)
    End Function
  
    Public Sub ShowFile(ByVal path As String)
        Try
            Dim psi As New ProcessStartInfo
            psi.FileName = path
            ' On Windows the shell opens the file with its associated program. Any failure to
            ' start, on either platform, is shown in an ErrorBox instead of being thrown.
            psi.Verb = "open"
            ' mono has no shell association: the desktop's opener opens the file
            If Environment.OSVersion.Platform = PlatformID.Unix Then psi.FileName = "xdg-open" : psi.Arguments = """" & path & """"
            Process.Start(psi)
        Catch err As Exception
            ErrorBox(err.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Signature of the per-file callback that FileActionLoop invokes for every matching file.
    ''' </summary>
    Public Delegate Sub FileAction(ByVal Wait As cWait, ByVal Path As String)

    ''' <summary>
    ''' With no owner form, the dialog is modal and the chosen path is returned only on OK. With an
    ''' owner form, the dialog is shown modeless and the function returns "" at once.
    ''' </summary>
    Public Function LoadNameBox(ByVal Path As String, Optional ByVal Form As Form = Nothing, Optional ByVal Action As InputBoxAction = Nothing, Optional ByVal Name As String = Nothing, Optional ByVal FreePath As Boolean = True) As String
        Dim FB As New FileDialog
        FB.Text = Resource.msg.OpenDialogTitle
        FB.path = Path
        FB.Keep = Name
        FB.form = Form
        FB.Action = Action
        FB.lblName.Visible = False
        FB.txtName.Visible = False
        FB.cmbPath.Visible = FreePath
        FB.cmdUp.Visible = FreePath
        FB.cmdOK.Visible = True
        ' A fixed folder hides the path combo and Up button, so the file list is moved up and
        ' stretched to fill the space.
        If FreePath = False Then
            FB.lstFile.Top = 12
            FB.lstFile.Height = 450
        End If
        If isObject(Form) Then
            Form.Enabled = False
            FB.Show(Form)
        Else
            If FB.ShowDialog() = DialogResult.OK Then
                Return FB.Path
            End If
        End If
        FB = Nothing
        Return ""
    End Function

    ''' <summary>
    ''' Behaves like LoadNameBox but shows the name field, so the caller can type a new file name.
    ''' </summary>
    Public Function SaveNameBox(ByVal Path As String, _
                                Optional ByVal Form As Form = Nothing, Optional ByVal Action As InputBoxAction = Nothing, _
                                Optional ByVal Name As String = Nothing, _
                                Optional ByVal NotChangeDirectry As Boolean = False) As String
        Dim FB As New FileDialog
        FB.Text = Resource.msg.SaveDialogTitle
        FB.path = Path
        FB.Keep = Name
        FB.Form = Form
        FB.Action = Action
        Dim fn As String = GetFileNameWithoutExtension(Path)
        ' A path such as "C:\data\*.xml" yields "*", a bare pattern, so the name box is left empty
        ' rather than prefilled with "*".
        If fn <> "*" Then FB.txtName.Text = fn
        FB.lblName.Visible = True
        FB.txtName.Visible = True
        FB.cmdOK.Visible = True
        If NotChangeDirectry = True Then
            FB.cmbPath.Visible = False
            FB.cmdUp.Visible = False
            FB.lstFile.Top = 12
            FB.lstFile.Height = 450
        End If
        If isObject(Form) Then
            Form.Enabled = False
            FB.Show(Form)
        Else
            If FB.ShowDialog() = DialogResult.OK Then
                Return FB.path
            End If
        End If
        FB = Nothing
        Return ""
    End Function

    Public Sub MessageBox(ByVal Text As String, _
                          Optional ByVal Form As Form = Nothing, _
                          Optional ByVal Action As System.Action = Nothing)
        Dim M As New MessageBoxForm()
        M.Text = Resource.msg.Information
        M.Action = Action
        M.SetMessage(Text)
        M.SetOkOnly()
        M.ShowBox(Form)
        M = Nothing
    End Sub

    Public Sub ErrorBox(ByVal Text As String, _
                          Optional ByVal Form As Form = Nothing)
        Dim M As New MessageBoxForm()
        M.Text = Resource.msg.Error
        M.SetMessage(Text)
        M.SetOkOnly()
        M.ShowBox(Form)
        M = Nothing
    End Sub

    Public Function InputBox(ByVal Text As String, _
                               ByVal Title As String, _
                               Optional ByVal Form As Form = Nothing, _
                               Optional ByVal Action As InputBoxAction = Nothing, _
                               Optional ByVal List() As String = Nothing) As String

        Dim M As New MessageBoxForm()

        M.Text = Title
        M.SetInput(Text, List)
        M.SetOkCancel()
        M.InputAction = Action
        Return M.ShowBox(Form)
    End Function

    Public Function YesNoBox(ByVal Text As String, _
                               ByVal Title As String, _
                               Optional ByVal Form As Form = Nothing, _
                               Optional ByVal YesAction As System.Action = Nothing, _
                               Optional ByVal NoAction As System.Action = Nothing, _
                               Optional ByVal CancelAction As System.Action = Nothing) As Boolean


        Dim M As New MessageBoxForm()
        M.Text = Title
        M.YesAction = YesAction
        M.NoAction = NoAction
        M.CancelAction = CancelAction
        M.SetMessage(Text)
        ' The flag passed to SetYesNo is whether a CancelAction was supplied. The function returns
        ' True only when ShowBox reports DialogResult.Yes.
        M.SetYesNo(isObject(CancelAction))
        Return M.ShowBox(Form) = DialogResult.Yes

    End Function
    ''' <summary>
    ''' Gaussian peak of height 1 at Center, with sigma taken from the full width at half maximum:
    ''' sigma = FWHM / 2.3548. For example, Pos - Center = FWHM / 2 gives exp(-ln 2) = 0.5.
    ''' </summary>
    Public Function SingleGauss(ByVal Pos As Double, ByVal Center As Double, ByVal FWHM As Double) As Double
        Dim Work As Double
        Dim Sgm As Double
        Work = Pos - Center
        Sgm = FWHM / (2 * Math.Sqrt(2 * Math.Log(2)))
        SingleGauss = Math.Exp(-1 * Work * Work / (2 * Sgm * Sgm))
    End Function

    ''' <summary>
    ''' Pads Text with spaces to Length, measuring by AnsiLength. Pos -1 pads on the right, 1 on the
    ''' left, 0 on both sides. For example, a width of 3 and Length 8 gives Workv 5, so the text
    ''' gets 2 spaces on the left and 3 on the right. If Text is already as long as Length or
    ''' longer, or Pos is any other value, Text comes back unpadded and untruncated.
    ''' </summary>
    Public Function SpaceFormat(ByVal Text As String, ByVal Length As Integer, Optional ByVal Pos As Integer = 0) As Object
        Dim Workv As Integer = Length - AnsiLength(Text)
        Dim Left As Integer
        Dim Right As Integer
        If Workv > 0 Then
            Select Case Pos
                Case -1
                    Left = 0
                    Right = Workv
                Case 0
                    Left = CInt(Math.Floor(Workv / 2))
                    Right = CInt(Math.Floor(Workv / 2) + Workv Mod 2)
                Case 1
                    Left = Workv
                    Right = 0
            End Select
        End If
        Return New String(" "c, Left) & Text & New String(" "c, Right)
    End Function

    Public Function GetParentForm(ByVal Control As Control) As Form
        Dim forms As Form
        Dim TopPtr As ToolStripDropDownMenu
        ' Climbs the Parent chain until a Form is found. A drop-down menu has no Parent, so the
        ' walk continues from the ToolStrip that owns its OwnerItem. The result is Nothing if the
        ' chain ends without a form, or if Control is Nothing.
        Do While True
            forms = TryCast(Control, Form)
            If isObject(forms) Then
                Return forms
            End If
            If IsNothing(Control) Then
                Exit Do
            ElseIf isObject(Control.Parent) Then
                Control = Control.Parent
            Else
                TopPtr = TryCast(Control, ToolStripDropDownMenu)
                If IsNothing(TopPtr) OrElse IsNothing(TopPtr.OwnerItem) Then Exit Do
                Control = TopPtr.OwnerItem.Owner
            End If
        Loop
        Return Nothing
    End Function

    ''' <summary>
    ''' Splits an element-and-count token. "C12" gives Atom "C" and Value "12" because its second
    ''' character is a digit. "Fe2" gives "Fe" and "2". A bare "O" leaves Value empty, so Value
    ''' becomes "1".
    ''' </summary>
    Public Sub SeparateAtomValue(ByRef Atom As String, ByRef Value As String, ByVal Text As String)
        If IsNumeric(Mid(Text, 2, 1)) Then
            Atom = Left(Text, 1)
            Value = Mid(Text, 2)
        Else
            Atom = Left(Text, 2)
            Value = Mid(Text, 3)
        End If
        ' Trim removes the padding of a one-letter symbol followed by a space, such as "C 3".
        Atom = Trim(Atom)
        If IsNumeric(Value) = False Then Value = "1"
    End Sub

    Public Function BasePath(Optional ByVal Name As String = "") As String
        Dim work As String = Path.GetDirectoryName(Path.GetDirectoryName(Path.GetDirectoryName(Path.GetDirectoryName(Application.ExecutablePath))))
        Return Path.Combine(ProgramPath("Base"), Name)
    End Function

    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function ImagePath(Optional ByVal Name As String = "") As String
        Return Path.Combine(ProgramPath("Image"), Name)
    End Function

    Public Function GetDebugValue(ByVal Name As String, Optional ByVal Data As String = "") As String
        Return GetSystemValue("Debug.Debug." & Name, Data)
    End Function

    Public Function ServiceMode() As Boolean
        ' The "False" default string is converted implicitly to a Boolean on return.
        Return GetDebugValue("Service", "False")
    End Function


    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function GetSpecialValue(ByVal Name As String, Optional ByVal Value As String = "") As String
        Return GetSystemValue("System.Special." & Name, Value)
    End Function

    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function GetSpecialBool(ByVal Name As String, Optional ByVal Flag As Boolean = False) As Boolean
        ' CBool raises an exception if the stored text is neither a Boolean word nor a number.
        Return CBool(GetSpecialValue(Name, CStr(Flag)))
    End Function

    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function GetLicenseValue(ByVal Name As String, Optional ByVal Value As String = "") As String
        Return GetIniFileValue(Name, "License", SystemPath("License.ini"), Value)
    End Function

    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function GetLicenceBool(ByVal Name As String, Optional ByVal Value As Boolean = False) As Boolean
        Return CBool(GetLicenseValue(Name, CStr(Value)))
    End Function

    Public Function StartProgram() As Boolean
        ' The count includes this process, so more than one means another copy with the same
        ' executable name is already running, and startup is refused.
        Dim mp() As Process = Process.GetProcessesByName(Path.GetFileNameWithoutExtension(Application.ExecutablePath))
        If mp.Count > 1 Then Return False
        ' CreateDirectory does nothing when the recipe folder already exists.
        Directory.CreateDirectory(RecipePath(""))
        Return True
    End Function

    Public Sub RecordProgram(ByVal Name As String, ByVal Text As String, ByVal Title As String)
        Dim work As String = SystemPath(Name)
        ' The CSV header row "Date,<Title>" is written only when the log file is first created.
        ' Every call then appends one timestamped row.
        If System.IO.File.Exists(work) = False Then
            Directory.CreateDirectory(GetDirectoryName(work))
            File.AppendAllText(work, "Date," & Title & vbCrLf)
        End If
        File.AppendAllText(work, Format(Now, "") & "," & Text & vbCrLf)
    End Sub


    ''' <summary>
    ''' The result is True only if the file exists and can be opened for input. An open failure
    ''' jumps to ErrHandl, and a missing file falls through to it, so both return False.
    ''' </summary>
    Public Function CheckInterfaceFile(ByVal Path As String) As Boolean
        If System.IO.File.Exists(Path) Then
            Dim FNo As Integer = FreeFile()
            On Error GoTo ErrHandl
            FileOpen(FNo, Path, OpenMode.Input)
            FileClose(FNo)
            Return True
        End If
ErrHandl:
        Return False
    End Function

    ''' <summary>
    ''' Path is a folder plus a file pattern, such as "C:\data\*.xml". Matches in that folder are
    ''' handled first. Then each subfolder is searched depth-first with the same pattern.
    ''' </summary>
    Public Sub FileActionLoop(ByVal Wait As cWait, ByVal Path As String, ByVal Action As FileAction)
        For Each w As String In Directory.GetFiles(GetDirectoryName(Path), GetFileName(Path))
            Action.Invoke(Wait, w)
        Next
        For Each p As String In Directory.GetDirectories(GetDirectoryName(Path))
            FileActionLoop(Wait, Combine(p, GetFileName(Path)), Action)
        Next
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Public Sub SaveZip(ByVal Path As String, ByVal Data As Object)
        ' The data is written as Data.xml inside the work folder. MakeZipFile compresses that
        ' folder into the work path plus ".zip", and the archive is copied to Path.
        Dim Work As String = WorkPath("ZipFile")
        CreateDirectory(Work, True)
        SaveXML(Work & "\Data.xml", Data)
        MakeZipFile(Work)
        FileCopy(Work & ".zip", Path)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function LoadZip(ByVal Path As String, ByVal Type As Type) As Object
        If System.IO.File.Exists(Path) = False Then Return Nothing
        Dim f As New cFile(Path, OpenMode.Input, False)
        Dim Ans As Boolean
        Try
            ' A file whose first read text starts with "<?xml" is plain XML and is loaded
            ' directly. Anything else is treated as an archive produced by SaveZip.
            Dim Head As String = f.Read()
            If Left(Head, 5) = "<?xml" Then Ans = True
        Finally
            If f Is Nothing = False Then f.Dispose()
        End Try
        If Ans = True Then Return LoadXML(Path, Type)

        Dim Work As String = WorkPath("ZipFile")
        ' The archive is copied to the work path plus ".zip". MakeZipFile then extracts it into
        ' the work folder, where Data.xml is read back.
        FileCopy(Path, Work & ".zip")
        MakeZipFile(Work & ".zip")
        Return LoadXML(Work & "\Data.xml", Type)
    End Function

    Public Sub MakeZipFile(ByVal Path1 As String)
        ' The extension decides the direction. A ".zip" path, compared case-insensitively, is
        ' extracted; any other path is treated as a folder to compress.
        If GetExtension(Path1).ToUpper = ".zip".ToUpper Then
            Dim Dir As String = Combine(GetDirectoryName(Path1), GetFileNameWithoutExtension(Path1))
            ' The target folder is deleted first, so files left over from an earlier extraction
            ' cannot mix with this archive's contents.
            If Directory.Exists(Dir) Then
                Directory.Delete(Dir, True)
            End If
            Directory.CreateDirectory(Dir)
            ' Entry names are read as Shift_JIS to match the encoding used when archives are
            ' written below.
            Using zip As ZipFile = ZipFile.Read(Path1, New ReadOptions With {.Encoding = System.Text.Encoding.GetEncoding("shift_jis")})
                zip.ExtractExistingFile = ExtractExistingFileAction.OverwriteSilently
                For Each entry As ZipEntry In zip
                    entry.Extract(Dir)
                Next
            End Using
        Else
            Dim Path As String = Path1 & ".zip"
Ziplbl:
            On Error GoTo 0
            ' An error raised while building or saving jumps back to Ziplbl, and the whole archive
            ' is built again.
            On Error GoTo Ziplbl
            Using zip As ZipFile = New ZipFile()
                zip.ProvisionalAlternateEncoding = System.Text.Encoding.GetEncoding("shift_jis")
                zip.CompressionLevel = Ionic.Zlib.CompressionLevel.BestCompression
                zip.UseZip64WhenSaving = Zip64Option.AsNecessary
                ' Files that cannot be read are skipped rather than aborting the save. Zip64 is
                ' used only when the size requires it.
                zip.ZipErrorAction = ZipErrorAction.Skip
                MakeZipFileSub(zip, Path1, "")
                zip.Save(Path)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Adds the files of Path under the archive folder SubPath, then recurses into subfolders with
    ''' their names appended. For example, Data.xml at the top level and img\x.png produce the
    ''' entries "Data.xml" and "img\x.png".
    ''' </summary>
    Private Sub MakeZipFileSub(ByVal zip As ZipFile, ByVal Path As String, ByVal SubPath As String)
        For Each w As String In Directory.GetFiles(Path)
            zip.AddFile(w, SubPath)
        Next
        For Each p As String In Directory.GetDirectories(Path)
            MakeZipFileSub(zip, p, IIf(SubPath <> "", SubPath & "\", "") & GetFileName(p))
        Next
    End Sub

End Module
