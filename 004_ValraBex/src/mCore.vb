''' <summary>
''' Converts between stored strings and typed values, storing the default value as Nothing.
''' Reflection helpers fill in or copy fields between cCore objects.
''' </summary>
Public Module mCore

#Region "Get/Set Property.--------------------------------------------------"

    Public Function cTrue(ByVal Data As String) As Boolean
        If isObject(Data) Then Return CBool(Data) Else Return True
    End Function

    ''' <summary>
    ''' Reverse of the String overload: True, the default for cTrue, becomes Nothing, and False
    ''' becomes "False".
    ''' </summary>
    Public Function cTrue(ByVal Data As Boolean) As String
        If Data Then
            Return Nothing
        Else
            Return CStr(Data)
        End If
    End Function

    Public Function cFalse(ByVal Data As String) As Boolean
        If isObject(Data) Then Return CBool(Data) Else Return False
    End Function

    Public Function cFalse(ByVal Data As Boolean) As String
        If Data Then Return CStr(Data) Else Return Nothing
    End Function

    Public Function cNumber(ByVal Data As String) As Double
        Return Val(Data)
    End Function

    Public Function cNumber(ByVal Data As Integer) As String
        ' Zero is written as Nothing, which matches the 0 that Val returns for a missing string.
        Return CStr(iif(Data = 0, Nothing, CStr(Data)))
    End Function

    Public Function cString(ByVal Data As String) As String
        Return CStr(iif(Data = "", Nothing, Data))
    End Function

#End Region

    ''' <summary>
    ''' Gives each field of Item that holds Nothing the value of the same field on Main. Value-type
    ''' fields are boxed and never Nothing, so only unset reference fields are filled.
    ''' </summary>
    Public Sub MakeItem(ByVal Item As cCore, ByVal Main As cCore)
        Dim Type = Item.GetType
        Dim Fi1() = Type.GetFields()
        For Each Fi2 In Fi1
            Dim F = Type.GetField(Fi2.Name, System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance)
            If isObject(F) Then
                Dim Data = F.GetValue(Item)
                If isNothing(Data) Then
                    F.SetValue(Item, F.GetValue(Main))

                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Copies each instance field that Type reports from Core1 to Core2. Both objects must be
    ''' instances of Type, and reference fields end up sharing the same objects.
    ''' </summary>
    Public Sub CoreCopy(ByVal Core1 As cCore, ByVal Core2 As cCore, ByVal Type As Type)
        Dim Fields() = Type.GetFields(System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Static Or System.Reflection.BindingFlags.NonPublic)
        For Each FieldInfo1 In Fields
            Dim FieldInfo2 = Type.GetField(FieldInfo1.Name, System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public)
            If isObject(FieldInfo2) Then FieldInfo2.SetValue(Core2, FieldInfo1.GetValue(Core1))
        Next

    End Sub

End Module
