Option Explicit On 
Option Strict On

Imports System
Imports System.Drawing

Public Class cImage
    Public Bitmap As Bitmap         '画像エンティティBitmap
    '****************************************************************
    '機能      : コンストラクタ
    '返り値    : 
    '引数      : Name : 画像エンティティの名称, nullで空
    '補足      : 
    '****************************************************************
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Sub New(ByVal Name As String)
        Try
            ' Resources are looked up next to this class's type. A name without an extension gets
            ' ".png" and transparency, while other names load as they are.
            If System.IO.Path.GetExtension(Name) = "" Then
                Bitmap = New Bitmap(Me.GetType(), Name & ".png")
                Bitmap.MakeTransparent()
            Else
                Bitmap = New Bitmap(Me.GetType(), Name)
            End If
        Catch ex As Exception
        End Try
    End Sub

    '****************************************************************
    '機能      : アイコン化
    '返り値    : 
    '引数      : 
    '補足      : 
    '****************************************************************
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function Icon() As Icon
        Return System.Drawing.Icon.FromHandle(Bitmap.GetHicon())
    End Function
End Class
