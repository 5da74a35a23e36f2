' Builds the session and state data points behind the seven-day charts from the machine event
' table, one data item at a time, over OLE DB. Build7DaySessionGetDataPointsPrimaryAndSecondary
' puts production items first and fetches each item through
' Build7DaySessionGetDataPointsPrimaryOnly, merging the results into one collection. Once the
' first non-production item is reached, GetProductionDateTimeRange widens the time window so later
' items are queried over the span the production sessions cover. Every long step checks
' UserFeedback.IsFinished and returns whatever it has so far. Callers must treat Nothing or a
' partial result as a cancelled or empty build.
Imports Sfm800DbStructure

Partial Public Class MEvDataRecords
#Region "7DayCharts"
    ''' <summary>
    ''' Returns Nothing if the user finished during retrieval or chart building, or if no data items
    ''' produced points; otherwise returns the chart set made from the merged session points.
    ''' </summary>
    Private Function Build7DaySessionDataPointsSetPrimaryAndSecondary( _
        ByVal uf As UserFeedback, _
        ByVal cps As ChartParameters, _
        ByVal dtmUpdateTime As Date, _
        ByVal diList As List(Of MEvDataItem), _
        ByVal mt As MachineTool, _
        ByVal styleId As MEvDataPoints.StyleId, _
        ByVal oShift As MEvShift, _
        ByVal oInterval As OEEDataPerformanceDataInterval) As Cht7DayDataPointsSet
        Dim oSDPs As MEvSessionDataPoints = Build7DaySessionGetDataPointsPrimaryAndSecondary(uf, diList, mt, styleId, dtmUpdateTime, oShift, oInterval)
        Dim oChartSet As Cht7DayDataPointsSet
        If uf.IsFinished Then
            Return Nothing
        ElseIf oSDPs Is Nothing Then
            Return Nothing
        Else
            oChartSet = oSDPs.Make7DayDataPointsSet(uf, cps, dtmUpdateTime, styleId)
        End If

        ' Chart building can also be interrupted, so the finished flag is checked again and a
        ' partial chart set is discarded.
        If uf.IsFinished Then
            Return Nothing
        End If

        Return oChartSet
    End Function
    ''' <summary>
    ''' Fetches the completed sessions (SessionEnd records) of one data item on one machine. If none
    ''' fall in the window, it looks back for the latest open session. If the last completed session
    ''' ends before the window does, it looks ahead for the next open session. Any query failure is
    ''' rethrown with the query text attached.
    ''' </summary>
    Private Function Build7DaySessionGetDataPointsPrimaryOnly( _
        ByVal uf As UserFeedback, _
        ByVal edi As MEvDataItem, _
        ByVal mt As MachineTool, _
        ByVal styleId As MEvDataPoints.StyleId, _
        ByVal dtmUpdateTime As Date, _
        ByVal oShift As MEvShift, _
        ByVal pdtr As ProductionDateTimeRange, _
        ByVal oInterval As OEEDataPerformanceDataInterval) As MEvSessionDataPoints
        ' Declared outside the Try so the Catch can report the last query that was built.
        Dim strQueryBaseGeneric As String = ""
        Dim strQueryComplete As String = ""
        ' True when there is no interval or the interval is incremental; for any other interval
        ' type the SessionEnd query has no time bounds.
        Dim blnProductionDataOnly As Boolean = True
        If oInterval IsNot Nothing Then
            blnProductionDataOnly = (oInterval.IntervalTypeId = OEEDataPerformanceDataInterval.EIntervalTypeId.Incremental)
        End If
        Try
            Dim oSDPs As MEvSessionDataPoints = MEvSessionDataPoints.Create( _
                styleId, dtmUpdateTime, oShift, pdtr)
            Dim dtrStart As MEvStartEndDateTime = oSDPs.StartDateTime
            Dim dtrEnd As MEvStartEndDateTime = oSDPs.EndDateTime
            ' Non-complete intervals start at the interval start rather than at the collection's
            ' own start.
            If oInterval IsNot Nothing Then
                If oInterval.IntervalTypeId <> OEEDataPerformanceDataInterval.EIntervalTypeId.Complete Then
                    dtrStart = oInterval.IntervalStart
                End If
            End If
            ' The production range can only widen the window, pulling the start earlier and the
            ' end later, never narrowing it. For example, a window of 08:00–16:00 with a range of
            ' 07:30–15:00 becomes 07:30–16:00.
            If pdtr IsNot Nothing Then

                If dtrStart.DateTimeStamp > pdtr.StartDateTime.DateTimeStamp Then
                    dtrStart = pdtr.StartDateTime
                End If
                If dtrEnd.DateTimeStamp < pdtr.EndDateTime.DateTimeStamp Then
                    dtrEnd = pdtr.EndDateTime
                End If
            End If

            ' Common filter for all queries below: this machine's connection, this data item's
            ' number, and only records whose edit status is Current.
            strQueryBaseGeneric = "SELECT * FROM " & SQLDelimit(TableName) & vbCrLf & _
             " WHERE " & SQLDelimit(MEvDataRecord.EFieldId.ConnectionId.ToString) & " = " & mt.Id & vbCrLf & _
             " AND " & SQLDelimit(MEvDataRecord.EFieldId.DataItemNumber.ToString) & " = " & edi.Properties.DataItemNumber & vbCrLf & _
             " AND " & SQLDelimit(MEvDataRecord.EFieldId.EditStatusId.ToString) & " = " & MEvConstants.EMEvEditStatusId.Current.ToString("d")

            ' Incremental intervals use a different start clause from the one used in every other
            ' case.
            Dim eStartClauseTypeId As MEvStartEndDateTime.EStartClauseTypeId = MEvStartEndDateTime.EStartClauseTypeId.AfterDateTimeStamp
            If oInterval IsNot Nothing Then
                If oInterval.IntervalTypeId = OEEDataPerformanceDataInterval.EIntervalTypeId.Incremental Then
                    eStartClauseTypeId = MEvStartEndDateTime.EStartClauseTypeId.IncrementalAfterDateTimeStamp
                End If
            End If
            ' Bounded case: completed sessions whose idle start falls before the window end and
            ' whose start passes the chosen start clause, in time order.
            If blnProductionDataOnly Then
                strQueryComplete = strQueryBaseGeneric & vbCrLf & _
                " AND " & SQLDelimit(MEvDataRecord.EFieldId.ValueRoleId.ToString) & " = " & MEvConstants.EMEvDataItemRoleId.SessionEnd & vbCrLf & _
                " AND " & dtrEnd.GetQueryClauseEndTime(MEvStartEndDateTime.EEndClauseTypeId.BeforeIdleTimeStartTime) & vbCrLf & _
                " AND " & dtrStart.GetQueryClauseStartTime(eStartClauseTypeId) & vbCrLf & _
                " ORDER BY " & SQLDelimit(MEvDataRecord.EFieldId.DateTimeStamp.ToString)
            Else
                strQueryComplete = strQueryBaseGeneric & vbCrLf & _
                " AND " & SQLDelimit(MEvDataRecord.EFieldId.ValueRoleId.ToString) & " = " & MEvConstants.EMEvDataItemRoleId.SessionEnd & vbCrLf & _
                " ORDER BY " & SQLDelimit(MEvDataRecord.EFieldId.DateTimeStamp.ToString)
            End If
            Debug.Print("-----Completed records: " & vbCrLf & strQueryComplete)

            ' The Using block closes the connection even on an early Return when the user
            ' finishes.
            Using oConnection As New OleDb.OleDbConnection(DbConfig.ConnectionString(DbConfiguration.EDbType.Production))
                oConnection.Open()
                Dim oCommand As OleDb.OleDbCommand = oConnection.CreateCommand

                oCommand.CommandText = strQueryComplete
                Using oSessionDataReader As OleDb.OleDbDataReader = oCommand.ExecuteReader
                    Dim intRecordCount As Integer = 0
                    ' Reporting a count of zero before reading lets feedback show that retrieval
                    ' has begun and gives a cancel point before the first row.
                    uf.UpdateRetrievedRecordCount(intRecordCount)
                    If uf.IsFinished Then
                        Return oSDPs
                    End If
                    Do While oSessionDataReader.Read
                        intRecordCount += 1
                        Dim oDP As MEvSessionDataPoint = FetchSessionDataPoint(oSessionDataReader, edi, oShift, intRecordCount)
                        If oDP IsNot Nothing Then
                            ' A session is kept only if it has an idle start, unless the item is a
                            ' user login, which is kept without one.
                            If oDP.HasIdleStart OrElse edi.Properties.IsUserLogin Then
                                oSDPs.Add(oDP)
                                edi.UpdateHasDataPoints(oDP)
                            End If
                        End If
                        uf.UpdateRetrievedRecordCount(intRecordCount)
                        If uf.IsFinished Then
                            Return oSDPs
                        End If
                    Loop
                    ' Pushes any buffered progress once all rows are read; the early Returns above
                    ' skip this.
                    uf.UpdateFlush()
                End Using

                ' Quality items get only a debug message here; they follow the same logic as every
                ' other role.
                Select Case edi.Properties.UtilizationRoleId
                    Case MEvConstants.EMEvUtilizationRoleId.Quality
                        Debug.Print("Processing Quality data")
                End Select
                ' No completed session passed the filter. Fall back to the most recent
                ' SessionStart record whose idle start is before the window end, so an ongoing
                ' session can still be charted.
                If oSDPs.Items.Count = 0 Then
                    Dim oLastUncompleteSDP As MEvSessionDataPoint = Nothing
                    Dim oLastUncompleteNoNextCompleteSDP As MEvSessionDataPoint = Nothing

                    strQueryComplete = strQueryBaseGeneric & vbCrLf & _
                    " AND " & SQLDelimit(MEvDataRecord.EFieldId.ValueRoleId.ToString) & " = " & MEvConstants.EMEvDataItemRoleId.SessionStart & vbCrLf & _
                    " AND " & dtrEnd.GetQueryClauseEndTime(MEvStartEndDateTime.EEndClauseTypeId.BeforeIdleTimeStartTime) & vbCrLf & _
                    " ORDER BY " & SQLDelimit(MEvDataRecord.EFieldId.DateTimeStamp.ToString) & " DESC"

                    Debug.Print("-----No completed sessions in time frame; get last uncompleted session... " & vbCrLf & strQueryComplete)
                    oCommand.CommandText = strQueryComplete
                    ' Sorted newest first, so only the first row is read.
                    Using oSessionDataReader As OleDb.OleDbDataReader = oCommand.ExecuteReader
                        Dim intRecordCount As Integer = 0
                        Do While oSessionDataReader.Read
                            intRecordCount += 1
                            oLastUncompleteSDP = FetchSessionDataPoint(oSessionDataReader, edi, oShift, intRecordCount)
                            Exit Do
                        Loop
                    End Using
                    ' we have the last uncomplete session in the time frame, now needs to see if there is a complete session BEFORE the last uncompleted item...
                    If oLastUncompleteSDP IsNot Nothing Then
                        If blnProductionDataOnly Then
                            strQueryComplete = strQueryBaseGeneric & vbCrLf & _
                            " AND " & SQLDelimit(MEvDataRecord.EFieldId.ValueRoleId.ToString) & " = " & MEvConstants.EMEvDataItemRoleId.SessionEnd & vbCrLf & _
                            " AND " & SQLDelimit(MEvDataRecord.EFieldId.DateTimeStamp.ToString) & " >= " & SQLDateTime(oLastUncompleteSDP.SessionStart) & vbCrLf & _
                            " ORDER BY " & SQLDelimit(MEvDataRecord.EFieldId.DateTimeStamp.ToString) & " DESC"

                        Else
                            strQueryComplete = strQueryBaseGeneric & vbCrLf & _
                             " AND " & SQLDelimit(MEvDataRecord.EFieldId.ValueRoleId.ToString) & " = " & MEvConstants.EMEvDataItemRoleId.SessionEnd & vbCrLf & _
                             " ORDER BY " & SQLDelimit(MEvDataRecord.EFieldId.DateTimeStamp.ToString) & " DESC"
                        End If
                        Debug.Print("-----No completed sessions in time frame; get last uncompleted session... that isn't followed by a completed session " & vbCrLf & strQueryComplete)
                        oCommand.CommandText = strQueryComplete
                        ' With a descending sort, one row is enough to prove a later completion
                        ' exists.
                        Using oSessionDataReader As OleDb.OleDbDataReader = oCommand.ExecuteReader
                            Dim intRecordCount As Integer = 0
                            Do While oSessionDataReader.Read
                                intRecordCount += 1
                                oLastUncompleteNoNextCompleteSDP = FetchSessionDataPoint(oSessionDataReader, edi, oShift, intRecordCount)
                                Exit Do
                            Loop
                            ' A Nothing here also covers the case where the first row could not be
                            ' turned into a point.
                            If oLastUncompleteNoNextCompleteSDP Is Nothing Then
                                oSDPs.Add(oLastUncompleteSDP)
                                edi.UpdateHasDataPoints(oLastUncompleteSDP)
                            End If
                        End Using
                    End If
                Else
                    ' Items are in ascending time order, so the last one is the latest completed
                    ' session.
                    Dim oLastSDP As MEvSessionDataPoint = oSDPs.Items.Last
                    ' Look ahead only when that session has an end and the end is earlier than the
                    ' window end, which leaves a gap where a session may still be open.
                    If oLastSDP.HasSessionEnd And oLastSDP.SessionEnd < dtrEnd.DateTimeStamp Then
                        ' Next open session: its idle start is at or after the last session end
                        ' and before the window end, its timestamp is not older than the last
                        ' record, and its serial number differs from the last record's start
                        ' serial, which keeps that same session from matching itself.
                        strQueryComplete = strQueryBaseGeneric & vbCrLf & _
                        " AND " & SQLDelimit(MEvDataRecord.EFieldId.ValueRoleId.ToString) & " = " & MEvConstants.EMEvDataItemRoleId.SessionStart & vbCrLf & _
                        " AND " & SQLDelimit(MEvDataRecord.EFieldId.IdleTimeStartTime.ToString) & " >= " & SQLDateTime(oLastSDP.SessionEnd) & vbCrLf & _
                        " AND " & dtrEnd.GetQueryClauseEndTime(MEvStartEndDateTime.EEndClauseTypeId.BeforeIdleTimeStartTime) & vbCrLf & _
                        " AND " & SQLDelimit(MEvDataRecord.EFieldId.DateTimeStamp.ToString) & " >= " & SQLDateTime(oLastSDP.EvDataRecord.DateTimeStamp) & vbCrLf & _
                        " AND " & SQLDelimit(MEvDataRecord.EFieldId.SerialNumber.ToString) & " <> " & SQLQuote(oLastSDP.EvDataRecord.StartSerialNumber) & vbCrLf & _
                        " ORDER BY " & SQLDelimit(MEvDataRecord.EFieldId.DateTimeStamp.ToString)
                        Debug.Print("-----Completed sessions end early, get next uncompleted session within time frame " & vbCrLf & strQueryComplete)
                        oCommand.CommandText = strQueryComplete
                        ' Ascending order plus one read picks the earliest qualifying open
                        ' session. It is added without the idle-start check used for completed
                        ' sessions.
                        Using oSessionDataReader As OleDb.OleDbDataReader = oCommand.ExecuteReader
                            Dim intRecordCount As Integer = 0
                            Do While oSessionDataReader.Read
                                intRecordCount += 1
                                Dim oDP As MEvSessionDataPoint = FetchSessionDataPoint(oSessionDataReader, edi, oShift, intRecordCount)
                                If oDP IsNot Nothing Then
                                    oSDPs.Add(oDP)
                                    edi.UpdateHasDataPoints(oDP)
                                End If
                                Exit Do
                            Loop
                        End Using
                    End If
                End If
            End Using
            Return oSDPs
        Catch ex As Exception
            ' Wrapping the error with the query text makes failed SQL traceable; the original
            ' exception is kept as the inner exception.
            Throw New InvalidOperationException( _
                    String.Format("Failed to get data points, query = {0}", vbCrLf & strQueryComplete), ex)
        End Try
    End Function
    ''' <summary>
    ''' Delegates to the OEE structure helper.
    ''' </summary>
    Public Function HasOEEDataRecords( _
         ByVal uf As UserFeedback, _
         ByVal mt As MachineTool) As Boolean
        Return MyStructureOEE.HasOEEDataRecords(uf, mt)
    End Function
    ''' <summary>
    ''' Delegates to the OEE structure helper, passing the interval and the current session points.
    ''' </summary>
    Public Function GetFirstAffectedOEEDataRecord( _
        ByVal oInterval As OEEDataPerformanceDataInterval, _
        ByVal oSDPs As MEvSessionDataPoints, _
        ByVal uf As UserFeedback, _
        ByVal mt As MachineTool) As OEEDataRecord

        Return MyStructureOEE.GetFirstAffectedOEEDataRecord( _
            oInterval, oSDPs, uf, mt)
    End Function

    ''' <summary>
    ''' Finds the first completed session of one item on this machine whose record Id is not yet
    ''' listed by the OEE machine-event Id subquery. The result holds at most one point, and it is
    ''' empty when there is none or the user finished.
    ''' </summary>
    Public Function Build7DaySessionGetDataPointsPrimaryOnlyEvaluateInterval( _
        ByVal oInterval As OEEDataPerformanceDataInterval, _
        ByVal uf As UserFeedback, _
        ByVal edi As MEvDataItem, _
        ByVal mt As MachineTool, _
        ByVal styleId As MEvDataPoints.StyleId, _
        ByVal pdtr As ProductionDateTimeRange) As MEvSessionDataPoints
        Try
            Dim oSDPs As MEvSessionDataPoints = MEvSessionDataPoints.Create( _
                styleId, oInterval.UpdateTime, oInterval.Shift, pdtr)
            ' Same base filter as Build7DaySessionGetDataPointsPrimaryOnly: machine, data item
            ' number and Current edit status.
            Dim strQueryBaseGeneric As String = "SELECT " & _
             " * FROM " & SQLDelimit(TableName) & vbCrLf & _
             " WHERE " & SQLDelimit(MEvDataRecord.EFieldId.ConnectionId.ToString) & " = " & mt.Id & vbCrLf & _
             " AND " & SQLDelimit(MEvDataRecord.EFieldId.DataItemNumber.ToString) & " = " & edi.Properties.DataItemNumber & vbCrLf & _
             " AND " & SQLDelimit(MEvDataRecord.EFieldId.EditStatusId.ToString) & " = " & MEvConstants.EMEvEditStatusId.Current.ToString("d")

            ' Excludes already-processed records through a NOT IN subquery and sorts ascending, so
            ' the first qualifying row is the oldest unprocessed one.
            Dim strQueryComplete As String = strQueryBaseGeneric & vbCrLf & _
            " AND " & SQLDelimit(MEvDataRecord.EFieldId.ValueRoleId.ToString) & " = " & MEvConstants.EMEvDataItemRoleId.SessionEnd & vbCrLf & _
            " AND " & SQLTableField(TableName, MEvDataRecord.EFieldId.Id.ToString) & " NOT IN " & _
            "(" & MyStructureOEEDataMachEv.MakeQueryIdByMachine(mt) & ")" & vbCrLf & _
            " ORDER BY " & SQLDelimit(MEvDataRecord.EFieldId.DateTimeStamp.ToString)

            Debug.Print("-----First unprocessed completed record: " & vbCrLf & strQueryComplete)

            Using oConnection As New OleDb.OleDbConnection(DbConfig.ConnectionString(DbConfiguration.EDbType.Production))
                oConnection.Open()
                Dim oCommand As OleDb.OleDbCommand = oConnection.CreateCommand

                oCommand.CommandText = strQueryComplete
                Using oSessionDataReader As OleDb.OleDbDataReader = oCommand.ExecuteReader
                    Dim intRecordCount As Integer = 0
                    uf.UpdateRetrievedRecordCount(intRecordCount)
                    If uf.IsFinished Then
                        Return oSDPs
                    End If
                    Do While oSessionDataReader.Read
                        intRecordCount += 1
                        Dim oSdp As MEvSessionDataPoint = FetchSessionDataPoint(oSessionDataReader, edi, oInterval.Shift, intRecordCount)
                        If oSdp IsNot Nothing Then
                            ' Uses the same keep rule as the primary fetch: an idle start, or a
                            ' user-login item. Exit Do stops at the first point kept.
                            If edi.Properties.IsUserLogin OrElse oSdp.HasIdleStart Then
                                oSDPs.Add(oSdp)
                                edi.UpdateHasDataPoints(oSdp)
                                Exit Do
                            End If
                        End If
                        uf.UpdateRetrievedRecordCount(intRecordCount)
                        If uf.IsFinished Then
                            Return oSDPs
                        End If
                    Loop
                    uf.UpdateFlush()
                End Using

            End Using
            Return oSDPs
        Catch ex As Exception
            Throw New InvalidOperationException("Failed to get data points", ex)
        End Try
    End Function

    ''' <summary>
    ''' Fetches every data item and merges the results. It returns Nothing for an empty list, or if
    ''' the user finished before the first item was fetched.
    ''' </summary>
    Private Function Build7DaySessionGetDataPointsPrimaryAndSecondary( _
        ByVal uf As UserFeedback, _
        ByVal diList As List(Of MEvDataItem), _
        ByVal mt As MachineTool, _
        ByVal styleId As MEvDataPoints.StyleId, _
        ByVal dtmUpdateTime As Date, _
        ByVal oShift As MEvShift, _
        ByVal oInterval As OEEDataPerformanceDataInterval) As MEvSessionDataPoints
        ' Two passes put Production items first and keep the original order within each group, so
        ' production sessions are collected before any other role needs the production range.
        Dim diListModified As New List(Of MEvDataItem)
        For Each di As MEvDataItem In diList
            If di.Properties.UtilizationRoleId = MEvConstants.EMEvUtilizationRoleId.Production Then
                diListModified.Add(di)
            End If
        Next
        For Each di As MEvDataItem In diList
            If Not di.Properties.UtilizationRoleId = MEvConstants.EMEvUtilizationRoleId.Production Then
                diListModified.Add(di)
            End If
        Next
        Dim oSDPs As MEvSessionDataPoints = Nothing
        Dim intTotalDataCount As Integer = diListModified.Count
        Dim intDataCount As Integer = 0
        Dim oPdtr As ProductionDateTimeRange = Nothing
        ' Always2 mode sends the per-machine status each time; the per-item messages below use
        ' AfterElapsedTime to limit updates.
        modUtility.Parameters.UpdateSignal(InvokerSignalFile.EAutoProcessSignalStatusId.ExecutingDBQuery, _
            String.Format("retrieving data for machine {0}", mt.Name), InvokerSignalFile.EUpdateMode.Always2, InvokerSignalFile.EPrefixTypeId.Update)
        For Each di As MEvDataItem In diListModified
            intDataCount += 1
            modUtility.Parameters.UpdateSignal(InvokerSignalFile.EAutoProcessSignalStatusId.ExecutingDBQuery, _
                String.Format("retrieving data for machine {0}, data item {1} of {2} = {3}", mt.Name, intDataCount, intTotalDataCount, di.BaseDataItemName), _
                InvokerSignalFile.EUpdateMode.AfterElapsedTime, InvokerSignalFile.EPrefixTypeId.Use)
            uf.UpdateDataItemCount(di, intDataCount, intTotalDataCount)
            If uf.IsFinished Then Return oSDPs
            ' The range is computed once, at the first non-production item, from the production
            ' points collected so far. If no production item came first, oSDPs may still be
            ' Nothing, which yields Nothing, so the calculation is retried at the next
            ' non-production item.
            If oPdtr Is Nothing AndAlso di.Properties.UtilizationRoleId <> MEvConstants.EMEvUtilizationRoleId.Production Then
                oPdtr = GetProductionDateTimeRange(oSDPs, oInterval)
            End If
            Dim oSDPs2 As MEvSessionDataPoints = Build7DaySessionGetDataPointsPrimaryOnly(uf, di, mt, _
                styleId, dtmUpdateTime, oShift, oPdtr, oInterval)
            If uf.IsFinished Then Return oSDPs
            ' The first item's points become the base collection, and each later item is merged
            ' into it for the same update time and shift.
            If oSDPs Is Nothing Then
                oSDPs = oSDPs2
            Else
                oSDPs = oSDPs.Merge(uf, oSDPs2, dtmUpdateTime, oShift)
                If uf.IsFinished Then Return oSDPs
            End If

        Next
        uf.UpdateFlush()
        Return oSDPs
    End Function
    ''' <summary>
    ''' Returns Nothing when there are no points. Otherwise the start is the interval start for a
    ''' non-complete interval, or the collection start otherwise. The end is the collection end, and
    ''' both are widened to cover every Production-role session. For example, with start 08:00, end
    ''' 08:30 and a production session from 07:30 to 09:00, the result is 07:30–09:00.
    ''' </summary>
    Public Function GetProductionDateTimeRange( _
        ByVal oSDPs As MEvSessionDataPoints, _
        ByVal oInterval As OEEDataPerformanceDataInterval) As MEvDataRecords.ProductionDateTimeRange
        If oSDPs Is Nothing Then Return Nothing
        Dim dtmStart As Date = oSDPs.StartDateTime.DateTimeStamp
        If oInterval IsNot Nothing AndAlso oInterval.IntervalTypeId <> OEEDataPerformanceDataInterval.EIntervalTypeId.Complete Then
            dtmStart = oInterval.IntervalStart.DateTimeStamp
        End If
        Dim dtmEnd As Date = oSDPs.EndDateTime.DateTimeStamp
        ' Only points from Production-role records affect the range; every other role is ignored.
        For Each oSDP As MEvSessionDataPoint In oSDPs.Items
            Dim eUtilizationRoleId As MEvConstants.EMEvUtilizationRoleId = oSDP.EvDataRecord.UtilizationRoleId
            Select Case eUtilizationRoleId
                Case MEvConstants.EMEvUtilizationRoleId.Production
                    If dtmStart > oSDP.SessionStart Then
                        dtmStart = oSDP.SessionStart
                    End If
                    If dtmEnd < oSDP.SessionEnd Then
                        dtmEnd = oSDP.SessionEnd
                    End If
            End Select
        Next
        Return ProductionDateTimeRange.Create(dtmStart, dtmEnd)
    End Function
    ''' <summary>
    ''' Reads the current row as an event record for the item, numbered by its position in the
    ''' reader, and wraps it as an uncategorized session point for the shift.
    ''' </summary>
    Private Function FetchSessionDataPoint( _
        ByVal oReader As OleDb.OleDbDataReader, _
        ByVal di As MEvDataItem, _
        ByVal oShift As MEvShift, _
        ByVal recordNumber As Integer) As MEvSessionDataPoint
        Dim oRecord As MEvDataRecord = MEvDataRecord.ReadFromDataRecord(oReader, di, recordNumber)
        Return MEvSessionDataPoint.CreateUncategorized(oRecord, oShift)
    End Function
#End Region '7DayCharts
#Region "State Time Charts and Lists"
    ''' <summary>
    ''' Returns Nothing when no state points were obtained; otherwise builds the chart set for the
    ''' update time.
    ''' </summary>
    Private Function Build7DayStateDataPointsSet( _
        ByVal dtmUpdateTime As Date, _
        ByVal edi As MEvDataItem, _
        ByVal mt As MachineTool, _
        ByVal styleId As MEvDataPoints.StyleId, _
        ByVal oShift As MEvShift) As Cht7DayDataPointsSet

        Dim oSDPs As MEvStateDataPoints = Build7DayStateGetDataPoints(edi, mt, _
            styleId, dtmUpdateTime, oShift)
        If oSDPs Is Nothing Then Return Nothing
        Return oSDPs.Make7DayDataPointsSet(dtmUpdateTime)
    End Function

    ''' <summary>
    ''' Same as FetchSessionDataPoint, but produces a state data point instead of a session data
    ''' point.
    ''' </summary>
    Private Function FetchStateDataPoint( _
        ByVal oReader As OleDb.OleDbDataReader, _
        ByVal di As MEvDataItem, _
        ByVal oShift As MEvShift, _
        ByVal recordNumber As Integer) As MEvStateDataPoint
        Dim oRecord As MEvDataRecord = MEvDataRecord.ReadFromDataRecord(oReader, di, recordNumber)
        Return MEvStateDataPoint.CreateUncategorized(oRecord, oShift)
    End Function
#End Region 'State Time Charts and Lists

End Class
