''' <summary>
''' Runs the ArchivePurge function with the commands that ChartParameters builds. The records
''' older than the command file's ThresholdDate are handled in steps from the earliest timestamp:
''' each step moves the threshold by a day (a month where ArchivePurgeForceMonthBoundary says so)
''' as far as ArchivePurgeMaximumProcessCount records allow, but at least one such unit. Data of
''' the last ArchivePurgeMinimumDateDifferenceInDays days is never touched. Archiving copies a
''' step into its own archive table (with its support table, indexes and keys) before deleting it
''' from the history table. Progress goes to the status file; the abort file stops the run before
''' the next step.
''' </summary>
Public Class ArchivePurgeRun

    Private ReadOnly uf As UserFeedback
    Private ReadOnly cps As ChartParameters
    Private ReadOnly aps As New ArchivePurgeStatus

    Private Sub New(uf As UserFeedback, cps As ChartParameters)
        Me.uf = uf
        Me.cps = cps
    End Sub

    Public Shared Sub Run(uf As UserFeedback, cps As ChartParameters)
        Dim r As New ArchivePurgeRun(uf, cps)
        r.Execute()
    End Sub

    Private ReadOnly Property Action As ChartParameters.EArchivePurgeActionId
        Get
            Return cps.ArchivePurgeAction
        End Get
    End Property

    Private Sub Execute()
        uf.StatusId = UserFeedback.EStatus.ProcessData
        Dim dtmEnd As Date = cps.ThresholdDate
        Dim dtmLatest As Date = Today.AddDays(-cps.ArchivePurgeMinimumDateDifferenceInDays(Action))
        If dtmLatest < dtmEnd Then dtmEnd = dtmLatest
        If cps.ArchivePurgeForceMonthBoundary(Action) Then dtmEnd = New Date(dtmEnd.Year, dtmEnd.Month, 1)

        aps.ProcessingStartTime = Now
        aps.RecordsToProcess = CountRecords(dtmEnd)
        Dim objEarliest As Object = ExecuteScalar(cps.HistoryConnectionString, cps.GetEarliestTimestampCommand())
        If aps.RecordsToProcess > 0 AndAlso Not IsDBNull(objEarliest) Then
            Dim dtmThreshold As Date = CDate(objEarliest).Date
            Do While dtmThreshold < dtmEnd
                If uf.StatusId = UserFeedback.EStatus.Aborted Then Return
                dtmThreshold = NextThreshold(dtmThreshold, dtmEnd)
                Dim acd As ChartParameters.ArchiveConnectionDetails = cps.GetArchiveConnectionDetails(dtmThreshold)
                If Action = ChartParameters.EArchivePurgeActionId.ArchiveData Then
                    Archive(acd)
                End If
                aps.PurgedRecordsCount += ExecuteNonQuery(cps.HistoryConnectionString, cps.GetPurgeDataCommand(dtmThreshold))
                uf.Message(cps.GetMessagePurgeCompleted(aps, acd, Now))
                uf.UpdateProcessedCount(aps.PurgedRecordsCount, aps.RecordsToProcess)
            Loop
        End If
        uf.StatusId = UserFeedback.EStatus.Completed
    End Sub

    ''' <summary>
    ''' The step after dtmThreshold: one unit, widened unit by unit while the records before the
    ''' wider threshold stay within the maximum count, and never past dtmEnd.
    ''' </summary>
    Private Function NextThreshold(dtmThreshold As Date, dtmEnd As Date) As Date
        Dim dtmNext As Date = StepUp(dtmThreshold)
        Do While dtmNext < dtmEnd
            Dim dtmWider As Date = StepUp(dtmNext)
            If dtmWider > dtmEnd Then dtmWider = dtmEnd
            If CountRecords(dtmWider) > cps.ArchivePurgeMaximumProcessCount(Action) Then Return dtmNext
            dtmNext = dtmWider
        Loop
        Return dtmEnd
    End Function

    Private Function StepUp(dtm As Date) As Date
        If cps.ArchivePurgeForceMonthBoundary(Action) Then
            Return New Date(dtm.Year, dtm.Month, 1).AddMonths(1)
        End If
        Return dtm.Date.AddDays(1)
    End Function

    Private Sub Archive(acd As ChartParameters.ArchiveConnectionDetails)
        ' A Jet archive is a file of its own for each step, which SELECT ... INTO ... IN needs to exist.
        If acd.ProviderId = Sfm800DbStructure.DbConfiguration.EProvider.Jet40 Then
            Sfm800DbStructure.Common.CreateDbJet4(acd.TargetDataSource, acd.TargetConnectionString)
        End If
        aps.ArchivedRecordsCount += ExecuteNonQuery(acd.SourceConnectionString, cps.GetArchiveDataCommand(acd))
        If acd.HasSupportTable Then
            ExecuteNonQuery(acd.SourceConnectionString, cps.GetArchiveDataSupportTableCommand(acd.TargetDataSource))
        End If
        uf.Message(cps.GetMessageArchiveCompleted(aps, acd, Now))
        For Each q As CreateIndexKeyQuery In cps.GetArchiveDataCreateIndexKeyQueryList()
            ExecuteNonQuery(acd.TargetConnectionString, q.GetQueryText(acd))
            uf.Message(cps.GetMessageArchiveCreatedIndexKey(q, aps, acd, Now))
        Next
    End Sub

    Private Function CountRecords(dtmThreshold As Date) As Integer
        Return CInt(ExecuteScalar(cps.HistoryConnectionString, cps.GetCountRecordsCommand(dtmThreshold)))
    End Function

    Private Shared Function ExecuteScalar(strConnection As String, strSql As String) As Object
        Using cn As New OleDb.OleDbConnection(strConnection)
            cn.Open()
            Using cmd As New OleDb.OleDbCommand(strSql, cn)
                cmd.CommandTimeout = 0
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    Private Shared Function ExecuteNonQuery(strConnection As String, strSql As String) As Integer
        Using cn As New OleDb.OleDbConnection(strConnection)
            cn.Open()
            Using cmd As New OleDb.OleDbCommand(strSql, cn)
                cmd.CommandTimeout = 0
                Return cmd.ExecuteNonQuery()
            End Using
        End Using
    End Function

End Class
