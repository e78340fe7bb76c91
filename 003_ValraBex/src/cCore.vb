' Base class giving derived data objects field copying, XML persistence and two notification
' events. Clone and Load go through XmlSerializer, so they keep only the state that serializer
' handles, while Copy copies fields directly by reflection. Update and Build only raise their
' events, so an override that skips the base call leaves listeners unnotified.
Imports System.Reflection

Public Class cCore
    '-------------------------------------------------------------------------------
    Public Overridable Function Clone() As cCore
        Return CloneXML(Me)
    End Function
    '-------------------------------------------------------------------------------
    Public Overridable Function Create() As cCore
        ' Calls the runtime type's parameterless constructor, so a derived class without one fails
        ' here.
        Return Me.GetType.InvokeMember(Nothing, BindingFlags.CreateInstance, Nothing, Nothing, Nothing)
    End Function
    '-------------------------------------------------------------------------------
    Public Overridable Function Copy() As cCore
        Dim Type = Me.GetType()
        Copy = NewObject(Type, "")
        ' Static fields are listed but then looked up again with instance-only flags, which finds
        ' nothing for them, so only instance fields are copied, as shallow references; private
        ' fields declared in base classes are not listed by GetFields.
        For Each FI_Item In Type.GetFields(BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic)
            Dim FI = Type.GetField(FI_Item.Name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
            If IsObject(FI) Then FI.SetValue(Copy, FI.GetValue(Me))
        Next
    End Function
    '-------------------------------------------------------------------------------
    Public Overridable Sub Save(ByVal Path As String)
        SaveXML(Path, Me)
    End Sub
    '-------------------------------------------------------------------------------
    Public Overridable Function Load(ByVal Path As String) As cCore
        ' Returns a new object read from the file and leaves Me unchanged, so callers must use the
        ' return value.
        Return LoadXML(Path, Me.GetType)
    End Function
    '-------------------------------------------------------------------------------
    Public Event UpdateEvent()
    Public Overridable Sub Update()
        RaiseEvent UpdateEvent()
    End Sub
    '-------------------------------------------------------------------------------
    Public Event BuildEvent()
    Public Overridable Sub Build()
        RaiseEvent BuildEvent()
    End Sub
End Class
