''' <summary>
''' Provides a growable array whose logical length is tracked apart from its storage size, plus a
''' jagged two-dimensional array built from rows of it. A write past the storage grows it to the
''' written index plus 100 slots, and a read past the storage gives the Default value. The
''' enumerator walks indexes 0 to Length - 1 through the indexer. cDim2 creates a row only when a
''' cell in it is first written, keeps the widest row in LengthY and takes LengthX from the number
''' of rows.
''' </summary>
Public Class cDim(Of T)
    Implements IEnumerable(Of T)

    ''' <summary>
    ''' Storage starts with 101 slots, and Length_ counts how many of them are in use.
    ''' </summary>
    Private Data_(100) As T
    Private Length_ As Integer
    Public [Default] As T

    Public Sub Clear()
        Length = 0
    End Sub

    Public Function Clone() As cDim(Of T)
        Dim Copy As New cDim(Of T)
        With Copy
            ' The array itself is cloned, so the copy can grow independently, but reference-type
            ' items stay shared between the two.
            .Data_ = CType(Data_.Clone(), T())
            .Length_ = Length_
            .[Default] = [Default]
        End With
        Return Copy
    End Function

    Public Sub Add(Value As T)
        ' Appending writes at the current Length, and the indexer's setter then raises Length by
        ' one.
        Data(Length) = Value
    End Sub

    Default Public Property Data(no As Integer) As T
        <DebuggerStepThrough()>
        Get
            ' Only indexes beyond the storage return Default. An index inside the storage but at
            ' or past Length returns whatever that slot still holds.
            If no < Data_.Length Then
                Return Data_(no)
            Else
                Return [Default]
            End If
        End Get
        <DebuggerStepThrough()>
        Set(value As T)
            ' Example: with 101 slots, writing index 150 resizes the storage to 251 slots and sets
            ' Length to 151.
            If Not no < Data_.Length Then ReDim Preserve Data_(no + 100)
            Length_ = Math.Max(Length_, no + 1)
            Data_(no) = value
        End Set
    End Property

    Public Property Length As Integer
        <DebuggerStepThrough()>
        Get
            Return Length_
        End Get
        <DebuggerStepThrough()>
        Set(value As Integer)
            Length_ = value
            ' The storage becomes exactly the new length, so shrinking discards the items beyond
            ' it and growing again fills with the type's default. A value of 0 leaves an empty
            ' array, which the next write regrows.
            ReDim Preserve Data_(value - 1)
        End Set
    End Property

    <DebuggerStepThrough()>
    Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
        Return New cDimEnumerator(Of T)(Me)
    End Function

    <DebuggerStepThrough()>
    Public Function GetEnumeratorObject() As IEnumerator Implements IEnumerable.GetEnumerator
        Return New cDimEnumerator(Of T)(Me)
    End Function

    Public Function Join(Sep As String) As String
        Dim Builder As New System.Text.StringBuilder
        For Each Item As T In Me
            ' A separator goes in only when the text so far is non-empty, so leading items with
            ' empty text add none. Example: items "" and "b" joined with "," give "b".
            Builder.Append(iif(Builder.Length = 0, "", Sep) & Item.ToString())
        Next
        Return Builder.ToString()
    End Function

    Public Class cDimEnumerator(Of T2)
        Implements IEnumerator(Of T2)

        Public Data As cDim(Of T2)
        Public Index As Integer

        <DebuggerStepThrough()>
        Public Sub New(Data As cDim(Of T2))
            Index = -1
            Me.Data = Data
        End Sub

        Public ReadOnly Property Current As T2 Implements IEnumerator(Of T2).Current
            <DebuggerStepThrough()>
            Get
                Return Data(Index)
            End Get
        End Property

        Private ReadOnly Property CurrentObject As Object Implements IEnumerator.Current
            <DebuggerStepThrough()>
            Get
                Return Data(Index)
            End Get
        End Property

        <DebuggerStepThrough()>
        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            Index += 1
            ' Enumeration stops when Index reaches Length, so an empty cDim yields no items.
            Return Not Data.Length = Index
        End Function

        <DebuggerStepThrough()>
        Public Sub Reset() Implements IEnumerator.Reset
            Index = -1
        End Sub

        <DebuggerStepThrough()>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Class

Public Class cDim2(Of T)
    Private Data_ As New cDim(Of cDim(Of T))
    Public LengthY As Integer
    Public [Default] As T

    Public Sub Clear()
        SetLength(0, 0)
    End Sub

    Public Function Clone() As cDim2(Of T)
        Dim Copy As New cDim2(Of T)
        With Copy
            For c As Integer = 0 To Data_.Count - 1
                ' Rows that were never written stay Nothing in the copy, and written rows are
                ' copied with cDim.Clone.
                If isObject(Data_(c)) Then .Data_(c) = Data_(c).Clone()
            Next
            .LengthY = LengthY
            .[Default] = [Default]
        End With
        Return Copy
    End Function

    Default Public Property Data(cx As Integer, cy As Integer) As T
        <DebuggerStepThrough()>
        Get
            ' An unwritten row, or a cell past its row's length, gives Default, and reading never
            ' creates a row.
            If isObject(Data_(cx)) AndAlso cy < Data_(cx).Length Then
                Return Data_(cx)(cy)
            Else
                Return [Default]
            End If
        End Get
        <DebuggerStepThrough()>
        Set(value As T)
            ' Writing creates the row if needed, which also grows the row list so that LengthX
            ' covers cx + 1.
            If isNothing(Data_(cx)) Then Data_(cx) = New cDim(Of T)
            Data_(cx)(cy) = value
            LengthY = Math.Max(cy + 1, LengthY)
        End Set
    End Property

    <DebuggerStepThrough()>
    Public Sub SetLength(nx As Integer, ny As Integer)
        ' Shrinking LengthX drops whole rows, and each remaining row is cut or padded to ny.
        LengthX = nx
        LengthY = ny
        For Each Row As cDim(Of T) In Data_
            If isObject(Row) Then Row.Length = ny
        Next
    End Sub

    Public Property LengthX As Integer
        <DebuggerStepThrough()>
        Get
            Return Data_.Length
        End Get
        <DebuggerStepThrough()>
        Set(value As Integer)
            Data_.Length = value
        End Set
    End Property

End Class
