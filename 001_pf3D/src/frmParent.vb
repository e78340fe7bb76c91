''' <summary>
''' Base class for the program's forms. Construction runs the designer setup and then MyNew, which
''' sets mbNewed. The SetCtrlFont overloads walk every control on the form and every nested child,
''' rebuilding each font from the shared gsFontName, the control's existing size, and its style
''' masked by goFontBold. The logging helpers send messages to gclsLog when it is set and always to
''' Trace, and they use Err.Description when no message is given.
''' </summary>
Public Class frmParent

    'Do not set the WindowState = Maximized in MDI Child Form. Leave it as Normal

    Protected mbNewed As Boolean
    Protected mblnNoEvent As Boolean 'A control Events was fired, do not proceed
    Protected mbLoaded As Boolean

    Private Shared mlog As clsLog
    Public Shared Function SetLog(ByVal oLog As clsLog) As Boolean
        mlog = oLog
    End Function

    Public Shared gsFontName As String
    ''' <summary>
    ''' Used as a bit mask, so a control keeps only the style bits that are set both here and in its
    ''' current font.
    ''' </summary>
    Public Shared goFontBold As FontStyle

    Protected mbShowAdminMenu As Boolean
    Public Property ShowAdminMenu() As Boolean
        Get
            Return mbShowAdminMenu
        End Get
        Set(ByVal Value As Boolean)
            mbShowAdminMenu = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Call MyNew()
    End Sub

#Region "Common Function and sub for all children of Form"

    Protected Function MyNew() As Boolean
        mbNewed = True

    End Function

    ''' <summary>
    ''' Covers only the form's direct children and hands each child to the overload below for the
    ''' deeper levels.
    ''' </summary>
    Protected Sub SetCtrlFont()
        On Error GoTo LERR_ROUTINE

        Dim lCount As Integer
        Dim lIndex As Integer
        Dim FontStyle As System.Drawing.FontStyle


        lCount = Me.Controls.Count

        For lIndex = 0 To lCount - 1

            FontStyle = Me.Controls(lIndex).Font.Style
            ' For example, a mask of Bold Or Italic applied to a Bold Underline font leaves Bold.
            FontStyle = goFontBold And FontStyle

            Me.Controls(lIndex).Font = New System.Drawing.Font(gsFontName, Me.Controls(lIndex).Font.Size, FontStyle)

            If Me.Controls.Contains(Me.Controls(lIndex)) Then
                Call SetCtrlFont(Me.Controls(lIndex)) 'recursive for ctl which is container
            End If

        Next

        Exit Sub
' An error stops the whole walk, so later controls keep their old fonts. The empty message makes
' the log record Err.Description.
LERR_ROUTINE:
        Me.WriteErrLog("SetCtrlFont", "")
    End Sub

    Protected Sub SetCtrlFont(ByRef ctl As Windows.Forms.Control)
        On Error GoTo LERR_ROUTINE

        Dim lCount As Integer
        Dim lIndex As Integer
        Dim FontStyle As System.Drawing.FontStyle


        lCount = ctl.Controls.Count

        For lIndex = 0 To lCount - 1

            FontStyle = ctl.Controls(lIndex).Font.Style
            FontStyle = goFontBold And FontStyle

            ctl.Controls(lIndex).Font = New System.Drawing.Font(gsFontName, ctl.Controls(lIndex).Font.Size, FontStyle)

            ' Descends only into controls that hold children of their own, so the recursion ends
            ' at leaf controls.
            If ctl.Controls(lIndex).Controls.Count > 0 Then
                Call SetCtrlFont(ctl.Controls(lIndex)) 'recursive for ctl which is container
            End If

        Next

        Exit Sub
LERR_ROUTINE:
        Me.WriteErrLog("SetCtrlFont", "")
    End Sub

#Region "Log Function"
    Protected Function WriteErrLog(ByVal func As String, ByVal msg As String) As Boolean
        ' An empty message picks up Err.Description, which holds the error caught by the caller's
        ' On Error handler.
        If Len(msg) = 0 Then
            msg = Err.Description
        End If

        If Not gclsLog Is Nothing Then
            gclsLog.WriteErrLog(Me.GetType.Name, func, msg)
        End If

        Trace.WriteLine(Me.GetType.Name & ":" & func & ", ERR:" & msg)
    End Function

    Protected Function WriteErrLog(ByVal func As String, ByVal iErr As Integer, ByVal msg As String) As Boolean
        If Len(msg) = 0 Then
            msg = Err.Description
        End If

        If Not gclsLog Is Nothing Then
            ' The error number is put in brackets in front of the text, for example "[5] text".
            gclsLog.WriteErrLog(Me.GetType.Name, func, "[" & CStr(iErr) & "] " & msg)
        End If

        Trace.WriteLine(Me.GetType.Name & ":" & func & ", [" & CStr(iErr) & "] ERR:" & msg)
    End Function

    Protected Function WriteLog(ByVal func As String, ByVal msg As String) As Boolean
        ' An empty informational message also falls back to the last error's description.
        If Len(msg) = 0 Then
            msg = Err.Description
        End If
        If Not gclsLog Is Nothing Then
            gclsLog.WriteLog(Me.GetType.Name, func, msg)
        End If

        Trace.WriteLine(Me.GetType.Name & ":" & func & ", " & msg)
    End Function
#End Region

#End Region

End Class
