''' <summary>
''' Keeps a shared color palette in which each color is stored as text of its red, green and blue
''' parts inside a cColor, and converts between that text and System.Drawing.Color. Each palette
''' field reads a System.Drawing color through ConvColor(Color) and wraps the text in a cColor.
''' ColorBold is then derived from ColorBlack through NewColor. cColor pairs the text with size,
''' alignment, angle, bold and clip settings, and NewColor copies an instance with those settings
''' replaced.
''' </summary>
Public Module basColor
    Public ColorBlack As cColor = New cColor(ConvColor(System.Drawing.Color.Black))
    Public ColorRed As cColor = New cColor(ConvColor(System.Drawing.Color.Red))
    Public ColorGreen As cColor = New cColor(ConvColor(System.Drawing.Color.Green))
    Public ColorBlue As cColor = New cColor(ConvColor(System.Drawing.Color.Blue))
    Public ColorCyan As cColor = New cColor(ConvColor(System.Drawing.Color.Cyan))     '水色
    Public ColorMagenta As cColor = New cColor(ConvColor(System.Drawing.Color.Magenta))  'マゼンンダ
    Public ColorYellow As cColor = New cColor(ConvColor(System.Drawing.Color.Yellow))
    Public ColorGray As cColor = New cColor(ConvColor(System.Drawing.Color.Gray))
    Public ColorWhite As cColor = New cColor(ConvColor(System.Drawing.Color.White))
    ''' <summary>
    ''' These five are declared As Object, so their members are reached by late binding. Their R, G
    ''' and B values are read once, when the module is initialized, and alpha is dropped by
    ''' ConvColor.
    ''' </summary>
    Public ColorControl As Object = New cColor(ConvColor(System.Drawing.SystemColors.Control))                                   'フォームや、オブジェクトの表面色
    Public ColorControlDark As Object = New cColor(ConvColor(System.Drawing.SystemColors.ControlDark))                           'Control色より少し暗い色
    Public ColorControlDarkDark As Object = New cColor(ConvColor(System.Drawing.SystemColors.ControlDarkDark))                   'ControlDarkより暗い色
    Public ColorControlLight As Object = New cColor(ConvColor(System.Drawing.SystemColors.ControlLight))                         'Controlより少し明るい色
    Public ColorControlLightLight As Object = New cColor(ConvColor(System.Drawing.SystemColors.ControlLightLight))               'ControlLightより明るい色

    ''' <summary>
    ''' This relies on ColorBlack being initialized first, which holds because module fields
    ''' initialize in declaration order. Only Bold differs from the cColor defaults.
    ''' </summary>
    Public ColorBold As cColor = ColorBlack.NewColor(1.0, ContentAlignment.TopLeft, 0.0, True, True)

    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function ConvColor(ByVal Code As String) As System.Drawing.Color
        ' Any part count other than three falls back to black: "12,34" gives Black, while
        ' "255,0,0" gives red. A non-numeric part makes CInt throw, and a part outside 0–255 makes
        ' FromArgb throw.
        Dim s() As String = Split(Code, ",")
        If s.Length <> 3 Then
            Return System.Drawing.Color.Black
        Else
            Return System.Drawing.Color.FromArgb(CInt(s(0)), CInt(s(1)), CInt(s(2)))
        End If
    End Function
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function ConvWhite(ByVal Code As String) As System.Drawing.Color
        Dim s() As String = Split(Code, ",")
        If s.Length <> 3 Then
            ' Parsing is the same as in ConvColor(String), but a malformed code falls back to
            ' white.
            Return System.Drawing.Color.White
        Else
            Return System.Drawing.Color.FromArgb(CInt(s(0)), CInt(s(1)), CInt(s(2)))
        End If
    End Function
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function ConvColor(ByVal Color As System.Drawing.Color) As String
        ' Only R, G and B are written, so alpha is lost. The palette fields store this text in
        ' cColor.Color.
        Dim s(2) As String
        s(0) = CStr(Color.R)
        s(1) = CStr(Color.G)
        s(2) = CStr(Color.B)
        Return CSV(s)
    End Function
End Module

Public Class cColor
    Public Color As String
    Public Size As Double = 1
    Public Align As ContentAlignment = ContentAlignment.TopLeft
    Public Angle As Double = 0.0
    Public Bold As Boolean = False
    Public Clip As Boolean = True
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Sub New()
    End Sub
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Sub New(ByVal Color As String)
        Me.Color = Color
    End Sub
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function Clone() As cColor
        Return DirectCast(CloneXML(Me), cColor)
    End Function
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function NewColor(Optional ByVal Size As Double = 1, Optional ByVal Align As ContentAlignment = ContentAlignment.TopLeft, Optional ByVal Angle As Double = 0.0, Optional ByVal Bold As Boolean = False, Optional ByVal Clip As Boolean = True) As Object
        Dim C As Object = Clone()
        With C
            .Size = Size
            .Align = Align
            .Angle = Angle
            .Bold = Bold
            .Clip = Clip
        End With
        Return C
    End Function
End Class
