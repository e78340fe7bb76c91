' Base type for objects that are copied, persisted as XML and announce changes through events.
' Clone deep-copies through an XML round trip, while Copy creates a new instance and copies field
' values directly. Load returns a new instance and calls Build on it before handing it back.
' Check, Update, Build and CoreSetActive only raise their events, so derived types and listeners
' supply the behaviour.
Imports System.Reflection

Public Class cCore
    Public Overridable Function Clone() As cCore
        Return CType(CloneXML(Me), cCore)
    End Function

    Public Overridable Function Create() As cCore
        Return CType(Me.GetType.InvokeMember(Nothing, Reflection.BindingFlags.CreateInstance, Nothing, Nothing, Nothing), cCore)
    End Function

    'New Object
    Public Overridable Function Copy() As cCore
        Dim Type As Type = Me.GetType
        ' An empty path means NewObject finds no file, so this is a fresh instance.
        Dim Data As cCore = CType(NewObject(Type, ""), cCore)
        Dim Fields() As FieldInfo = Type.GetFields(BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic)
        Dim Target As FieldInfo
        For Each obj In Fields
            ' The lookup covers instance fields only, so static fields from the first list give
            ' Nothing and are skipped. Values are copied as references, making this a shallow
            ' copy.
            Target = Type.GetField(obj.Name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
            If isObject(Target) Then Target.SetValue(Data, Target.GetValue(Me))
        Next
        Return Data
    End Function

    Public Overridable Sub Save(ByVal Path As String)
        Basic.SaveXML(Path, Me)
    End Sub
    ''' <summary>
    ''' Returns a new object rather than filling Me, or Nothing when the file is missing.
    ''' </summary>
    Public Overridable Function Load(ByVal Path As String) As cCore
        Dim Core As cCore = CType(LoadXML(Path, Me.GetType), cCore)
        If isObject(Core) Then
            Core.Build()
            Return Core
        Else
            Return Nothing
        End If
    End Function

    Public Event CheckEvent()
    Public Overridable Sub Check()
        RaiseEvent CheckEvent()
    End Sub

    Public Event UpdateEvent()
    Public Overridable Sub Update()
        RaiseEvent UpdateEvent()
    End Sub

    Public Event BuildEvent()
    Public Overridable Sub Build()
        RaiseEvent BuildEvent()
    End Sub


    'Set
    Public Event CoreSetActiveEvent(ByVal Active As Boolean)
    Public Sub CoreSetActive(ByVal Active)
        RaiseEvent CoreSetActiveEvent(Active)
    End Sub

End Class
