'----------------------------------------------------------------------
'Aktion ausführen
Public Class cAction

'Aktualisieren (verzögert) 
    Public Event UpdateData()
    Public Sub RaiseUpdateData()
        RaiseEvent UpdateData()
    End Sub

'Basisobjekt (nicht geklont z.B. für Event-Methoden
    Public WithEvents Base As cAccess

'Zugriffsobjekt
    Public WithEvents Access As cAccess

'Variable für freien Zugriff
    Public Tag As Object

'Aktion ausführen
    Public Sub New(Title As String, Optional Image As cImage = Nothing, Optional ByVal Value As Object = Nothing, Optional Active As Boolean = True, Optional Visible As Boolean = True, Optional Tag As String = Nothing)
        ' This path builds a fresh cAccess from the title and image and leaves Base unset, so Base
        ' is only filled in by the constructor that takes an existing cAccess.
        Call NewSub(New cAccess(Title, Image), Value, Active, Visible, Tag)
    End Sub
    Public Sub New(Access As cAccess, Optional ByVal Value As Object = Nothing, Optional Active As Boolean = True, Optional Visible As Boolean = True, Optional Tag As String = Nothing)
        ' Base keeps the caller's own object so its events still reach this action, while Access
        ' gets a clone, so later changes to Access do not touch the shared original except where
        ' the Value setter writes through.
        Base = Access
        Call NewSub(Access.Clone, Value, Active, Visible, Tag)
    End Sub

' Work wird nicht gespiechert
    Public Sub NewSub(Access As cAccess, Optional ByVal Value As Object = Nothing, Optional Active As Boolean = True, Optional Visible As Boolean = True, Optional Tag As String = Nothing)
        Me.Access = Access
        ' When isObject accepts the passed Value it becomes the starting cached value; otherwise
        ' the cache starts from the access object's current Value.
        If isObject(Value) Then
            Me.Value_ = Value
        Else
            Me.Value_ = Access.Value
        End If
        Me.Active_ = Active
        Me.Visible_ = Visible
        Me.Tag = Tag
    End Sub

    Public Test As Boolean
    Public UseActive As Boolean

    '----------------------------------------------------------------------------
    'Aktivierung
    Public Event ChangeActive()
    Public Active_ As Boolean = True
    Public Property Active As Boolean
        Get
            ' The effective state needs both this action's own flag and the access object's flag;
            ' the setter only changes the own flag, so Active can stay False after setting True
            ' while Access.Active is False.
            Return Active_ And Access.Active
        End Get
        Set(Activ As Boolean)
            ' ChangeActive fires only on a real change of the own flag, so repeated sets with the
            ' same value stay silent.
            If Active_ <> Activ Then
                Active_ = Activ
                RaiseEvent ChangeActive()
            End If
        End Set
    End Property

    '----------------------------------------------------------------------------
    'sichtbar
    Public Event ChangeVisible()
    Public Visible_ As Boolean = True
    Public Property Visible As Boolean
        Get
            ' Same rule as Active: both the own flag and Access.Visible must be True, and
            ' ChangeVisible fires only when Visible_ actually changes.
            Return Visible_ And Access.Visible
        End Get
        Set(Visible As Boolean)
            If Visible_ <> Visible Then
                Visible_ = Visible
                RaiseEvent ChangeVisible()
            End If
        End Set
    End Property

    '-------------------------------------------------------------------------
    'aktualiesieren
    Public Event Update()
    Public Sub RaiseUpdate()
        RaiseEvent Update()
    End Sub

    '------------------------------------------------------------------------------------------------------------------------------------------------------
    'Value holen/setzen
    Public Overridable Property Value As Object
        Get
            ' Access.Work picks the source: when it is set the value is read live from the access
            ' object, otherwise from the cached Value_.
            If Access.Work Then Return Access.Value Else Return Value_
        End Get
        Set(value As Object)
            ' The incoming value is first converted by ValueToText, so the comparison below and
            ' every stored copy use the converted form.
            value = Me.Access.ValueToText(value)
            ' In Work mode the value is written to both the base object and its clone so both hold
            ' the same value.
            If Access.Work Then
                Base.Value = value
                Access.Value = value
            End If
            ' Update is raised only when the converted value differs from the cache, so setting
            ' the same value twice raises it once.
            If value <> Value_ Then
                Value_ = value
                RaiseEvent Update()     'zentrale alle Activations informieren
            End If
        End Set
    End Property
    Public Value_ As Object

    '----------------------------------------------------------------------------------------------------------------
    ' Wenn eine Antion ausgelöst wird, muss Value immer gesetzt (übermittelt werden)
    '
    Public Event Action(Tag As Object)
    Public Sub RaiseAction(Optional Tag As Object = Nothing)
        ' If the access object has an Input, it gets the current Value and its result is assigned
        ' through the Value property, which converts it and may raise Update before Action is
        ' raised.
        If isObject(Access.Input) Then
            Dim v As String = Access.Input(Value)
            If isObject(v) Then
                Value = v
            End If
        End If
        RaiseEvent Action(Tag)
    End Sub

    Public Event Click(button As MouseButtons, Control As Control, Form As Form, Tag As Object)
    Public Overridable Sub RaiseClick(button As MouseButtons, Control As Control, Form As Form, Tag As Object)
        ' Without its own tag the click uses the action's Tag; Action handlers run first, so Click
        ' handlers already see any value set by Input.
        If isNothing(Tag) Then Tag = Me.Tag
        RaiseAction(Tag)               ' cAction-Eigene Actionevents
        RaiseEvent Click(button, Control, Form, Tag) 'Action-Methodenevents
    End Sub


    Public Event GetTableEvent(ByRef Table As List(Of String))
    Public Overridable Function GetTable() As List(Of String)
        ' The list comes from the access object, and GetTableEvent handlers receive it ByRef, so
        ' they can change it or swap it for another list before it is returned.
        Dim i As List(Of String) = Access.GetTable()
        RaiseEvent GetTableEvent(i)
        Return i
    End Function

    Public Event WarningEvent(Text As String, Index As Integer)
    Public Sub Warning(Text As String, Optional Index As Integer = -1)
        RaiseEvent WarningEvent(Text, Index)
    End Sub

    Public Function EnumValue() As Integer
        ' An empty value gives 0; any other value is parsed as a member name of Access.EnumType,
        ' and Enum.Parse throws for a name it does not know.
        If Value = "" Then Return 0
        Return [Enum].Parse(Access.EnumType, Value)
    End Function


Public Event GetControlEvent(ByRef Control As Control)
''' <summary>
''' Handlers supply the control through the ByRef argument; with no handler, or none that sets it,
''' Nothing is returned, and GetDialog and GetForm work the same way.
''' </summary>
Public Function GetControl() As Control
    Dim c As Control = Nothing
    RaiseEvent GetControlEvent(c)
    Return c
End Function

Public Event GetDialogEvent(ByRef Dialog As cDialog)
Public Function GetDialog() As cDialog
    Dim d As cDialog = Nothing
    RaiseEvent GetDialogEvent(d)
    Return d
End Function

Public Event GetFormEvent(ByRef Form As Form)
Public Function GetForm() As Form
    Dim f As Form = Nothing
    RaiseEvent GetFormEvent(f)
    Return f
End Function

End Class

'Klasse Image
Public Class cImage

    Public Bitmap As Bitmap
    Public GrayBitmap As Bitmap

    <DebuggerStepThrough()>
    Public Sub New(ByVal Name As String)
        Try
            ' A name without an extension is loaded as the embedded resource Name.png next to this
            ' type; only this path builds GrayBitmap, by painting every pixel that differs from
            ' the top-left pixel in ControlDark.
            If System.IO.Path.GetExtension(Name) = "" Then
                Me.Bitmap = New Bitmap(Me.GetType(), Name + ".png")
                Me.Bitmap.MakeTransparent()
                Me.GrayBitmap = CType(Me.Bitmap.Clone(), Bitmap)
                Dim c As Color = Me.Bitmap.GetPixel(0, 0)
                For x As Integer = 0 To Me.GrayBitmap.Width - 1
                    For y As Integer = 0 To Me.GrayBitmap.Height - 1
                        Dim t As Color = Me.GrayBitmap.GetPixel(x, y)
                        If t.ToArgb <> c.ToArgb Then
                            Me.GrayBitmap.SetPixel(x, y, SystemColors.ControlDark)
                        End If
                    Next
                Next
            Else
                ' A name with an extension is loaded as given, and GrayBitmap stays Nothing.
                Me.Bitmap = New Bitmap(Me.GetType(), Name)
            End If
        Catch ex As Exception
        End Try
    End Sub

    'Icon
    <System.Runtime.InteropServices.DllImport("user32.dll")>
    Private Shared Function DestroyIcon(hIcon As IntPtr) As Boolean
    End Function

    <DebuggerStepThrough()>
    Public Function Icon() As Icon
        If Me.Bitmap Is Nothing Then Return Nothing
        ' GetHicon creates an unmanaged icon handle; the icon is cloned so the handle can be freed
        ' with DestroyIcon in Finally while the returned icon stays usable.
        Dim h As IntPtr = Me.Bitmap.GetHicon()
        Try
            Using tmp As System.Drawing.Icon = System.Drawing.Icon.FromHandle(h)
                Return CType(tmp.Clone(), System.Drawing.Icon)
            End Using
        Finally
            DestroyIcon(h)
        End Try
    End Function


End Class
