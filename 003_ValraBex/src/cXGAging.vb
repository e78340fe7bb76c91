' Provides a recipe with X-ray generator voltage, current and target, and a frame that switches
' the generator on or off. cXGSet stores the three values as strings and opens cXGSetFrame through
' DataFrame. The frame binds three fields to the recipe and puts X-ray ON and OFF buttons on the
' dialog's command bar. ON sends the stored voltage and current to the device once validation
' passes.
Imports System.Xml.Serialization

''' <summary>
''' XGセット
''' </summary>
Public Class cXGSet
    Inherits cData

    '============================================================================================================
    '   コア
    '============================================================================================================
    Public Voltage, Current, Target As String
    ''' <summary>
    ''' Prefixed with "*" to form the file pattern that the base class is given for recipe files.
    ''' </summary>
    Public Const Extension As String = ".XGSet"

    '============================================================================================================

    ''' <summary>
    ''' デフォルトコンストラクタ
    ''' </summary>
    ''' <remarks></remarks>
    Sub New()
        MyBase.New(RecipePath("*" & cXGSet.Extension))
    End Sub

    Public Overrides Function DataFrame() As cFrame
        Return New cXGSetFrame(Me)
    End Function

End Class

''' <summary>
''' XGセットフレーム
''' </summary>
Public Class cXGSetFrame
    Inherits cFrame

    Public WithEvents XGSet As cXGSet

    ''' <summary>
    ''' Voltage, Current and Target hold the panel items returned for the recipe fields.
    ''' </summary>
    Public WithEvents Voltage, Current, Target As cAction
    Public WithEvents XGOn, XGOFF As cAction

    Public Sub New(ByVal XGSet As cXGSet)
        MyBase.New("XGSet", "XGセット", Nothing, 250, 400, False)
        XGOn = New cAction(MsgY("X線ON"), Resource.img.LightON)
        XGOFF = New cAction(MsgY("X線OFF"), Resource.img.LightOFF)
        Me.XGSet = XGSet
        With Page()
            With .Block().Panel()
                ' The three items edit the recipe's string fields directly, and ON reads them from
                ' there.
                Voltage = .Item(XGSet, spc.XRFVoltage, , , False)
                Current = .Item(XGSet, spc.XRFCurrent, , , False)
                Target = .Item(XGSet, spc.XRFTarget, , , False)
            End With
        End With
    End Sub

    Public Overrides Sub SetDialog(ByVal Dialog As cDialog)
        MyBase.SetDialog(Dialog)
        ' The bar is disposed once the ON and OFF buttons are placed on it.
        Using Bar As cBar = Dialog.CommandBar
            With Bar
                .Item(XGOn, , , ToolStripItemAlignment.Left)
                .Item(XGOFF, , , ToolStripItemAlignment.Left)
            End With
        End Using
    End Sub

    Private Sub XGOn_Action() Handles XGOn.Action
        ' CDbl throws InvalidCastException on non-numeric text. It is reached only after Validate
        ' returns True. Target is not sent to SetXG.
        If XGSet.Validate Then Ralvinor.DeviceXRF.SetXG(CDbl(XGSet.Voltage), CDbl(XGSet.Current))
    End Sub

    Private Sub XGOFF_Action() Handles XGOFF.Action
        ' X-ray off is sent as zero voltage and zero current. It does not depend on the values
        ' entered in the panel.
        Ralvinor.DeviceXRF.SetXG(0, 0)
    End Sub

End Class
