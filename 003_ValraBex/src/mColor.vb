Option Explicit On 

Imports System.Drawing

Public Module basColor
    Public ColorBlack As New cColor(ConvColor(Color.Black))
    Public ColorRed As New cColor(ConvColor(Color.Red))
    Public ColorGreen As New cColor(ConvColor(Color.Green))
    Public ColorBlue As New cColor(ConvColor(Color.Blue))
    Public ColorCyan As New cColor(ConvColor(Color.Cyan))
    Public ColorMagenta As New cColor(ConvColor(Color.Magenta))
    Public ColorYellow As New cColor(ConvColor(Color.Yellow))
    Public ColorGray As New cColor(ConvColor(Color.Gray))
    Public ColorWhite As New cColor(ConvColor(Color.White))
    ''' <summary>
    ''' These fields have no declared type and are Object, since Option Strict is off here, so
    ''' callers cast them. System colours are captured once when the module loads.
    ''' </summary>
    Public ColorControl = New cColor(ConvColor(System.Drawing.SystemColors.Control))
    Public ColorControlDark = New cColor(ConvColor(System.Drawing.SystemColors.ControlDark))
    Public ColorControlDarkDark = New cColor(ConvColor(System.Drawing.SystemColors.ControlDarkDark))
    Public ColorControlLight = New cColor(ConvColor(System.Drawing.SystemColors.ControlLight))
    Public ColorControlLightLight = New cColor(ConvColor(System.Drawing.SystemColors.ControlLightLight))

    ''' <summary>
    ''' Module fields initialise in declaration order; moving this above ColorBlack would call
    ''' NewColor on Nothing.
    ''' </summary>
    Public ColorBold As cColor = ColorBlack.NewColor(Bold:=True)

    '****************************************************************
    '機能      : 色変換
    '返り値    : 
    '引数      : Code : カンマ区切りR,G,B
    '補足      : 
    '****************************************************************
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function ConvColor(ByVal Code As String) As Color
        ' Exactly three parts are required: "255,0,0" gives red, while "255,0" or "" gives black.
        ' A non-numeric part throws, and parts outside 0-255 make FromArgb throw.
        Dim Col() As String : Col = Split(Code, ",")
        If Col.Length = 3 Then
            Return Color.FromArgb(CType(Col(0), Integer), CType(Col(1), Integer), CType(Col(2), Integer))
        End If
        Return Color.Black
    End Function
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function ConvWhite(ByVal Code As String) As Color
        ' Same parsing as ConvColor, but falls back to white.
        Dim Col() As String : Col = Split(Code, ",")
        If Col.Length = 3 Then
            Return Color.FromArgb(CType(Col(0), Integer), CType(Col(1), Integer), CType(Col(2), Integer))
        End If
        Return Color.White
    End Function
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function ConvColor(ByVal Color As Color) As String
        ' Alpha is dropped, so only R, G and B survive the conversion.
        Return CSV(Color.R, Color.G, Color.B)
    End Function
End Module

Public Class cColor
    Public Color As String              '色情報(変換前)
    Public Size As Double               '倍率
    Public Align As ContentAlignment    '文字列の整列
    Public Angle As Double              '文字列の描画角度
    Public Bold As Boolean              '太字
    Public Clip As Boolean              '四角形以降での描画を省略
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Sub New()
        ' Defaults must match the other constructor and NewColor's optional values.
        Me.Size = 1
        Me.Align = ContentAlignment.TopLeft
        Me.Angle = 0
        Me.Bold = False
        Me.Clip = True
    End Sub
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Sub New(ByVal Color As String)
        Me.Size = 1
        Me.Align = ContentAlignment.TopLeft
        Me.Angle = 0
        Me.Bold = False
        Me.Clip = True
        Me.Color = Color
    End Sub
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function Clone() As cColor
        Return CType(CloneXML(Me), cColor)
    End Function
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function NewColor(Optional ByVal Size As Double = 1, Optional ByVal Align As ContentAlignment = ContentAlignment.TopLeft, Optional ByVal Angle As Double = 0, _
                             Optional ByVal Bold As Boolean = False, Optional ByVal Clip As Boolean = True)
        ' Color is kept from the source, but every option not passed reverts to its default. For
        ' example, ColorBold.NewColor(Size:=2) gives Bold False.
        NewColor = Clone()
        With NewColor
            .Size = Size
            .Align = Align
            .Angle = Angle
            .Bold = Bold
            .Clip = Clip
        End With
    End Function
End Class
