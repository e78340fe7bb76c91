' Provides a recipe that names an X-ray target and a frame that reads the SC count rate for it
' continuously. cSCRead stores the target and opens cSCReadFrame through DataFrame. The frame
' binds a Target field to the recipe, adds start and stop buttons to the dialog's command bar, and
' writes each reading into a text stream. Start loops on the device call until Stop clears the
' stop button's Active flag, so the stop handler is the only shown way to end the loop.
Imports System.Xml.Serialization

''' <summary>
''' SC
''' </summary>
Public Class cSCRead
    Inherits cData

    '============================================================================================================
    '   コア
    '============================================================================================================
    Public Target As String
    ''' <summary>
    ''' Prefixed with "*" to form the file pattern that the base class is given for recipe files.
    ''' </summary>
    Public Const Extension As String = ".SCRead"

    '============================================================================================================

    ''' <summary>
    ''' デフォルトコンストラクタ
    ''' </summary>
    ''' <remarks></remarks>
    Sub New()
        MyBase.New(RecipePath("*" & cSCRead.Extension))
    End Sub

    Public Overrides Function DataFrame() As cFrame
        Return New cSCReadFrame(Me)
    End Function

End Class

''' <summary>
''' SCリードフレーム
''' </summary>
Public Class cSCReadFrame
    Inherits cFrame

    Public WithEvents SCRead As cSCRead

    Public WithEvents Target As cAction
    Public WithEvents SCStart As cAction
    Public WithEvents SCStop As cAction

    Public WithEvents SCStream As cStream

    Public Sub New(ByVal SCRead As cSCRead)
        MyBase.New("SCRead", "SCリード", Nothing, 200, 300)
        SCStart = New cAction(MsgY("開始"), Resource.img.Start)
        SCStop = New cAction(MsgY("停止"), Resource.img.Stop, , , False)
        SCStream = New cStream
        Me.SCRead = SCRead
        With Page()
            With .Block()
                With .Panel()
                    ' Edits the Target field of the recipe passed in, the same object that the
                    ' read loop later takes its target from.
                    Target = .Item(SCRead, spc.XRFTarget, , , False)
                End With
            End With
            .Block.Stream(SCStream)
        End With
    End Sub

    Public Overrides Sub SetDialog(ByVal Dialog As cDialog)
        MyBase.SetDialog(Dialog)
        ' The bar is disposed once both buttons are placed on it.
        Using Bar As cBar = Dialog.CommandBar
            With Bar
                .Item(SCStart, , , ToolStripItemAlignment.Left)
                .Item(SCStop, , , ToolStripItemAlignment.Left)
            End With
        End Using
    End Sub

    Private Sub SCStart_Action() Handles SCStart.Action
        ' Nothing starts unless the recipe validates, so a failed check leaves every button state
        ' unchanged.
        If SCRead.Validate Then
            ' Start is disabled and Master is switched off while reading, and Stop is enabled; the
            ' loop below runs as long as Stop stays active.
            SCStart.Active = False
            SCStop.Active = True
            Master.Active = False
            While SCStop.Active
                ' Each pass reads once for the recipe's target, with the argument "0.5" passed as
                ' text.
                Dim Value As Double = Ralvinor.DeviceXRF.ReadSC(CStr(0.5), SCRead.Target)
                ' A reading of 1234.56 is shown as "1234.6 cps" before SpaceFormat pads it.
                Dim OutStr As String = CStr(Common2.SpaceFormat(Format(Value, "0.0") & " cps", 20, 1))
                SCStream.Add(OutStr)
            End While
            ' Restores the states set before the loop, so the frame can start again.
            SCStart.Active = True
            SCStop.Active = False
            Master.Active = True
        End If
    End Sub

    Private Sub SCStop_Action() Handles SCStop.Action
        SCStop.Active = False
    End Sub

End Class
