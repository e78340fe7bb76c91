Option Strict Off
Option Explicit On

Imports System.Drawing

#Region "cSearch"
#End Region
#Region "cGraphData2"
#End Region
#Region "cGraph"
#End Region
#Region "cGauge"
#End Region
#Region "cGraphFrame"
#End Region
#Region "cGraphDialog"
#End Region
