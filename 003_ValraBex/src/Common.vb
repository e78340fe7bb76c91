''' <summary>
''' 共通ファイル（basXRDMain, cProfile, cDataGridView）が ValraBex.exe の Common モジュールの名で呼ぶ関数: この版では
''' Basic と Common2 にある。
''' </summary>
Public NotInheritable Class Common
    Public Shared Function MsgBox(ByVal Text As String, ByVal Mode As MsgBoxStyle, ByVal Title As String) As MsgBoxResult
        Return Basic.MsgBox(Text, Mode, Title)
    End Function

    Public Shared Function GetSystemValue(ByVal Name As String, Optional ByVal Value As String = "") As String
        Return Basic.GetSystemValue(Name, Value)
    End Function

    Public Shared Function InputBox(ByVal Text As String, ByVal Title As String, Optional ByVal Name As String = Nothing) As String
        Return Common2.InputBox(Text, Title)
    End Function

    Public Shared Function SaveDialog(ByVal Path As String, Optional ByVal Name As String = Nothing) As String
        Return Basic.SaveDialog(Path, Name)
    End Function

    Public Shared Function DataPath(Optional ByVal Name As String = "") As String
        Return mTool.DataPath(Name)
    End Function

    Public Shared Function GetSpecialValue(ByVal Name As String, Optional ByVal Value As String = "") As String
        Return Common2.GetSpecialValue(Name, Value)
    End Function
End Class
