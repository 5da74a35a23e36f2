' Part of MEvDataRecords: helper types for reports and edits, plus the SQL that saves an edited
' mark or start record. An edit is stored by building an INSERT that copies the original row
' column by column, with its time fields and the idle-time fields derived from them recomputed. A
' separate UPDATE then flags the original row as replaced, stamped with the editing user and time.
' The IsRecordModifyingField functions decide which null columns still have to be written. Each
' insert builder depends on the reader's column order because values from earlier columns feed
' later ones. LastRecordedItem reads back the newest row for one machine and data item.
Imports Sfm800DbStructure

Partial Public Class MEvDataRecords

    ''' <summary>
    ''' Several names share one value, so code that compares against an alias matches the base
    ''' member. Parsing accepts any of the names, but turning a shared value back into text may give
    ''' any of the names that carry it.
    ''' </summary>
    Public Enum EChangeType
        StartRecord
        MarkRecord
        EndRecord
        Start = StartRecord
        Marker = MarkRecord
        EditMark = MarkRecord
        Ended = EndRecord
        Edit = EndRecord
    End Enum

    ''' <summary>
    ''' Primary and Primary_plus_Secondary are aliases with the same values as the two documented
    ''' members.
    ''' </summary>
    Public Enum BuildSummaryChartType
        ''' <summary>Show the counts of Primary values</summary>
        PrimaryOnly
        ''' <summary>in addition to the Primary counts also show Secondary counts</summary>
        PrimaryPlusSecondary
        Primary = PrimaryOnly
        Primary_plus_Secondary = PrimaryPlusSecondary
    End Enum

    Private Enum EGetSessionFilterByRoleFromWhereModeId
        Standard
        IfSessionEndIncludeSessionStart
    End Enum

    ''' <summary>
    ''' EditedRecords and NonEditedRecords are aliases equal to CurrentEdited and CurrentOriginal.
    ''' </summary>
    Public Enum EEditedFilter
        CurrentAll
        CurrentEdited
        CurrentOriginal
        EditedRecords = CurrentEdited
        NonEditedRecords = CurrentOriginal
    End Enum

    ''' <summary>
    ''' Walks a report range one daily shift window at a time. Initialize builds the first window
    ''' from the report start date and the filter's shift times, and GetNextShift moves it forward
    ''' by whole days. Instances come only from Create, because both constructors are private.
    ''' </summary>
    Private Class Shift

        Private m_Filter As ChartFilter = Nothing
        ''' <summary>
        ''' The field defaults are placeholders; the constructor and Initialize overwrite every one
        ''' of them before the object is handed out.
        ''' </summary>
        Private m_ReportStart As DateTime = DateTime.Now
        Private m_ReportEnd As DateTime = DateTime.Now
        Private m_CurrentDate As DateTime = DateTime.Now.Date
        Private m_ShiftStart As DateTime = DateTime.Now
        Private m_ShiftEnd As DateTime = DateTime.Now
        Private m_ShiftLength As TimeSpan = TimeSpan.FromSeconds(0)
        ''' <summary>
        ''' Step size used by GetNextShift to move the date and both window edges forward together.
        ''' </summary>
        Private tsOneDay As TimeSpan = TimeSpan.FromDays(1)

        ''' <summary>
        ''' Throws even though it is private, so a Shift without a filter cannot be made even from
        ''' inside the class.
        ''' </summary>
        Private Sub New()
            Throw New ArgumentException("Creating a Shift object requires supplying a ChartFilter reference")
        End Sub

        ''' <summary>
        ''' Filter and ReportStart must be set before Initialize runs, because Initialize reads both
        ''' of them.
        ''' </summary>
        Private Sub New(ByVal oFilter As ChartFilter, ByVal dtmReportStart As DateTime, ByVal dtmReportEnd As DateTime)
            Filter = oFilter
            ReportStart = dtmReportStart
            ReportEnd = dtmReportEnd
            Initialize()

        End Sub

        ''' <summary>
        ''' Only a null filter is rejected; a ReportEnd earlier than ReportStart is accepted and
        ''' simply makes GetNextShift return False on its first call.
        ''' </summary>
        Public Shared Function Create(ByVal oFilter As ChartFilter, ByVal dtmReportStart As DateTime, ByVal dtmReportEnd As DateTime) As Shift
            If oFilter Is Nothing Then Throw New ArgumentException("Creating a Shift object requires supplying a ChartFilter reference")
            Return New Shift(oFilter, dtmReportStart, dtmReportEnd)
        End Function

        ''' <summary>
        ''' Picks one of four window shapes from which shift edges are enabled. Each start or end
        ''' time contributes only its TimeOfDay, applied to CurrentDate.
        ''' </summary>
        Public Sub Initialize()
            CurrentDate = ReportStart.Date
            If Filter.EnabledTimeShiftStart Then
                If Filter.EnabledTimeShiftEnd Then
                    ' Example: with the report starting on day D and a shift of 22:00 to 06:00,
                    ' ShiftEnd becomes D 06:00, CurrentDate steps back to D-1, and ShiftStart
                    ' becomes D-1 22:00, giving an 8 hour length.
                    If Filter.TimeShiftSpansMidnight Then
                        ShiftEnd = CurrentDate.Add(Filter.TimeShiftEnd.TimeOfDay)
                        ' Moving CurrentDate back a day makes the first window the shift that ends
                        ' on the report's first day, rather than the one that starts that evening.
                        CurrentDate = CurrentDate.Add(TimeSpan.FromDays(-1))
                        ShiftStart = CurrentDate.Add(Filter.TimeShiftStart.TimeOfDay)
                    Else
                        ' Both edges fall on the same date; for example 06:00 to 14:00 gives an 8
                        ' hour window.
                        ShiftStart = CurrentDate.Add(Filter.TimeShiftStart.TimeOfDay)
                        ShiftEnd = CurrentDate.Add(Filter.TimeShiftEnd.TimeOfDay)
                    End If
                Else
                    ' Only the start is enabled, so the window runs to the next midnight; a 06:00
                    ' start gives 18 hours.
                    ShiftStart = CurrentDate.Add(Filter.TimeShiftStart.TimeOfDay)
                    ShiftEnd = CurrentDate.Add(TimeSpan.FromDays(1))
                End If
            Else
                If Filter.EnabledTimeShiftEnd Then
                    ' Only the end is enabled, so the window starts at midnight; a 14:00 end gives
                    ' 14 hours.
                    ShiftStart = CurrentDate
                    ShiftEnd = CurrentDate.Add(Filter.TimeShiftEnd.TimeOfDay)
                Else
                    ' With neither edge enabled, the window covers the whole calendar day (24
                    ' hours).
                    ShiftStart = CurrentDate
                    ShiftEnd = CurrentDate.Add(TimeSpan.FromDays(1))
                End If
            End If
            ' Computed once. GetNextShift moves both edges by the same day, so the length stays
            ' valid for every later window.
            ShiftLength = ShiftEnd.Subtract(ShiftStart)
        End Sub

        ''' <summary>
        ''' Advances the date and both window edges by one day and returns True while the new start
        ''' is still before ReportEnd. Only windows reached through this call are tested against
        ''' ReportEnd. Example: for a report from D 00:00 to D+2 00:00 and a 06:00 to 14:00 shift,
        ''' the first call gives D+1 06:00 and returns True, and the second gives D+2 06:00 and
        ''' returns False.
        ''' </summary>
        Public Function GetNextShift() As Boolean
            CurrentDate = CurrentDate.Add(tsOneDay)
            ShiftStart = ShiftStart.Add(tsOneDay)
            ShiftEnd = ShiftEnd.Add(tsOneDay)
            Return ShiftStart < ReportEnd
        End Function

        Public Property Filter As ChartFilter
            Get
                Return m_Filter
            End Get
            Private Set(ByVal value As ChartFilter)
                m_Filter = value
            End Set
        End Property
        Private Property CurrentDate As DateTime
            Get
                Return m_CurrentDate
            End Get
            Set(ByVal value As DateTime)
                m_CurrentDate = value
            End Set
        End Property
        Public Property ReportStart As DateTime
            Get
                Return m_ReportStart
            End Get
            Private Set(ByVal value As DateTime)
                m_ReportStart = value
            End Set
        End Property
        Public Property ReportEnd As DateTime
            Get
                Return m_ReportEnd
            End Get
            Private Set(ByVal value As DateTime)
                m_ReportEnd = value
            End Set
        End Property
        ''' <summary>
        ''' ShiftStart, ShiftEnd and ShiftLength have private setters, so only Initialize and
        ''' GetNextShift change them.
        ''' </summary>
        Public Property ShiftStart As DateTime
            Get
                Return m_ShiftStart
            End Get
            Private Set(ByVal value As DateTime)
                m_ShiftStart = value
            End Set
        End Property
        Public Property ShiftEnd As DateTime
            Get
                Return m_ShiftEnd
            End Get
            Private Set(ByVal value As DateTime)
                m_ShiftEnd = value
            End Set
        End Property
        Public Property ShiftLength As TimeSpan
            Get
                Return m_ShiftLength
            End Get
            Private Set(ByVal value As TimeSpan)
                m_ShiftLength = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' A start and end moment wrapped as MEvStartEndDateTime values of the Start and End kinds. The
    ''' field defaults put the start at the latest possible moment and the end at the earliest, and
    ''' Create replaces both of them.
    ''' </summary>
    Public Class ProductionDateTimeRange
        Private _startDateTime As MEvStartEndDateTime = MEvStartEndDateTime.CreateDateTime(MEvStartEndDateTime.ETypeId.Start, DateTime.MaxValue.Date, DateTime.MaxValue.TimeOfDay)
        Private _endDateTime As MEvStartEndDateTime = MEvStartEndDateTime.CreateDateTime(MEvStartEndDateTime.ETypeId.End, DateTime.MinValue.Date, DateTime.MinValue.TimeOfDay)

        Private Sub New()
        End Sub

        Private Sub New(ByVal startDate As DateTime, ByVal endDate As DateTime)
            StartDateTime = MEvStartEndDateTime.CreateDateTime(MEvStartEndDateTime.ETypeId.Start, startDate)
            EndDateTime = MEvStartEndDateTime.CreateDateTime(MEvStartEndDateTime.ETypeId.End, endDate)
        End Sub

        ''' <summary>
        ''' An inverted range yields Nothing rather than an exception, so callers must check the
        ''' result. An equal start and end is accepted and gives a zero ElapsedTime.
        ''' </summary>
        Public Shared Function Create(ByVal startDate As DateTime, ByVal endDate As DateTime) As ProductionDateTimeRange
            If startDate > endDate Then Return Nothing
            Return New ProductionDateTimeRange(startDate, endDate)
        End Function

        Public Property StartDateTime As MEvStartEndDateTime
            Get
                Return _startDateTime
            End Get
            Private Set(ByVal value As MEvStartEndDateTime)
                _startDateTime = value
            End Set
        End Property

        Public Property EndDateTime As MEvStartEndDateTime
            Get
                Return _endDateTime
            End Get
            Private Set(ByVal value As MEvStartEndDateTime)
                _endDateTime = value
            End Set
        End Property

        ''' <summary>
        ''' End stamp minus start stamp; for example, 08:00 to 16:30 on the same day gives 8:30.
        ''' </summary>
        Public ReadOnly Property ElapsedTime As TimeSpan
            Get
                Return EndDateTime.DateTimeStamp.Subtract(StartDateTime.DateTimeStamp)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Name and Id are the values MarkRecordAsReplacedQuery writes into the suppressed-by columns.
    ''' </summary>
    Public Interface IUser
        ReadOnly Property Name As String
        ReadOnly Property Id As Integer
    End Interface

    ''' <summary>
    ''' Pairs the user making an edit with the moment of the edit. Both values are set once, through
    ''' Create, and cannot be changed afterwards.
    ''' </summary>
    Public Class EditingUserAndDate

        Private _user As IUser = Nothing
        Private _editTimestamp As DateTime = DateTime.MinValue

        Private Sub New()
        End Sub

        Private Sub New(ByVal user As IUser, ByVal editTimestamp As DateTime)
            Me.User = user
            Me.EditTimestamp = editTimestamp
        End Sub

        Public Property User As IUser
            Get
                Return _user
            End Get
            Private Set(ByVal value As IUser)
                _user = value
            End Set
        End Property
        Public Property EditTimestamp As DateTime
            Get
                Return _editTimestamp
            End Get
            Private Set(ByVal value As DateTime)
                _editTimestamp = value
            End Set
        End Property

        ''' <summary>
        ''' A null user is rejected here, so later code can read User.Name and User.Id without
        ''' checking. The timestamp is not validated.
        ''' </summary>
        Public Shared Function Create(ByVal user As IUser, ByVal editTimestamp As DateTime) As EditingUserAndDate
            If user Is Nothing Then Throw New ArgumentNullException("user")
            Return New EditingUserAndDate(user, editTimestamp)
        End Function

    End Class

    ''' <summary>
    ''' Builds an INSERT that copies the first row of oReader and applies the edited mark time.
    ''' Returns False and leaves newQuery unset when the reader has no row.
    ''' </summary>
    Friend Function SaveChangedBuildInsertQueryMark(ByVal oReader As System.Data.Common.DbDataReader,
                                                     ByVal originalRecord As MEvDataRecord,
                  ByVal uv As MEvHistoryListItem.UpdatedValues,
                  ByVal ud As EditingUserAndDate,
                  ByRef newQuery As String) As Boolean
        ' The Using disposes the reader that was passed in, so the caller cannot use it after this
        ' call. Only the first row is ever read.
        Using oReader
            If oReader.HasRows Then
                If oReader.Read() Then
                    ' These running values are written by earlier columns and read by later ones
                    ' within one pass of the loop.
                    Dim dtmMarkTime As DateTime = DateTime.MinValue
                    Dim dtmStartTime As DateTime = DateTime.MinValue
                    Dim tsIdleTime As TimeSpan = TimeSpan.Zero
                    Dim fHasPrevious As Boolean = False

                    Dim oSbFields As New System.Text.StringBuilder
                    Dim oSbValues As New System.Text.StringBuilder

                    ' Values computed from one column are reused by later ones, so this relies
                    ' on column order. The mark date or DateTimeStamp column must come before
                    ' DateOnly and TimeOnly, and IdleTimeStartTime must come before the
                    ' other idle fields. Otherwise those fields see the initial MinValue or
                    ' zero.
                    For ixRecordField As Integer = 0 To oReader.FieldCount - 1
                        Dim fIsNull As Boolean = oReader.IsDBNull(ixRecordField)
                        Dim sFieldName As String = oReader.GetName(ixRecordField)
                        Try
                            ' The column name is parsed case-insensitively. A column whose name is
                            ' not an EFieldId throws here, and the catch below leaves that column
                            ' out of the INSERT.
                            Dim enmFieldId As MEvDataRecord.EFieldId = System.Enum.Parse(GetType(MEvDataRecord.EFieldId), sFieldName, True)

                            Dim fModify As Boolean = True

                            Dim sNewValue As String = ""
                            ' A null column is skipped unless the edit may rewrite that field,
                            ' which keeps nulls null in the copy. A non-null column always goes
                            ' through the Select below.
                            If fIsNull = False Or IsRecordModifyingFieldMark(enmFieldId, uv) Then
                                Select Case enmFieldId
                                    Case MEvDataRecord.EFieldId.MarkDateOnly, MEvDataRecord.EFieldId.DateTimeStamp
                                        ' Takes the pending mark time if there is one, otherwise
                                        ' the stored value. The result also drives DateOnly,
                                        ' TimeOnly and the idle span.
                                        If Not uv.GetNewTimestamp(PendingChange.EChangeId.MarkTime, dtmMarkTime) Then
                                            If Not uv.GetNewTimestamp(PendingChange.EChangeId.MarkTime, dtmMarkTime) Then
                                                dtmMarkTime = oReader.GetDateTime(ixRecordField)
                                            End If
                                        End If
                                        sNewValue = Common.SQLDateTime(dtmMarkTime)
                                    Case MEvDataRecord.EFieldId.DateOnly
                                        ' DateOnly and TimeOnly are derived from the mark time
                                        ' rather than copied, so they follow an edited mark time.
                                        sNewValue = Common.SQLDateOnly(dtmMarkTime)
                                    Case MEvDataRecord.EFieldId.TimeOnly
                                        sNewValue = Common.SQLTimeOnly(dtmMarkTime)
                                    Case MEvDataRecord.EFieldId.IdleTimeStartTime
                                        ' Takes the pending start time if there is one, otherwise
                                        ' the stored idle start. Example: start 08:00 and mark
                                        ' 09:30 give an idle span of 1:30, so TotalSeconds is
                                        ' 5400, Days is 0 and the fraction is 01:30.
                                        If Not uv.GetNewTimestamp(PendingChange.EChangeId.StartTime, dtmStartTime) Then
                                            dtmStartTime = oReader.GetDateTime(ixRecordField)
                                        End If
                                        tsIdleTime = dtmMarkTime.Subtract(dtmStartTime)
                                        sNewValue = Common.SQLDateTime(dtmStartTime)
                                    Case MEvDataRecord.EFieldId.IdleTimeTotalSeconds
                                        ' Formatted with the invariant culture so the decimal
                                        ' separator in the SQL does not depend on the machine's
                                        ' locale.
                                        sNewValue = tsIdleTime.TotalSeconds.ToString(Globalization.CultureInfo.InvariantCulture)
                                    Case MEvDataRecord.EFieldId.IdleTimeTotalDays
                                        ' Days counts only whole days; a 26 hour span gives 1.
                                        sNewValue = tsIdleTime.Days.ToString
                                    Case MEvDataRecord.EFieldId.IdleTimeFractionOfDay
                                        ' Adds the span to today's midnight and keeps the time of
                                        ' day, so whole days drop out; a 26 hour span is stored as
                                        ' 02:00.
                                        sNewValue = Common.SQLTimeOnly(DateTime.Today.Add(tsIdleTime))
                                    Case Else
                                        ' Every other column is delegated to the shared copy
                                        ' routine with zero idle spans. Its Boolean result decides
                                        ' whether the column appears in the INSERT at all.
                                        fModify = SaveChangedBuildInsertQueryCopyFieldValue(oReader, ixRecordField, enmFieldId, originalRecord, TimeSpan.Zero, TimeSpan.Zero, ud, sNewValue)
                                End Select
                                If fModify Then
                                    ' Separators are added before every item except the first, so
                                    ' the field list and value list stay aligned position by
                                    ' position.
                                    If fHasPrevious Then
                                        oSbFields.Append(", ")
                                        oSbValues.Append(", ")
                                    End If
                                    fHasPrevious = True

                                    oSbFields.Append(Common.SQLDelimit(enmFieldId.ToString))
                                    oSbValues.Append(sNewValue)
                                    Debug.Print(enmFieldId.ToString("d") & ":" & enmFieldId.ToString & " = " & sNewValue)
                                End If
                            End If
                        Catch ex As Exception
                            ' A failure on one column, such as an unknown name or a read that
                            ' throws, only drops that column. The INSERT is still built from the
                            ' remaining columns.
                            Debug.Print("Field: " & sFieldName & ": " & ex.Message)
                        End Try
                    Next ixRecordField

                    ' The field list and value list are joined in reader order, and the values are
                    ' already SQL literals produced by the Common helpers.
                    newQuery = "INSERT INTO " & Common.SQLDelimit(Me.TableName) & vbCrLf &
                                "(" & oSbFields.ToString & ")" & vbCrLf &
                                "VALUES (" & oSbValues.ToString & ")"
                    Return True
                End If
            End If
        End Using
        Return False
    End Function

    ''' <summary>
    ''' Decides whether a null column in a mark record must still be written. Mark identifiers,
    ''' idle-time fields and the custom report fields always qualify. Other fields qualify only
    ''' through a pending change. Because of the ElseIf, a pending StartTime means the MarkTime list
    ''' is never checked, so a null MarkDateOnly or DateTimeStamp stays out of the INSERT when both
    ''' times were edited.
    ''' </summary>
    Private Function IsRecordModifyingFieldMark(ByVal enmField As MEvDataRecord.EFieldId, ByVal uv As MEvHistoryListItem.UpdatedValues) As Boolean
        Select Case enmField
            Case MEvDataRecord.EFieldId.MarkTypeId, MEvDataRecord.EFieldId.MarkEventId,
                 MEvDataRecord.EFieldId.MarkMessageId, MEvDataRecord.EFieldId.MarkGroupId,
                 MEvDataRecord.EFieldId.MarkNoteId, MEvDataRecord.EFieldId.MarkReasonId,
                 MEvDataRecord.EFieldId.MarkReportFlag,
                 MEvDataRecord.EFieldId.IdleTimeFractionOfDay, MEvDataRecord.EFieldId.IdleTimeTotalSeconds,
                 MEvDataRecord.EFieldId.IdleTimeTotalDays, MEvDataRecord.EFieldId.IdleTimeStartTime,
                 MEvDataRecord.EFieldId.CustomReport1, MEvDataRecord.EFieldId.CustomReport2
                Return True
            Case Else
                If uv.HasChange(PendingChange.EChangeId.StartTime) Then
                    Select Case enmField
                        Case MEvDataRecord.EFieldId.IdleTimeFractionOfDay, MEvDataRecord.EFieldId.IdleTimeTotalSeconds,
                                    MEvDataRecord.EFieldId.IdleTimeTotalDays, MEvDataRecord.EFieldId.IdleTimeStartTime
                            Return True
                        Case Else
                            'ignore
                    End Select
                ElseIf uv.HasChange(PendingChange.EChangeId.MarkTime) Then
                    Select Case enmField
                        Case MEvDataRecord.EFieldId.MarkDateOnly, MEvDataRecord.EFieldId.DateTimeStamp,
                                    MEvDataRecord.EFieldId.MarkTimeOnly,
                                    MEvDataRecord.EFieldId.IdleTimeFractionOfDay, MEvDataRecord.EFieldId.IdleTimeTotalSeconds,
                                    MEvDataRecord.EFieldId.IdleTimeTotalDays, MEvDataRecord.EFieldId.IdleTimeStartTime
                            Return True
                        Case Else
                            'ignore
                    End Select
                End If
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Builds an INSERT that copies the first row of oReader and applies the edited start and
    ''' next idle times. Returns False and leaves newQuery unset when the reader has no row.
    ''' </summary>
    Friend Function SaveChangedBuildInsertQueryStart(ByVal oReader As System.Data.Common.DbDataReader,
                                                      ByVal originalRecord As MEvDataRecord,
                  ByVal uv As MEvHistoryListItem.UpdatedValues,
                  ByVal ud As EditingUserAndDate,
                  ByRef newQuery As String) As Boolean
        Using oReader
            If oReader.HasRows Then
                If oReader.Read() Then
                    Dim dtmStartTime As DateTime = DateTime.MinValue
                    Dim dtmNextIdleStart As DateTime = DateTime.MinValue
                    Dim tsIdleTime As TimeSpan = TimeSpan.Zero
                    Dim fHasPrevious As Boolean = False
                    Dim oSbFields As New System.Text.StringBuilder
                    Dim oSbValues As New System.Text.StringBuilder
                    ' Set only when the start time comes from the stored column, meaning no
                    ' StartTime edit is pending. It decides whether the overnight links are kept.
                    Dim fFoundStart As Boolean = False

                    For ixRecordField As Integer = 0 To oReader.FieldCount - 1
                        Dim fIsNull As Boolean = oReader.IsDBNull(ixRecordField)
                        Dim sFieldName As String = oReader.GetName(ixRecordField)
                        Try
                            Dim enmFieldId As MEvDataRecord.EFieldId = System.Enum.Parse(GetType(MEvDataRecord.EFieldId), sFieldName, True)

                            Dim fModify As Boolean = True

                            Dim sNewValue As String = ""
                            Dim fCopyField As Boolean = False
                            If fIsNull = False Or IsRecordModifyingFieldStart(enmFieldId, uv) Then
                                Select Case enmFieldId
                                    Case MEvDataRecord.EFieldId.StartDateOnly, MEvDataRecord.EFieldId.DateTimeStamp
                                        ' Takes the pending start time if there is one, otherwise
                                        ' the stored value. In the stored case, fFoundStart is
                                        ' also set.
                                        If Not uv.GetNewTimestamp(PendingChange.EChangeId.StartTime, dtmStartTime) Then
                                            dtmStartTime = oReader.GetDateTime(ixRecordField)
                                            fFoundStart = True
                                        End If
                                        sNewValue = Common.SQLDateTime(dtmStartTime)
                                    Case MEvDataRecord.EFieldId.DateOnly
                                        sNewValue = Common.SQLDateOnly(dtmStartTime)
                                    Case MEvDataRecord.EFieldId.TimeOnly
                                        sNewValue = Common.SQLTimeOnly(dtmStartTime)
                                    ' The session start is rewritten from the record's start, so
                                    ' it follows an edited start time.
                                    Case MEvDataRecord.EFieldId.DateTimeStartOfSession
                                        sNewValue = Common.SQLDateTime(dtmStartTime)
                                    Case MEvDataRecord.EFieldId.IdleTimeStartTime
                                        ' Takes the pending next-idle start or the stored value,
                                        ' and measures the idle span back from the record's start.
                                        ' Example: idle start 07:45 and start 08:00 give 15
                                        ' minutes, which is 900 seconds.
                                        If Not uv.GetNewTimestamp(PendingChange.EChangeId.NextIdleStart, dtmNextIdleStart) Then
                                            dtmNextIdleStart = oReader.GetDateTime(ixRecordField)
                                        End If
                                        tsIdleTime = dtmStartTime.Subtract(dtmNextIdleStart)
                                        sNewValue = Common.SQLDateTime(dtmNextIdleStart)
                                    Case MEvDataRecord.EFieldId.IdleTimeTotalSeconds
                                        sNewValue = tsIdleTime.TotalSeconds.ToString(Globalization.CultureInfo.InvariantCulture)
                                    Case MEvDataRecord.EFieldId.IdleTimeTotalDays
                                        sNewValue = tsIdleTime.Days.ToString
                                    Case MEvDataRecord.EFieldId.IdleTimeFractionOfDay
                                        sNewValue = Common.SQLTimeOnly(DateTime.Today.Add(tsIdleTime))
                                    Case MEvDataRecord.EFieldId.LeftOvernightPrevId
                                        ' let the user delete the (copied over) pointer link to a record in a previous session
                                        If fFoundStart Then
                                            fCopyField = True
                                        Else
                                            sNewValue = MEvConstants.EMEvValueStatusId.Normal.ToString("d")
                                        End If
                                    Case MEvDataRecord.EFieldId.LeftOvernightNextId
                                        ' let the user delete the (copied over) pointer link to a record in a later session
                                        If fFoundStart Then
                                            fCopyField = True
                                        Else
                                            sNewValue = "NULL"
                                        End If
                                    Case Else
                                        fCopyField = True
                                End Select
                                If fCopyField Then
                                    ' Unlike the mark builder, this passes the recomputed idle
                                    ' span to the copy routine.
                                    fModify = SaveChangedBuildInsertQueryCopyFieldValue(oReader, ixRecordField,
                                                                                        enmFieldId, originalRecord, tsIdleTime, TimeSpan.Zero, ud, sNewValue)
                                End If
                                If fModify Then
                                    If fHasPrevious Then
                                        oSbFields.Append(", ")
                                        oSbValues.Append(", ")
                                    End If
                                    fHasPrevious = True

                                    oSbFields.Append(Common.SQLDelimit(enmFieldId.ToString))
                                    oSbValues.Append(sNewValue)
                                    Debug.Print(enmFieldId.ToString("d") & ":" & enmFieldId.ToString & " = " & sNewValue)
                                End If
                            End If
                        Catch ex As Exception
                            Debug.Print("Field: " & sFieldName & ": " & ex.Message)
                        End Try
                    Next ixRecordField

                    newQuery = "INSERT INTO " & Common.SQLDelimit(Me.TableName) & vbCrLf &
                                "(" & oSbFields.ToString & ")" & vbCrLf &
                                "VALUES (" & oSbValues.ToString & ")"
                    Return True
                End If
            End If
        End Using
        Return False
    End Function

    ''' <summary>
    ''' Decides whether a null column in a start record must still be written. With a pending
    ''' StartTime, DateOnly, DateTimeStamp and TimeOnly are added to the fields that always qualify.
    ''' The ElseIf means the NextIdleStart list is checked only when no StartTime change is pending.
    ''' </summary>
    Private Function IsRecordModifyingFieldStart(ByVal enmField As MEvDataRecord.EFieldId, ByVal uv As MEvHistoryListItem.UpdatedValues) As Boolean
        Select Case enmField
            Case MEvDataRecord.EFieldId.MarkTypeId, MEvDataRecord.EFieldId.MarkEventId, MEvDataRecord.EFieldId.MarkMessageId, MEvDataRecord.EFieldId.MarkGroupId,
                 MEvDataRecord.EFieldId.MarkNoteId, MEvDataRecord.EFieldId.MarkReasonId, MEvDataRecord.EFieldId.MarkReportFlag,
                 MEvDataRecord.EFieldId.IdleTimeFractionOfDay, MEvDataRecord.EFieldId.IdleTimeTotalSeconds,
                 MEvDataRecord.EFieldId.IdleTimeTotalDays, MEvDataRecord.EFieldId.IdleTimeStartTime,
                 MEvDataRecord.EFieldId.CustomReport1, MEvDataRecord.EFieldId.CustomReport2
                Return True
            Case Else
                If uv.HasChange(PendingChange.EChangeId.StartTime) Then
                    Select Case enmField
                        Case MEvDataRecord.EFieldId.DateOnly, MEvDataRecord.EFieldId.DateTimeStamp,
                                    MEvDataRecord.EFieldId.TimeOnly,
                                    MEvDataRecord.EFieldId.IdleTimeFractionOfDay, MEvDataRecord.EFieldId.IdleTimeTotalSeconds,
                                    MEvDataRecord.EFieldId.IdleTimeTotalDays, MEvDataRecord.EFieldId.IdleTimeStartTime
                            Return True
                        Case Else
                            'ignore
                    End Select
                ElseIf uv.HasChange(PendingChange.EChangeId.NextIdleStart) Then
                    Select Case enmField
                        Case MEvDataRecord.EFieldId.IdleTimeStartTime, MEvDataRecord.EFieldId.IdleTimeTotalSeconds,
                                    MEvDataRecord.EFieldId.IdleTimeTotalDays, MEvDataRecord.EFieldId.IdleTimeFractionOfDay
                            Return True
                        Case Else
                            'ignore
                    End Select
                End If
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Checks its arguments, builds the UPDATE and runs it on the given connection, which must
    ''' already be open because it is not opened here. An execution failure is wrapped with the
    ''' query text, then reported through uf. The method returns normally, so the caller gets no
    ''' exception.
    ''' </summary>
    Private Sub MarkRecordAsReplaced(ByVal uf As UserFeedback, ByVal oCnn As OleDb.OleDbConnection, ByVal originalRecord As MEvDataRecord, ByVal ud As EditingUserAndDate)

        If oCnn Is Nothing Then Throw New ArgumentNullException("oCnn", "expected reference to DB connection")
        If originalRecord Is Nothing Then Throw New ArgumentNullException("originalRecord", "expected reference to machine event data record to modify")
        If ud Is Nothing Then Throw New ArgumentNullException("ud", "expected reference to editing user and date")

        Dim sQuery As String = MarkRecordAsReplacedQuery(originalRecord, ud)

        Try
            Dim oCommand As OleDb.OleDbCommand = oCnn.CreateCommand
            oCommand.CommandText = sQuery

            Dim cRowsAffected As Integer
            Try
                cRowsAffected = oCommand.ExecuteNonQuery
            Catch ex As Exception
                Throw New InvalidOperationException("Failed to execute: " & sQuery, ex)
            End Try
        Catch ex As Exception
            uf.Message(Common.FormatMessage(ex, sQuery), "")
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' The UPDATE that MarkRecordAsReplaced runs.
    ''' </summary>
    Friend Function MarkRecordAsReplacedQuery(ByVal originalRecord As MEvDataRecord, ByVal ud As EditingUserAndDate) As String
        ' Produces a statement such as UPDATE table SET EditStatusId = Replaced value,
        ' SuppressedDate = edit time, SuppressedByUserName = quoted name, SuppressedByUserId = id
        ' WHERE Id = original id. The user name goes through SQLQuote; the id and status are
        ' written as bare numbers.
        Dim oSb As New System.Text.StringBuilder
        Dim fHasPrevious As Boolean = False
        ' Walks every EFieldId, so the SET list follows enum order; only the four edit fields
        ' below are written, in the columns MEvDataRecord reads a replaced row's edit from.
        For Each enmField As MEvDataRecord.EFieldId In [Enum].GetValues(GetType(MEvDataRecord.EFieldId))
            Dim fIsFieldReplaceValue As Boolean = True
            Dim sNewValue As String = ""
            Select Case enmField
                Case MEvDataRecord.EFieldId.EditStatusId
                    sNewValue = MEvConstants.EMEvEditStatusId.Replaced.ToString("d")
                Case MEvDataRecord.EFieldId.SuppressedDate
                    sNewValue = Common.SQLDateTime(ud.EditTimestamp)
                Case MEvDataRecord.EFieldId.SuppressedByUserName
                    sNewValue = Common.SQLQuote(ud.User.Name)
                Case MEvDataRecord.EFieldId.SuppressedByUserId
                    sNewValue = ud.User.Id.ToString
                Case Else
                    fIsFieldReplaceValue = False
            End Select
            If fIsFieldReplaceValue Then
                If fHasPrevious Then oSb.Append("," & vbCrLf & vbTab)
                oSb.Append(Common.SQLDelimit(enmField.ToString) & " = " & sNewValue)
                fHasPrevious = True
            End If
        Next

        Return "UPDATE " & Common.SQLDelimit(Me.TableName) & vbCrLf &
                                "SET " & oSb.ToString & vbCrLf &
                                "WHERE " & Common.SQLDelimit(MEvDataRecord.EFieldId.Id.ToString) &
                                " = " & originalRecord.Id
    End Function

    ''' <summary>
    ''' Returns the newest row, by DateTimeStamp, for one machine connection and base data item,
    ''' read from the history database. It returns Nothing when no row matches or when any step
    ''' throws.
    ''' </summary>
    Public Function LastRecordedItem(ByVal primaryConnectionString As String, ByVal historyConnectionString As String,
                                     ByVal omt As MachineTool,
                                     ByVal odi As MEvDataItem) As MEvDataRecord
        Try
            Using oCnn As New OleDb.OleDbConnection(historyConnectionString)
                ' Both ids are concatenated into the SQL as bare numbers. TOP 1 together with the
                ' descending sort keeps only the latest row.
                Dim sQuery As String = "SELECT TOP 1 * FROM " & Common.SQLDelimit(Me.TableName) &
                                        " WHERE " & Common.SQLDelimit(MEvDataRecord.EFieldId.ConnectionId.ToString) &
                                        " = " & omt.Id &
                                        " AND " & Common.SQLDelimit(MEvDataRecord.EFieldId.DataItemNumber.ToString) &
                                        " = " & odi.BaseDataItemNumber &
                                        " ORDER BY " & Common.SQLDelimit(MEvDataRecord.EFieldId.DateTimeStamp.ToString) & " DESC"

                Debug.Print(sQuery)

                oCnn.Open()
                Dim oCmd As OleDb.OleDbCommand = oCnn.CreateCommand
                oCmd.CommandText = sQuery
                oCmd.CommandType = CommandType.Text

                Using oReader As OleDb.OleDbDataReader = oCmd.ExecuteReader()
                    While oReader.Read
                        ' Returns from inside the loop, so at most the first row is ever read.
                        Return MEvDataRecord.ReadFromDataRecord(oReader, odi, 0)
                    End While
                End Using
            End Using
        Catch ex As Exception
            Debug.Print(ex.ToString)
            Return Nothing
        End Try
        Return Nothing
    End Function


End Class
