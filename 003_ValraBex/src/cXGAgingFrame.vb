' Provides an aging recipe that holds a target and a table of steps, and a frame that edits the
' steps. cXGAging keeps the steps as cXGAgingItem rows of voltage, current and minutes stored as
' strings, and opens cXGAgingFrame through DataFrame. The frame shows the step list as a grid with
' three columns and places the aging start and stop buttons on the dialog's command bar.
Imports System.Xml.Serialization

''' <summary>
''' XGAging
''' </summary>
Public Class cXGAging
    Inherits cData

    '============================================================================================================
    '   コア
    '============================================================================================================
    Public Target As String
    ''' <summary>
    ''' Ordered step rows, each with its own voltage, current and duration in minutes.
    ''' </summary>
    Public List As New List(Of cXGAgingItem)
    Public Const Extension As String = ".XGAging"

    '============================================================================================================

    ''' <summary>
    ''' デフォルトコンストラクタ
    ''' </summary>
    ''' <remarks></remarks>
    Sub New()
        ' Prefixed with "*" to form the file pattern that the base class is given for recipe
        ' files.
        MyBase.New(RecipePath("*" & cXGAging.Extension))
    End Sub

    Public Overrides Function DataFrame() As cFrame
        Return New cXGAgingFrame(Me)
    End Function

End Class

Public Class cXGAgingItem
    Inherits cData

    Public Voltage, Current, MinuteTime As String

End Class


''' <summary>
''' XGAgingフレーム
''' </summary>
Public Class cXGAgingFrame
    Inherits cFrame


    Public WithEvents XGAging As cXGAging

    Public WithEvents Target, Voltage, Current, MinuteTime As cAction
    Public WithEvents AgingStart, AgingStop As cAction

    Public Sub New(ByVal XGAging As cXGAging)
        MyBase.New("XGAging", "XGエージング", Nothing, 600, 400)
        AgingStart = New cAction(MsgY("ｴｰｼﾞﾝｸﾞ"), Resource.img.Arrow)
        AgingStop = New cAction(MsgY("停止"), Resource.img.Stop, , , False)
        Me.XGAging = XGAging
        With Page()
            With .Block
                ' The grid is given XGAging.List with cXGAgingItem as its row type, and the three
                ' column items are taken from spc keys.
                With .List(XGAging.List, GetType(cXGAgingItem), XGAging)
                    Voltage = .Item(spc.VoltageXRD)
                    Current = .Item(spc.CurrentXRD)
                    MinuteTime = .Item(spc.MinuteTime)
                End With
            End With
        End With
    End Sub

    Public Overrides Sub SetDialog(ByVal Dialog As cDialog)
        MyBase.SetDialog(Dialog)
        ' The file menu is set up with both arguments False.
        Dialog.SetFileMenu(False, False)
        ' The bar is disposed once the start and stop buttons are placed on it.
        Using Bar As cBar = Dialog.CommandBar
            With Bar
                .Item(AgingStart, , , ToolStripItemAlignment.Left)
                .Item(AgingStop, , , ToolStripItemAlignment.Left)
            End With
        End Using
    End Sub

End Class
