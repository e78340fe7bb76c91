Imports System.IO

Imports Ionic.Zip
Imports Microsoft.Win32

Public Module mTool
    Public FormConsole As Form
    Public ListConsole As New ListBox
    Sub DebugConsole(ParamArray Text() As String)

        ' The console form is created once, on first use, and then reused.
        If IsNothing(FormConsole) Then
            FormConsole = New Form
            With FormConsole
                .Text = "Console"
                .Size = New Size(500, 300)
                .Controls.Add(ListConsole)
                ListConsole.Dock = DockStyle.Fill
                .Show()
            End With
        End If
        ListTerminal(ListConsole, CSV(Text), 100)

    End Sub
    <DebuggerStepThrough()> _
    Public Function MsgY(ByVal Japan As String, Optional ByVal [English] As String = Nothing) As String
        ' Japanese is returned under a ja-JP culture or when no English text is given.
        If Application.CurrentCulture.Name = "ja-JP" Or IsNothing(English) Then
            Return Japan
        Else
            Return English
        End If
    End Function
    Public Sub SetNumber(ByVal TextBox As TextBox, ByVal Text As String)
        ' 数値表示
        TextBox.Text = Text
        TextBox.TextAlign = HorizontalAlignment.Right
    End Sub

    Public Function NewToolStripButton(ByVal Text As String, Optional ByVal Enabled As Boolean = True, Optional ByVal Visible As Boolean = True) As ToolStripButton

        Dim ToolStripItem As ToolStripButton

        ToolStripItem = New ToolStripButton(Text)
        With ToolStripItem
            .Enabled = Enabled
            .Visible = Visible
        End With

        Return ToolStripItem

    End Function
#If Not EDITION004 Then
    Public Function MakeElementList(ByVal Data() As Boolean) As String
        Dim S As String = ""

        For i As Integer = 0 To Data.Count - 1
            If Data(i) Then
                ' Position i maps to AtomBase(i), mirroring SplitElementList.
                S = CSV(S, AtomBase(i).Name)
            End If
        Next

        Return S
    End Function
#End If
#If Not EDITION004 Then
    Public Function SplitElementList(ByVal Text As String) As Boolean()
        Dim Data(AtomMax - 1) As Boolean
        Dim Dim1() As String
        Dim S As String

        If Text <> "" Then
            Dim1 = Split(Text, ",")
            For Each S In Dim1
                ' Every name must exist in AtomData. The array is sized AtomMax, so indexes must
                ' stay below it.
                Data(AtomData(S).Index) = True
            Next
        End If

        Return Data
    End Function
#End If
    Public Function CalcDeadRate2(ByVal Live As Double, ByVal Real As Double) As Double
        ' Example: Live 90, Real 100 gives 10. A Real of 0 yields an infinite or NaN result.
        Return (1 - Live / Real) * 100
    End Function
    Public Function MakeDeadRate(ByVal Live As Double, ByVal Real As Double) As String
        Return CalcDeadRate2(Live, Real)
    End Function
#If Not EDITION004 Then
    <DebuggerStepThrough()> _
    Public Function DataPath(Optional ByVal Name As String = "") As String
        ' Falls back to C:\Data when no DataPath setting is stored.
        Dim Path As String = GetSystemValue("DataPath", "C:\Data")
        Return System.IO.Path.Combine(Path, Name)
    End Function
#End If
    Public Sub ClearDataGridView(ByVal Grid As DataGridView)
        With Grid
            .Columns.Clear()
            .Rows.Clear()
            .AllowUserToAddRows = False
            .ReadOnly = True
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells
        End With
    End Sub
    Public Sub SetDataGridView(ByVal List As cList, ByVal Grid As DataGridView, Optional ByVal Font As Font = Nothing)
        With Grid

            ' Only the row count is compared. When rows match, the cells are updated in place, so
            ' the column count must also be unchanged or Cells(x) goes out of range.
            If .RowCount = List.CountY Then
                UpdateDataGridView(Grid, List, Font)
            Else

                ClearDataGridView(Grid)

                ' 行ヘッダーの幅指定
                .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders
                ' 列の設定
                For x As Integer = 0 To List.CountX - 1
                    .Columns.Add(List.TitleX(x), List.TitleX(x))

                    ' 文字種に合わせて列幅自動調整
                    .Columns(.Columns.Count - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
                    .Columns(.Columns.Count - 1).SortMode = DataGridViewColumnSortMode.NotSortable
                    .Columns(.Columns.Count - 1).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                Next
                ' 行の設定
                For y As Integer = 0 To List.CountY - 1
                    .Rows.Add()
                    With .Rows(.RowCount - 1)
                        ' ヘッダー行の設定
                        .HeaderCell.Value = List.TitleY(0, y)
                        ' 行の各セル設定
                        For x As Integer = 0 To List.CountX - 1
                            .Cells(x).Value = List(x, y)
                            If isObject(Font) Then
                                .Cells(x).Style.Font = Font
                            End If
                            If List.Align(x, y) = eAlign.Right Then

                                ' 数値
                                .Cells(x).Style.Alignment = DataGridViewContentAlignment.MiddleRight

                            ElseIf List.Align(x, y) = eAlign.Center Then

                                ' 文字列
                                .Cells(x).Style.Alignment = DataGridViewContentAlignment.MiddleCenter

                            End If
                            If List.Color(x, y) <> "" Then
                                .Cells(x).Style.ForeColor = ConvColor(List.Color(x, y))
                            End If
                            If List.Back(x, y) <> "" Then
                                .Cells(x).Style.BackColor = ConvColor(List.Back(x, y))
                            End If
                        Next
                    End With
                Next
            End If
        End With
    End Sub

    Public Sub UpdateDataGridView(ByVal Grid As DataGridView, ByVal List As cList, Optional ByVal Font As Font = Nothing)
        With Grid

            For y As Integer = 0 To List.CountY - 1
                With .Rows(y)
                    For x As Integer = 0 To List.CountX - 1
                        .Cells(x).Value = List(x, y)
                        If isObject(Font) Then
                            .Cells(x).Style.Font = Font
                        End If
                        ' Left alignment and empty color strings leave the cell's earlier style in
                        ' place. A reused cell keeps alignment and colors from the previous fill.
                        If List.Align(x, y) = eAlign.Right Then

                            ' 数値
                            .Cells(x).Style.Alignment = DataGridViewContentAlignment.MiddleRight

                        ElseIf List.Align(x, y) = eAlign.Center Then

                            ' 文字列
                            .Cells(x).Style.Alignment = DataGridViewContentAlignment.MiddleCenter

                        End If
                        If List.Color(x, y) <> "" Then
                            .Cells(x).Style.ForeColor = ConvColor(List.Color(x, y))
                        End If
                        If List.Back(x, y) <> "" Then
                            .Cells(x).Style.BackColor = ConvColor(List.Back(x, y))
                        End If
                    Next
                End With
            Next
        End With
    End Sub
    ' テキストファイル書き込み
#If Not EDITION004 Then
    Public Sub SaveText(ByVal Path As String, ByVal Text As String)

        Using File As New cFile(Path, OpenMode.Output, False)
            File.Write(Text)
        End Using

    End Sub
#End If
    ' ディム宣言の両端のスペース削除
    Public Function TrimDimText(ByVal Text() As String) As String()
        Dim Dim1(Text.Length - 1) As String

        ' スペース削除
        For i As Integer = 0 To Text.Length - 1
            Dim1(i) = Trim(Text(i))
        Next

        Return Dim1
    End Function
    ' csv内の行要素の追加
    Public Function AddText(ByVal Line As String, ByVal Text As String, Optional ByVal Sep As String = ",") As String

        ' An empty Line gets no leading separator. Example: "" + "a" gives "a", and "a" + "b"
        ' gives "a,b".
        If Line = "" Then
            ' 追加元の行が空の場合
            Return Text
        Else
            ' 追加元の行が空では無い場合
            Return Line & Sep & Text
        End If

    End Function
    ' 履歴の出力
    Public Sub HistoryOutput(ByVal Name As String, ByVal Title As String, ByVal ParamArray Text() As String)
        Dim Path As String
        Dim Line As String

        Title &= vbCrLf
        Line = CSV(Text) & vbCrLf

        Path = System.IO.Path.GetDirectoryName(System.IO.Path.GetDirectoryName(Application.ExecutablePath)) & "\History\" & Name & ".csv"
        Path = SystemPath(Name & ".csv")

        CreateDirectory(System.IO.Path.GetDirectoryName(Path), False)
        ' The title row is written only when the file is new, so each history file starts with one
        ' header.
        If IO.File.Exists(Path) Then
            My.Computer.FileSystem.WriteAllText(Path, Line, True)
        Else
            My.Computer.FileSystem.WriteAllText(Path, Title & Line, True)
        End If
    End Sub

    Public Function CalcMinStyle(ByVal Data As Double) As String
        Dim Z As Integer

        ' Chooses enough decimals to show Data. Example: 0.003 gives ceil(2.52) = 3, so "0.000".
        ' Values of 0.1 and above still get one decimal, "0.0".
        Z = Math.Max(1, Math.Ceiling(-Math.Log10(Data)))

        Return "0." & New String("0"c, Z)
    End Function
    ' x軸のメモリ幅を算出
    Public Function CalcAxis(ByRef d1 As Double, ByRef d2 As Double, ByVal Space As Integer) As Double
        Dim dx As Double
        Dim n10 As Integer
        Dim n2 As Integer

        ' Divides the span into Space steps and rounds the step to 1, 2 or 5 times a power of ten.
        ' It then widens d1 and d2 outward to multiples of that step.
        dx = Math.Abs(d2 - d1) / Space
        If dx <> 0 Then
            ' 10の何乗か
            n10 = Math.Floor(Math.Log10(dx))
            ' 値を1－10の間の値にする
            n2 = dx / (10 ^ n10)
            ' 気の利いた値にする
            Select Case n2
                Case 1, 2
                    n2 = 2
                Case 3, 4, 5
                    n2 = 5
                Case 6, 7, 8, 9
                    n2 = 1
                    n10 = n10 + 1
            End Select
            ' Example: d1=0, d2=37, Space=5 give a raw step of 7.4. The digit 7 becomes 1·10^1, so
            ' the step is 10 and d2 becomes 40. When d1 = d2, the step is 0 and the bounds stay
            ' unchanged.
            dx = n2 * (10 ^ n10)

            If d1 < d2 Then
                d1 = Math.Floor(d1 / dx) * dx
                d2 = Math.Ceiling(d2 / dx) * dx
            Else
                d1 = Math.Floor(d1 / dx) * dx
                d2 = Math.Ceiling(d2 / dx) * dx
            End If
        End If

        Return dx
    End Function

    Public Sub ThrowMsg(ByVal Japan As String)
        Throw New Exception(Japan)
    End Sub

    Public Function MakeStyle(ByVal List As List(Of String)) As String
        Dim S As String = ""
        Dim Size As String

        For Each T As String In List
            ' Keeps the format with the most decimals. Example: "1", "2.5", "3.125" give "0.000".
            Size = MakeStyle(T)
            If Size.Length > S.Length Then
                S = Size
            End If
        Next

        Return S

    End Function
    Public Function MakeStyle(ByVal Text As String) As String
        Dim Z As Integer

        Z = Text.IndexOf(".")
        If Z = -1 Then
            Return "0"
        Else
            Return "0." & New String("0"c, Text.Length - Z - 1)
        End If
    End Function

    Public Function ListToString(ByVal List As List(Of String)) As String()
        Dim Dim1(List.Count - 1) As String

        For x As Integer = 0 To List.Count - 1
            Dim1(x) = List(x)
        Next

        Return Dim1
    End Function
    ' Nothing の要素を削除
    Public Function TrimNullText(ByVal Text() As String) As String()
        Dim Dim1() As String
        Dim C As Integer
        Dim D As Integer

        For Each T As String In Text
            If isObject(T) Then
                C += 1
            End If
        Next

        ReDim Dim1(C - 1)

        For Each T As String In Text
            If isObject(T) Then
                Dim1(D) = T
                D += 1
            End If
        Next

        Return Dim1

    End Function
    ''' <summary>
    ''' 数値判定
    ''' </summary>
    ''' <param name="Text">文字列</param>
    ''' <param name="Min">最小値</param>
    ''' <param name="Max">最大値</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ThrowChangeValue(ByRef Text As String, Optional ByVal Min As Double = Double.NaN, Optional ByVal Max As Double = Double.NaN) As Double
        Dim D As Double

        If IsNumeric(Text) = False Then
            ThrowMsg(Resource.msg.NotNumericalValue & ":" & Text)
        End If

        D = Val(Text)
        ' Text is handed back rewritten as the parsed number. A NaN limit means that side is not
        ' checked.
        Text = D
        If Double.IsNaN(Min) = False Then
            If (Min <= D) = False Then
                ThrowMsg(Resource.msg.SmallValue & ":" & Text)
            End If
        End If
        If Double.IsNaN(Max) = False Then
            If (D <= Max) = False Then
                ThrowMsg(Resource.msg.BigValue & ":" & Text)
            End If
        End If

    End Function
    Public Sub ThrowError3(ByVal Text As String)
        ThrowMsg(Resource.msg.Error & ":" & Text)
    End Sub
    <DebuggerStepThrough()> _
    Public Function TablePath(Optional ByVal Name As String = "") As String
        Dim Path As String

        ' Two levels up from the executable, so an exe in C:\App\Bin resolves to C:\App\Table.
        Path = System.IO.Path.GetDirectoryName(System.IO.Path.GetDirectoryName(Application.ExecutablePath))
        Path &= "\Table"

        Return IO.Path.Combine(Path, Name)
    End Function
    <DebuggerStepThrough()> _
    Public Function FPPath(Optional ByVal Name As String = "") As String
        Dim Path As String

        Path = System.IO.Path.GetDirectoryName(System.IO.Path.GetDirectoryName(Application.ExecutablePath))
        Path &= "\FP"

        Return IO.Path.Combine(Path, Name)
    End Function
    <DebuggerStepThrough()> _
    Public Function JudgePath(Optional ByVal Name As String = "") As String
        Dim Path As String

        Path = System.IO.Path.GetDirectoryName(System.IO.Path.GetDirectoryName(Application.ExecutablePath))
        Path &= "\Judge"

        Return IO.Path.Combine(Path, Name)
    End Function

    Public Function TextSplit(ByVal Text As String) As String()
        Dim F As Boolean
        Dim List As New ArrayList
        Dim Dim1() As String
        Dim S As String
        Dim w As String

        S = ""
        For i As Integer = 0 To Text.Length - 1
            w = Text.Substring(i, 1)
            ' Each quote flips the in-quotes flag, so commas inside quotes stay in the field, and
            ' a doubled quote flips it twice, leaving the state unchanged. Example: a,"b,c","d""e"
            ' gives a | b,c | d"e.
            If w = Chr(&H22) Then
                F = Not F
            End If
            If F = True Or w <> "," Then
                S &= w
            Else
                If w = "," Then
                    '他の部分に移る。
                    List.Add(S)
                    S = ""
                Else
                    S &= w
                End If
            End If
        Next
        List.Add(S)

        ReDim Dim1(List.Count - 1)
        For i As Integer = 0 To List.Count - 1
            Text = List(i)
            '""を変換
            If Text.Substring(0, 1) = Chr(&H22) Then
                Text = Text.Substring(1)
            End If
            If Text.Substring(Text.Length - 1, 1) = Chr(&H22) Then
                Text = Text.Substring(0, Text.Length - 1)
            End If
            S = ""
            For j As Integer = 0 To Text.Length - 1
                If j = Text.Length - 1 Then
                    S &= Text.Substring(j, 1)
                Else
                    ' Collapses each doubled quote into one. The j += 1 skips the second quote so
                    ' it is not copied again.
                    If Text.Substring(j, 2) = Chr(&H22) & Chr(&H22) Then
                        S &= Chr(&H22)
                        j += 1
                    Else
                        S &= Text.Substring(j, 1)
                    End If
                End If
            Next

            Dim1(i) = S
        Next

        Return Dim1

    End Function
    Public Function CalcStyle(ByVal Text As String) As String
        Dim Dim1() As String

        Dim1 = Split(Text, ".")
        ' More than one dot gives "0". Example: "3.140" gives "0.000".
        If Dim1.Length = 2 Then
            Return "0." & New String("0"c, Len(Dim1(1)))
        Else
            Return "0"
        End If
    End Function

    ' ディム宣言の特定行を削除
    Public Function RemoveDimText(ByVal Text() As String, ByVal Line As String) As String()
        Dim Dim1(Text.Length - 1) As String

        For i As Integer = 0 To Text.Length - 1
            ' Matching lines are left as Nothing. The overload then drops them, because Nothing
            ' compares equal to "" in string comparison.
            If Text(i) <> Line Then
                Dim1(i) = Text(i)
            End If
        Next

        ' Original empty lines are removed as well.
        Return RemoveDimText(Dim1)
    End Function
    ' ディム宣言の空の行を削除
    Public Function RemoveDimText(ByVal Text() As String) As String()
        Dim Dim1() As String
        Dim C As Integer
        Dim D As Integer

        For i As Integer = 0 To Text.Length - 1
            If Text(i) <> "" Then
                C += 1
            End If
        Next

        ReDim Dim1(C - 1)

        For i As Integer = 0 To Text.Length - 1
            If Text(i) <> "" Then
                Dim1(D) = Text(i)
                D += 1
            End If
        Next

        Return Dim1
    End Function
    ''' <summary>
    ''' 直線近似
    ''' </summary>
    ''' <param name="pa">傾き</param>
    ''' <param name="pb">y切片</param>
    ''' <param name="dx">x要素</param>
    ''' <param name="dy">y要素</param>
    ''' <returns>成否</returns>
    ''' <remarks></remarks>
    Public Function LineST(ByRef pa As Double, ByRef pb As Double, ByVal dx As List(Of Double), ByVal dy As List(Of Double)) As Boolean
        Dim sx2 As Double
        Dim sy2 As Double
        Dim sy As Double
        Dim sxy As Double
        Dim sx As Double
        Dim a As Double
        Dim b As Double
        Dim N As Integer
        N = dx.Count()
        ' The count comes from dx alone, so dy must hold at least as many items.
        For i As Integer = 0 To N - 1
            sy2 = sy2 + dy(i) * dy(i)
            sx2 = sx2 + dx(i) * dx(i)
            sy = sy + dy(i)
            sxy = sxy + dx(i) * dy(i)
            sx = sx + dx(i)
        Next
        ' Both divisors are N·Σx² − (Σx)², which is zero when all x are equal or the list is
        ' empty. In that case False is returned and pa and pb are left as they were.
        a = N * sx2 - sx * sx
        b = N * sx2 - sx * sx
        If a <> 0 And b <> 0 Then
            ' Least-squares slope and intercept. Example: (0,1), (1,3), (2,5) give N=3, Σx=3,
            ' Σx²=5, Σy=9, Σxy=13, divisor 6, so pa = (39−27)/6 = 2 and pb = (45−39)/6 = 1.
            pa = (N * sxy - sy * sx) / a
            pb = (sx2 * sy - sxy * sx) / b
            Return True
        Else
            Return False
        End If
    End Function
    Public Sub CriticalError(ByVal Text As String)
        MsgBox(Text, MsgBoxStyle.Critical, "Critical Error")
    End Sub
    Public Sub ThrowFileOpen(ByVal Path As String)
        If IO.File.Exists(Path) = False Then
            ThrowMsg(Resource.msg.FileNotFound & ":" & Path)
        End If
    End Sub
    '最大1000行のログ出力
    Public Sub LineLogOutput(ByVal Name As String, ByVal Text As String, Optional ByVal Line As Integer = 1000)
        Dim Path As String
        Dim Info As IO.FileInfo
        Dim S As String

        ' The line count is turned into a byte budget of 100 per line. The default trims once the
        ' file passes 200,000 bytes.
        Line *= 100
        Path = WorkPath(Name & ".log")

        If IO.File.Exists(Path) Then
            Info = New System.IO.FileInfo(Path)
            If Line * 2 < Info.Length Then
                S = IO.File.ReadAllText(Path)
                ' Keeps the latter half of the characters. The cut can fall inside a line, so the
                ' first kept line may be partial.
                S = Mid(S, CInt(Len(S) / 2))
                IO.File.WriteAllText(Path, S)
            End If
        End If
        IO.File.AppendAllText(Path, Format(Now) & "," & Text & vbCrLf)

    End Sub

    Public Sub WaitInterfaceFile(ByVal Path As String)
        Do
            ' There is no timeout: the loop only exits once CheckInterfaceFile returns True.
            If CheckInterfaceFile(Path) = True Then
                Exit Do
            End If
            DoSleep(0.1)
        Loop
    End Sub

    Public Function TrimBrace(ByVal Text As String) As String
        ' Drops the first and last character, so Text needs at least two characters.
        Return Mid(Text, 2, Text.Length - 2)
    End Function

    Public Function ListToDim(Of t)(ByVal List As List(Of t)) As t()
        Dim Dim1(List.Count - 1) As t

        For i As Integer = 0 To List.Count - 1
            Dim1(i) = List.Item(i)
        Next

        Return Dim1
    End Function

    Public Function ConvDimString(ByVal List As List(Of String)) As String()
        Dim Dim1(List.Count - 1) As String

        For i As Integer = 0 To List.Count - 1
            Dim1(i) = List(i)
        Next

        Return Dim1
    End Function

    Public Function CustomList(ByVal Name As String, ByVal Key As String) As String()
        Dim List As New List(Of String)
        Dim ON1 As Boolean
        Dim ON2 As Boolean

        '－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－
        Using File As New cFile(CustomPath(Name & ".ini"), OpenMode.Input, False)

            For Each S As String In File
                S = Trim(S)

                ' The section-end test runs before the add, and the header test runs after it.
                ' This way the header line itself is never collected and a later "[" line stops
                ' collection. Repeated [Key] sections are all collected.
                If Left(S, 1) = "[" Then
                    ON1 = False
                End If
                ' Lines starting with ' are comments and blank lines are skipped.
                If Left(S, 1) <> "'" And S <> "" And ON1 = True Then
                    List.Add(S)
                End If
                If S = "[" & Key & "]" Then
                    ON1 = True
                End If
            Next
        End Using
        '－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－

        If List.Count = 0 Then
            '－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－
            Using File As New cFile(SystemPath(Name & ".ini"), OpenMode.Input, False)

                For Each S As String In File
                    S = Trim(S)

                    If Left(S, 1) = "[" Then
                        ON2 = False
                    End If
                    If Left(S, 1) <> "'" And S <> "" And ON2 = True Then
                        List.Add(S)
                    End If
                    If S = "[" & Key & "]" Then
                        ON2 = True
                    End If
                Next
            End Using
            '－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－

        End If

        Return ConvDimString(List)

    End Function
    Public Function TrimSpace(ByVal Text As String) As String
        Return Text.Replace(" ", "")
    End Function

    Public Function MakeFileName(ByVal Path As String, ByVal Name As String) As String

        ' Example: "C:\a\b.txt" with "c" gives "C:\a\c.txt".
        Return System.IO.Path.Combine(IO.Path.GetDirectoryName(Path), Name & IO.Path.GetExtension(Path))

    End Function

    ' 両端に引用符を付ける
    Public Function MakeQuotation(ByVal Text As String, Optional ByVal Quotation As String = """") As String
        Return Quotation & Text & Quotation
    End Function
    ' 両端の引用符を取り除く
    Public Function RemoveQuotation(ByVal Text As String) As String
        ' Needs at least two characters, or Left gets a negative length.
        Return Mid(Left(Text, Len(Text) - 1), 2)
    End Function

    <DebuggerStepThrough()> _
    Public Function GetFiles(ByVal Path As String) As String()
        Dim Dim1() As String
        Dim Ext As String
        Dim Key As String
        Dim List As New List(Of String)

        Ext = System.IO.Path.GetExtension(Path)
        Key = System.IO.Path.GetFileName(Path)
        Path = System.IO.Path.GetDirectoryName(Path)

        If Directory.Exists(Path) Then
            ' The file pattern can also match longer extensions, such as *.csv matching .csvx. The
            ' exact, case-sensitive extension check keeps only true matches. A missing folder
            ' yields an empty array.
            For Each S As String In Directory.GetFiles(Path, Key)
                If System.IO.Path.GetExtension(S) = Ext Then
                    List.Add(S)
                End If
            Next
        End If

        ' ReDim to −1 gives a zero-length array when nothing matched.
        ReDim Dim1(List.Count - 1)
        For i As Integer = 0 To List.Count - 1
            Dim1(i) = List(i)
        Next

        Return Dim1
    End Function

    Public Sub ThrowListZero(ByVal List As Object)
        If List.Count = 0 Then
            ThrowError3(Resource.msg.errListZero)
        End If
    End Sub

    Public Sub ThrowError(ByVal Text As String, Optional ByVal Index As Integer = 0)
        ' The message is Text and Index joined by "|".
        Dim Msg As New Exception(Text & "|" & Index)

        Throw Msg
    End Sub
End Module

'ValraBex 本版（004）は cLog, cStore を自前で持つ
#If Not EDITION004 Then
Public Class cLog
    Public Name As String

    Public Sub New(ByVal Name As String)
        Me.Name = Name
    End Sub


    Public Sub Write(ByVal Text As String)
        Dim Path As String, T As DateTime

        T = Now
        ' One folder per weekday, so a name reuses the same file a week later.
        Path = BackupPath("Log\" & T.DayOfWeek.ToString & "\" & Name & ".log")
        If IO.File.Exists(Path) Then
            ' If the last access lies a full day or more before now, the old file is removed and a
            ' new one started. This keeps each weekday file to its most recent day.
            If IO.File.GetLastAccessTime(Path).Subtract(T).Days <> 0 Then
                IO.File.Delete(Path)
            End If
        End If
        IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(Path))
        IO.File.AppendAllText(Path, Format(Now) & "," & Text & vbCrLf)
    End Sub

End Class
Public Class cStore
    Public Name As String
    Public Value As String

    <DebuggerStepThrough()> _
    Public Sub New(ByVal Name As String, Optional ByVal Value As String = "")
        Me.Name = Name
        Me.Value = Value
    End Sub

    Public Property [Bool]() As Boolean
        Get
            ' Value is the default returned when no setting is stored under Name.
            Return GetSystemValue(Name, Value)
        End Get
        Set(ByVal Value As Boolean)
            SetSystemValue(Name, Value, False)
        End Set
    End Property
    Public Property Number() As Double
        Get
            Return GetSystemValue(Name, Value)
        End Get
        Set(ByVal Value As Double)
            SetSystemValue(Name, Value, False)
        End Set
    End Property
    Public Property Text() As String
        Get
            Return GetSystemValue(Name, Value)
        End Get
        Set(ByVal Value As String)
            SetSystemValue(Name, Value, False)
        End Set
    End Property

    Default Public Property Item(ByVal Name As String, Optional ByVal Data As String = "", Optional ByVal Work As Boolean = False) As String
        <DebuggerStepThrough()> _
        Get
            ' Keys are built as "Name.SubName" under this store's Name.
            Return GetSystemValue(Me.Name & "." & Name, Data)
        End Get
        <DebuggerStepThrough()> _
        Set(ByVal Value As String)
            SetSystemValue(Me.Name & "." & Name, Value, Work)
        End Set
    End Property

End Class
#End If
