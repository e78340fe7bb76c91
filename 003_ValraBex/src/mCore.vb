' Helpers shared by the data classes: converters between attribute-style strings and typed values,
' XmlSerializer wrappers for saving, loading and deep-cloning, and reflection-based field copying.
' The Boolean and Integer overloads of the converters turn the default value into Nothing so it
' can be omitted, and cTrue and cFalse on a String map an absent value back to that default.
Imports System.Xml.Serialization
Imports System.IO

Public Module mCore
    '-------------------------------------------------------------------------------
    Public Function cTrue(ByVal Data As String) As Boolean
        ' When IsObject rejects Data the result is True, so a missing value reads as the default;
        ' otherwise the text is converted, so "False" gives False.
        cTrue = IIf(IsObject(Data), Data, True)
    End Function
    Public Function cTrue(ByVal Data As Boolean) As String
        ' Inverse of the string overload: True becomes Nothing and False comes back as "False", so
        ' only the non-default value is written.
        cTrue = IIf(Data, Nothing, Data)
    End Function
    '-------------------------------------------------------------------------------
    Public Function cFalse(ByVal Data As String) As Boolean
        cFalse = IIf(IsObject(Data), Data, False)
    End Function
    Public Function cFalse(ByVal Data As Boolean) As String
        ' Mirror of cTrue: True is written as "True" and False becomes Nothing.
        cFalse = IIf(Data, Data, Nothing)
    End Function
    '-------------------------------------------------------------------------------
    Public Function cNumber(ByVal Data As String) As Double
        ' Val reads the leading number and stops at the first character it cannot use, so "12abc"
        ' gives 12 and text with no leading number gives 0.
        cNumber = Val(Data)
    End Function
    Public Function cNumber(ByVal Data As Integer) As String
        ' Comparing an Integer with Nothing compares it with 0, so 0 becomes Nothing and 5 becomes
        ' "5".
        cNumber = IIf(Data = Nothing, Nothing, Data)
    End Function
    '-------------------------------------------------------------------------------
    Public Function cString(ByVal Data As String) As String
        ' In VB string comparison Nothing equals the empty string, so both come back as Nothing.
        cString = IIf(Data = Nothing, Nothing, Data)
    End Function
    '-------------------------------------------------------------------------------
    <DebuggerStepThrough()>
    Public Sub SaveXML(ByVal Path As String, ByVal Data As Object)
        Dim Folder As String = IO.Path.GetDirectoryName(Path)
        ' A bare file name has no folder part and skips the folder creation.
        If Not String.IsNullOrEmpty(Folder) AndAlso Not Directory.Exists(Folder) Then
            Directory.CreateDirectory(Folder)
        End If
        ' Serializing by the runtime type keeps the fields of derived classes.
        Dim Serializer As New XmlSerializer(Data.GetType)
        ' FileMode.Create overwrites an existing file.
        Using Writer As New FileStream(Path, FileMode.Create)
            Serializer.Serialize(Writer, Data)
        End Using
    End Sub
    '-------------------------------------------------------------------------------
    <DebuggerStepThrough()>
    Public Function LoadXML(ByVal Path As String, ByVal Type As Type) As Object
        ' A missing file falls through with the function's default of Nothing, which cCore.Load
        ' passes on to its caller.
        If File.Exists(Path) Then
            Dim Serializer As New XmlSerializer(Type)
            Using Reader As New FileStream(Path, FileMode.Open)
                LoadXML = Serializer.Deserialize(Reader)
            End Using
            Exit Function
        End If
    End Function
    '-------------------------------------------------------------------------------
    <DebuggerStepThrough()>
    Public Function CloneXML(ByVal Data As Object) As Object
        Dim Serializer As New XmlSerializer(Data.GetType)
        Dim Writer As New MemoryStream()
        Serializer.Serialize(Writer, Data)
        ' The stream must be rewound, or Deserialize would start reading at the end of what was
        ' just written.
        Writer.Seek(0, System.IO.SeekOrigin.Begin)
        Data = Serializer.Deserialize(Writer)
        Writer.Close()
        Return Data
    End Function
    <DebuggerStepThrough()>
    Public Function CloneXML(ByVal Data As Object, ByVal Type As Type) As Object
        Dim Serializer As New XmlSerializer(Type)
        Dim Writer As New MemoryStream()
        Serializer.Serialize(Writer, Data)
        Writer.Seek(0, System.IO.SeekOrigin.Begin)
        Data = Serializer.Deserialize(Writer)
        Writer.Close()
        Return Data
    End Function
    '-------------------------------------------------------------------------------
    Public Sub MakeItem(ByVal Item As cCore, ByVal Main As cCore)
        ' Fills only those public fields of Item that are Nothing with Main's values; value-type
        ' fields box to a non-Nothing value and are never replaced. Main must be of Item's type or
        ' derived from it, since the FieldInfo comes from Item's type.
        Dim Type = Item.GetType
        For Each FI_Item In Type.GetFields
            Dim FI = Type.GetField(FI_Item.Name, System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.NonPublic)
            If IsObject(FI) Then
                Dim Value = FI.GetValue(Item)
                If IsNothing(Value) Then FI.SetValue(Item, FI.GetValue(Main))
            End If
        Next
    End Sub
    '-------------------------------------------------------------------------------
    Public Sub CoreCopy(ByVal Core1 As cCore, ByVal Core2 As cCore, ByVal Type As Type)
        ' Shallow-copies the instance fields of the given Type from Core1 to Core2, so passing a
        ' base type copies only that type's fields; both objects must be of Type or derived from
        ' it, and static fields drop out at the second lookup.
        Dim FIS = Type.GetFields(System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Static Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.NonPublic)
        For Each FI_Item In FIS
            Dim FI = Type.GetField(FI_Item.Name, System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.NonPublic)
            If IsObject(FI) Then FI.SetValue(Core2, FI.GetValue(Core1))
        Next
    End Sub
    '-------------------------------------------------------------------------------
End Module
