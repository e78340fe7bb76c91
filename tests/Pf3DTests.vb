Imports pf3D

'pf3D (001): ReadCorFile, MyReDrowCtrl, frm3D の Save Image / Quit, INI
Public Class Pf3DTests
    Private Shared ReadOnly Sample As String = Path.Combine(Path.GetDirectoryName(GetType(Pf3DTests).Assembly.Location), "data", "sample.pf3")

    Private Shared Function TempIni(ParamArray Lines() As String) As String
        Dim Ini = Path.Combine(Path.GetTempPath(), "pf3d_" & Guid.NewGuid.ToString("N") & ".ini")
        File.WriteAllLines(Ini, Lines)
        Return Ini
    End Function

    <Fact>
    Public Sub ReadCorFile_ReadsGridAndHeader()
        Dim Draw As New cls3DDraw
        Dim Data = Draw.ReadCorFile(Sample)
        Assert.Equal(19, Data.GetUpperBound(0))
        Assert.Equal(71, Data.GetUpperBound(1))
        Assert.Equal(5.0F, Data.Cast(Of Single).Max(), 3)
        Assert.Equal(0.0F, Data(19, 10))
        Assert.Equal("Cu-rolled-A", Draw.SampleName)
        Assert.Equal("2024/05/14 10:23:45", Draw.MesDateS)
    End Sub

    <Fact>
    Public Sub ReadCorFile_RejectsBadHeaderAndGrid()
        Dim Draw As New cls3DDraw
        Dim Short17 = Path.GetTempFileName()
        File.WriteAllLines(Short17, {"""d"",""s"",1,2,3,4,5,6,7,8,9,10,0,90,5,5,360", "1"})
        Dim Data = Draw.ReadCorFile(Short17)
        Assert.Equal(0, Data.GetUpperBound(0))
        Assert.Equal(0, Data.GetUpperBound(1))
        Assert.Null(Draw.SampleName)
        Dim ZeroStep = Path.GetTempFileName()
        File.WriteAllLines(ZeroStep, {"""d"",""s"",1,2,3,4,5,6,7,8,9,10,0,90,5,0,360,72", "1"})
        Assert.Null(Draw.ReadCorFile(ZeroStep))
    End Sub

    <Fact>
    Public Sub MyReDrowCtrl_DrawsMeshThatTurns()
        Dim Draw As New cls3DDraw
        Dim Data = Draw.ReadCorFile(Sample)
        Dim Box As New PictureBox With {.Image = New Bitmap(200, 160)}
        Draw.PeakTimes = 20
        Draw.EyeAngle = 45
        Draw.AddAngle = 0
        Assert.True(Draw.MyReDrowCtrl(Data, Box))
        Dim First = CType(Box.Image.Clone(), Bitmap)
        Draw.AddAngle = 30
        Draw.MyReDrowCtrl(Data, Box)
        Dim Second = CType(Box.Image, Bitmap)
        Dim Colors As New HashSet(Of Integer)
        Dim Changed = 0
        For x = 0 To 199 Step 2
            For y = 0 To 159 Step 2
                Colors.Add(First.GetPixel(x, y).ToArgb)
                If First.GetPixel(x, y) <> Second.GetPixel(x, y) Then Changed += 1
            Next
        Next
        Assert.True(Colors.Count > 2)
        Assert.True(Changed > 50)
    End Sub

    <Fact>
    Public Sub Frm3D_SavesImageAtPrintSizeAndBarsOnClose()
        Dim Ini = TempIni("[FORM_SAVE_PICTURE]", "PRINT_WIDTH=320", "PRINT_HEIGHT=200")
        basGroval.gsINISetting = Ini
        Dim Folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Folder)
        Dim Pf3 = Path.Combine(Folder, "s.pf3")
        File.Copy(Sample, Pf3)
        Dim Form As New frm3D
        Form.Show()
        Application.DoEvents()
        Dim Draw = GetType(frm3D).GetField("mo3DDraw", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Form)
        GetType(frm3D).GetField("msCorfile", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(Form, Pf3)
        GetType(frm3D).GetField("mfData3D", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(Form, Draw.ReadCorFile(Pf3))
        Form.scrRoute.Value = 90
        Form.btnSave.PerformClick()
        Using Saved As New Bitmap(Path.Combine(Folder, "s_3D.bmp"))
            Assert.Equal(320, Saved.Width)
            Assert.Equal(200, Saved.Height)
        End Using
        Form.Close()
        Assert.Equal("90", BasPrivateProfile.GetProfileStr("FORM_SCROLEBAR", "ROTATION_VALUE", "", Ini))
    End Sub

    <Fact>
    Public Sub ProfileStr_ReadsBackAndWritesDefaultForMissingKey()
        Dim Ini = TempIni("[Sys]", "Color = 1,2,3", "Quoted=""a b""")
        Assert.Equal("1,2,3", BasPrivateProfile.GetProfileStr("SYS", "color", "x", Ini))
        Assert.Equal("a b", BasPrivateProfile.GetProfileStr("Sys", "Quoted", "x", Ini))
        Assert.Equal("dflt", BasPrivateProfile.GetProfileStr("Sys", "Missing", "dflt", Ini))
        Assert.Contains("Missing=dflt", File.ReadAllText(Ini))
        Assert.True(BasPrivateProfile.WriteProfileStr("New", "Key", "v1", Ini))
        Assert.True(BasPrivateProfile.WriteProfileStr("New", "Key", "v2", Ini))
        Assert.Equal("v2", BasPrivateProfile.GetProfileStr("New", "Key", "x", Ini))
        Assert.Equal(42, BasPrivateProfile.GetPrivateProfileInt("Sys", "Missing2", 42, Ini))
        BasPrivateProfile.WriteProfileStr("Sys", "N", "17abc", Ini)
        Assert.Equal(17, BasPrivateProfile.GetPrivateProfileInt("sys", "n", 0, Ini))
    End Sub
End Class
