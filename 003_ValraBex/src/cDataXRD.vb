' Sets up a single XRD spectrum and saves a result summary to the database. The summary holds
' sample fields, custom fields looked up by member name, the overall judge and identification, and
' five columns for each result value.
Imports mSpectrum
Public Class cDataXRD : Inherits cDataSPC

  Public Sub New()
    Spectrum.SingleXRD()
  End Sub

  Public Overrides Sub SaveDataBase(Optional ByVal Replace As Boolean = False)
    ' Without a result, nothing is written.
    If IsNothing(Result) Then Exit Sub

    ' The last argument is true unless the overall judge is NG.
    With New cDatabase(Basic.DatabasePath(""), Me.Sample.DateTime, Path, Result.Judge <> cResult.JudgeNG)
      .Add("_Control", Spectrum.Control = "")
      .Add(Resource.Msg.Sample, Me.Sample.Sample)
      .Add(Resource.Msg.Comment, Me.Sample.Comment)
      .Add(Resource.Msg.IndexNumber, Me.Sample.Number)
      .Add(Resource.Msg.DateTime, Me.Sample.DateTime)
      .Add(Resource.Msg.RecipeName, Me.Sample.Recipe)
      For Each Custom As cAccess In mSpectrum.spc.CustomList
        .Add(Custom.Title, Basic.GetMember(Me.Sample, Custom.Name))
      Next

      .Add(Resource.Msg.Judge, Result.MakeJudge)
      .Add(Resource.Msg.Identify, Result.Identify2)
      For Each Value As cResultValue In Result.Result
        .Add(Value.Name & Resource.Msg.ResultValue, Value.Value)
        .Add(Value.Name & Resource.Msg.ResultSigma, Value.Sigma)
        .Add(Value.Name & Resource.Msg.ResultJudge, Value.MakeJudge)
        .Add(Value.Name & Resource.Msg.PeakNet, Value.Net)
        .Add(Value.Name & Resource.Msg.PeakBG, Value.BG)
      Next
      ' Replace overwrites the existing entry; otherwise Flush writes it.
      If Replace Then .Replace() Else .Flush()
    End With
  End Sub

End Class
