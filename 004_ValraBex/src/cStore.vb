Public Class cStore
  Public Name As String
  Public Value As String

  Public Sub New(ByVal Name As String, Optional ByVal Value As String = "")
    Me.Name = Name
    Me.Value = Value
  End Sub

  ''' <summary>
  ''' Bool, Number and Text all share the key Name, with Value as the read default. Writes pass
  ''' Work False.
  ''' </summary>
  Public Property Bool() As Boolean
    Get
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

  ''' <summary>
  ''' Sub-keys take this store's name as prefix: Name "Motor" with Item("Speed") uses key
  ''' "Motor.Speed".
  ''' </summary>
  Default Public Property Item(ByVal Name As String, Optional ByVal Data As String = "", Optional ByVal Work As Boolean = False) As String
    Get
      Return GetSystemValue(Me.Name & "." & Name, Data)
    End Get
    Set(ByVal Value As String)
      SetSystemValue(Me.Name & "." & Name, Value, Work)
    End Set
  End Property

End Class

Public Class cWorkStore
  Public Key As String
  Public Name As String

  Public Sub New(ByVal Key As String, ByVal Name As String)
    Me.Key = Key
    Me.Name = Name
  End Sub

  ''' <summary>
  ''' The key is "Work.&lt;Key&gt;.&lt;Name&gt;", written with Work True. With Name Nothing, reads
  ''' return Default and writes are dropped.
  ''' </summary>
  Public Property Value(Optional ByVal [Default] As String = Nothing) As String
    Get
      If isObject(Name) Then
        Return GetSystemValue("Work." & Key & "." & Name, [Default])
      Else
        Return [Default]
      End If
    End Get
    Set(ByVal Value As String)
      If isObject(Name) Then
        SetSystemValue("Work." & Key & "." & Name, Value, True)
      End If
    End Set
  End Property

End Class
