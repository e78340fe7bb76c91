Imports System.IO.Ports

Public Class cDevice
    Inherits cData
    Implements IDisposable

    Public Store As cStore
    Public WithEvents PortHID As cPortZALDEFEN
    ''' <summary>
    ''' cPort constructors add themselves to this list.
    ''' </summary>
    Public Port As New List(Of cPort) 'Первые несколько портов используются при отправки на устройство для сохранения состояния устройства в начале выполнения процедуры
    Public Motor As New List(Of cMotor)
    Public Active As Boolean ' Эмуляция включения прибора
    Public DebugMode As Boolean
    Public UseDevice As Boolean

    Sub New(Name As String, Optional PortHID As cPortZALDEFEN = Nothing)
        ' The base is constructed with Nothing.
        MyBase.New(Nothing)
        Me.PortHID = PortHID
        ' Settings are stored under the key "Machine." plus Name.
        Store = New cStore("Machine." & Name, "")
    End Sub

    ''' <summary>
    ''' Does nothing here, so any cleanup belongs to overrides.
    ''' </summary>
    Public Overridable Sub Dispose() Implements System.IDisposable.Dispose
    End Sub


    Public Sub StartCamera()

        Dim Program As cProgram = mProgram.Program
        ' Returns silently when no program object exists.
        If Not isObject(Program) Then Return

        Program.StartCamera()

    End Sub

    'Сравнение устройства (параметров настройки) с параметрами в окне программы
    Public Overridable Function Ready() As Boolean
    End Function


End Class
