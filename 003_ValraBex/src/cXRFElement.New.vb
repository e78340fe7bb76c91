Imports System.Math

Partial Public Class cXRFElement
    ''' <summary>
    ''' Settings come from Path\{Custom,Machine,System}\Element.ini (cParameter3). The tables are
    ''' CSV files in Path\System\Element\ with a header row: Atom.csv (Z, Name, Density, Weight,
    ''' FluorYield K, L1, L2, L3), KLine.csv, L1Line.csv, L2Line.csv, L3Line.csv (Z, Name, one
    ''' energy column per line named as in Line, then the same lines' ratio columns) and
    ''' Absorption.csv (Name, Energy, Absorption, read by NewAbsorption). A missing table leaves
    ''' the elements without those data.
    ''' </summary>
    Public Sub New(ByVal Path As String, ByVal Parameter As String)
        MyBase.New(Path, "Element", Parameter)
        HC = 12.39842                               'keV・Å
        Marker = New List(Of cElementMarker)
        ReDim Element(mAtom.AtomMax - 1)
        For Index As Integer = 0 To mAtom.AtomMax - 1
            Element(Index) = New cElement(mAtom.AtomBase(Index), Me)
        Next

        Dim Folder As String = IO.Path.Combine(Path, "System", "Element")
        Dim Header() As String = Nothing
        AtomTable = LoadTable(IO.Path.Combine(Folder, "Atom.csv"), Header)
        If isObject(AtomTable) Then
            For Row As Integer = 0 To AtomTable.GetLength(0) - 1
                With Element(CInt(AtomTable(Row, 0)) - 1)
                    .Density = Val(AtomTable(Row, 2))
                    .Weight = Val(AtomTable(Row, 3))
                    For Edge As Integer = 0 To 3
                        .FluorYield(Edge) = Val(AtomTable(Row, 4 + Edge))
                    Next
                End With
            Next
        End If
        KLineTable = LoadLines(IO.Path.Combine(Folder, "KLine.csv"), Edge.K)
        L1LineTable = LoadLines(IO.Path.Combine(Folder, "L1Line.csv"), Edge.L1)
        L2LineTable = LoadLines(IO.Path.Combine(Folder, "L2Line.csv"), Edge.L2)
        L3LineTable = LoadLines(IO.Path.Combine(Folder, "L3Line.csv"), Edge.L3)
        Dim Absorption(,) As String = LoadTable(IO.Path.Combine(Folder, "Absorption.csv"), Header)
        If isObject(Absorption) Then
            ReDim AbsorptionBaseTable(Absorption.GetLength(0) - 1, 2)
            For Row As Integer = 0 To Absorption.GetLength(0) - 1
                AbsorptionBaseTable(Row, 0) = Absorption(Row, 0)
                AbsorptionBaseTable(Row, 1) = Val(Absorption(Row, 1))
                AbsorptionBaseTable(Row, 2) = Val(Absorption(Row, 2))
            Next
            NewAbsorption()
        End If
        NewMarker()
    End Sub

    '線の表を読み、各列の線を元素に加える
    Private Function LoadLines(ByVal File As String, ByVal Edge As Edge) As String(,)
        Dim Header() As String = Nothing
        Dim Table(,) As String = LoadTable(File, Header)
        If isNothing(Table) Then Return Nothing
        For No As Integer = 0 To CInt((Header.Length - 2) / 2) - 1
            SetLineTable(Table, Edge, No, Header(No + 2), [Enum].Parse(GetType(Line), Header(No + 2)))
        Next
        Return Table
    End Function

    'CSV の表（1 行目は見出し）
    Private Function LoadTable(ByVal File As String, ByRef Header() As String) As String(,)
        If Not IO.File.Exists(File) Then Return Nothing
        Dim Lines() As String = IO.File.ReadAllLines(File).Where(Function(x) Trim(x) <> "").ToArray
        Header = Split(Lines(0), ",")
        Dim Table(Lines.Length - 2, Header.Length - 1) As String
        For Row As Integer = 1 To Lines.Length - 1
            Dim Cells() As String = Split(Lines(Row), ",")
            For Column As Integer = 0 To Math.Min(Cells.Length, Header.Length) - 1
                Table(Row - 1, Column) = Cells(Column)
            Next
        Next
        Return Table
    End Function
End Class
