Option Explicit On 
Option Strict On

Public Class cWorkStore

    Public Key As String
    Public Name As String

    '****************************************************************
    '機能      : コンストラクタ
    '返り値    : 
    '引数      : Key : 登録キー
    '            Name : 項目名
    '補足      : 
    '****************************************************************
    Public Sub New(ByVal Key As String, ByVal Name As String)
        Me.Key = Key
        Me.Name = Name
    End Sub

    '****************************************************************
    '機能      : インデクサー
    '返り値    : 設定値
    '引数      : Default : 省略値
    '補足      : 
    '****************************************************************
    Default Public Property Value(ByVal [Default] As String) As String
        Get
            ' With Name Nothing, reading returns Default and writing is ignored.
            If isObject(Name) Then
                ' Stored under "Work.<Key>.<Name>", e.g. Key "Export" and Name "Path" give
                ' "Work.Export.Path".
                Return GetSystemValue("Work." & Key & "." & Name, [Default])
            End If
            Return [Default]
        End Get
        Set(ByVal Value As String)
            If isObject(Name) Then
                SetSystemValue("Work." & Key & "." & Name, Value, True)
            End If
        End Set
    End Property
End Class
