' Hosts the X-ray generator aging recipe editor and the routines that run aging. The frame edits
' the cXGAgingSPC step list (voltage, current, minutes), and its Start button runs Data.Action
' under a cProgress tied to Start/Stop. CheckXGAging decides from a stored date whether to propose
' a run, and Execute runs the master recipe without the editor.
Imports System.Windows.Forms

Public Class cXGAgingFrame
    Inherits cFrame

    Public WithEvents Data As cXGAgingSPC
    Public WithEvents StartButton As New cAction(Resource.acs.StartButton, , cProgress.Active)
    Public WithEvents StopButton As New cAction(Resource.acs.StopButton)

    Public Sub New(ByVal Data As cXGAgingSPC)
        'フレーム初期化
        MyBase.New(Data, "XGAgingDialog", "XGエージング", 500, 300, False)
        'データ作成
        Me.Data = Data
        'フレーム作成
        With FrameX()
            With .FrameY()
                With .List3(Me.Data.List, GetType(cXGAgingItem), Me.Data)
                    .Item3(mSpectrum.spc.VoltageSPC)
                    .Item3(mSpectrum.spc.CurrentSPC)
                    .Item3(mSpectrum.spc.MinuteTime)
                End With
            End With
            With .CommandBar()
                .Item(StartButton)
                .Item(StopButton)
            End With
        End With
    End Sub

    Private Sub StartButton_Action() Handles StartButton.Action
        If Data.Validate Then
            Using Progress = New cProgress(ControlDialog, StartButton, StopButton)
                With Progress
                    ' Both confirmations are switched on before Action, which calls Start itself.
                    .AskStart = True
                    .AskStop = True
                    Data.Action(Progress)
                End With
            End Using
        End If
    End Sub

    Public Shared Sub CheckXGAging(ByVal Form As Form)
        ' Days since the stored date are compared with XGAgingDay, e.g. 10 days elapsed against a
        ' limit of 7 triggers the question.
        If Now.Subtract(CDate(mSpectrum.str.XGAgingDate)).TotalDays > mSpectrum.prm.XGAgingDay Then
            If Common.MsgBox(Resource.msg.askXGAging, MsgBoxStyle.YesNo, Nothing) = MsgBoxResult.Yes Then
                Execute(Form)
            End If
        End If
        ' The date is reset whatever the answer, so a declined prompt only returns after another
        ' full interval.
        mSpectrum.str.XGAgingDate = Now.ToString
        mSpectrum.SaveStoreValue()
    End Sub

    Public Shared Sub Execute(ByVal Form As Form)
        Try
            Using Progress = New cProgress("XGAging", Resource.msg.XGAging, Form)
                Dim Value As New cXGAgingSPC
                '可変SPCファイルをロード
                Value = Value.LoadMaster
                Value.Action(Progress)
            End Using
        Catch ex As Exception
            Common.ErrorBox(ex)
        End Try
    End Sub

End Class
