' The SQL that saving an edited MachEv2 record builds: the INSERT of the new version (from the
' original row and the pending edits) and the UPDATE that marks the original as replaced.
' The rows are made here; Jet literals are used (no DbConfig).
Public Class EditSaveSqlTests

    ''' <summary>
    ''' A fixed editing user with id 5 and a name containing an apostrophe, so the expected SQL
    ''' shows it doubled as 'O''Neil'.
    ''' </summary>
    Private Class Editor
        Implements MEvDataRecords.IUser
        Public ReadOnly Property Name As String Implements MEvDataRecords.IUser.Name
            Get
                Return "O'Neil"
            End Get
        End Property
        Public ReadOnly Property Id As Integer Implements MEvDataRecords.IUser.Id
            Get
                Return 5
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The edit time appears as SuppressedDate in the replaced-marking UPDATE; the expected INSERT
    ''' carries no edit time.
    ''' </summary>
    Private Shared ReadOnly EditTime As New DateTime(2025, 3, 12, 11, 0, 0)
    ''' <summary>
    ''' One builder is shared by all the tests; each call receives its reader, record, edits and
    ''' user as arguments.
    ''' </summary>
    Private Shared ReadOnly Records As New MEvDataRecords

    ' A closed session: run from 10:00 to 10:30, idle from 09:45 before it.
    Private Shared Function SessionEndRow() As DataTable
        Dim t As New DataTable("MachEv2")
        t.Columns.Add("Id", GetType(Integer))
        t.Columns.Add("SerialNumber", GetType(String))
        t.Columns.Add("DateTimeStamp", GetType(DateTime))
        t.Columns.Add("ElapsedTimeStartTime", GetType(DateTime))
        t.Columns.Add("ElapsedTimeTotalSeconds", GetType(Integer))
        t.Columns.Add("IdleTimeStartTime", GetType(DateTime))
        t.Columns.Add("IdleTimeTotalSeconds", GetType(Integer))
        t.Columns.Add("PartNumber", GetType(String))
        t.Columns.Add("RecordVersion", GetType(Integer))
        t.Columns.Add("EditStatusId", GetType(Integer))
        t.Columns.Add("EditSourceRecordId", GetType(Integer))
        t.Columns.Add("EditedByUserName", GetType(String))
        t.Columns.Add("AddTime", GetType(DateTime))
        ' The expected INSERT leaves out this column, Id and AddTime, so not every reader column
        ' is copied into the new version.
        t.Columns.Add("NoSuchColumn", GetType(Integer))
        ' Id 41 becomes EditSourceRecordId of the new version, and RecordVersion 7 becomes 8.
        ' EditStatusId stays 0, and the null EditedByUserName is filled with the editor's name.
        t.Rows.Add(41, "S-41", #3/12/2025 10:30:00 AM#, #3/12/2025 10:00:00 AM#, 1800,
                   #3/12/2025 9:45:00 AM#, 900, "P-1", 7, 0, DBNull.Value, DBNull.Value, #3/12/2025 10:30:00 AM#, 3)
        Return t
    End Function

    ''' <summary>
    ''' Reads the first row into the record the edits apply to; the save calls get a separate,
    ''' unread reader over the same table.
    ''' </summary>
    Private Shared Function Original(t As DataTable) As MEvDataRecord
        Using r = t.CreateDataReader()
            r.Read()
            Return MEvDataRecord.ReadFromDataRecord(r, Nothing, 1)
        End Using
    End Function

    ''' <summary>
    ''' Wraps the given pending changes as a read-only list; calling it with no arguments gives an
    ''' empty edit set.
    ''' </summary>
    Private Shared Function Edits(ParamArray pcs As PendingChange()) As MEvHistoryListItem.UpdatedValues
        Return MEvHistoryListItem.UpdatedValues.Create(New List(Of PendingChange)(pcs).AsReadOnly())
    End Function

    <Fact>
    Public Sub EditedStartMakesANewCurrentVersionOfTheEndRecord()
        Dim t = SessionEndRow()
        Dim uv = Edits(PendingChange.CreateEditedTime(PendingChange.EChangeId.EditSessionStartTime, #3/12/2025 10:05:00 AM#, 0))
        Dim sql As String = Nothing
        ' The start moves from 10:00 to 10:05 while the end stamp stays 10:30, giving 25 min =
        ' 1500 s elapsed. The idle period from 09:45 now runs to 10:05, giving 20 min = 1200 s.
        Assert.True(Records.SaveChangedBuildInsertQueryEnd(t.CreateDataReader(), Original(t), uv,
                                                            MEvDataRecords.EditingUserAndDate.Create(New Editor, EditTime), sql))
        ' Jet literals are used: dates as #yyyy-MM-dd HH:mm:ss# and strings in single quotes, with
        ' the column list and VALUES each on their own CRLF line.
        Assert.Equal("INSERT INTO [MachEv2]" & vbCrLf &
                     "([SerialNumber], [DateTimeStamp], [ElapsedTimeStartTime], [ElapsedTimeTotalSeconds], [IdleTimeStartTime], [IdleTimeTotalSeconds], [PartNumber], [RecordVersion], [EditStatusId], [EditSourceRecordId], [EditedByUserName])" & vbCrLf &
                     "VALUES ('S-41', #2025-03-12 10:30:00#, #2025-03-12 10:05:00#, 1500, #2025-03-12 09:45:00#, 1200, 'P-1', 8, 0, 41, 'O''Neil')",
                     sql)
    End Sub

    <Fact>
    Public Sub EditedIdleStartGoesToTheIdleColumnsOfTheStartRecord()
        Dim t As New DataTable("MachEv2")
        t.Columns.Add("Id", GetType(Integer))
        t.Columns.Add("DateTimeStamp", GetType(DateTime))
        t.Columns.Add("IdleTimeStartTime", GetType(DateTime))
        t.Columns.Add("IdleTimeTotalSeconds", GetType(Integer))
        t.Rows.Add(40, #3/12/2025 10:00:00 AM#, #3/12/2025 9:45:00 AM#, 900)
        ' Moving the idle start from 09:45 to 09:20, with the record stamp still at 10:00, gives
        ' 40 min = 2400 s.
        Dim uv = Edits(PendingChange.CreateEditedTime(PendingChange.EChangeId.NextIdleStart, #3/12/2025 9:20:00 AM#, 0))
        Dim sql As String = Nothing
        Assert.True(Records.SaveChangedBuildInsertQueryStart(t.CreateDataReader(), Original(t), uv,
                                                              MEvDataRecords.EditingUserAndDate.Create(New Editor, EditTime), sql))
        Assert.Contains("[IdleTimeStartTime], [IdleTimeTotalSeconds]", sql)
        Assert.Contains("#2025-03-12 09:20:00#, 2400", sql)
    End Sub

    <Fact>
    Public Sub EditedStartOfAClosedProductionSessionRewritesItsRunAndDuration()
        Dim t As New DataTable("MachEv2")
        t.Columns.Add("Id", GetType(Integer))
        t.Columns.Add("DateTimeStamp", GetType(DateTime))
        t.Columns.Add("ElapsedTimeStartTime", GetType(DateTime))
        t.Columns.Add("ValueRoleId", GetType(Integer))
        t.Columns.Add("UtilizationRoleId", GetType(Integer))
        t.Columns.Add("IdentifierObjectTypeId", GetType(Integer))
        t.Columns.Add("RunningElapsedSeconds", GetType(Integer))
        t.Columns.Add("ProductionDurationInSecondsActual", GetType(Integer))
        ' A closed production session with a DncFile identifier, running 10:00 to 10:30, with both
        ' duration columns at 1800 s.
        t.Rows.Add(42, #3/12/2025 10:30:00 AM#, #3/12/2025 10:00:00 AM#, CInt(MEvConstants.EMEvValueRoleId.SessionClose),
                   CInt(MEvConstants.EMEvUtilizationRoleId.Production), CInt(MEvConstants.EMEvIdentifierObjectTypeId.DncFile), 1800, 1800)
        Dim uv = Edits(PendingChange.CreateEditedTime(PendingChange.EChangeId.EditSessionStartTime, #3/12/2025 10:05:00 AM#, 0))
        Dim sql As String = Nothing
        Assert.True(Records.SaveChangedBuildInsertQueryEnd(t.CreateDataReader(), Original(t), uv,
                                                            MEvDataRecords.EditingUserAndDate.Create(New Editor, EditTime), sql))
        ' After the start moves to 10:05, both duration columns drop to 1500 s, and the enum
        ' columns are written as their integer values.
        Assert.EndsWith("[RunningElapsedSeconds], [ProductionDurationInSecondsActual])" & vbCrLf &
                        "VALUES (#2025-03-12 10:30:00#, #2025-03-12 10:05:00#, " & CInt(MEvConstants.EMEvValueRoleId.SessionClose) & ", " &
                        CInt(MEvConstants.EMEvUtilizationRoleId.Production) & ", " & CInt(MEvConstants.EMEvIdentifierObjectTypeId.DncFile) & ", 1500, 1500)",
                        sql)
    End Sub

    <Fact>
    Public Sub NoRowBuildsNoInsert()
        Dim t = SessionEndRow()
        Dim rec = Original(t)
        ' The record is read before the rows are cleared, so only the reader handed to the save is
        ' empty.
        t.Rows.Clear()
        Dim sql As String = "unchanged"
        Assert.False(Records.SaveChangedBuildInsertQueryEnd(t.CreateDataReader(), rec, Edits(),
                                                             MEvDataRecords.EditingUserAndDate.Create(New Editor, EditTime), sql))
        ' A False result leaves the ByRef SQL argument as it was.
        Assert.Equal("unchanged", sql)
    End Sub

    <Fact>
    Public Sub OriginalIsMarkedReplacedByNumber()
        Dim sql = Records.MarkRecordAsReplacedQuery(Original(SessionEndRow()), MEvDataRecords.EditingUserAndDate.Create(New Editor, EditTime))
        ' The original is addressed only by its Id and gets EditStatusId 1 plus the editing user's
        ' id, name and edit time.
        Assert.Equal("UPDATE [MachEv2]" & vbCrLf &
                     "SET [EditStatusId] = 1," & vbCrLf & vbTab &
                     "[SuppressedByUserId] = 5," & vbCrLf & vbTab &
                     "[SuppressedByUserName] = 'O''Neil'," & vbCrLf & vbTab &
                     "[SuppressedDate] = #2025-03-12 11:00:00#" & vbCrLf &
                     "WHERE [Id] = 41",
                     sql)
    End Sub

End Class
