''' <summary>
''' Text settings HighVoltage, PHALower, PHAWindow, FixTime and FixCount, kept under the PHA recipe
''' folder and edited through cRecipePHAFrame's single column. LoadMasterRecipePHA returns the saved
''' master. If that load yields nothing, it returns a fresh recipe pointed at the master path with
''' FixCount 0 and FixTime 1. SaveHistory writes a timestamped copy.
''' </summary>
Public Class cRecipePHA : Inherits cData
    Public HighVoltage As String
    Public PHALower As String
    Public PHAWindow As String
    Public FixTime As String
    Public FixCount As String
    Public Sub New()
        MyBase.New(Nothing)
        Path = RecipePath("PHA\*" & Extension)
    End Sub
    Public Overrides Function DataFrame() As cFrame
        Return New cRecipePHAFrame(Me)
    End Function
    Public Shared Function LoadMasterRecipePHA() As cRecipePHA
        Dim masterPath = RecipePath("PHA\Master" & Extension)
        Dim dat As New cRecipePHA
        Dim ldat = DirectCast(dat.Load(masterPath), cRecipePHA)
        If isObject(ldat) Then Return ldat
        dat.Path = masterPath
        dat.FixCount = "0"
        dat.FixTime = "1"
        Return dat
    End Function
    Public Shared Extension As String = ".pha"
    Public Sub SaveHistory(ByVal Name As String)
        Dim historyPath As String
        ' Builds yyyyMMdd_HHmmss_Name plus the extension inside a History subfolder of Path's
        ' directory, so two saves under one name in the same second share a file name.
        historyPath = System.IO.Path.GetDirectoryName(Path) & "\History\" & Format(Now, "yyyyMMdd_HHmmss") & "_" & Name & Extension
        Save(historyPath)
    End Sub
End Class

Public Class cRecipePHAFrame : Inherits cFrame
    Public WithEvents Data As cRecipePHA
    Public Sub New(ByVal Data As cRecipePHA)
        MyBase.New(Data, "RecipePHA", "PHA条件", 200, , True)
        Me.Data = Data
        With FrameY()
            .Item(Data, spc.HighVoltage, ActionBoxStyle.Normal, True)
            .Item(Data, spc.PHALower, ActionBoxStyle.Normal, True)
            .Item(Data, spc.PHAWindow, ActionBoxStyle.Normal, True)
            .Item(Data, spc.FixTimeXRD, ActionBoxStyle.Normal, True)
            .Item(Data, spc.FixCountXRD, ActionBoxStyle.Normal, True)
        End With
    End Sub
End Class
