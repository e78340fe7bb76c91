' Loads a grid of numbers from a Shift_JIS text file and scales it for a 3D plot, using display
' colours taken from the INI settings. The constructor reads four R,G,B colours through
' GetProfileStr. ReadCorFile parses an 18-field header, keeps header text for the read-only
' properties, fills the grid row by row, appends a zero row and passes the grid to DataDeviation.
' Each non-property method logs its errors through WriteErrLog and does not rethrow them.
Imports System.Drawing
Public Class cls3DDraw
    Inherits clsMyClass

#Region "フィールド定義"
    Private moBkClr As System.Drawing.Color = Color.LemonChiffon
    Private moDtClr As System.Drawing.Color = Color.Crimson
    Private moOutClr As System.Drawing.Color = Color.Crimson
    Private moBKBrsh As SolidBrush
    Private moStrFont As Font
    Private moStrBrush As SolidBrush
    Private moFontClr As Color = Color.DarkGreen
    Private msDate, msCorFile As String
    Private msSampleName As String
    Private msXRefRate As String
    Private msAlphaMax As String

    Private mfPeakTimes As Single
    Private mfAddAngle As Single
    Private mfEyeAngle As Single
#End Region

#Region "プロパティ"
    Public ReadOnly Property MesDateS() As String
        Get
            Return msDate
        End Get
    End Property
    Public ReadOnly Property CorFile() As String
        Get
            Return msCorFile
        End Get
    End Property
    Public ReadOnly Property SampleName() As String
        Get
            Return msSampleName
        End Get
    End Property
    Public ReadOnly Property XRefRate() As String
        Get
            Return msXRefRate
        End Get
    End Property
    Public WriteOnly Property PeakTimes() As Single
        Set(ByVal Value As Single)
            mfPeakTimes = Value
        End Set
    End Property
    Public WriteOnly Property AddAngle() As Single
        Set(ByVal Value As Single)
            mfAddAngle = Value
        End Set
    End Property
    Public WriteOnly Property EyeAngle() As Single
        Set(ByVal Value As Single)
            mfEyeAngle = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Paths longer than 50 characters are shortened to the prefix up to the last backslash within
    ''' the first 20 characters, then " ... ", then the tail from the first backslash within the
    ''' last 30. Example: a 60-character path with a backslash at index 12 and another starting its
    ''' last 25 characters gives its first 13 characters + " ... " + its last 25. If the last 30
    ''' characters contain no backslash, Substring(-1) raises and Nothing is returned.
    ''' </summary>
    Private Function ShortFileName(ByVal sfile As String) As String
        On Error GoTo L0

        Dim sShort, sF, sL As String

        sShort = sfile

        If sShort.Length > 50 Then
            sF = sShort.Substring(0, 20)
            sF = sF.Substring(0, sF.LastIndexOf("\") + 1)
            '20ひとつめの \　を含む
            sL = sShort.Substring(sShort.Length - 30)
            sL = sL.Substring(sL.IndexOf("\"))
            '30- きり出した \ を含む
            sShort = sF & " ... " & sL
        End If

        Return sShort

        Exit Function
L0:
        WriteErrLog("ShortFileName", "")
    End Function
    ''' <summary>
    ''' Example: with header fields 12=0, 13=90, 14=1, 15=1 and 17=360, iMax is 90 and ang is 360,
    ''' so the array is 92 by 360. Rows 0 to 90 take data and row 91 is the zero row. Values are
    ''' read one per line, with field 17 values per row, and that count must not exceed ang. Errors
    ''' return Nothing.
    ''' </summary>
    Public Function ReadCorFile(ByVal sfile As String) As Single(,)

        On Error GoTo L0
        Dim strTemp() As String
        Dim oSr As System.Text.Encoding
        oSr = System.Text.Encoding.GetEncoding(932) 'shift_jis
        Dim oFs As IO.FileStream = New IO.FileStream(sfile, IO.FileMode.Open, IO.FileAccess.Read)
        Dim streamReader As New IO.StreamReader(oFs, oSr)
        Dim r As String
        Dim i, C, ang, radi, iMax As Integer
        Dim dat(,) As Single

        r = streamReader.ReadLine()

        strTemp = r.Split(",")

        ' A header without exactly 18 fields yields a 1×1 array, not Nothing. An empty file leaves
        ' r as Nothing, so Split fails into the error path.
        If strTemp.GetUpperBound(0) <> 17 Then
            streamReader.Close()
            Return New Single(0, 0) {}
        End If
        msCorFile = sfile
        msDate = strTemp(0).Replace("""", "")
        msSampleName = strTemp(1).Replace("""", "")

        msXRefRate = strTemp(5).Replace("""", "")
        msAlphaMax = strTemp(13)

        ' Val returns a Double and assigning it to an Integer rounds, so a step of 7 gives 51
        ' columns.
        ang = 360 / Val(strTemp(15))
        radi = Val(strTemp(17))
        iMax = (Val(strTemp(13)) - Val(strTemp(12))) / Val(strTemp(14))
        ReDim dat(iMax + 1, ang - 1)


        i = 0
        C = 0

        r = streamReader.ReadLine
        ' Lines after row iMax are ignored, and if the file ends early the unfilled cells stay 0.
        Do Until r Is Nothing
            dat(i, C) = Val(r)

            C = C + 1
            If C >= radi Then
                C = 0
                i = i + 1
                If i > iMax Then
                    Exit Do
                End If
            End If
            r = streamReader.ReadLine()
        Loop


        For C = 0 To radi - 1
            dat(iMax + 1, C) = 0
        Next

        streamReader.Close()

        WriteLog("ReadCorFile", "------------------------- ")
        WriteLog("ReadCorFile", "ファイル> " & sfile)
        WriteLog("ReadCorFile", "R> " & (iMax + 1))
        WriteLog("ReadCorFile", "C> " & radi)
        WriteLog("ReadCorFile", "M> " & ((iMax + 1) * radi))


        ' The zero row takes part in the scaling, so the minimum used there is never above 0.
        dat = DataDeviation(dat)

        ReadCorFile = dat

        Exit Function
L0:
        WriteErrLog("ReadCorFile", "")
        If oFs IsNot Nothing Then oFs.Close()
    End Function

    ''' <summary>
    ''' CInt accepts the &amp;H hex form used by the defaults. A value with fewer than three parts
    ''' raises, which skips the remaining colours and the font and brush creation.
    ''' </summary>
    Public Sub New()
        Dim strData As String = Nothing
        Dim strList() As String = Nothing

        On Error GoTo L0
        strData = BasPrivateProfile.GetProfileStr("FORM_3D_PICTURE", "COLOR_OF_BACKGROUND", "&HFF,&HFF,&HFF", gsINISetting)
        strList = strData.Split(",")
        moBkClr = System.Drawing.Color.FromArgb(255, CInt(strList(0)), CInt(strList(1)), CInt(strList(2)))

        strData = BasPrivateProfile.GetProfileStr("FORM_3D_PICTURE", "COLOR_OF_DATA", "&H7B,&H68,&HEE", gsINISetting)
        strList = strData.Split(",")
        moDtClr = System.Drawing.Color.FromArgb(255, CInt(strList(0)), CInt(strList(1)), CInt(strList(2)))

        strData = BasPrivateProfile.GetProfileStr("FORM_3D_PICTURE", "COLOR_OF_OUTSIDE_CIRLCLE", "&HFF,&H0,&H0", gsINISetting)
        strList = strData.Split(",")
        moOutClr = System.Drawing.Color.FromArgb(255, CInt(strList(0)), CInt(strList(1)), CInt(strList(2)))

        strData = BasPrivateProfile.GetProfileStr("FORM_3D_PICTURE", "COLOR_OF_FONT", "&H0,&H50,&H50", gsINISetting)
        strList = strData.Split(",")
        moFontClr = System.Drawing.Color.FromArgb(255, CInt(strList(0)), CInt(strList(1)), CInt(strList(2)))

        moStrFont = New System.Drawing.Font("MS UI Gothic", 12)
        moStrBrush = New System.Drawing.SolidBrush(moFontClr)

        Exit Sub
L0:
        WriteErrLog("New", "")
    End Sub

    ''' <summary>
    ''' Each cell becomes (v − min) / max × 5. Example: with min 0 and max 10, a value of 4 gives
    ''' 2.0. fData is changed in place and the same array is returned. A maximum of 0 yields Single
    ''' infinity or NaN rather than an error.
    ''' </summary>
    Private Function DataDeviation(ByRef fData(,) As Single) As Single(,)
        On Error GoTo L0
        Dim fMin, fMax As Single
        Dim R, RMax, C, CMax As Integer
        RMax = fData.GetUpperBound(0)
        CMax = fData.GetUpperBound(1)
        fMin = fData(0, 0)
        fMax = fData(0, 0)

        'Find MinMax
        For R = 0 To RMax
            For C = 0 To CMax
                fMin = System.Math.Min(fData(R, C), fMin)
                fMax = System.Math.Max(fData(R, C), fMax)
            Next
        Next

        For R = 0 To RMax
            For C = 0 To CMax
                fData(R, C) = (fData(R, C) - fMin) / fMax * 5.0
            Next
        Next

        DataDeviation = fData

        Exit Function
L0:
        WriteErrLog("DataDeviation", "")
    End Function
End Class
