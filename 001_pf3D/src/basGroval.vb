''' <summary>
''' Shared globals: the app title, a small tolerance constant, the INI path, the settings directory
''' and the logger.
''' </summary>
Module basGroval
    Private msClsName As String = "basGroval:"
    Public gsAppTitle As String
    Public Const gsngMin As Single = 0.00001
    Public gsINISetting As String
    Public gsSettingDir As String
    Public gclsLog As clsLog
End Module
