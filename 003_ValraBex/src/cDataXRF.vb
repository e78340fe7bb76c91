''' <summary>
''' Writes one XRF measurement as a database row. A cDatabase is opened for the sample's date and
''' path, with a flag that is True when the result holds data. Columns are added in a fixed order: a
''' control flag that is True when Spectrum.Control is empty, the sample header, each custom field
''' from mSpectrum.spc.CustomList, the judgement and identification, and then value, sigma,
''' judgement, net and background for every result. Replace chooses between .Replace and .Flush.
''' </summary>
Public Class cDataXRF
    Inherits cDataSPC

    ''' <summary>
    ''' データベースに保存
    ''' </summary>
    ''' <param name="Replace">True>置き換え/False>新規登録（デフォルト）</param>
    ''' <remarks></remarks>
    Public Overrides Sub SaveDataBase(Optional ByVal Replace As Boolean = False)
        With New cDatabase(DatabasePath(""), CDate(Sample.DateTime), Path, Result.Judge <> eJudge.NoData)
            .Add("_Control", CStr(Spectrum.Control = ""))
            .Add(Resource.msg.Sample, Sample.Sample)
            .Add(Resource.msg.Comment, Sample.Comment)
            .Add(Resource.msg.IndexNumber, Sample.Number)
            .Add(Resource.msg.DateTime, Sample.DateTime)
            .Add(Resource.msg.RecipeName, Sample.Recipe)
            For Each tAccess As cAccess In mSpectrum.spc.CustomList
                .Add(tAccess.Title, CStr(GetMember(Sample, tAccess.Name)))
            Next
            .Add(Resource.msg.Judge, Result.MakeJudge)
            .Add(Resource.msg.Identify, Result.Identify2)
            For Each tRV As cResultValue In Result.Result
                .Add(tRV.Name & Resource.msg.ResultValue, tRV.Value)
                .Add(tRV.Name & Resource.msg.ResultSigma, tRV.Sigma)
                .Add(tRV.Name & Resource.msg.ResultJudge, tRV.MakeJudge)
                .Add(tRV.Name & Resource.msg.PeakNet, tRV.Net)
                .Add(tRV.Name & Resource.msg.PeakBG, tRV.BG)
            Next
            If Replace Then
                .Replace()
            Else
                .Flush()
            End If
        End With
    End Sub

End Class
