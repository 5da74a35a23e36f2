' Where the OEE and performance tables are: the preprocess target, or beside MachEv2 in the history
' database for an evaluation, whose command file names no target.
<Collection("Utility.Parameters")>
Public Class TargetDatabaseTests

    <Fact>
    Public Sub OeeAndPerformanceTablesAreInTheTargetOrForEvaluationTheHistoryDatabase()
        Dim path As String = IO.Path.GetTempFileName()
        ' The target string is t and the history string is h, so each assertion shows which
        ' database a table type resolves to.
        IO.File.WriteAllText(path, "<ShopPreprocessReportData PreprocessMode=""OverallOEE"" SourceDbProviderId=""Jet40"" TargetDbProviderId=""Jet40"">" &
                             "<PrimaryConnectionString>p</PrimaryConnectionString><HistoryConnectionString>h</HistoryConnectionString>" &
                             "<TargetConnectionString>t</TargetConnectionString><PreprocessFileName>s</PreprocessFileName>" &
                             "<PreprocessFileNameAbort>a</PreprocessFileNameAbort></ShopPreprocessReportData>")
        Try
            Dim cps As ChartParameters = ChartParameters.Parse(path)
            Assert.Equal("t", cps.ConnectionString(Sfm800DbStructure.DbConfiguration.EDbType.Oee))
            ' Reflection sets FunctionId directly, turning the parsed parameters into an
            ' evaluation without writing a second command file.
            GetType(ChartParameters).GetProperty("FunctionId").SetValue(cps, ChartParameters.EFunction.EvaluateOEEDataPerformanceData)
            ' After the switch, both the OEE and the performance tables resolve to the history
            ' string h instead of the target t.
            Assert.Equal("h", cps.ConnectionString(Sfm800DbStructure.DbConfiguration.EDbType.Oee))
            Assert.Equal("h", cps.ConnectionString(Sfm800DbStructure.DbConfiguration.EDbType.Performance))
        Finally
            IO.File.Delete(path)
        End Try
    End Sub

End Class
