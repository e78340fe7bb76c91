' Keeps engine state for the whole program: two energy channel texts and the element table.
Option Strict On
Option Explicit On

Imports System.Windows.Forms

Public Module basEngine

    Public EnergyCh1 As String
    Public EnergyCh2 As String

    '元素の表（ValraBex 全体で共有）
    Public Element As New cXRFElement(ProgramPath(""), "")

End Module
