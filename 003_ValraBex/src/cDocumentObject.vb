Public Class cDocumentObject
  ''' <summary>
  ''' クラス名
  ''' </summary>
  ''' <remarks></remarks>
  Public Name As String = ""
  ''' <summary>
  ''' 表題
  ''' </summary>
  ''' <remarks></remarks>
  Public Summary As String = ""
  ''' <summary>
  ''' 説明
  ''' </summary>
  ''' <remarks></remarks>
  Public Remark As String = ""
  ''' <summary>
  ''' 一覧
  ''' </summary>
  ''' <remarks></remarks>
  Public Member As New List(Of cDocumentMember)
  Public Sub New(ByVal Name As String)
    ' The name is trimmed, and members are added in the order they appear in the XML.
    Me.Name = Strings.Trim(Name)
  End Sub
End Class
