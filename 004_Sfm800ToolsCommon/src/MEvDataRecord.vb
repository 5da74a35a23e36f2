''' <summary>
''' Turns one row from a data reader into a typed event record and renders that record as display
''' text. ReadFromDataRecord walks the reader's columns. It matches each non-null column name to an
''' EFieldId member and stores the value in a property or in one of the nested Value, AdjustedIdle,
''' AdjustedRun, ElapsedTime and IdleTime objects. Any column it does not read leaves its field at
''' the default declared below. Almost every property has a private setter, so a finished record
''' changes mainly through the public fields of its nested objects. FormatForDisplay builds text
''' from these values and asks the shared machine event handler for related start and mark records.
''' </summary>
Public Class MEvDataRecord
    Inherits ChtDataRecord

    ''' <summary>
    ''' Friend scope makes the table name visible across this assembly but not outside it, so code
    ''' there can name the table without repeating the literal.
    ''' </summary>
    Friend Const mescTableName As String = "MachEv2"

#Region " Enumerations "

    ''' <summary>
    ''' Declares three kinds of record type; nothing else in this class reads these members.
    ''' </summary>
    Public Enum ETypeId
        Undefined
        Session
        State
    End Enum

    ''' <summary>
    ''' Each member name doubles as a column name, because the reader maps a column only when its
    ''' name equals a member name. Renaming a member stops that column from being read, and the
    ''' value stays at its default with no error. The reader matches by name, so the positional
    ''' integer values of the members do not matter to it. Only members up to
    ''' EstimatedCycleTimePartOfDay have a case in the reader's Select; columns named after later
    ''' members are recognized and then dropped.
    ''' </summary>
    Public Enum EFieldId
        Id
        DataItemNumber
        DataItemName
        WorkstationId
        WorkstationName
        ProgramId
        ProgramName
        ProgramStartTime
        SequenceNumber
        ConnectionId
        ConnectionName
        RawData
        DateTimeStamp
        DateOnly
        TimeOnly
        OperatorId
        OperatorName
        IdentifierName
        IdentifierValue
        IdentifierObjectType
        IdentifierStatusId
        IdentifierStatusDescription
        IdentifierObjectId
        IdentifierObjectName
        IdentifierObjectVersion
        ValueTypeId
        ValueTypeName
        ValueListNumber
        ValueListName
        ValueValueId
        ValueValueLabel
        ValueDescription
        ValueRoleId
        ValueRoleName
        ValueStatusId
        ValueStatusDescription
        ValueDataStatusId
        ValueDataStatusDescription
        ValueDataDescription
        ValueDataTypeId
        ValueDataTypeName
        ValueDataAsText
        ValueDataAsInteger
        ValueDataAsFloat
        ValueExtraData
        ElapsedTimeStartTime
        ElapsedTimeTotalSeconds
        ''' <summary>
        ''' The reader ignores this column and the next one. MEvTimeSpan rebuilds both from
        ''' ElapsedTimeTotalSeconds through its TotalDays and FractionOfDay properties, so the
        ''' stored values never need to agree with the seconds column.
        ''' </summary>
        ElapsedTimeTotalDays
        ElapsedTimeFractionOfDay
        SerialNumber
        StartSerialNumber
        ItemDataStatusId
        ItemDataStatusDescription
        ItemDataDescription
        ItemDataTypeId
        ItemDataTypeName
        ItemDataAsText
        ItemDataAsInteger
        ItemDataAsFloat
        EndSerialNumber
        IdleTimeStartTime
        IdleTimeTotalSeconds
        ''' <summary>
        ''' As with the elapsed-time columns, only IdleTimeTotalSeconds feeds IdleTime; this column
        ''' and the next one are skipped and recomputed on demand.
        ''' </summary>
        IdleTimeTotalDays
        IdleTimeFractionOfDay
        RecordDateTimeStamp
        DateTimeStampSourceId
        DateTimeStampSourceDescription
        SortPosition
        IdleIsAdjusted
        IdleAdjustValue
        IdleAdjustSeconds
        IdleAdjustDays
        IdleAdjustDayFraction
        RunIsAdjusted
        RunAdjustValue
        RunAdjustSeconds
        RunAdjustDays
        RunAdjustDayFraction
        ''' <summary>
        ''' Listed after IdentifierObjectVersion but read like the other identifier columns; the
        ''' reader finds it by name, so its place in the list has no effect on reading.
        ''' </summary>
        IdentifierObjectTypeId
        ValueValueUniqueId
        IdObjectPartsPerCycle
        IdObjectNominalCycleTimeInSeconds
        DataItemTypeId
        UtilizationRoleId
        UtilizationRoleName
        ConnectionDataItemCode
        RecordVersion
        TotalPartsThisCycle
        BadPartsThisCycle
        BadPartsNominalSeconds
        ActualEndCycleSeconds
        ActualProductionSeconds
        NominalProductionSeconds
        InformationElapsedSeconds
        ProductionElapsedSeconds
        InterruptElapsedSeconds
        PlannedBreakElapsedSeconds
        NotScheduledElapsedSeconds
        EditStatusId
        EditStatusDescription
        EditSourceRecordId
        EditedByUserId
        EditedByUserName
        EditedDate
        SuppressedByUserId
        SuppressedByUserName
        SuppressedDate
        UserLoginId
        UserLoginName
        JobNumber
        EstimatedCycleTimeSeconds
        EstimatedCycleTimeDays
        EstimatedCycleTimePartOfDay
        ' MachEv2 columns that the edit-save INSERT builders copy or recalculate
        ' (MEvDataRecords.EndInsertQuery and .TypesAndMarkStartQueries).
        EndTime
        EndDate
        EndTimeOnly
        RunElapsedTime
        RunElapsedSeconds
        RunElapsedDays
        RunElapsedTimeOnly
        IdleElapsedTime
        IdleElapsedSeconds
        IdleElapsedDays
        IdleElapsedTimeOnly
        EditStatus
        EditStatusNotes
        FactoryId
        CellId
        CellName
        MachineId
        MachineName
        SessionId
        SessionFileName
        StartTime
        StartDate
        StartTimeOnly
        PartCount
        PartNumber
        PartSerialNumber
        RevisionNumber
        OperationNumber
        TerminatorNumber
        CalminaNumber
        ExternalNotes
        ExternalDescription
        InternalNotes
        InFixture
        FixtureName
        ChangeOperator
        ChangeOperatorName
        ProgramLoadedBy
        ProgramLoadedByName
        ValidatedBy
        ValidatedByName
        JobSetupNotes
        ProgramSetupNotes
        StopRequestStatusId
        StopRequestStatusName
        StopRequestStatusNotes
        StopRequestDateTime
        StopRequestUserId
        StopRequestUserName
        EndOperatorReasonId
        EndOperatorReasonName
        EndOperatorReasonNotes
        NominalCycleTimeSeconds
        NominalCycleTimeDays
        NominalCycleTimePartOfDay
        ProductionTransferDateTime
        ProductionTransferUserId
        ProductionTransferUserName
        ActualCycleTimeTransferDateTime
        ActualCycleTimeTransferUserId
        ActualCycleTimeTransferUserName
        GoodPartsThisCycle
        ManualPartsCount
        ManualPartsNotes
        IsWaitingForMaterial
        MonitorStatus
        IdleEndTime
        OwnerId
        OwnerTypeId
        OldEndTime
        OldWorkOrderNumber
        EditFlag
        AutomaticGenerated
        StepId
        DrawingNumber
        DrawingRevisionNumber
        DrawingImageFilePath
        DrawingLength
        DrawingWidth
        DrawingThickness
        DrawingWeight
        TimeSinceStartOfDayInSeconds
        MaterialFeatureType
        MaterialFeatureId
        GoodMaterialPartsCount
        BadMaterialPartsCount
        MaterialPartsCountNotes
        MaterialPartId
        LogId
        ExtentId
        CauseId
        RunningElapsedSeconds
        ProductionDurationInSeconds
        ProductionPartCountGoalIdeal
        InformationDurationInSecondsActual
        ProductionDurationInSecondsActual
        InterruptedProductionDurationInSecondsActual
        PlannedDownDurationInSecondsActual
        NotScheduledForWorkDurationInSecondsActual
        EventDateTimeAdjust
        AddTime
        DeleteTime
        MarkDateOnly
        MarkTypeId
        MarkEventId
        MarkMessageId
        MarkGroupId
        MarkNoteId
        MarkReasonId
        MarkReportFlag
        CustomReport1
        CustomReport2
        MarkTimeOnly
        StartDateOnly
        DateTimeStartOfSession
        LeftOvernightPrevId
        LeftOvernightNextId
    End Enum

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Private and empty, so no caller outside this class can create a record; every record comes
    ''' from ReadFromDataRecord.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Stores the data item as given without checking it. FormatForDisplay tests DataItemObject for
    ''' Nothing before it reads RequiresIdentifier, so a record built with a Nothing item still
    ''' formats.
    ''' </summary>
    Private Sub New(ByVal di As MEvDataItem)
        Me.DataItemObject = di
    End Sub

    ''' <summary>
    ''' Builds the record through the three-argument overload and then optionally links the mark
    ''' that came before it in the caller's sequence. The caller supplies previousMark; this method
    ''' never looks one up.
    ''' </summary>
    Public Shared Function ReadFromDataRecord(ByVal d As IDataRecord, _
                                              ByVal di As MEvDataItem, _
                                              ByVal previousMark As MEvDataRecord, _
                                              ByVal recordNumber As Integer) _
                                              As MEvDataRecord

        ' All column reading happens in the overload, so this wrapper adds only the PreviousMark
        ' link on top of an otherwise identical record.
        Dim rv As MEvDataRecord = ReadFromDataRecord(d, di, recordNumber)

        ' Both tests must pass. For example, a previous record whose Value.TypeId is Session but
        ' whose RoleId is anything other than SessionMark is not linked, and PreviousMark keeps
        ' its Nothing default.
        If previousMark IsNot Nothing AndAlso _
           previousMark.Value.TypeId = MEvConstants.EMEvValueTypeId.Session AndAlso _
           previousMark.Value.RoleId = MEvConstants.EMEvValueRoleId.SessionMark Then
            rv.PreviousMark = previousMark
        End If

        Return rv

    End Function

    ''' <summary>
    ''' Returns Nothing when d is Nothing or when an error escapes the field loop. Otherwise it
    ''' returns a record whose properties hold every recognized non-null column and the declared
    ''' defaults for the rest. The order of the columns in the reader does not matter, because each
    ''' column is handled on its own.
    ''' </summary>
    Public Shared Function ReadFromDataRecord(ByVal d As IDataRecord, _
                                              ByVal di As MEvDataItem, _
                                              ByVal recordNumber As Integer) _
                                              As MEvDataRecord

        ' Make sure we have a data record.
        If d Is Nothing Then
            Return Nothing
        End If

        Dim rv As MEvDataRecord

        Try

            ' The record is created before any column is read, so every field already holds its
            ' declared default, such as 1 for parts per cycle and 3600 for nominal cycle time.
            ' Columns that are missing or skipped leave those values in place.
            rv = New MEvDataRecord(di)

            Dim fieldName As String
            Dim fieldNumber As Integer
            Dim fieldId As MEvDataRecord.EFieldId

            ' FieldCount is read once when the loop starts. A reader with zero columns yields a
            ' record made only of defaults.
            For fieldNumber = 0 To d.FieldCount - 1

                ' The column name is read before the null test so that the inner Catch can report
                ' which column failed.
                fieldName = d.GetName(fieldNumber)

                ' A NULL column is skipped rather than converted. For example, a NULL
                ' IdObjectPartsPerCycle leaves the property at 1. This test also keeps Nothing
                ' away from the trimming setters, which call Trim on their input.
                If d.IsDBNull(fieldNumber) Then
                    ' Ignore.
                Else

                    ' Per-column guard. If the provider's type does not match the getter, for
                    ' instance a non-integer column read with GetInt32, the exception is caught
                    ' below. Only that column is lost, and the loop moves on to the next one.
                    Try

                        ' Enum.IsDefined compares names case-sensitively, so a column named
                        ' "dataitemnumber" is rejected here even though the Parse call below
                        ' ignores case. Column names must therefore match the EFieldId spelling
                        ' exactly.
                        If [Enum].IsDefined(GetType(MEvDataRecord.EFieldId), fieldName) Then

                            ' IsDefined has already proved that the name exists, so Parse cannot
                            ' fail here; the ignoreCase flag only affects names that already
                            ' matched exactly.
                            fieldId = CType([Enum].Parse(GetType(MEvDataRecord.EFieldId), fieldName, True), MEvDataRecord.EFieldId)

                            Select Case fieldId

                                Case EFieldId.Id
                                    rv.Id = d.GetInt32(fieldNumber)

                                Case EFieldId.DataItemNumber
                                    rv.DataItemNumber = d.GetInt32(fieldNumber)

                                Case EFieldId.DataItemName
                                    rv.DataItemName = d.GetString(fieldNumber)

                                Case EFieldId.WorkstationId
                                    rv.WorkstationId = d.GetInt32(fieldNumber)

                                Case EFieldId.WorkstationName
                                    rv.WorkstationName = d.GetString(fieldNumber)

                                Case EFieldId.ProgramId
                                    rv.ProgramId = d.GetInt32(fieldNumber)

                                Case EFieldId.ProgramName
                                    rv.ProgramName = d.GetString(fieldNumber)

                                Case EFieldId.ProgramStartTime
                                    ' The HasStartTime flag is set together with the value, so
                                    ' callers can tell a real program start time from the Date
                                    ' default, which the field holds when the column is absent or
                                    ' NULL.
                                    rv.ProgramStartTime = d.GetDateTime(fieldNumber)
                                    rv.HasStartTime = True

                                Case EFieldId.SequenceNumber
                                    rv.SequenceNumber = d.GetInt32(fieldNumber)

                                Case EFieldId.ConnectionId
                                    rv.ConnectionId = d.GetInt32(fieldNumber)

                                Case EFieldId.ConnectionName
                                    rv.ConnectionName = d.GetString(fieldNumber)

                                Case EFieldId.RawData
                                    rv.RawData = d.GetString(fieldNumber)

                                Case EFieldId.DateTimeStamp
                                    ' The same pairing as for ProgramStartTime:
                                    ' DateTimeStampExists becomes True only when a non-null
                                    ' timestamp column was actually read.
                                    rv.DateTimeStamp = d.GetDateTime(fieldNumber)
                                    rv.DateTimeStampExists = True

                                Case EFieldId.DateOnly
                                    rv.DateOnly = d.GetDateTime(fieldNumber)

                                Case EFieldId.TimeOnly
                                    rv.TimeOnly = d.GetDateTime(fieldNumber)

                                Case EFieldId.OperatorId
                                    rv.OperatorId = d.GetInt32(fieldNumber)

                                Case EFieldId.OperatorName
                                    rv.OperatorName = d.GetString(fieldNumber)

                                Case EFieldId.IdentifierName
                                    rv.IdentifierName = d.GetString(fieldNumber)

                                Case EFieldId.IdentifierValue
                                    rv.IdentifierValue = d.GetString(fieldNumber)

                                Case EFieldId.IdentifierObjectTypeId
                                    ' CType to an enum does not check the integer, so a database
                                    ' value with no matching member is stored as that raw number.
                                    ' Later Select statements then fall into their Case Else
                                    ' branches.
                                    rv.IdentifierObjectTypeId = CType(d.GetInt32(fieldNumber), MEvConstants.EMEvIdentifierObjectTypeId)

                                Case EFieldId.IdentifierObjectType
                                    rv.IdentifierObjectType = d.GetString(fieldNumber)

                                Case EFieldId.IdentifierObjectId
                                    rv.IdentifierObjectId = d.GetString(fieldNumber)

                                Case EFieldId.IdentifierObjectName
                                    rv.IdentifierObjectName = d.GetString(fieldNumber)
                                    ' The setter trims before the flag is computed. A name of "
                                    ' " is stored as "" and gives HasIdentifierObjectName = False,
                                    ' which makes FormatForDisplay fall back to IdentifierName or
                                    ' IdentifierValue.
                                    rv.HasIdentifierObjectName = (rv.IdentifierObjectName.Length > 0)

                                Case EFieldId.IdentifierObjectVersion
                                    rv.IdentifierObjectVersion = d.GetString(fieldNumber)
                                    ' The same trimming rule decides HasIdentifierObjectVersion,
                                    ' and that flag alone controls whether FormatForDisplay prints
                                    ' a Version line.
                                    rv.HasIdentifierObjectVersion = (rv.IdentifierObjectVersion.Length > 0)

                                Case EFieldId.IdentifierStatusId
                                    rv.IdentifierStatusId = CType(d.GetInt32(fieldNumber), MEvConstants.EMEvIdentifierStatusId)

                                Case EFieldId.IdentifierStatusDescription
                                    rv.IdentifierStatusDescription = d.GetString(fieldNumber)

                                Case EFieldId.ValueTypeId
                                    ' Value.IsDefined becomes True only through this column. The
                                    ' other Value columns fill their fields but leave IsDefined
                                    ' False when ValueTypeId is absent or NULL.
                                    rv.Value.TypeId = CType(d.GetInt32(fieldNumber), MEvConstants.EMEvValueTypeId)
                                    rv.Value.IsDefined = True

                                Case EFieldId.ValueTypeName
                                    ' The nested Value object exposes plain public fields with no
                                    ' setter logic, so trimming has to happen here at read time,
                                    ' unlike the record's own properties, which trim inside their
                                    ' setters.
                                    rv.Value.TypeName = d.GetString(fieldNumber).Trim()

                                Case EFieldId.ValueListNumber
                                    rv.Value.ListNumber = d.GetInt32(fieldNumber)

                                Case EFieldId.ValueListName
                                    rv.Value.ListName = d.GetString(fieldNumber).Trim()

                                Case EFieldId.ValueValueId
                                    rv.Value.ValueId = d.GetInt32(fieldNumber)

                                Case EFieldId.ValueValueLabel
                                    rv.Value.ValueLabel = d.GetString(fieldNumber).Trim()

                                Case EFieldId.ValueDescription
                                    rv.Value.Description = d.GetString(fieldNumber).Trim()

                                Case EFieldId.ValueValueUniqueId
                                    ' Unlike the neighbouring Value text columns, UniqueId is
                                    ' stored untrimmed, so any surrounding spaces are kept.
                                    rv.Value.UniqueId = d.GetString(fieldNumber)

                                Case EFieldId.ValueRoleId
                                    rv.Value.RoleId = CType(d.GetInt32(fieldNumber), MEvConstants.EMEvValueRoleId)

                                Case EFieldId.ValueRoleName
                                    rv.Value.RoleName = d.GetString(fieldNumber).Trim()

                                Case EFieldId.ValueStatusId
                                    rv.Value.StatusId = CType(d.GetInt32(fieldNumber), MEvConstants.EMEvValueStatusId)

                                Case EFieldId.ValueStatusDescription
                                    rv.Value.StatusDescription = d.GetString(fieldNumber).Trim()

                                Case EFieldId.ValueDataStatusId
                                    rv.Value.DataStatusId = CType(d.GetInt32(fieldNumber), MEvConstants.EMEvDataStatusId)

                                Case EFieldId.ValueDataStatusDescription
                                    rv.Value.DataStatusDescription = d.GetString(fieldNumber).Trim()

                                Case EFieldId.ValueDataDescription
                                    rv.Value.DataDescription = d.GetString(fieldNumber).Trim()

                                Case EFieldId.ValueDataTypeId
                                    rv.Value.DataTypeId = CType(d.GetInt32(fieldNumber), MEvConstants.EMEvValueDataTypeId)

                                Case EFieldId.ValueDataTypeName
                                    rv.Value.DataTypeName = d.GetString(fieldNumber).Trim()

                                Case EFieldId.ValueDataAsText
                                    rv.Value.DataAsText = d.GetString(fieldNumber).Trim()

                                Case EFieldId.ValueDataAsInteger
                                    rv.Value.DataAsInteger = d.GetInt32(fieldNumber)

                                Case EFieldId.ValueDataAsFloat
                                    rv.Value.DataAsFloat = d.GetDouble(fieldNumber)

                                Case EFieldId.ValueExtraData
                                    rv.Value.ExtraData = d.GetString(fieldNumber).Trim()
                                    ' HasExtraData is computed after trimming. A whitespace-only
                                    ' column therefore counts as no extra data, while
                                    ' FormatExtraData still formats the empty string.
                                    rv.Value.HasExtraData = (rv.Value.ExtraData.Length > 0)

                                Case EFieldId.ElapsedTimeStartTime
                                    ' UpdateStartTime also sets ElapsedTime.Exists. A row carrying
                                    ' only ElapsedTimeTotalSeconds has a span but still reports
                                    ' Exists = False.
                                    rv.ElapsedTime.UpdateStartTime(d.GetDateTime(fieldNumber))

                                Case EFieldId.ElapsedTimeTotalSeconds
                                    ' The seconds are turned into a TimeSpan immediately. For
                                    ' example, 5400 gives 1 hour 30 minutes, a TotalDays of 0 and
                                    ' a FractionOfDay of 01:30:00.
                                    rv.ElapsedTime.UpdateTotalSeconds(d.GetInt32(fieldNumber))

                                Case EFieldId.ElapsedTimeTotalDays
                                    ' Ignore.

                                Case EFieldId.ElapsedTimeFractionOfDay
                                    ' Ignore.

                                Case EFieldId.SerialNumber
                                    ' SerialNumber also serves as this record's Key. Its setter
                                    ' trims, so serial numbers that differ only in surrounding
                                    ' spaces produce the same key.
                                    rv.SerialNumber = d.GetString(fieldNumber).Trim()

                                Case EFieldId.StartSerialNumber
                                    rv.StartSerialNumber = d.GetString(fieldNumber).Trim()

                                Case EFieldId.ItemDataStatusId
                                    ' Overwrites the Missing default. Only the value NotRequired
                                    ' suppresses the item-data line in FormatForDisplay.
                                    rv.ItemDataStatusId = CType(d.GetInt32(fieldNumber), MEvConstants.EMEvDataStatusId)

                                Case EFieldId.ItemDataStatusDescription
                                    rv.ItemDataStatusDescription = d.GetString(fieldNumber)

                                Case EFieldId.ItemDataDescription
                                    rv.ItemDataDescription = d.GetString(fieldNumber)

                                Case EFieldId.ItemDataTypeId
                                    rv.ItemDataTypeId = CType(d.GetInt32(fieldNumber), MEvConstants.EMEvItemDataTypeId)

                                Case EFieldId.ItemDataTypeName
                                    rv.ItemDataTypeName = d.GetString(fieldNumber)

                                Case EFieldId.ItemDataAsText
                                    rv.ItemDataAsText = d.GetString(fieldNumber)

                                Case EFieldId.ItemDataAsInteger
                                    rv.ItemDataAsInteger = d.GetInt32(fieldNumber)

                                Case EFieldId.ItemDataAsFloat
                                    rv.ItemDataAsFloat = d.GetDouble(fieldNumber)

                                Case EFieldId.EndSerialNumber
                                    rv.EndSerialNumber = d.GetString(fieldNumber)

                                Case EFieldId.IdleTimeStartTime
                                    ' This mirrors ElapsedTime: the idle start time sets
                                    ' IdleTime.Exists, and the total seconds set its span.
                                    rv.IdleTime.UpdateStartTime(d.GetDateTime(fieldNumber))

                                Case EFieldId.IdleTimeTotalSeconds
                                    rv.IdleTime.UpdateTotalSeconds(d.GetInt32(fieldNumber))

                                Case EFieldId.IdleTimeTotalDays
                                    ' Ignore.

                                Case EFieldId.IdleTimeFractionOfDay
                                    ' Ignore.

                                Case EFieldId.RecordDateTimeStamp
                                    rv.RecordDateTimeStamp = d.GetDateTime(fieldNumber)

                                Case EFieldId.DateTimeStampSourceId
                                    rv.DateTimeStampSourceId = CType(d.GetInt32(fieldNumber), MEvConstants.EMEvDateTimeStampSourceId)

                                Case EFieldId.DateTimeStampSourceDescription
                                    rv.DateTimeStampSourceDescription = d.GetString(fieldNumber)

                                Case EFieldId.SortPosition
                                    rv.SortPosition = d.GetInt32(fieldNumber)

                                Case EFieldId.IdleIsAdjusted
                                    ' GetBoolean expects a boolean column, so a column of another
                                    ' type fails through the per-column Catch and IsAdjusted keeps
                                    ' False.
                                    rv.AdjustedIdle.IsAdjusted = d.GetBoolean(fieldNumber)

                                Case EFieldId.IdleAdjustValue
                                    rv.AdjustedIdle.Value = d.GetInt32(fieldNumber)

                                Case EFieldId.IdleAdjustSeconds
                                    rv.AdjustedIdle.Seconds = d.GetInt32(fieldNumber)

                                Case EFieldId.IdleAdjustDays
                                    rv.AdjustedIdle.Days = d.GetInt32(fieldNumber)

                                Case EFieldId.IdleAdjustDayFraction
                                    ' The day fraction is read as a full DateTime. Its date part
                                    ' comes from the database rather than from the fixed date that
                                    ' MEvAdjustedTime's constructor uses.
                                    rv.AdjustedIdle.DayFraction = d.GetDateTime(fieldNumber)

                                Case EFieldId.RunIsAdjusted
                                    rv.AdjustedRun.IsAdjusted = d.GetBoolean(fieldNumber)

                                Case EFieldId.RunAdjustValue
                                    rv.AdjustedRun.Value = d.GetInt32(fieldNumber)

                                Case EFieldId.RunAdjustSeconds
                                    rv.AdjustedRun.Seconds = d.GetInt32(fieldNumber)

                                Case EFieldId.RunAdjustDays
                                    rv.AdjustedRun.Days = d.GetInt32(fieldNumber)

                                Case EFieldId.RunAdjustDayFraction
                                    rv.AdjustedRun.DayFraction = d.GetDateTime(fieldNumber)

                                Case EFieldId.IdObjectPartsPerCycle
                                    rv.IdObjectPartsPerCycle = d.GetInt32(fieldNumber)

                                Case EFieldId.IdObjectNominalCycleTimeInSeconds
                                    rv.IdObjectNominalCycleTimeInSeconds = d.GetInt32(fieldNumber)

                                Case EFieldId.DataItemTypeId
                                    rv.DataItemTypeId = CType(d.GetInt32(fieldNumber), MEvConstants.EMEvDataItemTypeId)

                                Case EFieldId.UtilizationRoleId
                                    rv.UtilizationRoleId = CType(d.GetInt32(fieldNumber), MEvConstants.EMEvUtilizationRoleId)

                                Case EFieldId.UtilizationRoleName
                                    rv.UtilizationRoleName = d.GetString(fieldNumber)

                                Case EFieldId.ConnectionDataItemCode
                                    rv.ConnectionDataItemCode = d.GetInt32(fieldNumber)

                                Case EFieldId.RecordVersion
                                    rv.RecordVersion = d.GetInt32(fieldNumber)

                                Case EFieldId.TotalPartsThisCycle
                                    rv.TotalPartsThisCycle = d.GetInt32(fieldNumber)

                                Case EFieldId.BadPartsThisCycle
                                    rv.BadPartsThisCycle = d.GetInt32(fieldNumber)

                                Case EFieldId.BadPartsNominalSeconds
                                    rv.BadPartsNominalSeconds = d.GetInt32(fieldNumber)

                                Case EFieldId.ActualEndCycleSeconds
                                    rv.ActualEndCycleSeconds = d.GetInt32(fieldNumber)

                                Case EFieldId.ActualProductionSeconds
                                    rv.ActualProductionSeconds = d.GetInt32(fieldNumber)

                                Case EFieldId.NominalProductionSeconds
                                    rv.NominalProductionSeconds = d.GetInt32(fieldNumber)

                                Case EFieldId.InformationElapsedSeconds
                                    rv.InformationElapsedSeconds = d.GetInt32(fieldNumber)

                                Case EFieldId.ProductionElapsedSeconds
                                    rv.ProductionElapsedSeconds = d.GetInt32(fieldNumber)

                                Case EFieldId.InterruptElapsedSeconds
                                    rv.InterruptElapsedSeconds = d.GetInt32(fieldNumber)

                                Case EFieldId.PlannedBreakElapsedSeconds
                                    rv.PlannedBreakElapsedSeconds = d.GetInt32(fieldNumber)

                                Case EFieldId.NotScheduledElapsedSeconds
                                    rv.NotScheduledElapsedSeconds = d.GetInt32(fieldNumber)

                                Case EFieldId.EditStatusId
                                    ' EditStatusId and EditStatusDescription are read
                                    ' independently. If only this column is present, the
                                    ' description keeps its default text "Current" even when the
                                    ' id says otherwise.
                                    rv.EditStatusId = CType(d.GetInt32(fieldNumber), MEvConstants.EMEvEditStatusId)

                                Case EFieldId.EditStatusDescription
                                    rv.EditStatusDescription = d.GetString(fieldNumber)

                                Case EFieldId.EditSourceRecordId
                                    rv.EditSourceRecordId = d.GetInt32(fieldNumber)

                                Case EFieldId.EditedByUserId
                                    rv.EditedByUserId = d.GetInt32(fieldNumber)

                                Case EFieldId.EditedByUserName
                                    rv.EditedByUserName = d.GetString(fieldNumber)

                                Case EFieldId.EditedDate
                                    rv.EditedDate = d.GetDateTime(fieldNumber)

                                Case EFieldId.SuppressedByUserId
                                    rv.SuppressedByUserId = d.GetInt32(fieldNumber)

                                Case EFieldId.SuppressedByUserName
                                    rv.SuppressedByUserName = d.GetString(fieldNumber)

                                Case EFieldId.SuppressedDate
                                    rv.SuppressedDate = d.GetDateTime(fieldNumber)

                                Case EFieldId.UserLoginId
                                    rv.UserLoginId = d.GetInt32(fieldNumber)

                                Case EFieldId.UserLoginName
                                    rv.UserLoginName = d.GetString(fieldNumber)

                                Case EFieldId.JobNumber
                                    rv.JobNumber = d.GetString(fieldNumber)

                                Case EFieldId.EstimatedCycleTimeSeconds
                                    rv.EstimatedCycleTimeSeconds = d.GetInt32(fieldNumber)

                                Case EFieldId.EstimatedCycleTimeDays
                                    rv.EstimatedCycleTimeDays = d.GetInt32(fieldNumber)

                                Case EFieldId.EstimatedCycleTimePartOfDay
                                    rv.EstimatedCycleTimePartOfDay = d.GetDateTime(fieldNumber)

                            End Select

                        End If

                    Catch ex As Exception

                        ' Only the column name and the message go to debug output; the caller is
                        ' not told that the column was lost.
                        Debug.Print("Field: " & fieldName & ": " & ex.Message)

                    End Try

                End If

            Next

        Catch ex As Exception

            ' This outer handler catches errors raised outside the per-column Try, such as
            ' failures from FieldCount, GetName or IsDBNull. It shows the full exception text in a
            ' message box and then returns Nothing, so the caller must be ready for a Nothing
            ' result.
            MsgBox(ex.ToString())

            rv = Nothing
            Return rv

        End Try

        ' A diagnostic check after the read. A Valid identifier whose object type is still None
        ' has its type, name and value printed to debug output, and the record is returned
        ' unchanged either way.
        Select Case rv.IdentifierStatusId
            Case MEvConstants.EMEvIdentifierStatusId.Valid

                If rv.IdentifierObjectTypeId = MEvConstants.EMEvIdentifierObjectTypeId.None Then
                    Debug.Print("Identifier type: " & rv.IdentifierObjectTypeId.ToString())
                    Debug.Print("Identifier name: " & rv.IdentifierName)
                    Debug.Print("Identifier value: " & rv.IdentifierValue)
                    Debug.Print("----")
                End If

        End Select

        Return rv

    End Function

#End Region

#Region " Class for MEvDataRecordValue "

    ''' <summary>
    ''' Groups the typed value columns of one record. Every field is public and has no validation,
    ''' so ReadFromDataRecord and any other caller write them directly.
    ''' </summary>
    Public Class MEvDataRecordValue

        ''' <summary>
        ''' True only after a ValueTypeId column has been read; the constructor and the other value
        ''' columns never set it.
        ''' </summary>
        Public IsDefined As Boolean
        Public TypeId As MEvConstants.EMEvValueTypeId
        Public TypeName As String
        Public ListNumber As Integer
        Public ListName As String
        Public ValueId As Integer
        Public ValueLabel As String
        Public Description As String
        Public RoleId As MEvConstants.EMEvValueRoleId
        Public RoleName As String
        Public StatusId As MEvConstants.EMEvValueStatusId
        Public StatusDescription As String
        Public DataStatusId As MEvConstants.EMEvDataStatusId
        Public DataStatusDescription As String
        Public DataDescription As String
        Public DataTypeId As MEvConstants.EMEvValueDataTypeId
        Public DataTypeName As String
        Public DataAsText As String
        Public DataAsInteger As Integer
        Public DataAsFloat As Double
        Public ExtraData As String
        Public HasExtraData As Boolean
        Public UniqueId As String

        ''' <summary>
        ''' Every string starts as "" rather than Nothing. This lets code such as the HasExtraData
        ''' test, or the concatenation in FormatForDisplay, use Length and &amp; without a null
        ''' check.
        ''' </summary>
        Public Sub New()

            Me.IsDefined = False
            Me.TypeId = MEvConstants.EMEvValueTypeId.Generic
            Me.TypeName = ""
            Me.ListNumber = 0
            Me.ListName = ""
            Me.ValueId = 0
            Me.ValueLabel = ""
            Me.Description = ""
            Me.RoleId = MEvConstants.EMEvValueRoleId.Unknown
            Me.RoleName = ""
            Me.StatusId = MEvConstants.EMEvValueStatusId.Normal
            Me.StatusDescription = ""
            Me.DataStatusId = MEvConstants.EMEvDataStatusId.NotRequired
            Me.DataStatusDescription = ""
            Me.DataDescription = ""
            Me.DataTypeId = MEvConstants.EMEvValueDataTypeId.Text
            Me.DataTypeName = ""
            Me.DataAsText = ""
            Me.DataAsInteger = 0
            Me.DataAsFloat = 0
            Me.ExtraData = ""
            Me.HasExtraData = False
            Me.UniqueId = ""

            Return

        End Sub

        ''' <summary>
        ''' Picks the typed field that matches DataTypeId. For example, with DataTypeId = Int and
        ''' DataAsInteger = 7 it returns "7", and every other type id returns DataAsText.
        ''' </summary>
        Public Function DataValueToString() As String

            Select Case Me.DataTypeId
                Case MEvConstants.EMEvValueDataTypeId.Float
                    ' Double.ToString uses the current culture, so the same value can render with
                    ' a comma or a dot as the decimal separator depending on the machine.
                    Return Me.DataAsFloat.ToString()

                Case MEvConstants.EMEvValueDataTypeId.Int
                    Return Me.DataAsInteger.ToString()

                Case Else
                    Return Me.DataAsText

            End Select

        End Function

    End Class

#End Region

#Region " Class for MEvAdjustedTime "

    ''' <summary>
    ''' Holds the adjustment columns for idle or run time. The record keeps one instance for each,
    ''' filled field by field from the Idle... and Run... columns.
    ''' </summary>
    Public Class MEvAdjustedTime

        Public IsAdjusted As Boolean
        Public Value As Integer
        Public Seconds As Integer
        Public Days As Integer
        Public DayFraction As Date

        Public Sub New()
            Me.IsAdjusted = False
            Me.Value = 0
            Me.Seconds = 0
            Me.Days = 0
            ' TimeSerial(0, 0, 0) gives midnight on the earliest representable date, so an
            ' unadjusted day fraction is a pure time of 00:00:00.
            Me.DayFraction = TimeSerial(0, 0, 0)
            Return
        End Sub

    End Class

#End Region

#Region " Class to Store Elapsed Times "

    ''' <summary>
    ''' Stores a start time and a duration. Whole days and the time-of-day remainder are derived
    ''' from the duration on demand instead of being kept.
    ''' </summary>
    Public Class MEvTimeSpan

        Private _startTime As Date
        ''' <summary>
        ''' False until UpdateStartTime runs. Setting total seconds alone never changes it.
        ''' </summary>
        Private _exists As Boolean = False
        Private _Span As System.TimeSpan = TimeSpan.Zero

        Public Property StartTime() As Date
            Get
                Return _startTime
            End Get
            Private Set(ByVal value As Date)
                _startTime = value
            End Set
        End Property
        ''' <summary>
        ''' The setter is private, so Exists can change only through UpdateStartTime.
        ''' </summary>
        Public Property Exists() As Boolean
            Get
                Return _exists
            End Get
            Private Set(ByVal value As Boolean)
                _exists = value
            End Set
        End Property
        Public Property Span() As TimeSpan
            Get
                Return _Span
            End Get
            Private Set(ByVal value As TimeSpan)
                _Span = value
            End Set
        End Property

        ''' <summary>
        ''' Rounds down to whole days. For example, 90000 seconds is about 1.04 days, so this
        ''' returns 1.
        ''' </summary>
        Public ReadOnly Property TotalDays() As Int32
            Get
                Return CInt(Math.Floor(Me.Span.TotalDays))
            End Get
        End Property

        ''' <summary>
        ''' Returns the part of the span left over after whole days, as a time of day. For example,
        ''' 90000 seconds is 25 hours; added to the base it lands at 01:00 on the next day, and only
        ''' 01:00:00 is kept.
        ''' </summary>
        Public ReadOnly Property FractionOfDay() As Date
            Get
                Dim d As Date
                ' The base date is the earliest one a Date can hold, so a negative span would move
                ' below it and make Add throw. The span must be zero or positive for this getter
                ' to work.
                d = TimeSerial(0, 0, 0).Add(Me.Span)
                ' Rebuilding through TimeSerial drops the date part and any fraction of a second
                ' from d.
                Return TimeSerial(d.Hour, d.Minute, d.Second)
            End Get
        End Property

        ''' <summary>
        ''' Sets the start time and marks the span as existing in one step; nothing else sets
        ''' Exists.
        ''' </summary>
        Public Sub UpdateStartTime(ByVal startTime As DateTime)
            Me.StartTime = startTime
            Me.Exists = True
        End Sub

        ''' <summary>
        ''' Takes Integer seconds, so the largest span it can hold is Integer.MaxValue seconds, a
        ''' little over 24855 days.
        ''' </summary>
        Public Sub UpdateTotalSeconds(ByVal intTotalSeconds As Integer)
            Me.Span = TimeSpan.FromSeconds(intTotalSeconds)
        End Sub

    End Class

#End Region

#Region " Property Declarations "

    Private _intId As Integer = 0

    ''' <summary>
    ''' Set only by the four-argument ReadFromDataRecord, and only to a record that is a session
    ''' mark.
    ''' </summary>
    Private _PreviousMark As MEvDataRecord = Nothing

    Private _intDataItemNumber As Integer = 0
    Private _strDataItemName As String = ""
    ''' <summary>
    ''' Assigned by the constructor and possibly Nothing; FormatForDisplay checks it before use.
    ''' </summary>
    Private _DataItemObject As MEvDataItem = Nothing

    Private _intGroupNumber As Integer = 0
    Private _strGroupName As String = ""
    Private _intWorkstationId As Integer = 0
    Private _strWorkstationName As String = ""
    Private _intProgramId As Integer = 0
    Private _strProgramName As String = ""
    ''' <summary>
    ''' Has no initializer, so it holds the Date default until read. HasStartTime tells whether that
    ''' value is real.
    ''' </summary>
    Private _dtmProgramStartTime As Date
    Private _blnHasStartTime As Boolean = False
    Private _intSequenceNumber As Integer = 0

    Private _ConnectionDataItemCode As Integer = 0
    Private _intConnectionId As Integer = 0
    Private _strConnectionName As String = ""
    Private _strRawData As String = ""
    ''' <summary>
    ''' Like the program start time, this holds the Date default until read; DateTimeStampExists
    ''' records whether a real timestamp arrived.
    ''' </summary>
    Private _dtmDateTimeStamp As Date
    Private _blnDateTimeStampExists As Boolean = False
    Private _dtmDateOnly As Date
    Private _dtmTimeOnly As Date
    Private _intOperatorId As Integer = 0
    Private _strOperatorName As String = ""
    Private _strIdentifierName As String = ""
    Private _strIdentifierValue As String = ""

    Private _strIdentifierObjectType As String = ""
    ''' <summary>
    ''' When no IdentifierStatusId column is read, this default sends FormatForDisplay into its
    ''' non-Valid branch, which prints the identifier name or "Identifier" followed by "[none]".
    ''' </summary>
    Private _enmIdentifierStatusId As MEvConstants.EMEvIdentifierStatusId = _
        MEvConstants.EMEvIdentifierStatusId.NotValidatable
    Private _strIdentifierStatusDescription As String = ""
    ''' <summary>
    ''' When no IdentifierObjectTypeId column is read, this default is also the value that triggers
    ''' the diagnostic output in ReadFromDataRecord for Valid identifiers.
    ''' </summary>
    Private _identifierObjectTypeId As MEvConstants.EMEvIdentifierObjectTypeId = _
        MEvConstants.EMEvIdentifierObjectTypeId.None
    Private _strIdentifierObjectId As String = ""
    Private _strIdentifierObjectName As String = ""
    Private _blnHasIdentifierObjectName As Boolean = False
    Private _strIdentifierObjectVersion As String = ""
    Private _blnHasIdentifierObjectVersion As Boolean = False
    ''' <summary>
    ''' The nested objects are created together with the record, so Value, AdjustedIdle,
    ''' AdjustedRun, ElapsedTime and IdleTime are never Nothing. Their read-only properties return
    ''' these same instances, so callers can change their fields.
    ''' </summary>
    Private _Value As MEvDataRecord.MEvDataRecordValue = New MEvDataRecord.MEvDataRecordValue
    Private _adjustedIdle As MEvDataRecord.MEvAdjustedTime = New MEvDataRecord.MEvAdjustedTime
    Private _adjustedRun As MEvDataRecord.MEvAdjustedTime = New MEvDataRecord.MEvAdjustedTime
    Private _ElapsedTime As MEvDataRecord.MEvTimeSpan = New MEvDataRecord.MEvTimeSpan
    Private _strSerialNumber As String = ""
    Private _strStartSerialNumber As String = ""

    ''' <summary>
    ''' Missing is not NotRequired. A record read without an ItemDataStatusId column therefore still
    ''' gets an item-data line in FormatForDisplay, built from the empty description and text
    ''' defaults.
    ''' </summary>
    Private _enmItemDataStatusId As MEvConstants.EMEvDataStatusId = _
        MEvConstants.EMEvDataStatusId.Missing
    Private _strItemDataStatusDescription As String = ""
    Private _strItemDataDescription As String = ""
    ''' <summary>
    ''' With the Text default, both FormatItemData and FormatForDisplay show ItemDataAsText unless a
    ''' type column says Integer or Float.
    ''' </summary>
    Private _enmItemDataTypeId As MEvConstants.EMEvItemDataTypeId = _
        MEvConstants.EMEvItemDataTypeId.Text
    Private _strItemDataTypeName As String = ""
    Private _strItemDataAsText As String = ""
    Private _intItemDataAsInteger As Integer = 0
    Private _dblItemDataAsFloat As Double = 0.0
    Private _strEndSerialNumber As String = ""

    Private _IdleTime As MEvDataRecord.MEvTimeSpan = New MEvDataRecord.MEvTimeSpan
    ''' <summary>
    ''' Stays 1 when the column is absent or NULL.
    ''' </summary>
    Private _idObjectPartsPerCycle As Int32 = 1
    Private _badPartsThisCycle As Int32 = 0
    Private _badPartsNominalSeconds As Int32 = 0
    ''' <summary>
    ''' 3600 seconds, one hour, is used when the column is absent or NULL.
    ''' </summary>
    Private _idObjectNominalCycleTimeInSeconds As Int32 = 3600
    ''' <summary>
    ''' Has no initializer and no existence flag, so an unread value cannot be told apart from the
    ''' Date default.
    ''' </summary>
    Private _dtmRecordDateTimeStamp As DateTime
    Private _enmDateTimeStampSourceId As MEvConstants.EMEvDateTimeStampSourceId = _
        MEvConstants.EMEvDateTimeStampSourceId.Undefined
    Private _strDateTimeStampSourceDescription As String = ""
    Private _intSortPosition As Integer = 0
    ''' <summary>
    ''' Stays at Information when the column is absent or NULL.
    ''' </summary>
    Private _enmUtilizationRoleId As MEvConstants.EMEvUtilizationRoleId = _
        MEvConstants.EMEvUtilizationRoleId.Information
    Private _strUtilizationRoleName As String = ""

    ' Edit record information.
    Private _editSourceRecordId As Integer = 0
    Private _editedByUserId As Integer = 0
    Private _editedByUserName As String = ""
    ''' <summary>
    ''' Assigning Nothing to a Date gives its default value, not a null, so an unedited record
    ''' reports that default as its edited date.
    ''' </summary>
    Private _editedDate As Date = Nothing
    Private _suppressedByUserId As Integer = 0
    Private _suppressedByUserName As String = ""
    Private _suppressedDate As Date = Nothing
    Private _userLoginId As Integer = 0
    Private _userLoginName As String = ""
    Private _jobNumber As String = ""

    Private _estimatedCycleTimeSeconds As Integer = 0
    Private _estimatedCycleTimeDays As Integer = 0
    ''' <summary>
    ''' The same Date default applies here and to the suppressed date above when their columns are
    ''' absent.
    ''' </summary>
    Private _estimatedCycleTimePartOfDay As Date = Nothing

    Private _dataItemTypeId As MEvConstants.EMEvDataItemTypeId = _
        MEvConstants.EMEvDataItemTypeId.Singleton
    ''' <summary>
    ''' Starts at 1 and is replaced only by a RecordVersion column.
    ''' </summary>
    Private _recordVersion As Integer = 1

    Private _editStatusId As MEvConstants.EMEvEditStatusId = _
       MEvConstants.EMEvEditStatusId.Current
    ''' <summary>
    ''' Built from the enum member name so the default description matches the default status id
    ''' above. The two fields are set separately after that.
    ''' </summary>
    Private _editStatusDescription As String = _
        MEvConstants.EMEvEditStatusId.Current.ToString()

    Private _TotalPartsThisCycle As Integer = 0
    Private _ActualEndCycleSeconds As Integer = 0
    Private _ActualProductionSeconds As Integer = 0
    Private _NominalProductionSeconds As Integer = 0

    Private _InformationElapsedSeconds As Integer = 0
    Private _ProductionElapsedSeconds As Integer = 0
    Private _InterruptElapsedSeconds As Integer = 0
    Private _PlannedBreakElapsedSeconds As Integer = 0
    Private _NotScheduledElapsedSeconds As Integer = 0

#End Region

#Region " Methods for Property Access "

    ''' <summary>
    ''' The setter is private, so the id can be set only while ReadFromDataRecord reads the row.
    ''' </summary>
    Public Property Id() As Integer
        Get
            Return _intId
        End Get
        Private Set(ByVal Value As Integer)
            _intId = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only from outside the class; the four-argument factory is the only place that assigns
    ''' it.
    ''' </summary>
    Public Property PreviousMark() As MEvDataRecord
        Get
            Return _PreviousMark
        End Get
        Private Set(ByVal Value As MEvDataRecord)
            _PreviousMark = Value
        End Set
    End Property

    Public Property DataItemNumber() As Integer
        Get
            Return _intDataItemNumber
        End Get
        Private Set(ByVal Value As Integer)
            _intDataItemNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' This setter and the other setters that call Trim assume the value is not Nothing.
    ''' ReadFromDataRecord ensures this by skipping NULL columns.
    ''' </summary>
    Public Property DataItemName() As String
        Get
            Return _strDataItemName
        End Get
        Private Set(ByVal Value As String)
            _strDataItemName = Value.Trim()
        End Set
    End Property

    Public Property DataItemObject() As MEvDataItem
        Get
            Return _DataItemObject
        End Get
        Private Set(ByVal Value As MEvDataItem)
            _DataItemObject = Value
        End Set
    End Property

    ''' <summary>
    ''' Neither the reader nor any other shown code assigns GroupNumber or GroupName, so both keep
    ''' their defaults of 0 and "".
    ''' </summary>
    Public Property GroupNumber() As Integer
        Get
            Return _intGroupNumber
        End Get
        Private Set(ByVal Value As Integer)
            _intGroupNumber = Value
        End Set
    End Property

    Public Property GroupName() As String
        Get
            Return _strGroupName
        End Get
        Private Set(ByVal Value As String)
            _strGroupName = Value.Trim()
        End Set
    End Property

    Public Property WorkstationId() As Integer
        Get
            Return _intWorkstationId
        End Get
        Private Set(ByVal Value As Integer)
            _intWorkstationId = Value
        End Set
    End Property

    Public Property WorkstationName() As String
        Get
            Return _strWorkstationName
        End Get
        Private Set(ByVal Value As String)
            _strWorkstationName = Value.Trim()
        End Set
    End Property

    Public Property ProgramId() As Integer
        Get
            Return _intProgramId
        End Get
        Private Set(ByVal Value As Integer)
            _intProgramId = Value
        End Set
    End Property

    Public Property ProgramName() As String
        Get
            Return _strProgramName
        End Get
        Private Set(ByVal Value As String)
            _strProgramName = Value.Trim()
        End Set
    End Property

    Public Property ProgramStartTime() As Date
        Get
            Return _dtmProgramStartTime
        End Get
        Private Set(ByVal Value As Date)
            _dtmProgramStartTime = Value
        End Set
    End Property

    Public Property HasStartTime() As Boolean
        Get
            Return _blnHasStartTime
        End Get
        Private Set(ByVal value As Boolean)
            _blnHasStartTime = value
        End Set
    End Property

    Public Property SequenceNumber() As Integer
        Get
            Return _intSequenceNumber
        End Get
        Private Set(ByVal Value As Integer)
            _intSequenceNumber = Value
        End Set
    End Property

    Public Property ConnectionDataItemCode() As Integer
        Get
            Return _ConnectionDataItemCode
        End Get
        Private Set(ByVal Value As Integer)
            _ConnectionDataItemCode = Value
        End Set
    End Property

    Public Property ConnectionId() As Integer
        Get
            Return _intConnectionId
        End Get
        Private Set(ByVal Value As Integer)
            _intConnectionId = Value
        End Set
    End Property

    Public Property ConnectionName() As String
        Get
            Return _strConnectionName
        End Get
        Private Set(ByVal Value As String)
            _strConnectionName = Value.Trim()
        End Set
    End Property

    ''' <summary>
    ''' Unlike most text properties, RawData keeps its value exactly as read, including any leading
    ''' or trailing spaces.
    ''' </summary>
    Public Property RawData() As String
        Get
            Return _strRawData
        End Get
        Private Set(ByVal Value As String)
            _strRawData = Value
        End Set
    End Property

    Public Property DateTimeStamp() As Date
        Get
            Return _dtmDateTimeStamp
        End Get
        Private Set(ByVal Value As Date)
            _dtmDateTimeStamp = Value
        End Set
    End Property

    Public Property DateTimeStampExists() As Boolean
        Get
            Return _blnDateTimeStampExists
        End Get
        Private Set(ByVal value As Boolean)
            _blnDateTimeStampExists = value
        End Set
    End Property

    Public Property DateOnly() As Date
        Get
            Return _dtmDateOnly
        End Get
        Private Set(ByVal Value As Date)
            _dtmDateOnly = Value
        End Set
    End Property

    Public Property TimeOnly() As Date
        Get
            Return _dtmTimeOnly
        End Get
        Private Set(ByVal Value As Date)
            _dtmTimeOnly = Value
        End Set
    End Property

    Public Property OperatorId() As Integer
        Get
            Return _intOperatorId
        End Get
        Private Set(ByVal Value As Integer)
            _intOperatorId = Value
        End Set
    End Property

    Public Property OperatorName() As String
        Get
            Return _strOperatorName
        End Get
        Private Set(ByVal Value As String)
            _strOperatorName = Value.Trim()
        End Set
    End Property

    Public Property IdentifierName() As String
        Get
            Return _strIdentifierName
        End Get
        Private Set(ByVal Value As String)
            _strIdentifierName = Value.Trim()
        End Set
    End Property

    Public Property IdentifierValue() As String
        Get
            Return _strIdentifierValue
        End Get
        Private Set(ByVal Value As String)
            _strIdentifierValue = Value.Trim()
        End Set
    End Property

    Public Property IdentifierObjectType() As String
        Get
            Return _strIdentifierObjectType
        End Get
        Private Set(ByVal Value As String)
            _strIdentifierObjectType = Value.Trim()
        End Set
    End Property

    Public Property IdentifierStatusId() As MEvConstants.EMEvIdentifierStatusId
        Get
            Return _enmIdentifierStatusId
        End Get
        Private Set(ByVal Value As MEvConstants.EMEvIdentifierStatusId)
            _enmIdentifierStatusId = Value
        End Set
    End Property

    Public Property IdentifierStatusDescription() As String
        Get
            Return _strIdentifierStatusDescription
        End Get
        Private Set(ByVal Value As String)
            _strIdentifierStatusDescription = Value.Trim()
        End Set
    End Property

    ''' <summary>
    ''' This is one of only two record properties with a public setter, so code outside the class
    ''' can change the identifier object type after reading.
    ''' </summary>
    Public Property IdentifierObjectTypeId() As MEvConstants.EMEvIdentifierObjectTypeId
        Get
            Return _identifierObjectTypeId
        End Get
        Set(ByVal value As MEvConstants.EMEvIdentifierObjectTypeId)
            _identifierObjectTypeId = value
        End Set
    End Property

    Public Property IdentifierObjectId() As String
        Get
            Return _strIdentifierObjectId
        End Get
        Private Set(ByVal Value As String)
            ' Stored without trimming, unlike the other identifier text properties.
            _strIdentifierObjectId = Value
        End Set
    End Property

    Public Property IdentifierObjectName() As String
        Get
            Return _strIdentifierObjectName
        End Get
        Private Set(ByVal Value As String)
            _strIdentifierObjectName = Value.Trim()
        End Set
    End Property

    Public Property HasIdentifierObjectName() As Boolean
        Get
            Return _blnHasIdentifierObjectName
        End Get
        Private Set(ByVal Value As Boolean)
            _blnHasIdentifierObjectName = Value
        End Set
    End Property

    Public Property IdentifierObjectVersion() As String
        Get
            Return _strIdentifierObjectVersion
        End Get
        Private Set(ByVal Value As String)
            _strIdentifierObjectVersion = Value.Trim()
        End Set
    End Property

    Public Property HasIdentifierObjectVersion() As Boolean
        Get
            Return _blnHasIdentifierObjectVersion
        End Get
        Private Set(ByVal Value As Boolean)
            _blnHasIdentifierObjectVersion = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the same nested instance each time, so changes made through it show up in every
    ''' later read of the record.
    ''' </summary>
    Public ReadOnly Property Value() As MEvDataRecord.MEvDataRecordValue
        Get
            Return _Value
        End Get
    End Property

    Public ReadOnly Property AdjustedIdle() As MEvDataRecord.MEvAdjustedTime
        Get
            Return _adjustedIdle
        End Get
    End Property

    Public ReadOnly Property AdjustedRun() As MEvDataRecord.MEvAdjustedTime
        Get
            Return _adjustedRun
        End Get
    End Property

    Public ReadOnly Property ElapsedTime() As MEvDataRecord.MEvTimeSpan
        Get
            Return _ElapsedTime
        End Get
    End Property

    Public Property SerialNumber() As String
        Get
            Return _strSerialNumber
        End Get
        Private Set(ByVal Value As String)
            _strSerialNumber = Value.Trim()
        End Set
    End Property

    Public Property StartSerialNumber() As String
        Get
            Return _strStartSerialNumber
        End Get
        Private Set(ByVal Value As String)
            _strStartSerialNumber = Value.Trim()
        End Set
    End Property

    Public Property ItemDataStatusId() As MEvConstants.EMEvDataStatusId
        Get
            Return _enmItemDataStatusId
        End Get
        Private Set(ByVal Value As MEvConstants.EMEvDataStatusId)
            _enmItemDataStatusId = Value
        End Set
    End Property

    ''' <summary>
    ''' Renders the item data as "description: value", using the field chosen by ItemDataTypeId. For
    ''' example, an Integer type with ItemDataAsInteger = 42 and ItemDataDescription = "Count" gives
    ''' "Count: 42".
    ''' </summary>
    Public Function FormatItemData() As String

        Dim strItemDataAsText As String = ""

        Select Case Me.ItemDataTypeId
            Case MEvConstants.EMEvItemDataTypeId.Integer
                strItemDataAsText = Me.ItemDataAsInteger.ToString()

            Case MEvConstants.EMEvItemDataTypeId.Float
                strItemDataAsText = Me.ItemDataAsFloat.ToString()

            Case Else
                strItemDataAsText = Me.ItemDataAsText

        End Select

        Return String.Format("{0}: {1}", Me.ItemDataDescription, strItemDataAsText)

    End Function

    ''' <summary>
    ''' Pairs the value's DataDescription with its ExtraData. The result contains the separator even
    ''' when HasExtraData is False, for example ": " when both fields are empty.
    ''' </summary>
    Public Function FormatExtraData() As String

        Return String.Format("{0}: {1}", Me.Value.DataDescription, Me.Value.ExtraData)

    End Function

    Public Property ItemDataStatusDescription() As String
        Get
            Return _strItemDataStatusDescription
        End Get
        Private Set(ByVal Value As String)
            _strItemDataStatusDescription = Value.Trim()
        End Set
    End Property

    Public Property ItemDataDescription() As String
        Get
            Return _strItemDataDescription
        End Get
        Private Set(ByVal Value As String)
            _strItemDataDescription = Value.Trim()
        End Set
    End Property

    Public Property ItemDataTypeId() As MEvConstants.EMEvItemDataTypeId
        Get
            Return _enmItemDataTypeId
        End Get
        Private Set(ByVal Value As MEvConstants.EMEvItemDataTypeId)
            _enmItemDataTypeId = Value
        End Set
    End Property

    Public Property ItemDataTypeName() As String
        Get
            Return _strItemDataTypeName
        End Get
        Private Set(ByVal Value As String)
            _strItemDataTypeName = Value.Trim()
        End Set
    End Property

    Public Property ItemDataAsText() As String
        Get
            Return _strItemDataAsText
        End Get
        Private Set(ByVal Value As String)
            _strItemDataAsText = Value.Trim()
        End Set
    End Property

    Public Property ItemDataAsInteger() As Integer
        Get
            Return _intItemDataAsInteger
        End Get
        Private Set(ByVal Value As Integer)
            _intItemDataAsInteger = Value
        End Set
    End Property

    Public Property ItemDataAsFloat() As Double
        Get
            Return _dblItemDataAsFloat
        End Get
        Private Set(ByVal Value As Double)
            _dblItemDataAsFloat = Value
        End Set
    End Property

    Public Property EndSerialNumber() As String
        Get
            Return _strEndSerialNumber
        End Get
        Private Set(ByVal Value As String)
            _strEndSerialNumber = Value.Trim()
        End Set
    End Property

    Public ReadOnly Property IdleTime() As MEvDataRecord.MEvTimeSpan
        Get
            Return _IdleTime
        End Get
    End Property

    Public Property IdObjectPartsPerCycle() As Int32
        Get
            Return _idObjectPartsPerCycle
        End Get
        Private Set(ByVal Value As Int32)
            _idObjectPartsPerCycle = Value
        End Set
    End Property

    ''' <summary>
    ''' Nonzero values are echoed to debug output as they are set; zero is stored without output.
    ''' </summary>
    Public Property BadPartsThisCycle() As Integer
        Get
            Return _badPartsThisCycle
        End Get
        Private Set(ByVal value As Integer)
            If value <> 0 Then
                Debug.Print("BadPartsThisCycle = " & value)
            End If
            _badPartsThisCycle = value
        End Set
    End Property

    ''' <summary>
    ''' The other record property with a public setter, so callers can overwrite the value after
    ''' reading.
    ''' </summary>
    Public Property BadPartsNominalSeconds() As Integer
        Get
            Return _badPartsNominalSeconds
        End Get
        Set(ByVal Value As Integer)
            _badPartsNominalSeconds = Value
        End Set
    End Property

    Public Property IdObjectNominalCycleTimeInSeconds() As Int32
        Get
            Return _idObjectNominalCycleTimeInSeconds
        End Get
        Private Set(ByVal value As Int32)
            _idObjectNominalCycleTimeInSeconds = value
        End Set
    End Property

    Public Property RecordDateTimeStamp() As DateTime
        Get
            Return _dtmRecordDateTimeStamp
        End Get
        Private Set(ByVal value As DateTime)
            _dtmRecordDateTimeStamp = value
        End Set
    End Property

    Public Property DateTimeStampSourceId() As MEvConstants.EMEvDateTimeStampSourceId
        Get
            Return _enmDateTimeStampSourceId
        End Get
        Private Set(ByVal value As MEvConstants.EMEvDateTimeStampSourceId)
            _enmDateTimeStampSourceId = value
        End Set
    End Property

    Public Property DateTimeStampSourceDescription() As String
        Get
            Return _strDateTimeStampSourceDescription
        End Get
        Private Set(ByVal Value As String)
            _strDateTimeStampSourceDescription = Value.Trim()
        End Set
    End Property

    Public Property SortPosition() As Integer
        Get
            Return _intSortPosition
        End Get
        Private Set(ByVal Value As Integer)
            _intSortPosition = Value
        End Set
    End Property

    Public Property UtilizationRoleId() As MEvConstants.EMEvUtilizationRoleId
        Get
            Return _enmUtilizationRoleId
        End Get
        Private Set(ByVal value As MEvConstants.EMEvUtilizationRoleId)
            _enmUtilizationRoleId = value
        End Set
    End Property

    ''' <summary>
    ''' This setter and the edit, suppression, login and job setters below store text untrimmed.
    ''' </summary>
    Public Property UtilizationRoleName() As String
        Get
            Return _strUtilizationRoleName
        End Get
        Private Set(ByVal value As String)
            _strUtilizationRoleName = value
        End Set
    End Property

    Public Property EditSourceRecordId() As Integer
        Get
            Return _editSourceRecordId
        End Get
        Private Set(ByVal value As Integer)
            _editSourceRecordId = value
        End Set
    End Property

    Public Property EditedByUserId() As Integer
        Get
            Return _editedByUserId
        End Get
        Private Set(ByVal value As Integer)
            _editedByUserId = value
        End Set
    End Property

    Public Property EditedByUserName() As String
        Get
            Return _editedByUserName
        End Get
        Private Set(ByVal value As String)
            _editedByUserName = value
        End Set
    End Property

    Public Property EditedDate() As Date
        Get
            Return _editedDate
        End Get
        Private Set(ByVal value As Date)
            _editedDate = value
        End Set
    End Property

    Public Property SuppressedByUserId() As Integer
        Get
            Return _suppressedByUserId
        End Get
        Private Set(ByVal value As Integer)
            _suppressedByUserId = value
        End Set
    End Property

    Public Property SuppressedByUserName() As String
        Get
            Return _suppressedByUserName
        End Get
        Private Set(ByVal value As String)
            _suppressedByUserName = value
        End Set
    End Property

    Public Property SuppressedDate() As Date
        Get
            Return _suppressedDate
        End Get
        Private Set(ByVal value As Date)
            _suppressedDate = value
        End Set
    End Property

    Public Property UserLoginId() As Integer
        Get
            Return _userLoginId
        End Get
        Private Set(ByVal value As Integer)
            _userLoginId = value
        End Set
    End Property

    Public Property UserLoginName() As String
        Get
            Return _userLoginName
        End Get
        Private Set(ByVal value As String)
            _userLoginName = value
        End Set
    End Property

    Public Property JobNumber() As String
        Get
            Return _jobNumber
        End Get
        Private Set(ByVal value As String)
            _jobNumber = value
        End Set
    End Property

    Public Property EstimatedCycleTimeSeconds() As Int32
        Get
            Return _estimatedCycleTimeSeconds
        End Get
        Private Set(ByVal value As Int32)
            _estimatedCycleTimeSeconds = value
        End Set
    End Property

    Public Property EstimatedCycleTimeDays() As Int32
        Get
            Return _estimatedCycleTimeDays
        End Get
        Private Set(ByVal value As Int32)
            _estimatedCycleTimeDays = value
        End Set
    End Property

    Public Property EstimatedCycleTimePartOfDay() As Date
        Get
            Return _estimatedCycleTimePartOfDay
        End Get
        Private Set(ByVal value As Date)
            _estimatedCycleTimePartOfDay = value
        End Set
    End Property

    ''' <summary>
    ''' Builds multi-line display text in a fixed order: an optional session-mark header, an
    ''' identifier block, a start-record value, the item data, the current value, and finally
    ''' numbered marks for session records. Lines use vbCrLf and may be indented with a tab. The
    ''' context object carries state between calls, so the same context passed to several records
    ''' shows one identifier block in total. The result is also echoed to debug output.
    ''' </summary>
    Public Overrides Function FormatForDisplay( _
            ByVal enmFormat As ChtDataRecord.EFormat, _
            ByVal context As ChtDataRecord.FormatContext) _
            As String

        Dim sb As New System.Text.StringBuilder()
        Dim prefix As String = ""
        Dim rec As MEvDataRecord
        Dim strValue As String
        Dim strItemDataAsText As String
        Dim strCurrentDataAsText As String
        Dim recordList As List(Of MEvDataRecord)
        Dim markNumber As Long
        Dim markContext As ChtDataRecord.FormatContext
        Dim mark As MEvDataRecord

        ' Only Session records get special treatment here; for every other type, prefix stays ""
        ' and no header is written.
        Select Case Me.Value.TypeId

            Case MEvConstants.EMEvValueTypeId.Session
                Select Case Me.Value.RoleId

                    Case MEvConstants.EMEvValueRoleId.SessionMark
                        ' A session mark starts with its description and then a tab-indented time
                        ' line, so everything appended after this point is indented under the
                        ' description.
                        sb.Append(Me.Value.Description & vbCrLf)
                        prefix = vbTab
                        sb.AppendFormat(prefix & "Time: {0}" & vbCrLf, Me.DateTimeStamp.ToString())

                    Case Else
                        ' A session record that is not a mark is indented only when formatted
                        ' inside a consolidated point, where it is also recorded in the context's
                        ' processed list.
                        If context.TypeId = ChtDataRecord.FormatContext.ContextTypeId.ConsolidatedPoint Then
                            context.AppendToProcessedList(Me)
                            prefix = vbTab
                        End If

                End Select

            Case Else
                ' Do nothing. 

        End Select

        ' Identifiers should not be included with Marks?
        ' Or, include them on the mark, but not on the point.
        If Me.Value.RoleId <> MEvConstants.EMEvValueRoleId.SessionMark Then

            ' The flag is set before RequiresIdentifier is checked. If the first record formatted
            ' with a context does not require an identifier, no later record using that context
            ' will show one either.
            If context.HasDisplayedIdentifier = False Then
                context.HasDisplayedIdentifier = True

                ' Identifier lines appear only for data items that require an identifier; a record
                ' with no data item object skips the block entirely.
                If Me.DataItemObject IsNot Nothing AndAlso _
                    Me.DataItemObject.Properties.RequiresIdentifier = True Then

                    ' The choice follows the status. For example, a Valid status with an object
                    ' name gives "type: name"; without a name it gives "IdentifierName: value", or
                    ' "Identifier: value" when the name is blank.
                    Select Case Me.IdentifierStatusId

                        Case MEvConstants.EMEvIdentifierStatusId.Valid
                            If Me.HasIdentifierObjectName = True Then
                                sb.AppendFormat(prefix & "{0}: {1}" & vbCrLf, _
                                    Me.IdentifierObjectType, Me.IdentifierObjectName)
                            ElseIf Me.IdentifierName.Trim().Length > 0 Then
                                sb.AppendFormat(prefix & "{0}: {1}" & vbCrLf, _
                                    Me.IdentifierName.Trim(), Me.IdentifierValue)
                            Else
                                sb.AppendFormat(prefix & "Identifier: {0}" & vbCrLf, _
                                    Me.IdentifierValue)
                            End If
                            ' The version line can follow any of the three Valid forms, but only
                            ' when a non-blank version was read.
                            If Me.HasIdentifierObjectVersion = True Then
                                sb.AppendFormat(prefix & "Version: {0}" & vbCrLf, Me.IdentifierObjectVersion)
                            End If

                        ' Every status other than Valid, including the default NotValidatable,
                        ' shows the identifier as "[none]".
                        Case Else
                            If Me.IdentifierName.Trim().Length > 0 Then
                                sb.AppendFormat(prefix & "{0}: [none]" & vbCrLf, Me.IdentifierName.Trim())
                            Else
                                sb.AppendFormat(prefix & "Identifier: [none]" & vbCrLf)
                            End If
                    End Select

                End If
            End If

            ' This early return is reached only by records that are not session marks, so the
            ' result holds just the identifier lines and possibly nothing else.
            If enmFormat = ChtDataRecord.EFormat.Identifier Then
                Return sb.ToString()
            End If

            ' Only the Start and StartOnly roles show a value taken from the matching start
            ' record.
            Select Case Me.Value.RoleId
                Case MEvConstants.EMEvValueRoleId.Start, MEvConstants.EMEvValueRoleId.StartOnly
                    ' The start record comes from the shared event handler, and its choice is not
                    ' checked here. When it returns Nothing, no start line is written.
                    rec = modUtility.MyData.MachineEventHandler.DataRecords.GetStart(Me)
                    If rec IsNot Nothing Then

                        ' A NotRequired data status means the start record carries no value, so no
                        ' line is written for it.
                        If rec.Value.DataStatusId = MEvConstants.EMEvDataStatusId.NotRequired Then
                            ' Don't display; thereis no data.

                        Else
                            ' This repeats DataValueToString's choice inline. A Float start value
                            ' of 2.5 with the description "Feed" appends "Feed: 2.5".
                            Select Case rec.Value.DataTypeId

                                Case MEvConstants.EMEvValueDataTypeId.Float
                                    strValue = rec.Value.DataAsFloat.ToString()

                                Case MEvConstants.EMEvValueDataTypeId.Int
                                    strValue = rec.Value.DataAsInteger.ToString()

                                Case Else
                                    strValue = rec.Value.DataAsText

                            End Select
                            sb.AppendFormat(prefix & "{0}: {1}" & vbCrLf, rec.Value.DataDescription, strValue)

                        End If

                    End If

            End Select

        End If

        ' Only NotRequired hides the item line. Every other status, including the Missing default,
        ' prints it even when the item description and text are empty.
        If Me.ItemDataStatusId = MEvConstants.EMEvDataStatusId.NotRequired Then
            ' Don't display. There is no data.

        Else

            ' The same rule as FormatItemData: Integer and Float use their numeric fields, and
            ' every other type uses the text field.
            Select Case Me.ItemDataTypeId

                Case MEvConstants.EMEvItemDataTypeId.Float
                    strItemDataAsText = Me.ItemDataAsFloat.ToString()

                Case MEvConstants.EMEvItemDataTypeId.Integer
                    strItemDataAsText = Me.ItemDataAsInteger.ToString()

                Case Else
                    strItemDataAsText = Me.ItemDataAsText

            End Select

            ' Some values do not represent actual numeric values. They are just a
            ' convenient way to encode a labeled array.
            sb.AppendFormat(prefix & "{0}: {1}" & vbCrLf, Me.ItemDataDescription, strItemDataAsText)

        End If

        ' The current value follows the same rule. Its NotRequired default in MEvDataRecordValue
        ' means a record without a ValueDataStatusId column shows no value line.
        If Me.Value.DataStatusId = MEvConstants.EMEvDataStatusId.NotRequired Then
            ' Don't display. There is no data.

        Else

            Select Case Me.Value.DataTypeId

                Case MEvConstants.EMEvValueDataTypeId.Int
                    strCurrentDataAsText = Me.Value.DataAsInteger.ToString()

                Case MEvConstants.EMEvValueDataTypeId.Float
                    strCurrentDataAsText = Me.Value.DataAsFloat.ToString()

                Case Else
                    strCurrentDataAsText = Me.Value.DataAsText

            End Select

            ' Some values do not represent actual numeric values. They are just a
            ' convenient way to encode a labeled array.
            sb.AppendFormat(prefix & "{0}: {1}" & vbCrLf, Me.Value.DataDescription, strCurrentDataAsText)

        End If

        If Me.Value.TypeId = MEvConstants.EMEvValueTypeId.Session Then
            ' Display current marks and aggregate point data.
            recordList = modUtility.MyData.MachineEventHandler.DataRecords.GetMarks(Me)
            ' When the handler returns Nothing, no mark section is added; an empty list also adds
            ' nothing.
            If recordList IsNot Nothing Then

                ' Marks are numbered from 1, counting only session marks. For example, a list
                ' holding a mark, a non-mark and a mark prints "Mark 1" and "Mark 2".
                markNumber = 0

                ' One new Mark context is shared by all marks in this loop. It is kept separate
                ' from the caller's context, so the caller's identifier flag is not changed by the
                ' marks.
                markContext = ChtDataRecord.FormatContext.Create( _
                    ChtDataRecord.FormatContext.ContextTypeId.Mark)

                For Each mark In recordList
                    ' Records in the list with any other role are skipped and do not use up a
                    ' number.
                    Select Case mark.Value.RoleId
                        Case MEvConstants.EMEvValueRoleId.SessionMark
                            ' Only add actual session marks.
                            ' The list contains all selected mark records,
                            ' including those not used on in a point.
                            markNumber += 1
                            ' Each mark is formatted recursively with the CurrentData format and
                            ' placed after two blank lines. Its own header, time and value lines
                            ' are indented with the mark's own prefix, not this record's.
                            sb.AppendFormat(vbCrLf & vbCrLf & prefix & "Mark {0}: {1}", _
                                markNumber, mark.FormatForDisplay( _
                                ChtDataRecord.EFormat.CurrentData, markContext))
                    End Select
                Next
            End If
        End If

        ' Every formatted string, including those built for nested marks, is also written to debug
        ' output.
        Debug.Print(sb.ToString())

        Return sb.ToString()

    End Function

    ''' <summary>
    ''' The key is the trimmed serial number, so records that share a serial number also share a
    ''' key, and records with no serial number all get the key "".
    ''' </summary>
    Public Overrides ReadOnly Property Key() As String
        Get
            Return Me.SerialNumber
        End Get
    End Property

    Public Property DataItemTypeId() As MEvConstants.EMEvDataItemTypeId
        Get
            Return _dataItemTypeId
        End Get
        Private Set(ByVal value As MEvConstants.EMEvDataItemTypeId)
            _dataItemTypeId = value
        End Set
    End Property

    ''' <summary>
    ''' Starts at 1 and changes only when a RecordVersion column is read.
    ''' </summary>
    Public Property RecordVersion() As Integer
        Get
            Return _recordVersion
        End Get
        Private Set(ByVal value As Integer)
            _recordVersion = value
        End Set
    End Property

    ''' <summary>
    ''' This id and EditStatusDescription below are set from separate columns, so they agree only
    ''' when both columns are present and consistent.
    ''' </summary>
    Public Property EditStatusId() As MEvConstants.EMEvEditStatusId
        Get
            Return _editStatusId
        End Get
        Private Set(ByVal value As MEvConstants.EMEvEditStatusId)
            _editStatusId = value
        End Set
    End Property

    Public Property EditStatusDescription() As String
        Get
            Return _editStatusDescription
        End Get
        Private Set(ByVal value As String)
            _editStatusDescription = value
        End Set
    End Property

    ''' <summary>
    ''' This property and the elapsed-second properties below stay 0 unless their columns are read;
    ''' none of them is derived from another value in this class.
    ''' </summary>
    Public Property TotalPartsThisCycle() As Integer
        Get
            Return _TotalPartsThisCycle
        End Get
        Private Set(ByVal value As Integer)
            _TotalPartsThisCycle = value
        End Set
    End Property

    Public Property ActualEndCycleSeconds() As Integer
        Get
            Return _ActualEndCycleSeconds
        End Get
        Private Set(ByVal value As Integer)
            _ActualEndCycleSeconds = value
        End Set
    End Property

    Public Property ActualProductionSeconds() As Integer
        Get
            Return _ActualProductionSeconds
        End Get
        Private Set(ByVal value As Integer)
            _ActualProductionSeconds = value
        End Set
    End Property

    Public Property NominalProductionSeconds() As Integer
        Get
            Return _NominalProductionSeconds
        End Get
        Private Set(ByVal value As Integer)
            _NominalProductionSeconds = value
        End Set
    End Property

    Public Property InformationElapsedSeconds() As Integer
        Get
            Return _InformationElapsedSeconds
        End Get
        Private Set(ByVal value As Integer)
            _InformationElapsedSeconds = value
        End Set
    End Property

    Public Property ProductionElapsedSeconds() As Integer
        Get
            Return _ProductionElapsedSeconds
        End Get
        Private Set(ByVal value As Integer)
            _ProductionElapsedSeconds = value
        End Set
    End Property

    Public Property InterruptElapsedSeconds() As Integer
        Get
            Return _InterruptElapsedSeconds
        End Get
        Private Set(ByVal value As Integer)
            _InterruptElapsedSeconds = value
        End Set
    End Property

    Public Property PlannedBreakElapsedSeconds() As Integer
        Get
            Return _PlannedBreakElapsedSeconds
        End Get
        Private Set(ByVal value As Integer)
            _PlannedBreakElapsedSeconds = value
        End Set
    End Property

    Public Property NotScheduledElapsedSeconds() As Integer
        Get
            Return _NotScheduledElapsedSeconds
        End Get
        Private Set(ByVal value As Integer)
            _NotScheduledElapsedSeconds = value
        End Set
    End Property

#End Region

End Class
