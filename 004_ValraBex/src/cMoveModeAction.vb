''' <summary>
''' Shows the speed field only in scan mode and the fixed time and count fields otherwise. It
''' re-applies this on every MoveMode update and on an explicit Action() call.
''' </summary>
Public Class cMoveModeAction
	Public WithEvents MoveMode As cAction
	Public WithEvents MoveSpeed As cAction
	Public WithEvents FixTime As cAction
	Public WithEvents FixCount As cAction

  Private Sub MoveMode_Update() Handles MoveMode.Update
    Action()
  End Sub

  Sub Action()
    Dim Mode As MoveModeXRDEnum = CType(MoveMode.EnumValue(), MoveModeXRDEnum)
    MoveSpeed.Visible = (Mode = MoveModeXRDEnum.Scan)
    FixTime.Visible = Not (Mode = MoveModeXRDEnum.Scan)
    FixCount.Visible = Not (Mode = MoveModeXRDEnum.Scan)
  End Sub
End Class
