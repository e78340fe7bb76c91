' Loads a diffraction data file, runs a smoothing and background recipe on it, and plots the
' result in five graphs: four step graphs (raw, smoothed, background, background removed) stacked
' on Panel0 and one main spectrum graph. The Load event creates the graphs and restores the last
' recipe from the recipe file, and FormClosed writes it back. LoadData replaces XRDData, calls
' Build to fit the axis ranges, then copies the file's stored analysis into the controls.
' GetRecipe checks the text boxes and builds a cAnalysisXRD, which the single-file and
' folder-batch buttons execute. The step graphs share zoom while AllZoomCheck is checked.
Option Explicit On
Imports System.IO
Imports System.Math
Imports System.Collections.Generic
Public Class TRDProfile
    Public Title As String
    ''' <summary>
    ''' Shared by every Draw handler, which reads this field each time it draws, so the object
    ''' swapped in by LoadData is the one drawn.
    ''' </summary>
    Public XRDData As New cXRD

    ''' <summary>
    ''' The four step graphs live on Panel1 to Panel4; WithEvents lets the ChangeGraph and Draw
    ''' handlers below bind to them.
    ''' </summary>
    Public WithEvents Graph1 As cXRDProfile3
    Public WithEvents Graph2 As cXRDProfile3
    Public WithEvents Graph3 As cXRDProfile3
    Public WithEvents Graph4 As cXRDProfile3
    ''' <summary>
    ''' Main spectrum graph on Panel0; its content depends on ProfileCheck.
    ''' </summary>
    Public WithEvents Graph As cXRDProfile3

    ''' <summary>
    ''' Axis caption drawn at frame position 96 in each step graph.
    ''' </summary>
    Public TitleX As String = "(deg)"

    ''' <summary>
    ''' Read once at load: True shows the four step panels and hides ProfileCheck, False hides the
    ''' step panels and AllZoomCheck.
    ''' </summary>
    Public Panel4Mode As Boolean

    ''' <summary>
    ''' Created in Load; GetRecipe reports validation messages through its Status.
    ''' </summary>
    Public WithEvents Master As cDialog

    ''' <summary>
    ''' Sets cmbBGLine to index 0 first as the default, which a restored recipe may then overwrite;
    ''' the graphs exist before the check boxes are restored, and the ProfileCheck handler guards on
    ''' Graph.
    ''' </summary>
    Private Sub frmXRDProfile_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        Panel4Mode = CBool(GetSpecialValue("Panel4", "False"))

        '       Setup
        cmbBGLine.SelectedIndex = 0

        '       Master
        Master = New cMaster(Me, Nothing)

        '       MenuBar
        Using MenuBar As cBar = Master.MenuBar(True)
            With MenuBar
                With .Menu(Master.FileMenu)
                    .Item(Master.FileOpen, True, True)
                    .Item(Master.FileSave, True, True)
                    .Item(Master.FileSaveAs, True, True)
                End With
            End With
        End Using

        '       Form
        Title = Me.Text

        ' All five graphs are built around the XRDData instance that exists at load time.
        Graph1 = New cXRDProfile3(Panel1, XRDData, "Raw", True)
        Graph2 = New cXRDProfile3(Panel2, XRDData, "Smoothing", True)
        Graph3 = New cXRDProfile3(Panel3, XRDData, "Background", True)
        Graph4 = New cXRDProfile3(Panel4, XRDData, "Remove Background", True)
        Graph = New cXRDProfile3(Panel0, XRDData, Resource.msg.Spectrum, True)

        ' Restores the recipe saved at the last close; when nothing comes back the controls keep
        ' their defaults.
        Dim Recipe As cAnalysisXRD = LoadXML(RecipePath("ProfileRecipe.recipe"), GetType(cAnalysisXRD))
        If isObject(Recipe) Then Me.SetRecipe(Recipe)

        If Panel4Mode Then
            Me.ProfileCheck.Visible = False
        Else
            Me.AllZoomCheck.Visible = False
            Me.Panel1.Visible = False
            Me.Panel2.Visible = False
            Me.Panel3.Visible = False
            Me.Panel4.Visible = False
        End If

        '       SystemValue
        Me.ProfileCheck.Checked = CBool(GetSystemValue("XRDProfile_Profile", "True"))
        Me.AllZoomCheck.Checked = CBool(GetSystemValue("XRDProfile_AllZoom", "True"))

        ' The CSV button is enabled only once LoadData has a file.
        Graph.SetCSVButton(New EventHandler(AddressOf CSVSave))
    End Sub

    Public Sub CSVSave()
        Dim Path As String = SaveDialog(DataPath("*.csv"), "frmXRDProfile")
        ' Nothing is written when FileWriteLock returns False.
        If Not basXRDMain.FileWriteLock(Path) Then Exit Sub
        XRDData.CSVSave(Path)
    End Sub

    ''' <summary>
    ''' If a text box fails validation, GetRecipe returns Nothing and the recipe file keeps its
    ''' previous content.
    ''' </summary>
    Private Sub frmXRDProfile_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        '       SystemValue
        SetSystemValue("XRDProfile_Profile", Me.ProfileCheck.Checked, False)
        SetSystemValue("XRDProfile_AllZoom", Me.AllZoomCheck.Checked, False)

        Dim Recipe As cAnalysisXRD = Me.GetRecipe
        If isObject(Recipe) Then SaveXML(RecipePath("ProfileRecipe.recipe"), Recipe)

    End Sub

    Private Sub MenuBar_FileOpenAction()
        Dim Path As String = OpenDialog(DataPath("*" & cXRD.Extension), "frmXRDProfile.File", "", Nothing)
        ' An empty path means the dialog was cancelled.
        If Path <> "" Then Me.LoadData(Path)
    End Sub

    Private Sub MenuBar_FileSaveAction()
        ' Overwrites the file the data was loaded from.
        XRDData.Save(XRDData.Path)
    End Sub

    Private Sub MenuBar_FileSaveAsAction()
        Dim Path As String = SaveDialog(XRDData.Path, Nothing)
        If Path <> "" Then
            XRDData.Save(Path)

            Me.lblFileName.Text = System.IO.Path.GetFileNameWithoutExtension(XRDData.Path)
        End If
    End Sub

    ''' <summary>
    ''' The order matters: the controls are enabled, XRDData is replaced, Build fits the ranges to
    ''' the new data, and only then is the file's stored analysis pushed into the controls.
    ''' SetRecipe ignores Nothing, so a file without an analysis leaves the current settings in
    ''' place.
    ''' </summary>
    Public Sub LoadData(ByVal Path As String)
        Me.AllZoomCheck.Enabled = True
        Me.ProfileCheck.Enabled = True
        Me.AllAnalisysButton.Enabled = True
        Me.AnalysisButton.Enabled = True
        Me.NextButton.Enabled = True
        Me.PrevButton.Enabled = True

        XRDData = cXRD.Load2(Path)

        Me.lblFileName.Text = System.IO.Path.GetFileNameWithoutExtension(XRDData.Path)

        Build()

        Me.SetRecipe(XRDData.Analysis)

        Graph.ToolCSV.Enabled = True

        Master.FileSave.Active = True
        Master.FileSaveAs.Active = True
    End Sub

    Public Sub Build()
        ' Channels below the one for the "LowNoize" angle (default 0.5) are left out of the range
        ' scan. The start values are read at i0, so the data needs more than i0 points.
        Dim i0 As Integer = cXRD.AngleToChannel(CDbl(GetSpecialValue("LowNoize", 0.5)), False)
        Dim AngleMin As Double = XRDData.Angle(i0)
        Dim AngleMax As Double
        Dim ProfileMin As Double = XRDData.Raw(i0)
        Dim ProfileMax As Double
        Dim SmoothingMax As Double = 0
        Dim i As Integer

        AngleMax = XRDData.Angle(i0)
        ProfileMax = XRDData.Raw(i0)

        ' The angle range comes from Angle, but the y range is scanned over Profile while seeded
        ' from Raw(i0). For example, Raw(i0)=3 with Profile between 5 and 80 gives ProfileMin 3
        ' and ProfileMax 80.
        For i = i0 To XRDData.Angle.Count - 1
            AngleMin = Min(AngleMin, XRDData.Angle(i))
            AngleMax = Max(AngleMax, XRDData.Angle(i))
        Next i
        For i = i0 To XRDData.Profile.Count - 1
            ProfileMin = Min(ProfileMin, XRDData.Profile(i))
            ProfileMax = Max(ProfileMax, XRDData.Profile(i))
        Next i
        ' Starts at 0, so an all-negative smoothed curve gives an upper limit of 0.
        For i = i0 To XRDData.Smoothing.Count - 1
            SmoothingMax = Max(SmoothingMax, XRDData.Smoothing(i))
        Next i

        ' Keeps the zero line inside the plot. With ProfileCheck on, a minimum of -12 stays -12
        ' and 3 becomes 0; with it off the floor is always 0.
        ProfileMin = Min(0, ProfileMin)
        If ProfileCheck.Checked = False Then ProfileMin = 0

        ' Graph1 and the main graph top out at the profile maximum, and the smoothing-based graphs
        ' at SmoothingMax.
        Graph1.SetArea(AngleMin, ProfileMin, AngleMax, ProfileMax, False)
        Graph2.SetArea(AngleMin, ProfileMin, AngleMax, SmoothingMax, False)
        Graph3.SetArea(AngleMin, ProfileMin, AngleMax, SmoothingMax, False)
        Graph4.SetArea(AngleMin, ProfileMin, AngleMax, SmoothingMax, False)
        Graph.SetArea(AngleMin, ProfileMin, AngleMax, ProfileMax, False)
    End Sub

    ''' <summary>
    ''' While AllZoomCheck is on, a zoom or pan in one step graph is copied to the other three; the
    ''' main graph is not included. The other three handlers follow the same pattern.
    ''' </summary>
    Private Sub Graph1_ChangeGraph() Handles Graph1.ChangeGraph
        If AllZoomCheck.Checked Then
            Graph2.SetGraph(Graph1.Graph)
            Graph3.SetGraph(Graph1.Graph)
            Graph4.SetGraph(Graph1.Graph)
        End If
    End Sub

    Private Sub Graph2_ChangeGraph() Handles Graph2.ChangeGraph
        If AllZoomCheck.Checked Then
            Graph1.SetGraph(Graph2.Graph)
            Graph3.SetGraph(Graph2.Graph)
            Graph4.SetGraph(Graph2.Graph)
        End If
    End Sub

    Private Sub Graph3_ChangeGraph() Handles Graph3.ChangeGraph
        If AllZoomCheck.Checked Then
            Graph1.SetGraph(Graph3.Graph)
            Graph2.SetGraph(Graph3.Graph)
            Graph4.SetGraph(Graph3.Graph)
        End If
    End Sub

    Private Sub Graph4_ChangeGraph() Handles Graph4.ChangeGraph
        If AllZoomCheck.Checked Then
            Graph1.SetGraph(Graph4.Graph)
            Graph2.SetGraph(Graph4.Graph)
            Graph3.SetGraph(Graph4.Graph)
        End If
    End Sub

    ''' <summary>
    ''' Each step Draw handler draws the frame, the caption and title, a gray zero line across the
    ''' visible x span, then its series against Angle.
    ''' </summary>
    Private Sub Graph1_Draw(ByVal Canvas As cCanvas, ByVal Graph As cGraph) Handles Graph1.Draw
        Graph1.DrawFrame(Canvas, ScaleStyle.Scale, ScaleStyle.Scale)
        Graph1.Graph.FrameText(Canvas, Me.TitleX, 96, Nothing, 0, 0)
        Graph1.Graph.FrameText(Canvas, "Raw", 42, ColorBold, 0, 0)

        Graph1.Graph.Line(Canvas, Graph1.GraphX1, 0, Graph1.GraphX2, 0, ColorGray)

        Graph1.Graph.DrawLine(Canvas, XRDData.Angle, XRDData.Raw, Nothing, False)
    End Sub

    Private Sub Graph2_Draw(ByVal Canvas As cCanvas, ByVal Graph As cGraph) Handles Graph2.Draw
        Graph2.DrawFrame(Canvas, ScaleStyle.Scale, ScaleStyle.Scale)
        Graph2.Graph.FrameText(Canvas, Me.TitleX, 96, Nothing, 0, 0)
        Graph2.Graph.FrameText(Canvas, "Smoothing", 42, ColorBold, 0, 0)

        Graph2.Graph.Line(Canvas, Graph2.GraphX1, 0, Graph2.GraphX2, 0, ColorGray)

        Graph2.Graph.DrawLine(Canvas, XRDData.Angle, XRDData.Smoothing, Nothing, False)
    End Sub
    Private Sub Graph3_Draw(ByVal Canvas As cCanvas, ByVal Graph As cGraph) Handles Graph3.Draw
        Graph3.DrawFrame(Canvas, ScaleStyle.Scale, ScaleStyle.Scale)
        Graph3.Graph.FrameText(Canvas, Me.TitleX, 96, Nothing, 0, 0)
        Graph3.Graph.FrameText(Canvas, "Background", 42, ColorBold, 0, 0)

        Graph3.Graph.Line(Canvas, Graph3.GraphX1, 0, Graph3.GraphX2, 0, ColorGray)

        ' The smoothed curve is drawn in the default colour with the background overlaid in red.
        Graph3.Graph.DrawLine(Canvas, XRDData.Angle, XRDData.Smoothing, Nothing, False)
        Graph3.Graph.DrawLine(Canvas, XRDData.Angle, XRDData.Background, ColorRed, False)
    End Sub

    Private Sub Graph4_Draw(ByVal Canvas As cCanvas, ByVal Graph As cGraph) Handles Graph4.Draw
        Graph4.DrawFrame(Canvas, ScaleStyle.Scale, ScaleStyle.Scale)
        Graph4.Graph.FrameText(Canvas, Me.TitleX, 96, Nothing, 0, 0)
        Graph4.Graph.FrameText(Canvas, "Remove Background", 42, ColorBold, 0, 0)

        Graph4.Graph.Line(Canvas, Graph4.GraphX1, 0, Graph4.GraphX2, 0, ColorGray)

        Graph4.Graph.DrawLine(Canvas, XRDData.Angle, XRDData.Profile, Nothing, False)
    End Sub

    ''' <summary>
    ''' ProfileCheck chooses between the processed Profile alone and an overlay of raw (gray),
    ''' smoothed and background (red). The zero line uses Graph1's x span.
    ''' </summary>
    Private Sub Graph_Draw(ByVal Canvas As cCanvas, ByVal Graph2 As cGraph) Handles Graph.Draw

        Graph.DrawFrame(Canvas, ScaleStyle.Scale, ScaleStyle.Scale)
        Graph.Graph.Line(Canvas, Graph1.GraphX1, 0, Graph1.GraphX2, 0, ColorGray)
        If ProfileCheck.Checked Then
            Graph.Graph.DrawLine(Canvas, XRDData.Angle, XRDData.Profile, Nothing, False)
        Else
            Graph.Graph.DrawLine(Canvas, XRDData.Angle, XRDData.Raw, ColorGray, False)
            Graph.Graph.DrawLine(Canvas, XRDData.Angle, XRDData.Smoothing, Nothing, False)
            Graph.Graph.DrawLine(Canvas, XRDData.Angle, XRDData.Background, ColorRed, False)
        End If
    End Sub

    ''' <summary>
    ''' Splits Panel0's height into four equal bands stacked top to bottom. CInt rounds half to
    ''' even, so a height of 402 gives 100.5, then 100, and the bands start at 0, 100, 200 and 300.
    ''' </summary>
    Private Sub Panel0_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Panel0.Resize, Me.Resize
        Dim w As Integer = Panel0.Width
        Dim h As Integer = CInt(Panel0.Height / 4)

        With Panel1
            .Left = 0
            .Top = h * 0
            .Width = w
            .Height = h
        End With

        With Panel2
            .Left = 0
            .Top = h * 1
            .Width = w
            .Height = h
        End With

        With Panel3
            .Left = 0
            .Top = h * 2
            .Width = w
            .Height = h
        End With

        With Panel4
            .Left = 0
            .Top = h * 3
            .Width = w
            .Height = h
        End With

    End Sub

    ''' <summary>
    ''' Runs the recipe built from the current controls on the loaded data in place, then refreshes
    ''' only the main view.
    ''' </summary>
    Private Sub cmdAnalysis_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AnalysisButton.Click

        Using New cWait(Resource.msg.Processing, False)
            Dim Recipe As cAnalysisXRD = GetRecipe()
            If isObject(Recipe) Then
                Recipe.Execute(XRDData)

                Graph.View.Setup()
            End If
        End Using
    End Sub

    ''' <summary>
    ''' BGType 0 selects type A and 1 selects type B; any other value leaves both unchecked. BGLine
    ''' must be a valid index for cmbBGLine.
    ''' </summary>
    Public Sub SetRecipe(ByVal Recipe As cAnalysisXRD)
        If isObject(Recipe) = False Then Exit Sub

        With Recipe
            txtSMPoint.Text = .SMPoint
            txtSMNumber.Text = .SMNumber

            rdbBGTypeA.Checked = (.BGType = 0)
            rdbBGTypeB.Checked = (.BGType = 1)

            txtBGPoint.Text = .BGPoint
            txtBGNumber.Text = .BGNumber

            cmbBGLine.SelectedIndex = CInt(.BGLine)
            txtBGParam.Text = .BGParam
        End With
    End Sub

    ''' <summary>
    ''' Each box is checked against its minimum (1, 0, 1, 0), and the first failure throws. The
    ''' Catch shows the message, beeps and returns Nothing, so callers must test the result.
    ''' txtBGParam is not checked.
    ''' </summary>
    Public Function GetRecipe() As cAnalysisXRD
        Try
            Call CheckNumberBox(txtSMPoint, 1)
            Call CheckNumberBox(txtSMNumber, 0)
            Call CheckNumberBox(txtBGPoint, 1)
            Call CheckNumberBox(txtBGNumber, 0)

            Master.Status = ""

            Dim r As New cAnalysisXRD
            With r
                .SMPoint = txtSMPoint.Text
                .SMNumber = txtSMNumber.Text

                ' BGType is stored as "0" for type A and "1" for type B.
                .BGType = CStr(IIf(rdbBGTypeA.Checked, 0, 1))

                .BGPoint = txtBGPoint.Text
                .BGNumber = txtBGNumber.Text

                .BGLine = cmbBGLine.SelectedIndex

                .BGParam = txtBGParam.Text
            End With

            ' Writes the recipe back so the boxes show the values as the recipe's properties hold
            ' them.
            SetRecipe(r)

            Return r
        Catch ex As Exception
            Master.Status = ex.Message
            Beep()
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' CheckNumber returns a message only when the text fails. The text is then selected and
    ''' focused so the user can correct it, and the message becomes the exception shown by
    ''' GetRecipe. Min and Max default to NaN and are passed through.
    ''' </summary>
    Private Sub CheckNumberBox(ByVal TextBox As TextBox, Optional ByVal Min As Double = Double.NaN, Optional ByVal Max As Double = Double.NaN, Optional ByVal Style As String = "0")
        Dim s As String = CheckNumber(TextBox.Text, Style, Min, Max, False)
        If isObject(s) Then
            TextBox.SelectAll()
            TextBox.Select()
            Throw New Exception(s)
        End If
    End Sub

    ''' <summary>
    ''' The recipe is captured once before the loop, so the per-file SetRecipe calls made by
    ''' LoadData do not change what is executed. Each file is loaded, processed, displayed and saved
    ''' over itself; DoEvents keeps the form repainting during the batch.
    ''' </summary>
    Private Sub cmdAllAnalisys_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AllAnalisysButton.Click
        Dim r As cAnalysisXRD = Me.GetRecipe
        If isObject(r) Then

            Dim Dir As String = ShowFolderDialog(Path.GetDirectoryName(XRDData.Path))
            If Dir <> "" Then

                Using Wait As New cWait(Resource.msg.Processing, False)

                    Dim FileNames() As String
                    FileNames = System.IO.Directory.GetFiles(Dir, "*" & cXRD.Extension)

                    Dim i As Integer
                    For i = 0 To FileNames.Length - 1

                        Wait.Status(FileNames(i), -1)

                        LoadData(FileNames(i))

                        r.Execute(XRDData)
                        Build()
                        SetRecipe(XRDData.Analysis)

                        XRDData.Save(FileNames(i))

                        Application.DoEvents()
                    Next

                End Using
            End If
        End If
    End Sub

    ''' <summary>
    ''' Groups the .dat files in the chosen file's folder by CalcR2 below a threshold R2 (default
    ''' 10000), averages each group and writes the averages and a Result.csv log to the XRDArrage
    ''' work folder.
    ''' </summary>
    Private Sub mnuToolDatArrange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim Ext As String = ".dat"

        Dim Path As String = OpenDialog(DataPath("*" & Ext), "frmXRDProfile.DatArrange", "", Nothing)
        If Path <> "" Then

            Dim R2 As Double = Val(InputBox2("Input R2", 10000, "frmXRDProfile.DatArrangeLevel"))
            If Double.IsNaN(R2) = False Then
                Path = System.IO.Path.GetDirectoryName(Path)

                Dim WorkPath As String = Basic.WorkPath("XRDArrage")
                CreateDirectory(WorkPath, True)

                Using File As New cFile(WorkPath & "\Result.csv", OpenMode.Output, False)

                    Dim FileNames() As String = System.IO.Directory.GetFiles(Path, "*" & Ext)

                    Dim DatData As New List(Of cXRDDatData)
                    For Each FileName In FileNames
                        Dim Profile As New cXRDDatData(FileName)
                        DatData.Add(Profile)
                    Next

                    ' Each pass picks as representative the remaining file whose summed CalcR2 to
                    ' all others is smallest; with one file left that sum is 0.
                    Do While DatData.Count <> 0
                        Dim d1 As cXRDDatData = Nothing
                        Dim r1 As Double = Double.MaxValue
                        For Each p1 As cXRDDatData In DatData
                            Dim r0 As Double = 0
                            For Each p2 As cXRDDatData In DatData
                                If p1 IsNot p2 Then r0 += p1.CalcR2(p2)
                            Next
                            If r1 > r0 Then
                                d1 = p1
                                r1 = r0
                            End If
                        Next
                        File.Write(CSV(d1.Name, r1))

                        DatData.Remove(d1)

                        ' d2 is a fresh copy of the representative's file, so the sums build on
                        ' its own values.
                        Dim d2 As New cXRDDatData(d1.Path)
                        Dim n As Integer = 0
                        ' Removing d3 breaks the For Each, so Continue Do restarts the scan; the
                        ' loop ends only after a full scan finds nothing below R2. Each d3 needs
                        ' at least d1.Count points.
                        Do
                            For Each d3 As cXRDDatData In DatData
                                If d1 IsNot d3 Then
                                    Dim r3 As Double = d1.CalcR2(d3)

                                    If r3 < R2 Then
                                        File.Write(CSV("", d3.Name, r3, R2))

                                        For i As Integer = 0 To d1.Count - 1
                                            d2.DataY(i) += d3.DataY(i)
                                        Next

                                        n += 1
                                        DatData.Remove(d3)
                                        Continue Do
                                    End If
                                End If
                            Next
                            Exit Do
                        Loop

                        ' Averages over the members plus the representative. With R2 10000 and
                        ' others at 8000, 12000 and 9000, two are merged, n=2, and the sums are
                        ' divided by 3.
                        For i As Integer = 0 To d1.Count - 1
                            d2.DataY(i) /= (n + 1)
                        Next

                        d2.Save(System.IO.Path.Combine(WorkPath, System.IO.Path.GetFileName(d2.Path)))
                    Loop

                End Using

            End If
        End If

    End Sub

    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NextButton.Click
        NextData(1)
    End Sub

    Private Sub cmdPrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrevButton.Click
        NextData(-1)
    End Sub

    ''' <summary>
    ''' The main graph's zoom is cloned before loading and restored after it, so the view stays put
    ''' while stepping. The current file is found by case-insensitive name, and RangeLimit clamps
    ''' the move, so Next on the last file reloads it. If the name is not in the listing, nothing
    ''' happens.
    ''' </summary>
    Private Sub NextData(ByVal Flag As Integer)
        Dim g As cGraph = Graph.Graph.Clone
        Dim List() As String = System.IO.Directory.GetFiles(System.IO.Path.GetDirectoryName(XRDData.Path), "*" & cXRD.Extension)
        Dim i As Integer
        For i = 0 To List.Length - 1
            If Path.GetFileName(XRDData.Path).ToUpper = Path.GetFileName(List(i)).ToUpper Then
                i = CInt(RangeLimit(0, i + Flag, List.Length - 1))
                LoadData(List(i))

                Graph.SetGraph(g)
                Exit Sub
            End If
        Next
    End Sub


    ''' <summary>
    ''' Handles both radio buttons: type A enables point and number, and type B enables the line
    ''' choice and parameter.
    ''' </summary>
    Private Sub rdbBGTypeB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbBGTypeA.CheckedChanged, rdbBGTypeB.CheckedChanged
        txtBGPoint.Enabled = rdbBGTypeA.Checked
        txtBGNumber.Enabled = rdbBGTypeA.Checked
        cmbBGLine.Enabled = rdbBGTypeB.Checked
        txtBGParam.Enabled = rdbBGTypeB.Checked
    End Sub

    Private Sub chkProfile_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProfileCheck.CheckedChanged
        ' Only refreshes once the main graph exists and data with angles is loaded.
        If isObject(Graph) And XRDData.Angle.Count <> 0 Then Graph.View.Setup()
    End Sub


End Class
