Public Class cDocumentMember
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
  ''' モード
  ''' </summary>
  ''' <remarks></remarks>
  Public Mode As String = ""
  ''' <summary>
  ''' 入力パラメータ
  ''' </summary>
  ''' <remarks></remarks>
  Public Input As New Dictionary(Of String, String)
  ''' <summary>
  ''' 出力パラメータ
  ''' </summary>
  ''' <remarks></remarks>
  Public Output As String
  Public Sub New(ByVal Name As String, ByVal Mode As String)
    Me.Name = Strings.Trim(Name)
    ' Mode is the doc-ID prefix letter, such as "M" or "F". Input is keyed by parameter name.
    Me.Mode = Mode
  End Sub
End Class
