''' <summary>
''' Reads a comma-separated, Shift-JIS measurement file into a two-dimensional Single grid, and
''' holds the colours and font used for drawing. ReadCorFile parses the first line as a header,
''' keeps its date, sample name and rate fields for the read-only properties, sizes the grid from
''' other header numbers, and fills the grid from the remaining lines. It then passes the grid to
''' DataDeviation, which rescales every cell using the grid's overall minimum and maximum. The
''' constructor sets the colours and creates the font and text brush. PeakTimes, AddAngle and
''' EyeAngle only store their values in fields. Each routine traps its errors with On Error and ends
''' without raising them.
''' </summary>
Public Class cls3DDraw

    ''背景
    Private moBkClr As Color = Color.LemonChiffon
    ''データ
    Private moDtClr As Color = Color.Crimson
    ''データ・グリッドの外枠
    Private moOutClr As Color = Color.Crimson

    ''ブラシ(背景）
    Private moBKBrsh As SolidBrush

    ''フォント
    Private moStrFont As Font
    ''フォント・ブラシ
    Private moStrBrush As SolidBrush

    ''色/Fontに使う色
    Private moFontClr As Color = Color.DarkGreen

    ''' <summary>
    ''' ReadCorFile sets these from the header only after its field-count check passes, so they are
    ''' Nothing until a read gets that far.
    ''' </summary>
    Private msDate, msCorFile, msSampleName, msXRefRate, msAlphaMax As String
    Private mfPeakTimes, mfAddAngle, mfEyeAngle As Single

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
        Set(ByVal value As Single)
            mfPeakTimes = value
        End Set
    End Property
    Public WriteOnly Property AddAngle() As Single
        Set(ByVal value As Single)
            mfAddAngle = value
        End Set
    End Property

    Public WriteOnly Property EyeAngle() As Single
        Set(ByVal value As Single)
            mfEyeAngle = value
        End Set
    End Property

    ''' <summary>
    ''' A path longer than 50 characters becomes: the first 20 characters cut back to their last
    ''' backslash, then " ... ", then the last 30 characters starting from their first backslash. If
    ''' those last 30 characters hold no backslash, Substring raises and the handler returns
    ''' Nothing.
    ''' </summary>
    Private Function ShortFileName(ByVal sfile As String) As String
        On Error GoTo L0
        Dim msFile, sPath, sName As String
        msFile = sfile
        If msFile.Length > 50 Then
            sPath = msFile.Substring(0, 20)
            sPath = sPath.Substring(0, sPath.LastIndexOf("\") + 1)
            sName = msFile.Substring(msFile.Length - 30)
            sName = sName.Substring(sName.IndexOf("\"))
            msFile = sPath & " ... " & sName
        End If
        Return msFile

L0:
    End Function


    ''XRDデータを読み込み
    Public Function ReadCorFile(ByVal sfile As String) As Single(,)
        Dim aTmp(), stmp As String
        On Error GoTo L0
        ' Code page 932 is Shift-JIS, and the reader decodes the whole file with it.
        Dim sjEnc As System.Text.Encoding = System.Text.Encoding.GetEncoding(932)

        Dim f0 As New System.IO.FileStream(sfile, System.IO.FileMode.Open, IO.FileAccess.Read)
        Dim f As New System.IO.StreamReader(f0, sjEnc)
        Dim fDat(,) As Single
        Dim Rate1, ctr, ctr1, ctr2 As Integer
        Dim Max1 As Integer
        stmp = f.ReadLine
        'パラメータ部，
        aTmp = stmp.Split(",")
        ' The header must split into exactly 18 fields. Any other count returns a 1-by-1 grid
        ' holding 0 and leaves the properties unchanged.
        If aTmp.GetUpperBound(0) <> 17 Then
            ReDim fDat(0, 0)
            f.Close()
            Return fDat
        End If
        msCorFile = sfile
        msDate = aTmp(0).Replace("""", "")
        msSampleName = aTmp(1).Replace("""", "")
        msXRefRate = aTmp(5).Replace("""", "")
        msAlphaMax = aTmp(13)
        ' Header fields 12 to 17 size the grid, and each Integer assignment rounds its fractional
        ' result. With field 15 equal to 1 the grid has 360 columns. With fields 12, 13 and 14
        ' equal to 0, 90 and 5, ctr is 18, so rows 0 to 18 hold data and row 19 is the extra row.
        Rate1 = 360 / Val(aTmp(15))
        Max1 = Val(aTmp(17))
        ctr = (Val(aTmp(13)) - Val(aTmp(12))) / Val(aTmp(14))
        ReDim fDat(0 To ctr + 1, 0 To Rate1 - 1)
        ctr1 = 0
        ctr2 = 0
        stmp = f.ReadLine
        ' Each line fills the next column of the current row, and after Max1 values the next row
        ' starts. Reading stops once row ctr is filled or the file ends. If Max1 is larger than
        ' Rate1, the write raises and control jumps to L0.
        Do Until stmp Is Nothing
            fDat(ctr2, ctr1) = Val(stmp)
            ctr1 += 1
            If ctr1 >= Max1 Then
                ctr1 = 0
                ctr2 += 1
                If ctr2 > ctr Then Exit Do
            End If
            stmp = f.ReadLine
        Loop
        'データが一周でない場合は改行を入れる
        For ctr1 = 0 To Max1 - 1
            fDat(ctr + 1, ctr1) = 0
        Next
        f.Close()
        fDat = DataDeviation(fDat)
        Return fDat
' Reached on any error. Closing the reader also closes its stream, and because there is no Return
' here the function yields Nothing.
L0:
        If f IsNot Nothing Then
            f.Close()
        ElseIf f0 IsNot Nothing Then
            f0.Close()
        End If
    End Function


    Public Sub New()
        Dim aTmp() As String
        On Error GoTo L0
        Dim sTmp As String = Nothing
        aTmp = Nothing

        ' Each string holds three hex literals that CInt turns into red, green and blue; for
        ' example, &H7B,&H68,&HEE gives 123, 104, 238. These values replace the field
        ' initialisers.
        sTmp = "&HFF,&HFF,&HFF"
        aTmp = sTmp.Split(",")
        moBkClr = Color.FromArgb(255, CInt(aTmp(0)), CInt(aTmp(1)), CInt(aTmp(2)))

        sTmp = "&H7B,&H68,&HEE"
        aTmp = sTmp.Split(",")
        moDtClr = Color.FromArgb(255, CInt(aTmp(0)), CInt(aTmp(1)), CInt(aTmp(2)))

        sTmp = "&HFF,&H0,&H0"
        aTmp = sTmp.Split(",")
        moOutClr = Color.FromArgb(255, CInt(aTmp(0)), CInt(aTmp(1)), CInt(aTmp(2)))

        sTmp = "&H0,&H50,&H50"
        aTmp = sTmp.Split(",")
        moFontClr = Color.FromArgb(255, CInt(aTmp(0)), CInt(aTmp(1)), CInt(aTmp(2)))

        moStrFont = New Font("MS UI Gothic", 12)
        moStrBrush = New SolidBrush(moFontClr)
        Exit Sub

L0:
    End Sub

    ''偏差をかける
    Private Function DataDeviation(ByRef fData(,) As Single) As Single(,)
        On Error GoTo L0
        Dim fMin, fMax As Single
        Dim ctr0, ctr1 As Integer
        Dim MaxR As Integer = fData.GetUpperBound(0)
        Dim MaxP As Integer = fData.GetUpperBound(1)
        fMin = fData(0, 0)
        fMax = fData(0, 0)
        For ctr0 = 0 To MaxR
            For ctr1 = 0 To MaxP
                fMin = Math.Min(fData(ctr0, ctr1), fMin)
                fMax = Math.Max(fData(ctr0, ctr1), fMax)
            Next
        Next
        For ctr0 = 0 To MaxR
            For ctr1 = 0 To MaxP
                fData(ctr0, ctr1) = (fData(ctr0, ctr1) - fMin) / fMax * 5
            Next
        Next
        Return fData
L0:
    End Function


End Class
