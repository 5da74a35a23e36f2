' Builds the SQL INSERT text that writes a new version of an event data record from the stored row
' plus a set of pending updated values. SaveChangedBuildInsertQuery runs the command's reader and
' passes it to a builder chosen by the change type. The End builder walks the row's columns in
' reader order and recomputes the timestamp, duration and bad-part columns from the new values. It
' passes every other column to SaveChangedBuildInsertQueryCopyFieldValue, which turns it into
' literal text and fills the edit-tracking columns. IsRecordModifyingFieldEnd decides which null
' columns are still written, and running locals carry end, start and span values from one column
' to the next, so column order in the result set matters.
Imports Sfm800DbStructure
Imports System.Text
Imports System.Data.OleDb

Partial Public Class MEvDataRecords
  ''' <summary>
  ''' Runs the command's reader and builds the insert text with the builder for changeType. The
  ''' query comes back through newQuery and success through the Boolean.
  ''' </summary>
  Private Function SaveChangedBuildInsertQuery( _
      ByVal changeType As EChangeType, _
      ByVal oCommand As OleDbCommand, _
      ByVal originalRecord As MEvDataRecord, _
      ByVal uv As MEvHistoryListItem.UpdatedValues, _
      ByVal ud As EditingUserAndDate, _
      ByRef newQuery As String _
      ) As Boolean
    ' Each case calls ExecuteReader itself, so a change type outside these three executes nothing.
    ' The function then ends without a Return, which yields False and leaves newQuery unchanged.
    Select Case changeType
      Case EChangeType.Start
        Return SaveChangedBuildInsertQueryStart(oCommand.ExecuteReader(), originalRecord, uv, ud, newQuery)
      Case EChangeType.Marker
        Return SaveChangedBuildInsertQueryMark(oCommand.ExecuteReader(), originalRecord, uv, ud, newQuery)
      Case EChangeType.Ended
        Return SaveChangedBuildInsertQueryEnd(oCommand.ExecuteReader(), originalRecord, uv, ud, newQuery)
    End Select
  End Function

  ''' <summary>
  ''' Reads the stored record from d and builds one INSERT whose column list and VALUES list stay in
  ''' step. It returns True with newQuery set once a row was read, even if every column ends up
  ''' omitted. The reader is disposed on every path through the Using block.
  ''' </summary>
  Friend Function SaveChangedBuildInsertQueryEnd( _
      ByVal d As System.Data.Common.DbDataReader, _
      ByVal originalRecord As MEvDataRecord, _
      ByVal uv As MEvHistoryListItem.UpdatedValues, _
      ByVal ud As EditingUserAndDate, _
      ByRef newQuery As String _
      ) As Boolean
    ' Only the first row of the reader is used, so it must hold the original record's columns.
    Using d
      ' Both checks must pass; a reader that reports rows but fails to read falls through to the
      ' False return.
      If d.HasRows Then
        If d.Read Then
          ' These locals outlive a single loop pass. A column read early sets the value that later
          ' columns derive from, and any dependency not yet read keeps its MinValue or zero
          ' default.
          Dim newEndTime As DateTime = DateTime.MinValue
          Dim newStartTime As DateTime = DateTime.MinValue
          Dim newRunElapsedTime As TimeSpan = TimeSpan.Zero
          Dim newIdleStartTime As DateTime = DateTime.MinValue
          Dim newIdleElapsedTime As TimeSpan = TimeSpan.Zero
          Dim newBadParts As Int32 = 0
          Dim newNominalBadTime As Int32 = 0
          ' This flag stays False until the first included column, so no separator is written
          ' before it.
          Dim foundField As Boolean = False
          Dim sb1 As New StringBuilder
          Dim sb2 As New StringBuilder
          ' Set True only when the stored DateTimeStamp is kept. EditStatus and EditStatusNotes
          ' read it, so they see False if they come before DateTimeStamp in the reader.
          Dim isChangingEndTime As Boolean = False

          ' A reader with no columns skips the loop and still yields an INSERT with empty lists.
          For i As Integer = 0 To d.FieldCount - 1
            Dim isNull As Boolean = d.IsDBNull(i)
            Dim sFieldName As String = d.GetName(i)

            Try
              ' The column name is matched to the enum ignoring case. A name with no matching
              ' member throws, and the Catch below drops that column only.
              Dim fieldId As MEvDataRecord.EFieldId = [Enum].Parse(GetType(MEvDataRecord.EFieldId), sFieldName, True)
              Dim allowField As Boolean = True
              Dim value As String = ""
              Dim copyField As Boolean = False

              ' A null column is left out of the insert unless IsRecordModifyingFieldEnd forces
              ' it. An omitted column gets whatever the database supplies for columns missing from
              ' an INSERT list.
              If Not isNull Or IsRecordModifyingFieldEnd(fieldId, uv) Then
                Select Case fieldId
                  ' The derived columns below depend on reader column order. DateOnly and
                  ' TimeOnly read newEndTime, so DateTimeStamp must come before them in the result
                  ' set, or they are written from DateTime.MinValue.
                  Case MEvDataRecord.EFieldId.DateTimeStamp
                    ' AndAlso makes a new end time win over a new mark time. MarkTime is asked
                    ' only when no EndTime value is pending, so with both pending the end time is
                    ' used.
                    If Not uv.GetNewTimestamp(PendingChange.EChangeId.EndTime, newEndTime) AndAlso _
                        Not uv.GetNewTimestamp(PendingChange.EChangeId.MarkTime, newEndTime) Then
                      newEndTime = d.GetDateTime(i)
                      ' The stored timestamp is kept only on this path, and this flag makes the
                      ' edit status columns copy their stored values.
                      isChangingEndTime = True
                    End If
                    value = Common.SQLDateTime(newEndTime)
                  Case MEvDataRecord.EFieldId.DateOnly
                    value = Common.SQLDateOnly(newEndTime)
                  Case MEvDataRecord.EFieldId.TimeOnly
                    value = Common.SQLTimeOnly(newEndTime)


                  ' The ElapsedTimeStartTime column stores the start instant, not a span. The span is
                  ' end minus start: an end of 10:30 and a start of 10:00 give 1800 seconds, 0
                  ' days and 00:30:00. DateTimeStamp must be read before this column.
                  Case MEvDataRecord.EFieldId.ElapsedTimeStartTime
                    ' A pending StartTime replaces the stored start; otherwise the stored start is
                    ' used, so the run span changes whenever either end moves.
                    If Not uv.GetNewTimestamp(PendingChange.EChangeId.StartTime, newStartTime) Then
                      newStartTime = d.GetDateTime(i)
                    End If
                    newRunElapsedTime = newEndTime.Subtract(newStartTime)
                    value = Common.SQLDateTime(newStartTime)
                  Case MEvDataRecord.EFieldId.ElapsedTimeTotalSeconds
                    ' InvariantCulture keeps a fractional span such as 1800.5 seconds written with
                    ' a point, whatever the thread's culture.
                    value = newRunElapsedTime.TotalSeconds.ToString(Globalization.CultureInfo.InvariantCulture)
                  Case MEvDataRecord.EFieldId.ElapsedTimeTotalDays
                    value = newRunElapsedTime.Days.ToString
                  ' Adding the span to today's midnight keeps only the time of day, and whole
                  ' days go to ElapsedTimeTotalDays. A span of 26 hours gives Days 1 and 02:00:00.
                  Case MEvDataRecord.EFieldId.ElapsedTimeFractionOfDay
                    Dim temp As DateTime = DateTime.Today
                    value = Common.SQLTimeOnly(temp.Add(newRunElapsedTime))


                  ' Idle time runs from the idle start to this record's start, so ElapsedTimeStartTime
                  ' must be read first to set newStartTime, or the start stays
                  ' DateTime.MinValue. An idle start of 09:45 and a start of 10:00 give 900
                  ' seconds.
                  Case MEvDataRecord.EFieldId.IdleTimeStartTime
                    ' A pending NextIdleStart replaces the stored idle start before the idle span
                    ' is taken.
                    If Not uv.GetNewTimestamp(PendingChange.EChangeId.NextIdleStart, newIdleStartTime) Then
                      newIdleStartTime = d.GetDateTime(i)
                    End If
                    ' An idle start later than the start gives a negative span: an idle start of
                    ' 10:05 and a start of 10:00 give -300 seconds.
                    newIdleElapsedTime = newStartTime.Subtract(newIdleStartTime)
                    value = Common.SQLDateTime(newIdleStartTime)
                  Case MEvDataRecord.EFieldId.IdleTimeTotalSeconds
                    value = newIdleElapsedTime.TotalSeconds.ToString(Globalization.CultureInfo.InvariantCulture)
                  Case MEvDataRecord.EFieldId.IdleTimeTotalDays
                    value = newIdleElapsedTime.Days.ToString
                  Case MEvDataRecord.EFieldId.IdleTimeFractionOfDay
                    Dim temp As DateTime = DateTime.Today
                    value = Common.SQLTimeOnly(temp.Add(newIdleElapsedTime))


                  Case MEvDataRecord.EFieldId.BadPartsThisCycle
                    ' A pending bad-part count overrides the stored one. If the column is not an
                    ' integer, GetInt32 throws and the Catch drops the column.
                    If Not uv.GetNewBadPartsThisCycle(newBadParts) Then
                      newBadParts = d.GetInt32(i)
                    End If
                    value = newBadParts.ToString
                  Case MEvDataRecord.EFieldId.BadPartsNominalSeconds
                    If Not uv.GetNewBadPartsNominalSeconds(newNominalBadTime) Then
                      newNominalBadTime = d.GetInt32(i)
                    End If
                    value = newNominalBadTime.ToString
                  Case MEvDataRecord.EFieldId.EditStatus
                    ' With the stored timestamp kept, the stored status is copied by the helper.
                    ' With a new end or mark time, the status resets to Normal.
                    If isChangingEndTime Then
                      copyField = True
                    Else
                      ' Format "d" writes the enum's numeric value, not its name, so the literal
                      ' is a bare number.
                      value = MEvConstants.EMEvValueStatusId.Normal.ToString("d") ' Set to Normal
                    End If
                  Case MEvDataRecord.EFieldId.EditStatusNotes

                    If isChangingEndTime Then
                      copyField = True
                    Else
                      ' The NULL keyword is written unquoted, so a replaced timestamp clears the
                      ' notes instead of storing the text NULL.
                      value = "NULL"
                    End If

                  Case Else
                    copyField = True
                End Select

                ' Every field not recalculated above is copied by the helper. The recalculated
                ' run span goes with it for the role-dependent duration columns.
                If copyField Then
                  ' The helper rereads column i from the same row and overwrites value. A False
                  ' return drops the column even though the main Select chose to copy it. The idle
                  ' and run spans passed here are whatever earlier columns have set, or zero.
                  allowField = SaveChangedBuildInsertQueryCopyFieldValue(d, i, fieldId, originalRecord, newIdleElapsedTime, newRunElapsedTime, ud, value)
                End If

                If allowField Then
                  ' Separators go into both lists together, so the nth column name always pairs
                  ' with the nth value.
                  If foundField Then
                    sb1.Append(", ")
                    sb2.Append(", ")
                  End If
                  foundField = True

                  ' The name comes from the parsed enum, not the reader, so a column read as
                  ' datetimestamp is written under the enum's own spelling.
                  sb1.Append(Common.SQLDelimit(fieldId.ToString()))
                  sb2.Append(value)

                  ' Debug.Print runs only in debug builds. It shows the numeric field id, its name
                  ' and the literal written.
                  Debug.Print(fieldId.ToString("d") & ":" & fieldId.ToString() & " = " & value)
                End If
              End If
            Catch ex As Exception
              ' Reached on a failed name parse or a failed typed read in the Select above. Nothing
              ' has been appended for this column yet, so both lists stay aligned and the loop
              ' goes on.
              Debug.Print("Field: " & sFieldName & ": " & ex.Message)
            End Try
          Next

          ' Lines are joined with vbCrLf, and only the table name and column names pass through
          ' Common.SQLDelimit. The values are already literal text.
          newQuery = "INSERT INTO " & Common.SQLDelimit(TableName) & vbCrLf & _
              "(" & sb1.ToString & ")" & vbCrLf & _
              "VALUES (" & sb2.ToString & ")"

          Return True
        End If
      End If
    End Using
    ' Returns False when the reader has no row, and newQuery is left as it was.
    Return False
  End Function
  ''' <summary>
  ''' Turns one reader column into SQL literal text in value. False means the column is omitted: a
  ''' null reader, the Id (the database numbers the new version), an unused field, or any failed
  ''' read, such as a typed read of a null column. A column no case names is copied as it is.
  ''' </summary>
  Private Function SaveChangedBuildInsertQueryCopyFieldValue( _
      ByVal oRdr1 As System.Data.Common.DbDataReader, _
      ByVal i As Int32, ByVal fieldId As MEvDataRecord.EFieldId, _
      ByVal originalRecord As MEvDataRecord, _
      ByVal newIdleElapsedTime2 As TimeSpan, ByVal newRunElapsedTime As TimeSpan, _
      ByVal ud As EditingUserAndDate, ByRef value As String) As Boolean

    ' With no reader there is nothing to copy, so the caller omits the column.
    If oRdr1 Is Nothing Then
      Return False
    End If

    Try
      Select Case fieldId
        Case MEvDataRecord.EFieldId.Id
          ' The original keeps its Id, which MarkRecordAsReplaced marks, and the new version gets
          ' its own.
          Return False
        '' Factory
        Case MEvDataRecord.EFieldId.FactoryId
          ' Text columns go through Common.SQLQuote and integer columns are written as bare
          ' numbers. A null column makes the typed Get call throw, which returns False.
          value = Common.SQLQuote(oRdr1.GetString(i))
        ' Cell
        Case MEvDataRecord.EFieldId.CellId
          value = oRdr1.GetInt32(i).ToString
        Case MEvDataRecord.EFieldId.CellName
          value = Common.SQLQuote(oRdr1.GetString(i))
        ' Machine
        Case MEvDataRecord.EFieldId.MachineId
          value = oRdr1.GetInt32(i).ToString
        Case MEvDataRecord.EFieldId.MachineName
          value = Common.SQLQuote(oRdr1.GetString(i))
        ' Session
        Case MEvDataRecord.EFieldId.SessionId
          value = oRdr1.GetInt32(i).ToString
        Case MEvDataRecord.EFieldId.SessionFileName
          value = Common.SQLQuote(oRdr1.GetString(i))
        Case MEvDataRecord.EFieldId.StartTime
          value = Common.SQLDateTime(oRdr1.GetDateTime(i))
        Case MEvDataRecord.EFieldId.StartDate
          value = Common.SQLDateOnly(oRdr1.GetDateTime(i))
        Case MEvDataRecord.EFieldId.StartTimeOnly
          value = Common.SQLTimeOnly(oRdr1.GetDateTime(i))
        ' Part Counts
        Case MEvDataRecord.EFieldId.PartCount
          value = oRdr1.GetInt32(i).ToString
        Case MEvDataRecord.EFieldId.PartNumber
          value = Common.SQLQuote(oRdr1.GetString(i))
        Case MEvDataRecord.EFieldId.PartSerialNumber
          value = Common.SQLQuote(oRdr1.GetString(i))
        Case MEvDataRecord.EFieldId.RevisionNumber
          value = oRdr1.GetInt32(i).ToString
        Case MEvDataRecord.EFieldId.OperationNumber
          value = Common.SQLQuote(oRdr1.GetString(i))
        Case MEvDataRecord.EFieldId.SequenceNumber
          value = oRdr1.GetInt32(i).ToString
        Case MEvDataRecord.EFieldId.TerminatorNumber
          value = Common.SQLQuote(oRdr1.GetString(i))
        Case MEvDataRecord.EFieldId.CalminaNumber
          value = oRdr1.GetInt32(i).ToString
        Case MEvDataRecord.EFieldId.ExternalNotes
          value = Common.SQLQuote(oRdr1.GetString(i))
        Case MEvDataRecord.EFieldId.ExternalDescription
          value = Common.SQLQuote(oRdr1.GetString(i))
        Case MEvDataRecord.EFieldId.InternalNotes
          value = Common.SQLQuote(oRdr1.GetString(i))
        Case MEvDataRecord.EFieldId.EditStatus
          value = oRdr1.GetInt32(i).ToString
        Case MEvDataRecord.EFieldId.EditStatusNotes
          value = Common.SQLQuote(oRdr1.GetString(i))
        Case MEvDataRecord.EFieldId.InFixture
          value = oRdr1.GetInt32(i).ToString
        Case MEvDataRecord.EFieldId.FixtureName
          value = Common.SQLQuote(oRdr1.GetString(i))
        ' Part changing operator and editing setup person
        Case MEvDataRecord.EFieldId.ChangeOperator
          value = oRdr1.GetInt32(i).ToString
        Case MEvDataRecord.EFieldId.ChangeOperatorName
          value = Common.SQLQuote(oRdr1.GetString(i))
        ' Session operator change history and editing setup person
        Case MEvDataRecord.EFieldId.ProgramLoadedBy
          value = oRdr1.GetInt32(i).ToString
        Case MEvDataRecord.EFieldId.ProgramLoadedByName
          value = Common.SQLQuote(oRdr1.GetString(i))
        Case MEvDataRecord.EFieldId.ValidatedBy
          value = oRdr1.GetInt32(i).ToString
        Case MEvDataRecord.EFieldId.ValidatedByName
          value = Common.SQLQuote(oRdr1.GetString(i))
        Case MEvDataRecord.EFieldId.JobSetupNotes
          value = Common.SQLQuote(oRdr1.GetString(i))
        Case MEvDataRecord.EFieldId.ProgramSetupNotes
          value = Common.SQLQuote(oRdr1.GetString(i))
        ' Session request to stop status
        Case MEvDataRecord.EFieldId.StopRequestStatusId
          value = oRdr1.GetInt32(i).ToString
        Case MEvDataRecord.EFieldId.StopRequestStatusName
          value = Common.SQLQuote(oRdr1.GetString(i))
        Case MEvDataRecord.EFieldId.StopRequestStatusNotes
          value = Common.SQLQuote(oRdr1.GetString(i))
        Case MEvDataRecord.EFieldId.StopRequestDateTime
          value = Common.SQLDateTime(oRdr1.GetDateTime(i))
        Case MEvDataRecord.EFieldId.StopRequestUserId
          value = oRdr1.GetInt32(i).ToString
        Case MEvDataRecord.EFieldId.StopRequestUserName
          value = Common.SQLQuote(oRdr1.GetString(i))
        ' Operator change fields
        Case MEvDataRecord.EFieldId.EndOperatorReasonId
          value = oRdr1.GetInt32(i).ToString
        Case MEvDataRecord.EFieldId.EndOperatorReasonName
          value = Common.SQLQuote(oRdr1.GetString(i))
        Case MEvDataRecord.EFieldId.EndOperatorReasonNotes
          value = Common.SQLQuote(oRdr1.GetString(i))
        ' End time and current running time (timer)
        Case MEvDataRecord.EFieldId.EndTime
          value = Common.SQLDateTime(oRdr1.GetDateTime(i))
        Case MEvDataRecord.EFieldId.EndDate
          value = Common.SQLDateOnly(oRdr1.GetDateTime(i))
        Case MEvDataRecord.EFieldId.EndTimeOnly
          value = Common.SQLTimeOnly(oRdr1.GetDateTime(i))
        Case MEvDataRecord.EFieldId.RunElapsedTime
          ' RunElapsedTime is copied as a full date-time literal, unlike the time-only
          ' RunElapsedTimeOnly below.
          value = Common.SQLDateTime(oRdr1.GetDateTime(i))
        Case MEvDataRecord.EFieldId.RunElapsedSeconds
          value = oRdr1.GetInt32(i).ToString
        Case MEvDataRecord.EFieldId.RunElapsedDays
          value = oRdr1.GetInt32(i).ToString
        Case MEvDataRecord.EFieldId.RunElapsedTimeOnly
          value = Common.SQLTimeOnly(oRdr1.GetDateTime(i))
        Case MEvDataRecord.EFieldId.NominalCycleTimeSeconds
          value = oRdr1.GetInt32(i).ToString
        Case MEvDataRecord.EFieldId.NominalCycleTimeDays
          value = oRdr1.GetInt32(i).ToString
        Case MEvDataRecord.EFieldId.NominalCycleTimePartOfDay
          value = Common.SQLTimeOnly(oRdr1.GetDateTime(i))

        Case MEvDataRecord.EFieldId.ProductionTransferDateTime
          value = Common.SQLDateTime(oRdr1.GetDateTime(i))
        Case MEvDataRecord.EFieldId.ProductionTransferUserId
          value = oRdr1.GetInt32(i).ToString
        Case MEvDataRecord.EFieldId.ProductionTransferUserName
          value = Common.SQLQuote(oRdr1.GetString(i))
        Case MEvDataRecord.EFieldId.ActualCycleTimeTransferDateTime
          value = Common.SQLDateTime(oRdr1.GetDateTime(i))
        Case MEvDataRecord.EFieldId.ActualCycleTimeTransferUserId
          value = oRdr1.GetInt32(i).ToString
        Case MEvDataRecord.EFieldId.ActualCycleTimeTransferUserName
          value = Common.SQLQuote(oRdr1.GetString(i))
        ' Part counts
        Case MEvDataRecord.EFieldId.GoodPartsThisCycle
          value = oRdr1.GetInt32(i).ToString
        Case MEvDataRecord.EFieldId.BadPartsThisCycle
          value = oRdr1.GetInt32(i).ToString
        Case MEvDataRecord.EFieldId.ManualPartsCount
          value = oRdr1.GetInt32(i).ToString
        Case MEvDataRecord.EFieldId.ManualPartsNotes
          value = Common.SQLQuote(oRdr1.GetString(i))

        Case MEvDataRecord.EFieldId.IsWaitingForMaterial
          value = oRdr1.GetInt32(i).ToString
        ' Bad parts nominal time resulting from part count reporting
        Case MEvDataRecord.EFieldId.BadPartsNominalSeconds
          value = oRdr1.GetInt32(i).ToString
        Case MEvDataRecord.EFieldId.MonitorStatus
          value = Common.SQLQuote(oRdr1.GetString(i))
        ' Idle time
        Case MEvDataRecord.EFieldId.IdleElapsedTime
          value = Common.SQLDateTime(oRdr1.GetDateTime(i))
        Case MEvDataRecord.EFieldId.IdleEndTime
          value = Common.SQLDateTime(oRdr1.GetDateTime(i))
        Case MEvDataRecord.EFieldId.IdleElapsedSeconds
          value = oRdr1.GetInt32(i).ToString
        Case MEvDataRecord.EFieldId.IdleElapsedDays
          value = oRdr1.GetInt32(i).ToString
        Case MEvDataRecord.EFieldId.IdleElapsedTimeOnly
          value = Common.SQLTimeOnly(oRdr1.GetDateTime(i))
        Case MEvDataRecord.EFieldId.OwnerId
          value = oRdr1.GetInt32(i).ToString
        Case MEvDataRecord.EFieldId.OwnerTypeId
          value = oRdr1.GetInt32(i).ToString
        ' Edit exception status and old time
        Case MEvDataRecord.EFieldId.OldEndTime
          value = Common.SQLDateTime(oRdr1.GetDateTime(i))
        Case MEvDataRecord.EFieldId.OldWorkOrderNumber
          value = Common.SQLQuote(oRdr1.GetString(i))
        Case MEvDataRecord.EFieldId.EditFlag
          ' EditFlag is always forced through, so a null stored flag is filled with the original
          ' record's Id, for example 42. A non-null flag is copied as it is.
          If oRdr1.IsDBNull(i) Then
            value = originalRecord.Id.ToString
          Else
            value = oRdr1.GetInt32(i).ToString
          End If
        Case MEvDataRecord.EFieldId.AutomaticGenerated
          ' The new version is always marked as not automatically generated, whatever the stored
          ' value.
          value = Common.SQLBoolean(False)
        Case MEvDataRecord.EFieldId.StepId
          value = "0"
        Case MEvDataRecord.EFieldId.DrawingNumber
          ' These three columns receive the idle span passed in: 900 seconds writes "900", "0" and
          ' 00:15:00. If IdleTimeStartTime has not been read yet, the span is zero.
          value = newIdleElapsedTime2.TotalSeconds.ToString(Globalization.CultureInfo.InvariantCulture)
        Case MEvDataRecord.EFieldId.DrawingRevisionNumber
          value = newIdleElapsedTime2.Days.ToString
        Case MEvDataRecord.EFieldId.DrawingImageFilePath
          value = Common.SQLTimeOnly(Today.Add(newIdleElapsedTime2))
        Case MEvDataRecord.EFieldId.DrawingLength
          value = Common.SQLBoolean(False)
        Case MEvDataRecord.EFieldId.DrawingWidth
          value = "0"
        Case MEvDataRecord.EFieldId.DrawingThickness
          value = "0"
        Case MEvDataRecord.EFieldId.DrawingWeight
          value = "0"
        Case MEvDataRecord.EFieldId.TimeSinceStartOfDayInSeconds
          ' TimeSerial(0, 0, 0) is midnight, so this column is always written as time 00:00:00.
          value = Common.SQLTimeOnly(TimeSerial(0, 0, 0))


        Case MEvDataRecord.EFieldId.MaterialFeatureType
          value = oRdr1.GetInt32(i).ToString
        Case MEvDataRecord.EFieldId.MaterialFeatureId
          value = oRdr1.GetInt32(i).ToString
        Case MEvDataRecord.EFieldId.GoodMaterialPartsCount
          value = oRdr1.GetInt32(i).ToString
        Case MEvDataRecord.EFieldId.BadMaterialPartsCount
          value = oRdr1.GetInt32(i).ToString
        Case MEvDataRecord.EFieldId.MaterialPartsCountNotes
          value = Common.SQLQuote(oRdr1.GetString(i))
        Case MEvDataRecord.EFieldId.MaterialPartId
          value = oRdr1.GetInt32(i).ToString
        ' The copy's version is one past the original's, so 7 becomes 8. Unless integer
        ' overflow checks are turned off, Int32.MaxValue throws here and the column is dropped.
        Case MEvDataRecord.EFieldId.RecordVersion
          value = (oRdr1.GetInt32(i) + 1).ToString
        Case MEvDataRecord.EFieldId.LogId
          value = oRdr1.GetInt32(i).ToString
        Case MEvDataRecord.EFieldId.ExtentId
          value = oRdr1.GetInt32(i).ToString
        Case MEvDataRecord.EFieldId.CauseId
          value = oRdr1.GetInt32(i).ToString

        '' New for mach 12, 2013 --
        Case MEvDataRecord.EFieldId.RunningElapsedSeconds
          ' Only Start and SessionClose value roles get the run span in seconds. Every other role
          ' gets Int32.MinValue, -2147483648.
          Select Case originalRecord.Value.RoleId
            Case MEvConstants.EMEvValueRoleId.Start, _
                MEvConstants.EMEvValueRoleId.SessionClose
              value = newRunElapsedTime.TotalSeconds.ToString(Globalization.CultureInfo.InvariantCulture)
            Case Else
              value = Int32.MinValue.ToString
          End Select

        Case MEvDataRecord.EFieldId.ProductionDurationInSeconds
          ' Int32.MinValue is set first, and the nested Selects overwrite it only for a
          ' Production, DncFile, SessionClose record. Such a record with a 1800-second run writes
          ' 1800, and any other combination keeps -2147483648.
          value = Int32.MinValue.ToString()
          Select Case originalRecord.UtilizationRoleId
            Case MEvConstants.EMEvUtilizationRoleId.Production
              Select Case originalRecord.IdentifierObjectTypeId
                Case MEvConstants.EMEvIdentifierObjectTypeId.DncFile
                  Select Case originalRecord.Value.RoleId
                    Case MEvConstants.EMEvValueRoleId.SessionClose
                      value = newRunElapsedTime.TotalSeconds.ToString(Globalization.CultureInfo.InvariantCulture)
                  End Select
              End Select
          End Select

        ' The same role test applies here, but the value written is the original record's nominal
        ' cycle time in seconds rather than the run span.
        Case MEvDataRecord.EFieldId.ProductionPartCountGoalIdeal
          value = Int32.MinValue.ToString()
          Select Case originalRecord.UtilizationRoleId
            Case MEvConstants.EMEvUtilizationRoleId.Production
              Select Case originalRecord.IdentifierObjectTypeId
                Case MEvConstants.EMEvIdentifierObjectTypeId.DncFile
                  Select Case originalRecord.Value.RoleId
                    Case MEvConstants.EMEvValueRoleId.SessionClose
                      value = originalRecord.IdObjectNominalCycleTimeInSeconds.ToString
                  End Select
              End Select
          End Select
        ' The five cases from here on repeat the pattern, each keyed on its own utilization role,
        ' always with DncFile and SessionClose.
        Case MEvDataRecord.EFieldId.InformationDurationInSecondsActual
          value = Int32.MinValue.ToString()
          Select Case originalRecord.UtilizationRoleId
            Case MEvConstants.EMEvUtilizationRoleId.Information
              Select Case originalRecord.IdentifierObjectTypeId
                Case MEvConstants.EMEvIdentifierObjectTypeId.DncFile
                  Select Case originalRecord.Value.RoleId
                    Case MEvConstants.EMEvValueRoleId.SessionClose
                      value = newRunElapsedTime.TotalSeconds.ToString(Globalization.CultureInfo.InvariantCulture)
                  End Select
              End Select
          End Select
        Case MEvDataRecord.EFieldId.ProductionDurationInSecondsActual
          value = Int32.MinValue.ToString()
          Select Case originalRecord.UtilizationRoleId
            Case MEvConstants.EMEvUtilizationRoleId.Production
              Select Case originalRecord.IdentifierObjectTypeId
                Case MEvConstants.EMEvIdentifierObjectTypeId.DncFile
                  Select Case originalRecord.Value.RoleId
                    Case MEvConstants.EMEvValueRoleId.SessionClose
                      value = newRunElapsedTime.TotalSeconds.ToString(Globalization.CultureInfo.InvariantCulture)
                  End Select
              End Select
          End Select
        Case MEvDataRecord.EFieldId.InterruptedProductionDurationInSecondsActual
          value = Int32.MinValue.ToString()
          Select Case originalRecord.UtilizationRoleId
            Case MEvConstants.EMEvUtilizationRoleId.InterruptedProduction
              Select Case originalRecord.IdentifierObjectTypeId
                Case MEvConstants.EMEvIdentifierObjectTypeId.DncFile
                  Select Case originalRecord.Value.RoleId
                    Case MEvConstants.EMEvValueRoleId.SessionClose
                      value = newRunElapsedTime.TotalSeconds.ToString(Globalization.CultureInfo.InvariantCulture)
                  End Select
              End Select
          End Select
        Case MEvDataRecord.EFieldId.PlannedDownDurationInSecondsActual
          value = Int32.MinValue.ToString()
          Select Case originalRecord.UtilizationRoleId
            Case MEvConstants.EMEvUtilizationRoleId.PlannedDowntime
              Select Case originalRecord.IdentifierObjectTypeId
                Case MEvConstants.EMEvIdentifierObjectTypeId.DncFile
                  Select Case originalRecord.Value.RoleId
                    Case MEvConstants.EMEvValueRoleId.SessionClose
                      value = newRunElapsedTime.TotalSeconds.ToString(Globalization.CultureInfo.InvariantCulture)
                  End Select
              End Select
          End Select
        Case MEvDataRecord.EFieldId.NotScheduledForWorkDurationInSecondsActual
          value = Int32.MinValue.ToString()
          Select Case originalRecord.UtilizationRoleId
            Case MEvConstants.EMEvUtilizationRoleId.NotScheduledForWork
              Select Case originalRecord.IdentifierObjectTypeId
                Case MEvConstants.EMEvIdentifierObjectTypeId.DncFile
                  Select Case originalRecord.Value.RoleId
                    Case MEvConstants.EMEvValueRoleId.SessionClose
                      value = newRunElapsedTime.TotalSeconds.ToString(Globalization.CultureInfo.InvariantCulture)
                  End Select
              End Select
          End Select


        ' These edit-tracking columns are forced through even when null. The new version is marked
        ' Current, points back to the original's Id, and records the editing user and timestamp
        ' from ud.
        Case MEvDataRecord.EFieldId.EditStatusId
          value = MEvConstants.EMEvEditStatusId.Current.ToString("d")
        Case MEvDataRecord.EFieldId.EditStatusDescription
          value = Common.SQLQuote(MEvConstants.EMEvEditStatusId.Current.ToString())
        Case MEvDataRecord.EFieldId.EditSourceRecordId
          value = originalRecord.Id.ToString
        Case MEvDataRecord.EFieldId.EditedByUserId
          ' The user Id is written as a quoted string, not as a bare number.
          value = Common.SQLQuote(ud.User.Id.ToString)
        Case MEvDataRecord.EFieldId.EditedByUserName
          value = Common.SQLQuote(ud.User.Name)
        Case MEvDataRecord.EFieldId.EditedDate
          value = Common.SQLDateTime(ud.EditTimestamp)

        ' Returning False leaves these columns out of the INSERT entirely.
        Case MEvDataRecord.EFieldId.EventDateTimeAdjust 'not used
          Return False
        Case MEvDataRecord.EFieldId.AddTime 'not used
          Return False
        Case MEvDataRecord.EFieldId.DeleteTime 'not used
          Return False

        Case MEvDataRecord.EFieldId.UserLoginId
          ' These values come from originalRecord, not the reader. They are reached only when the
          ' stored column is non-null, since these fields are never forced.
          value = originalRecord.UserLoginId.ToString()
        Case MEvDataRecord.EFieldId.UserLoginName
          value = Common.SQLQuote(originalRecord.UserLoginName)
        Case MEvDataRecord.EFieldId.JobNumber
          value = Common.SQLQuote(originalRecord.JobNumber)

        Case MEvDataRecord.EFieldId.EstimatedCycleTimeSeconds
          value = originalRecord.EstimatedCycleTimeSeconds.ToString()
        Case MEvDataRecord.EFieldId.EstimatedCycleTimeDays
          value = originalRecord.EstimatedCycleTimeDays.ToString()
        Case MEvDataRecord.EFieldId.EstimatedCycleTimePartOfDay
          value = Common.SQLTimeOnly(originalRecord.EstimatedCycleTimePartOfDay)

        Case Else
          ' SerialNumber, ConnectionId, ValueRoleId, DateTimeStamp and the other columns that the
          ' record is read and found by carry over to the new version.
          Dim o As Object = oRdr1.GetValue(i)
          If TypeOf o Is String Then
            value = Common.SQLQuote(CStr(o))
          ElseIf TypeOf o Is Date Then
            value = Common.SQLDateTime(CDate(o))
          ElseIf TypeOf o Is Boolean Then
            value = Common.SQLBoolean(CBool(o))
          ElseIf TypeOf o Is DBNull Then
            ' A null value becomes the unquoted NULL keyword rather than an empty quoted string.
            value = "NULL"
          Else
            value = Convert.ToString(o, Globalization.CultureInfo.InvariantCulture)
          End If
      End Select

      ' Reaching here means value holds a literal the caller can append.
      Return True
    Catch ex As Exception
      ' Any failed read or conversion drops just this column. value may still hold what the caller
      ' passed in, but the caller ignores it.
      Return False
    End Try
  End Function
  ''' <summary>
  ''' Decides whether a null column of the stored row is still processed; non-null columns are
  ''' processed regardless. The edit-tracking and version columns are always forced. Beyond them,
  ''' only the columns of the first pending change kind are added, checked in the order StartTime,
  ''' NextIdleStart, EndTime, MarkTime, BadParts.
  ''' </summary>
  Private Function IsRecordModifyingFieldEnd(ByVal enmField As MEvDataRecord.EFieldId, ByVal uv As MEvHistoryListItem.UpdatedValues) As Boolean
    Select Case enmField
      ' Forcing these means the new version gets a fresh version number, an edit source and editor
      ' details even when the stored columns are null.
      Case MEvDataRecord.EFieldId.EditFlag, MEvDataRecord.EFieldId.AutomaticGenerated, _
           MEvDataRecord.EFieldId.StepId, MEvDataRecord.EFieldId.DrawingNumber, _
           MEvDataRecord.EFieldId.DrawingRevisionNumber, MEvDataRecord.EFieldId.DrawingImageFilePath, _
           MEvDataRecord.EFieldId.RecordVersion, _
           MEvDataRecord.EFieldId.EditStatusId, MEvDataRecord.EFieldId.EditStatusDescription, _
           MEvDataRecord.EFieldId.EditSourceRecordId, MEvDataRecord.EFieldId.EditedByUserId, _
           MEvDataRecord.EFieldId.EditedByUserName, MEvDataRecord.EFieldId.EditedDate
        Return True
    End Select
    ' The ElseIf chain stops at the first pending kind. With both StartTime and EndTime pending, a
    ' null DateTimeStamp is not forced and so stays out of the insert.
    If uv.HasChange(PendingChange.EChangeId.StartTime) Then
      Select Case enmField
        Case MEvDataRecord.EFieldId.ElapsedTimeStartTime, MEvDataRecord.EFieldId.ElapsedTimeTotalSeconds, _
         MEvDataRecord.EFieldId.ElapsedTimeTotalDays, MEvDataRecord.EFieldId.ElapsedTimeFractionOfDay
          Return True
        ' A new start also moves the end of the idle span, so the idle columns are forced along
        ' with the run columns.
        Case MEvDataRecord.EFieldId.IdleTimeStartTime, MEvDataRecord.EFieldId.IdleTimeTotalSeconds, _
         MEvDataRecord.EFieldId.IdleTimeTotalDays, MEvDataRecord.EFieldId.IdleTimeFractionOfDay
          Return True
        Case Else
      End Select
    ElseIf uv.HasChange(PendingChange.EChangeId.NextIdleStart) Then
      Select Case enmField
        Case MEvDataRecord.EFieldId.IdleTimeTotalSeconds, _
         MEvDataRecord.EFieldId.IdleTimeTotalDays, MEvDataRecord.EFieldId.IdleTimeFractionOfDay, MEvDataRecord.EFieldId.IdleTimeStartTime
          Return True
        Case Else
      End Select
    ElseIf uv.HasChange(PendingChange.EChangeId.EndTime) Then
      Select Case enmField
        Case MEvDataRecord.EFieldId.DateTimeStamp, MEvDataRecord.EFieldId.DateOnly, MEvDataRecord.EFieldId.TimeOnly, _
           MEvDataRecord.EFieldId.ElapsedTimeStartTime, MEvDataRecord.EFieldId.ElapsedTimeTotalSeconds, _
           MEvDataRecord.EFieldId.ElapsedTimeTotalDays, MEvDataRecord.EFieldId.ElapsedTimeFractionOfDay
          Return True
        Case Else
      End Select
    ElseIf uv.HasChange(PendingChange.EChangeId.MarkTime) Then
      Select Case enmField
        Case MEvDataRecord.EFieldId.DateTimeStamp, MEvDataRecord.EFieldId.DateOnly, MEvDataRecord.EFieldId.TimeOnly, _
           MEvDataRecord.EFieldId.ElapsedTimeStartTime, MEvDataRecord.EFieldId.ElapsedTimeTotalSeconds, _
           MEvDataRecord.EFieldId.ElapsedTimeTotalDays, MEvDataRecord.EFieldId.ElapsedTimeFractionOfDay
          Return True
        Case Else
      End Select
    ElseIf uv.HasChange(PendingChange.EChangeId.BadParts) Then
      Select Case enmField
        Case MEvDataRecord.EFieldId.BadPartsThisCycle, MEvDataRecord.EFieldId.BadPartsNominalSeconds
          Return True
        Case Else
      End Select
    End If
    ' Every other null column is left out of the insert.
    Return False
  End Function
End Class
