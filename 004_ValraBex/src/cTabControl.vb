Imports System.Drawing
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

''' <summary>Anordnung aufeinanderliegende Grafikfelder</summary>
Public Class cTabControl
    Inherits cControl

    Public WithEvents TabControl As TabControl
    ''' <summary>Angabe wieviele zeilen und spalten wiederholt werden</summary>
    ''' <param name="Control">Formularfeld für das Element</param>
    ''' <param name="Size">Grösse des Elements, 0 = bis zu bereich</param>
    ''' <param name="Ratio">Angabe um wie viel die Höhe kleiner ist</param>
    Public Sub New(ByVal Control As cControl, Optional ByVal Size As Integer = 0, Optional ByVal Ratio As Double = 1)
        MyBase.New(Control, Size, Ratio)
        TabControl = New TabControl
        TabControl.Dock = DockStyle.Fill
        Me.Control.Controls.Add(TabControl)
    End Sub
    Public Sub Frame(ByVal Frame As cFrame)
        ' A hidden frame adds neither a member nor a page, which keeps member and page indices in
        ' step.
        If Frame.Access.Visible Then
            AddMember(Frame)
            Dim mTabPage As New TabPage(Frame.Access.Title)
            ' Fill docking lets the frame take the whole page, whatever its setup size.
            Frame.Control.Dock = DockStyle.Fill
            mTabPage.Controls.Add(Frame.Control)
            TabControl.TabPages.Add(mTabPage)
        End If
    End Sub
    ''' <summary>Ändernder Seite</summary>
    ''' <remarks>Aktuelle Values Angabe für spezielle Eingabefelder</remarks>
    Private Sub TabControl_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControl.SelectedIndexChanged
        ' Rebuilding on each page change refreshes the controls of the page that just became
        ' visible.
        ControlBuild()
    End Sub

    ''' <summary>Grösse berechnen</summary>
    ''' <param name="SizeX">Benötigte Breite</param>
    ''' <param name="SizeY">Benötigte Höhe</param>
    ''' <returns>Fehler</returns>
    ''' <remarks>Wird im Konstruktor aufgrufen </remarks>
    Public Overrides Function ControlSetup(ByRef SizeX As Integer, ByRef SizeY As Integer) As Integer
        MyBase.ControlSetup(SizeX, SizeY)
        ' Always reports 0 here, whatever the base setup computed.
        Return 0
    End Function
    ''' <summary>Einen neuen Bereich anfügen, der mit dem Values verbunden ist</summary>
    ''' <param name="Data">Element das Values enthält</param>
    ''' <param name="Name">Name der Inhalte Values</param>
    ''' <param name="Type">Datenart des Elements ubNr(), udbText(), dbDate()</param>
    ''' <param name="Link">Verküpfung des Values zu den Treffern, Datenwerte in RESET und GETVALUE</param>
    ''' <remarks>Festgelegte Grössen im Tabelement</remarks>
    Public Sub Recipe(ByVal Data As cData, ByVal Name As String, ByVal Type As Type, Optional ByVal Link As Boolean = False)
        Dim mControl As New cRecipeControl(Data, Name, Type, Link)
        AddMember(mControl)
        Dim mTabPage As New TabPage(mControl.Title)
        mControl.Control.Dock = DockStyle.Fill
        mTabPage.Controls.Add(mControl.Control)
        TabControl.TabPages.Add(mTabPage)
    End Sub
    Public Overrides Sub Notice(ByVal Control As cControl)
        ' The page is chosen by identity with a direct member; a control nested deeper selects
        ' nothing at this level.
        For I As Integer = 0 To Member.Count - 1
            If Control Is Member(I) Then
                TabControl.SelectedIndex = I
            End If
        Next
        MyBase.Notice(Control)
    End Sub
End Class
