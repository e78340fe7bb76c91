Option Strict Off
Option Explicit On

Imports System.Drawing
Imports System.Windows.Forms

#Region "basForm"
#End Region
#Region "basMath"
#End Region
#Region "submathNumerical"
#End Region
#Region "cXML"
#End Region
#Region "basFile"
#End Region
#Region "basFile2"
#End Region
#Region "cPID.vb"
#End Region
#Region "Framework"
#End Region
