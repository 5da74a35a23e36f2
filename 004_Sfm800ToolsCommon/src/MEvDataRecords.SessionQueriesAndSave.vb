' Reads machine-event records from the Access table for state charts, session start and mark
' lookups, date ranges, record counts and the latest event time, and saves edits to those records
' as new versions. Every method opens its own OleDb connection from the same configured connection
' string and builds its SQL by concatenating delimited field names with enum and id values.
' Records are related through serial numbers: a session close, a mark or a current-state row
' carries its start's serial number in StartSerialNumber. Saving inserts a new version, flags the
' old one as replaced and then reads back the row whose edit status is current.
Imports System.Data.OleDb
Imports Sfm800DbStructure

Partial Public Class MEvDataRecords
    ''' <summary>
    ''' Gathers the state points for one machine and data item across the window held by the new
    ''' MEvStateDataPoints. It runs up to two queries on one connection, and the second depends on
    ''' what the first returned.
    ''' </summary>
    Private Function Build7DayStateGetDataPoints(edi As MEvDataItem,
                                                 mt As MachineTool,
                                                 styleId As MEvDataPoints.StyleId,
                                                 dtmUpdateTime As Date,
                                                 oShift As MEvShift) As MEvStateDataPoints
        Dim statePoints = MEvStateDataPoints.Create(edi, styleId, dtmUpdateTime, oShift)
        ' Shared filter on connection and data item number. Each later query adds its own role,
        ' time and ordering clauses to it.
        Dim baseSql = "SELECT * FROM " & Common.SQLDelimit(TableName) &
                            " WHERE " & Common.SQLDelimit(MEvDataRecord.EFieldId.ConnectionId.ToString) & " = " & mt.Id &
                            " AND " & Common.SQLDelimit(MEvDataRecord.EFieldId.DataItemNumber.ToString) & " = " & edi.Properties.DataItemNumber
        ' The first pass reads current-role rows inside the window, oldest first. The end clause
        ' is tied to the elapsed-time start, while the start clause uses the timestamp.
        Dim sql = baseSql & " AND " & Common.SQLDelimit(MEvDataRecord.EFieldId.ValueRoleId.ToString) & " = " & MEvConstants.EMEvValueRoleId.Current &
                  " AND " & statePoints.EndDateTime.GetQueryClauseEndTime(MEvStartEndDateTime.EEndClauseTypeId.BeforeElapsedTimeStartTime) &
                  " AND " & statePoints.StartDateTime.GetQueryClauseStartTime(MEvStartEndDateTime.EStartClauseTypeId.AfterDateTimeStamp) &
                  " ORDER BY " & Common.SQLDelimit(MEvDataRecord.EFieldId.DateTimeStamp.ToString)

        Using cn As New OleDbConnection(Common.DbConfig.ConnectionString(DbConfiguration.EDbType.ModalSfmAccess))
            cn.Open()
            Dim cm As OleDbCommand = cn.CreateCommand
            cm.CommandText = sql
            ' Each reader sits in its own Using block, so it is closed before cm is given new
            ' text. An OleDb connection cannot run a second command while a reader is still open
            ' on it.
            Using dr As OleDbDataReader = cm.ExecuteReader
                Dim recordcount As Integer = 0
                Do While dr.Read
                    recordcount += 1
                    ' recordcount passes the 1-based row position to FetchStateDataPoint. A
                    ' Nothing result is skipped, but the count still advances.
                    Dim sdp = FetchStateDataPoint(dr, edi, oShift, recordcount)
                    If sdp IsNot Nothing Then
                        statePoints.Add(sdp)
                    End If
                Loop
            End Using
            ' If no state began inside the window, the state already in force at the window end is
            ' the latest current row before it. The query sorts DESC and Exit Do keeps only that
            ' first row.
            If statePoints.Items.Count = 0 Then
                sql = baseSql & " AND " & Common.SQLDelimit(MEvDataRecord.EFieldId.ValueRoleId.ToString) & " = " & MEvConstants.EMEvValueRoleId.Current &
                      " AND " & statePoints.EndDateTime.GetQueryClauseEndTime(MEvStartEndDateTime.EEndClauseTypeId.BeforeDateTimeStamp) &
                      " ORDER BY " & Common.SQLDelimit(MEvDataRecord.EFieldId.DateTimeStamp.ToString) & " DESC"
                cm.CommandText = sql
                Using dr1 As OleDbDataReader = cm.ExecuteReader
                    Dim recordcount As Integer = 0
                    Do While dr1.Read
                        recordcount += 1
                        Dim sdp = FetchStateDataPoint(dr1, edi, oShift, recordcount)
                        If sdp IsNot Nothing Then
                            statePoints.Add(sdp)
                        End If
                        Exit Do
                    Loop
                End Using
            Else 'check if the most recent state needs to be ended
                ' The last point's state may have ended before the window closed. In that case the
                ' first State-role row at or after that end, and before the window end, is added
                ' so the gap is covered.
                Dim lastState = statePoints.Items.Last
                ' And evaluates both operands. Compare < 0 means StateEnd comes strictly before
                ' the window end timestamp.
                If lastState.HasStateEnd And DateTime.Compare(lastState.StateEnd, statePoints.EndDateTime.DateTimeStamp) < 0 Then
                    sql = baseSql & " AND " & Common.SQLDelimit(MEvDataRecord.EFieldId.ValueRoleId.ToString) & " = " & MEvConstants.EMEvValueRoleId.State &
                          " AND " & Common.SQLDelimit(MEvDataRecord.EFieldId.DateTimeStamp.ToString) & " >= " & Common.SQLDateTime(lastState.StateEnd) &
                          " AND " & statePoints.EndDateTime.GetQueryClauseEndTime(MEvStartEndDateTime.EEndClauseTypeId.BeforeDateTimeStamp) &
                          " ORDER BY " & Common.SQLDelimit(MEvDataRecord.EFieldId.DateTimeStamp.ToString)
                    cm.CommandText = sql
                    Using dr2 As OleDbDataReader = cm.ExecuteReader
                        Dim recordcount As Integer = 0
                        Do While dr2.Read
                            recordcount += 1
                            Dim sdp = FetchStateDataPoint(dr2, edi, oShift, recordcount)
                            If sdp IsNot Nothing Then
                                statePoints.Add(sdp)
                            End If
                            Exit Do
                        Loop
                    End Using
                End If
            End If
        End Using

        Return statePoints
    End Function

    ''' <summary>
    ''' Every query in this class targets this table. Changing the name here redirects all of them.
    ''' </summary>
    Public ReadOnly Property TableName As String
        Get
            Return "MachEv2"
        End Get
    End Property

    ''' <summary>
    ''' Finds the record that opened the session or state that dr belongs to. A SessionOpen or State
    ''' record is its own start and is returned without a query. Marks, session closes and
    ''' current-state rows are resolved through their StartSerialNumber. Any other type or role
    ''' returns Nothing.
    ''' </summary>
    Public Function GetStart(dr As MEvDataRecord) As MEvDataRecord
        If dr Is Nothing Then
            Return Nothing
        End If

        Dim serialNumber As String
        Select Case dr.Value.TypeId
            Case MEvConstants.EMEvValueTypeId.Session
                Select Case dr.Value.RoleId
                    Case MEvConstants.EMEvValueRoleId.Mark,
                         MEvConstants.EMEvValueRoleId.SessionClose
                        serialNumber = dr.StartSerialNumber
                    Case MEvConstants.EMEvValueRoleId.SessionOpen
                        Return dr
                    Case Else
                        Return Nothing
                End Select
            Case MEvConstants.EMEvValueTypeId.State
                Select Case dr.Value.RoleId
                    Case MEvConstants.EMEvValueRoleId.Current
                        serialNumber = dr.StartSerialNumber
                    Case MEvConstants.EMEvValueRoleId.State
                        Return dr
                    Case Else
                        Return Nothing
                End Select
            Case Else
                Return Nothing
        End Select

        ' Matching on serial number and on current edit status returns the latest version of the
        ' start, even if it has been edited.
        Dim sql = "SELECT * FROM " & Common.SQLDelimit(TableName) & vbCrLf &
                                            "WHERE " & Common.SQLDelimit(MEvDataRecord.EFieldId.SerialNumber.ToString) & " = " & Common.SQLQuote(serialNumber) & vbCrLf &
                                            "AND " & Common.SQLDelimit(MEvDataRecord.EFieldId.EditStatusId.ToString) & " = " & MEvConstants.EMEvEditStatusId.Current.ToString("d")

        Using cn As New OleDbConnection(Common.DbConfig.ConnectionString(DbConfiguration.EDbType.ModalSfmAccess))
            cn.Open()
            Dim cmd As OleDbCommand = cn.CreateCommand
            cmd.CommandText = sql
            Using dr1 As OleDbDataReader = cmd.ExecuteReader
                Dim previousRecord As MEvDataRecord = Nothing
                Dim recordNumber As Integer = 0
                Do While dr1.Read
                    recordNumber += 1
                    ' Each row is decoded using the previous decoded row. The first non-Nothing
                    ' record is returned at once, so at most one start comes back even if several
                    ' rows match.
                    Dim newRecord As MEvDataRecord = MEvDataRecord.ReadFromDataRecord(dr1, dr.DataItemObject, previousRecord, recordNumber)
                    previousRecord = newRecord
                    If newRecord IsNot Nothing Then
                        Return previousRecord
                    End If
                Loop
            End Using
        End Using
        Return Nothing

    End Function

    ''' <summary>
    ''' Lists the current marks of the session that dr opens or closes. Non-session records, and
    ''' session roles other than open or close, produce an empty list rather than Nothing.
    ''' </summary>
    Public Function GetMarks(dr As MEvDataRecord) As List(Of MEvDataRecord)
        Dim marks As New List(Of MEvDataRecord)
        If dr Is Nothing Then
            Return marks
        End If

        Dim serialNumber As String
        Select Case dr.Value.TypeId
            Case MEvConstants.EMEvValueTypeId.Session
                Select Case dr.Value.RoleId
                    Case MEvConstants.EMEvValueRoleId.SessionOpen
                        ' An open supplies its own serial number, while a close supplies its
                        ' start's serial number. Both therefore find the same marks, which point
                        ' back to the open.
                        serialNumber = dr.SerialNumber
                    Case MEvConstants.EMEvValueRoleId.SessionClose
                        serialNumber = dr.StartSerialNumber
                    Case Else
                        Return marks
                End Select
            Case Else
                Return marks
        End Select

        ' Ordering by timestamp and then Id keeps marks that share a timestamp in insertion-key
        ' order.
        Dim sql = "SELECT * FROM " & Common.SQLDelimit(TableName) & " WHERE " &
                    Common.SQLDelimit(MEvDataRecord.EFieldId.StartSerialNumber.ToString) & " = " & Common.SQLQuote(serialNumber) & vbCrLf &
                    "AND " & Common.SQLDelimit(MEvDataRecord.EFieldId.ValueRoleId.ToString) & " = " & MEvConstants.EMEvValueRoleId.Mark & vbCrLf &
                    "AND " & Common.SQLDelimit(MEvDataRecord.EFieldId.EditStatusId.ToString) & " = " & MEvConstants.EMEvEditStatusId.Current.ToString("d") & vbCrLf &
                    "ORDER BY " & Common.SQLDelimit(MEvDataRecord.EFieldId.DateTimeStamp.ToString) & "," & Common.SQLDelimit(MEvDataRecord.EFieldId.Id.ToString)
        Using cn As New OleDbConnection(Common.DbConfig.ConnectionString(DbConfiguration.EDbType.ModalSfmAccess))
            cn.Open()
            Dim cmd As OleDbCommand = cn.CreateCommand
            cmd.CommandText = sql
            Using dr1 As OleDbDataReader = cmd.ExecuteReader
                Dim lastMarkRecord As MEvDataRecord = Nothing
                Dim recCount As Integer = 0
                Do While dr1.Read
                    recCount += 1
                    ' The previously decoded mark is passed in so each row can be read relative to
                    ' it. A Nothing result is stored as the previous mark too, so the next row is
                    ' decoded without one.
                    Dim newMarkRecord As MEvDataRecord = MEvDataRecord.ReadFromDataRecord(dr1, dr.DataItemObject, lastMarkRecord, recCount)
                    lastMarkRecord = newMarkRecord
                    If newMarkRecord IsNot Nothing Then
                        marks.Add(newMarkRecord)
                    End If
                Loop
            End Using
        End Using
        Return marks
    End Function

    ''' <summary>
    ''' Builds the date range for one machine and data item over current-status rows, narrowed by
    ''' the edited filter. The session count is taken first, through two separate count queries, and
    ''' passed to MEvDateRange.FetchData along with the reader.
    ''' </summary>
    Public Function GetDateRange(uf As UserFeedback, idi As IMEvDataItem, im As MachineToolBase, editedFilter As MEvDataRecords.EEditedFilter) As MEvDateRange
        ' IMEvDataItem is resolved to the registered MEvDataItem. Its BaseDataItemNumber, not the
        ' number on the interface, is used in the queries.
        Dim thisDataItem = MyData.MachineEventHandler.DataItems.ItemByReference(idi)
        Dim sessionCount = GetSessionCount(uf, thisDataItem, im, editedFilter)

        Dim sql = "SELECT " & MEvDateRange.SQLFieldList &
                  " FROM " & Common.SQLDelimit(TableName) &
                  " WHERE " & Common.SQLDelimit(MEvDataRecord.EFieldId.ConnectionId.ToString) & " = " & im.Id &
                  " AND " & Common.SQLDelimit(MEvDataRecord.EFieldId.DataItemNumber.ToString) & " = " & thisDataItem.BaseDataItemNumber &
                  " AND " & Common.SQLDelimit(MEvDataRecord.EFieldId.EditStatusId.ToString) & " = " & MEvConstants.EMEvEditStatusId.Current.ToString("d") &
                  GetEditedFilterClause(editedFilter)

        Using cn As New OleDbConnection(Common.DbConfig.ConnectionString(DbConfiguration.EDbType.ModalSfmAccess))
            cn.Open()
            Dim cm As OleDbCommand = cn.CreateCommand
            cm.CommandText = sql
            Try
                Using dr As OleDbDataReader = cm.ExecuteReader
                    Return MEvDateRange.FetchData(thisDataItem, im, sessionCount, dr)
                End Using
            Catch ex As Exception
                ' Query errors are shown with the SQL text and the method returns Nothing. Callers
                ' must handle a missing range.
                uf.Message(Common.FormatMessage(ex, sql), "")
            End Try
        End Using
        Return Nothing
    End Function

    ''' <summary>
    ''' Turns the edited filter into an extra AND clause based on RecordVersion. For example,
    ''' EditedRecords adds RecordVersion &gt; 1, so a row saved once and then edited (version 2)
    ''' matches. Any other filter value adds nothing.
    ''' </summary>
    Private Function GetEditedFilterClause(editedFilter As MEvDataRecords.EEditedFilter) As String
        Select Case editedFilter
            Case EEditedFilter.EditedRecords
                Return vbCrLf & "AND " & Common.SQLDelimit(MEvDataRecord.EFieldId.RecordVersion.ToString) & " > 1"
            Case EEditedFilter.NonEditedRecords
                Return vbCrLf & "AND " & Common.SQLDelimit(MEvDataRecord.EFieldId.RecordVersion.ToString) & " = 1"
            Case Else
                Return ""
        End Select

    End Function

    ''' <summary>
    ''' Returns the timestamp of the newest record of any role or edit status for the machine and
    ''' data item. Nothing converts to Date's default value, and that value is returned for a
    ''' missing machine, an unknown item, a quality-role item, no rows, or an error.
    ''' </summary>
    Public Function GetMostRecentEventTime(uf As UserFeedback, idi As IMEvDataItem, im As MachineToolBase) As Date
        If im Is Nothing Then
            Return Nothing
        End If
        Dim dataItem = MyData.MachineEventHandler.DataItems.ItemByReference(idi)
        If dataItem Is Nothing OrElse dataItem.Properties.UtilizationRoleId = MEvConstants.EMEvUtilizationRoleId.Quality Then
            Return Nothing
        End If

        Dim sql = "SELECT TOP 1 " & Common.SQLDelimit(MEvDataRecord.EFieldId.DateTimeStamp.ToString) & " FROM " & Common.SQLDelimit(TableName) & vbCrLf &
                    "WHERE " & Common.SQLDelimit(MEvDataRecord.EFieldId.ConnectionId.ToString) & " = " & im.Id & vbCrLf &
                    "AND " & Common.SQLDelimit(MEvDataRecord.EFieldId.DataItemNumber.ToString) & " = " & dataItem.BaseDataItemNumber & vbCrLf &
                    "ORDER BY " & Common.SQLDelimit(MEvDataRecord.EFieldId.DateTimeStamp.ToString) & " DESC"
        Using cn As New OleDbConnection(Common.DbConfig.ConnectionString(DbConfiguration.EDbType.ModalSfmAccess))
            cn.Open()
            Dim cm As OleDbCommand = cn.CreateCommand
            cm.CommandText = sql
            Try
                Using dr As OleDbDataReader = cm.ExecuteReader
                    If dr.FieldCount < 1 Then Return Nothing
                    ' TOP 1 with DESC ordering means the first row read is the latest timestamp.
                    If dr.Read Then
                        Return dr.GetDateTime(0)
                    End If
                End Using
            Catch ex As Exception
                uf.Message(Common.FormatMessage(ex), "")
            End Try
        End Using
        Return Nothing
    End Function

    ''' <summary>
    ''' Fetches the earliest record after r for the same connection and data item that has role
    ''' vrid. The &gt; comparison excludes rows stamped exactly at r's time.
    ''' </summary>
    Public Function GetNextRecord(uf As UserFeedback, vrid As MEvConstants.EMEvValueRoleId, r As MEvDataRecord, di As MEvDataItem) As MEvDataRecord
        If r Is Nothing OrElse di Is Nothing Then
            Return Nothing
        End If

        Dim sql = "SELECT TOP 1 * " & "FROM " & Common.SQLDelimit(TableName) & vbCrLf &
                  "WHERE " & Common.SQLDelimit(MEvDataRecord.EFieldId.ConnectionId.ToString) & " = " & CStr(r.ConnectionId) & vbCrLf &
                  "AND " & Common.SQLDelimit(MEvDataRecord.EFieldId.DataItemNumber.ToString) & " = " & CStr(r.DataItemNumber) & vbCrLf &
                  "AND " & Common.SQLDelimit(MEvDataRecord.EFieldId.DateTimeStamp.ToString) & " > " & Common.SQLDateTime(r.DateTimeStamp) & vbCrLf &
                  "AND " & Common.SQLDelimit(MEvDataRecord.EFieldId.ValueRoleId.ToString) & " = " & vrid.ToString("d") & vbCrLf &
                  "ORDER BY " & Common.SQLDelimit(MEvDataRecord.EFieldId.DateTimeStamp.ToString)

        ' Try/Finally is used in place of Using here. Returning from inside the inner Try still
        ' runs both Finally blocks, so the reader and the connection are disposed.
        Dim cn As New OleDbConnection(Common.DbConfig.ConnectionString(DbConfiguration.EDbType.ModalSfmAccess))
        Try
            cn.Open()
            Dim cm As OleDbCommand = cn.CreateCommand
            cm.CommandText = sql
            Try
                Dim dr As OleDbDataReader = cm.ExecuteReader
                Try
                    Dim recCount As Integer = 0
                    If dr.Read Then
                        recCount += 1
                        ' This ReadFromDataRecord overload takes no previous record, so the row is
                        ' decoded on its own.
                        Return MEvDataRecord.ReadFromDataRecord(dr, di, recCount)
                    End If
                Finally
                    If dr IsNot Nothing Then dr.Dispose()
                End Try
            Catch ex As Exception
                uf.Message(Common.FormatMessage(ex), "")
            End Try
        Finally
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return Nothing

    End Function

    ''' <summary>
    ''' Uses the larger of the open and close counts. For example, 5 opens and 4 closes gives 5, so
    ''' a session still open counts even without a close.
    ''' </summary>
    Private Function GetSessionCount(uf As UserFeedback,
                                     di As MEvDataItem,
                                     im As MachineToolBase,
                                     editedFilter As MEvDataRecords.EEditedFilter) As Integer
        Dim openCount = GetSessionCountRecordsByRole(uf, di, im, MEvConstants.EMEvValueRoleId.SessionOpen, editedFilter)
        Dim closeCount = GetSessionCountRecordsByRole(uf, di, im, MEvConstants.EMEvValueRoleId.SessionClose, editedFilter)

        If openCount > closeCount Then Return openCount
        Return closeCount

    End Function

    ''' <summary>
    ''' Counts current-status rows with one session role for the machine and data item, applying the
    ''' same edited filter as the date range. An empty result or an error gives 0.
    ''' </summary>
    Private Function GetSessionCountRecordsByRole(uf As UserFeedback, _
                                                  di As MEvDataItem, _
                                                  im As MachineToolBase, _
                                                  roleId As MEvConstants.EMEvValueRoleId, _
                                                  editedFilter As MEvDataRecords.EEditedFilter) As Integer
        Dim sql = "SELECT COUNT(*) " & " FROM " & Common.SQLDelimit(TableName) &
                  " WHERE " & Common.SQLDelimit(MEvDataRecord.EFieldId.ConnectionId.ToString) & " = " & im.Id &
                  " AND " & Common.SQLDelimit(MEvDataRecord.EFieldId.DataItemNumber.ToString) & " = " & di.BaseDataItemNumber &
                  " AND " & Common.SQLDelimit(MEvDataRecord.EFieldId.ValueRoleId.ToString) & " = " & CInt(roleId) &
                  " AND " & Common.SQLDelimit(MEvDataRecord.EFieldId.EditStatusId.ToString) & " = " & MEvConstants.EMEvEditStatusId.Current.ToString("d") &
                  GetEditedFilterClause(editedFilter)

        Using cn As New OleDbConnection(Common.DbConfig.ConnectionString(DbConfiguration.EDbType.ModalSfmAccess))
            cn.Open()
            Dim cm As OleDbCommand = cn.CreateCommand
            cm.CommandText = sql
            Try
                Using dr As OleDbDataReader = cm.ExecuteReader
                    ' COUNT(*) returns one row. The loop returns on its first pass, giving the
                    ' count or 0 for non-positive values.
                    If dr.HasRows Then
                        Do While dr.Read
                            Dim sessionCount As Integer = dr.GetInt32(0)
                            If sessionCount > 0 Then Return sessionCount
                            Return 0
                        Loop
                    End If
                    Return 0
                End Using
            Catch ex As Exception
                uf.Message(Common.FormatMessage(ex, sql), "")
            End Try
        End Using
        Return 0
    End Function

    ''' <summary>
    ''' Saves the pending edits of originalItem. The result is True only when a new mark or end
    ''' record came back; the new start record is reported separately through newStartRecord.
    ''' </summary>
    Public Function SaveChanges(uf As UserFeedback, _
                                changeType As EChangeType, _
                                originalItem As MEvHistoryListItem,
                                ud As EditingUserAndDate, _
                                ByRef newMarkOrEndRecord As MEvDataRecord, _
                                ByRef newStartRecord As MEvDataRecord) As Boolean
        If originalItem Is Nothing Then Return False
        Dim changes = originalItem.GetUpdatedValues
        ' No pending changes means nothing is written, and both ByRef records keep the values the
        ' caller passed in.
        If Not changes.HasChanges Then Return False

        Select Case changeType
            Case EChangeType.EndRecord
                ' Moving a session's start time or next idle start also changes its opening
                ' record. That record is saved as a StartRecord version before the end record, and
                ' newStartRecord is set only on this path. And and Or evaluate every operand.
                If TypeOf originalItem Is MEvSessionHistoryItem _
                    And (changes.HasChange(PendingChange.EChangeId.StartTime) _
                         Or changes.HasChange(PendingChange.EChangeId.NextIdleStart)) Then

                    Dim startRecord = GetStart(originalItem.DataRecord)
                    If startRecord IsNot Nothing Then
                        newStartRecord = SaveChangesByType(uf, EChangeType.StartRecord, startRecord, changes, ud)
                    End If
                End If
        End Select

        ' The mark or end record is saved whatever happened to the start save.
        newMarkOrEndRecord = SaveChangesByType(uf, changeType, originalItem.DataRecord, changes, ud)
        Return newMarkOrEndRecord IsNot Nothing
    End Function

    ''' <summary>
    ''' Inserts the new version, marks the original replaced on the same open connection, then reads
    ''' back the current record. An insert error is reported, not rethrown, and returns Nothing with
    ''' the original left current.
    ''' </summary>
    Private Function SaveChangesByType(uf As UserFeedback, changeType As EChangeType, originalRecord As MEvDataRecord, uv As MEvHistoryListItem.UpdatedValues, ud As EditingUserAndDate) As MEvDataRecord
        ' The row is selected by primary key, and this text is also shown in the error messages
        ' below. TableName is not passed through SQLDelimit here, unlike in the other queries.
        Dim sql = "SELECT * FROM " & TableName & vbCrLf & _
            "WHERE " & Common.SQLDelimit(MEvDataRecord.EFieldId.Id.ToString) & " = " & originalRecord.Id

        Try
            Using cn As New OleDbConnection(Common.DbConfig.ConnectionString(DbConfiguration.EDbType.ModalSfmAccess))
                cn.Open()
                Dim cm As OleDbCommand = cn.CreateCommand
                cm.CommandText = sql
                Try
                    ' Insert the new record.
                    Dim insertSql As String = ""
                    ' The insert query builder receives the command and returns the INSERT text
                    ' through insertSql. When it reports not ok, nothing is written, and the
                    ' lookup below returns whichever version is current.
                    Dim ok = SaveChangedBuildInsertQuery(changeType, cm, originalRecord, uv, ud, insertSql)
                    If ok Then
                        cm.CommandText = insertSql
                        Dim rowsReturned As Integer
                        Try
                            ' A thrown insert error leaves rowsReturned at 0 and leads to the
                            ' Return Nothing below.
                            rowsReturned = cm.ExecuteNonQuery
                        Catch ex As Exception
                            Dim msg = Common.FormatMessage(ex, insertSql)
                            Diagnostics.Debug.Print(msg)
                            uf.Message(msg, "")
                        End Try

                        ' Mark the original record as replaced.
                        If rowsReturned > 0 Then
                            ' The original is flagged on the same connection only after the insert
                            ' reports affected rows. A failed insert therefore never leaves the
                            ' record without a current version.
                            MarkRecordAsReplaced(uf, cn, originalRecord, ud)
                        Else
                            Return Nothing
                        End If
                    End If

                Catch ex As Exception
                    ' Errors from building the insert or from marking the original are reported
                    ' here. Control then falls through to the current-record lookup instead of
                    ' returning.
                    uf.Message(Common.FormatMessage(ex, sql), "")
                End Try

                ' Get the new current record.
                Dim currentSql = "SELECT * FROM " & TableName & vbCrLf & _
                    "WHERE " & Common.SQLDelimit(MEvDataRecord.EFieldId.SerialNumber.ToString) & " = " & Common.SQLQuote(originalRecord.SerialNumber) & vbCrLf & _
                    "AND " & Common.SQLDelimit(MEvDataRecord.EFieldId.EditStatusId.ToString) & " = " & MEvConstants.EMEvEditStatusId.Current.ToString("d")
                ' The serial number and current-status filter pick the new version after a
                ' successful save. If the original was never flagged as replaced, the first
                ' matching row may be either version.
                cm.CommandText = currentSql
                Using dr As OleDbDataReader = cm.ExecuteReader
                    If dr.HasRows Then
                        Dim recCount As Integer = 0
                        If dr.Read Then
                            recCount += 1
                            Return MEvDataRecord.ReadFromDataRecord(dr, originalRecord.DataItemObject, recCount)
                        End If
                    End If
                End Using
            End Using

        Catch ex As Exception
            ' Connection and lookup errors are reported with the first query's text, and Nothing
            ' is returned.
            uf.Message(Common.FormatMessage(ex, sql), "")
        End Try

        Return Nothing

    End Function

End Class
