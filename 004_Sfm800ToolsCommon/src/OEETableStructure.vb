' Builds the schema of the OEE data table (its columns, indexes and primary key) on the
' Sfm800DbStructure.Table base, and runs count, lookup and delete queries against that table over
' OleDb. Create feeds each column id from the lazily built shared ColumnIdCollection to AddColumn,
' then each EIndexId and EKeyId member to AddIndex and AddKey, and returns Nothing at the first
' step that reports failure. Column and index names are the text of enum members, so the enums,
' the Select Case mappings and the queries must stay in step. Each query method opens its own
' connection from the Oee connection string, builds its SQL by concatenation with
' Common.SQLDelimit and Common.SQLDateTime, and rethrows any failure wrapped in an
' InvalidOperationException.
Imports Sfm800DbStructure
Imports System.Collections.ObjectModel
Imports System.Data.OleDb

Public Class OEETableStructure
  Inherits Sfm800DbStructure.Table
#Region "Constants"
  Private Const TableName As String = "OEEData"
#End Region

#Region "Static Variables"
  ''' <summary>
  ''' Built on the first read of ColumnIds and then reused by every later Create call, so the column
  ''' list is constructed once per process.
  ''' </summary>
  Private Shared _columnIds As ColumnIdCollection = Nothing
#End Region

#Region "Shared Members"
  Private Shared ReadOnly Property ColumnIds As ColumnIdCollection
    Get
      If _columnIds Is Nothing Then
        _columnIds = ColumnIdCollection.Create()
      End If
      Return _columnIds
    End Get
  End Property

#End Region

#Region "Constructors"
  Private Sub New(providerId As DbConfiguration.EProvider)
    MyBase.New(providerId)
  End Sub
  ''' <summary>
  ''' Columns are added before the indexes and the key, which refer to those columns by their enum
  ''' text. A partly built table is discarded when any step fails, so callers must handle a Nothing
  ''' result.
  ''' </summary>
  Public Shared Shadows Function Create(providerId As DbConfiguration.EProvider) As OEETableStructure
    Dim nt = New OEETableStructure(providerId)

    ' The columns are added in ascending EColumnId value order, which is the enum's declaration
    ' order because it has no explicit values.
    For Each id In ColumnIds.Items
      If Not nt.AddColumn(id) Then
        Return Nothing
      End If
    Next

    ' Every EIndexId member needs a case in AddIndex. Adding a member without a case makes
    ' AddIndex return False and Create return Nothing.
    For Each eid As EIndexId In [Enum].GetValues(GetType(EIndexId))
      If Not nt.AddIndex(eid) Then
        Return Nothing
      End If
    Next

    For Each eid As EKeyId In [Enum].GetValues(GetType(EKeyId))
      If Not nt.AddKey(eid) Then
        Return Nothing
      End If
    Next

    Return nt
  End Function
#End Region

#Region "Nested Classes"
  ''' <summary>
  ''' Holds one ColumnId for each EColumnId member. It is only constructed through Create, because
  ''' both constructors are private.
  ''' </summary>
  Protected Class ColumnIdCollection
#Region "Constructors"
    Private Sub New()
    End Sub
    Private Sub New(ids As List(Of ColumnId))
      _Items.Clear()
      _Items.AddRange(ids)
    End Sub
    Public Shared Function Create() As ColumnIdCollection
      Dim oList As New List(Of ColumnId)
      Dim oColumnId As ColumnId
      ' Enum.GetValues yields only defined values, so ColumnId.Create never returns Nothing here
      ' and the list holds no empty entries.
      For Each eid As ColumnId.EColumnId In [Enum].GetValues(GetType(ColumnId.EColumnId))
        oColumnId = ColumnId.Create(eid)
        oList.Add(oColumnId)
      Next
      Return New ColumnIdCollection(oList)
    End Function
#End Region

#Region "Properties"
    Private _Items As New List(Of ColumnId)
    ''' <summary>
    ''' Hands out a read-only wrapper over the live list, so callers can enumerate the ids but
    ''' cannot add or remove them.
    ''' </summary>
    Public ReadOnly Property Items As ReadOnlyCollection(Of ColumnId)
      Get
        Return _Items.AsReadOnly
      End Get
    End Property
#End Region
  End Class

#End Region

#Region "Methods"
  ''' <summary>
  ''' Maps a column id to its database type, size and nullability. Anything not set in a case keeps
  ''' its default: type _Logical, size 0, not identity, not nullable. Every string column gets size
  ''' 127, and isIdentity stays False for every column. For example, IdentifierRawText becomes a
  ''' nullable _String column of size 127. The method returns False for a Nothing id or an id
  ''' without a case.
  ''' </summary>
  Private Function AddColumn(cid As ColumnId) As Boolean
    If cid Is Nothing Then
      Return False
    End If

    Dim eDbType As Column.EDbType = Column.EDbType._Logical
    Dim columnSize As Integer = 0
    Dim isIdentity As Boolean = False
    Dim isNullable As Boolean = False

    ' A new EColumnId member needs a case here as well. Otherwise Case Else returns False and the
    ' whole table creation fails.
    Select Case cid.Id
      Case ColumnId.EColumnId.MachineId
        eDbType = Column.EDbType._Double

      Case ColumnId.EColumnId.MachineName
        eDbType = Column.EDbType._String
        columnSize = 127

      Case ColumnId.EColumnId.ActiveSessionCount
        eDbType = Column.EDbType._Double

      Case ColumnId.EColumnId.ElapsedSeconds
        eDbType = Column.EDbType._Double

      Case ColumnId.EColumnId.TotalParts
        eDbType = Column.EDbType._Double

      Case ColumnId.EColumnId.BadParts
        eDbType = Column.EDbType._Double

      Case ColumnId.EColumnId.HasIdentifier
        eDbType = Column.EDbType._Logical

      Case ColumnId.EColumnId.IdentifierRawText
        eDbType = Column.EDbType._String
        columnSize = 127
        isNullable = True

      Case ColumnId.EColumnId.IdentifierTypeId
        eDbType = Column.EDbType._Double
        isNullable = True

      Case ColumnId.EColumnId.IdentifierTypeName
        eDbType = Column.EDbType._String
        columnSize = 127
        isNullable = True

      Case ColumnId.EColumnId.IdentifierDescription
        eDbType = Column.EDbType._String
        columnSize = 127
        isNullable = True

      Case ColumnId.EColumnId.IdentifierText
        eDbType = Column.EDbType._String
        columnSize = 127
        isNullable = True

      Case ColumnId.EColumnId.IdentifierVersion
        eDbType = Column.EDbType._Double
        isNullable = True

      Case ColumnId.EColumnId.NominalCycleTimeInSeconds
        eDbType = Column.EDbType._Double

      Case ColumnId.EColumnId.NewestSessionItemId
        eDbType = Column.EDbType._Double

      Case ColumnId.EColumnId.NewestSessionItemName
        eDbType = Column.EDbType._String
        columnSize = 127

      Case ColumnId.EColumnId.NewestSessionHasJobNumber
        eDbType = Column.EDbType._Logical

      Case ColumnId.EColumnId.NewestSessionJobNumber
        eDbType = Column.EDbType._String
        columnSize = 127

      Case ColumnId.EColumnId.NewestSessionHasEstimatedCycleTime
        eDbType = Column.EDbType._Logical

      Case ColumnId.EColumnId.NewestSessionEstimatedCycleTimeSeconds
        eDbType = Column.EDbType._Double

      Case ColumnId.EColumnId.Finish
        eDbType = Column.EDbType._Date

      Case ColumnId.EColumnId.Start
        eDbType = Column.EDbType._Date

      Case ColumnId.EColumnId.RoleId
        eDbType = Column.EDbType._Double

      Case ColumnId.EColumnId.RoleName
        eDbType = Column.EDbType._String
        columnSize = 127

      Case ColumnId.EColumnId.IdleElapsedSeconds
        eDbType = Column.EDbType._Double

      Case ColumnId.EColumnId.IdleSmallStopElapsedSeconds
        eDbType = Column.EDbType._Double

      Case ColumnId.EColumnId.IdleLongStopElapsedSeconds
        eDbType = Column.EDbType._Double

      Case ColumnId.EColumnId.InformationElapsedSeconds
        eDbType = Column.EDbType._Double

      Case ColumnId.EColumnId.ProductionElapsedSeconds
        eDbType = Column.EDbType._Double

      Case ColumnId.EColumnId.ProductionElapsedOverrunSeconds
        eDbType = Column.EDbType._Double

      Case ColumnId.EColumnId.ProductionElapsedNominalSeconds
        eDbType = Column.EDbType._Double

      Case ColumnId.EColumnId.ExceedsNominalTime
        eDbType = Column.EDbType._Logical
        isNullable = True

      Case ColumnId.EColumnId.ExceedsNominalTimeCount
        eDbType = Column.EDbType._Double
        isNullable = True

      Case ColumnId.EColumnId.ExcessTimeSeconds
        eDbType = Column.EDbType._Double
        isNullable = True

      Case ColumnId.EColumnId.InterruptedProductionElapsedSeconds
        eDbType = Column.EDbType._Double

      Case ColumnId.EColumnId.PlannedDowntimeElapsedSeconds
        eDbType = Column.EDbType._Double

      Case ColumnId.EColumnId.NotScheduledForWorkElapsedSeconds
        eDbType = Column.EDbType._Double

      Case ColumnId.EColumnId.MachineNameRoleName
        eDbType = Column.EDbType._String
        columnSize = 127

      Case ColumnId.EColumnId.StartDate
        eDbType = Column.EDbType._Date

      Case ColumnId.EColumnId.StartTimeOfDay
        eDbType = Column.EDbType._Date

      Case ColumnId.EColumnId.FinishDate
        eDbType = Column.EDbType._Date

      Case ColumnId.EColumnId.FinishTimeOfDay
        eDbType = Column.EDbType._Date

      Case ColumnId.EColumnId.IsUserLoggedIn
        eDbType = Column.EDbType._Logical

      Case ColumnId.EColumnId.UserLoginId
        eDbType = Column.EDbType._Double
        isNullable = True

      Case ColumnId.EColumnId.UserLoginName
        eDbType = Column.EDbType._String
        columnSize = 127
        isNullable = True

      Case ColumnId.EColumnId.HasJobNumber
        eDbType = Column.EDbType._Logical

      Case ColumnId.EColumnId.JobNumber
        eDbType = Column.EDbType._String
        columnSize = 127
        isNullable = True

      Case ColumnId.EColumnId.MachineNameRoleNameSessionItemName
        eDbType = Column.EDbType._String
        columnSize = 127

      Case ColumnId.EColumnId.MachineRoleSessionIdTextVersion
        eDbType = Column.EDbType._String
        columnSize = 127

      Case Else
        Return False
    End Select

    ' The result of the base column collection's CreateAndAdd becomes the result of this method,
    ' and Create uses it to decide whether to go on.
    Return Columns.CreateAndAdd(cid, eDbType, columnSize, isIdentity, isNullable)
  End Function
  ''' <summary>
  ''' Each index is named after its EIndexId member text and lists the columns it covers by their
  ''' EColumnId text. For example, MachineIdRoleIdIndex covers MachineId and then RoleId.
  ''' </summary>
  Private Function AddIndex(indexId As EIndexId) As Boolean
    Dim oColNames As New List(Of String)
    Select Case indexId
      Case EIndexId.FinishIndex
        oColNames.Add(ColumnId.EColumnId.Finish.ToString)

      Case EIndexId.FinishDateIndex
        oColNames.Add(ColumnId.EColumnId.FinishDate.ToString)

      Case EIndexId.FinishTimeOfDayIndex
        oColNames.Add(ColumnId.EColumnId.FinishTimeOfDay.ToString)

      Case EIndexId.StartIndex
        oColNames.Add(ColumnId.EColumnId.Start.ToString)

      Case EIndexId.StartDateIndex
        oColNames.Add(ColumnId.EColumnId.StartDate.ToString)

      Case EIndexId.StartTimeOfDayIndex
        oColNames.Add(ColumnId.EColumnId.StartTimeOfDay.ToString)

      Case EIndexId.RoleIdIndex
        oColNames.Add(ColumnId.EColumnId.RoleId.ToString)

      Case EIndexId.MachineNameRoleNameIndex
        oColNames.Add(ColumnId.EColumnId.MachineNameRoleName.ToString)

      Case EIndexId.MachineNameRoleNameSessionItemNameIndex
        oColNames.Add(ColumnId.EColumnId.MachineNameRoleNameSessionItemName.ToString)

      Case EIndexId.MachineIdIndex
        oColNames.Add(ColumnId.EColumnId.MachineId.ToString)

      Case EIndexId.MachineNameIndex
        oColNames.Add(ColumnId.EColumnId.MachineName.ToString)

      Case EIndexId.RoleNameIndex
        oColNames.Add(ColumnId.EColumnId.RoleName.ToString)

      ' This is the only composite index, and the order of its columns follows the order of the
      ' two Add calls.
      Case EIndexId.MachineIdRoleIdIndex
        oColNames.Add(ColumnId.EColumnId.MachineId.ToString)
        oColNames.Add(ColumnId.EColumnId.RoleId.ToString)
      Case EIndexId.IsUserLoggedInIndex
        oColNames.Add(ColumnId.EColumnId.IsUserLoggedIn.ToString)

      Case EIndexId.UserLoginIdIndex
        oColNames.Add(ColumnId.EColumnId.UserLoginId.ToString)

      Case EIndexId.UserLoginNameIndex
        oColNames.Add(ColumnId.EColumnId.UserLoginName.ToString)

      Case EIndexId.HasJobNumberIndex
        oColNames.Add(ColumnId.EColumnId.HasJobNumber.ToString)
      Case EIndexId.JobNumberIndex
        oColNames.Add(ColumnId.EColumnId.JobNumber.ToString)
      Case Else
        Return False
    End Select
    Return Indexes.CreateAndAdd(indexId.ToString, oColNames.ToArray)
  End Function

  ''' <summary>
  ''' The single primary key spans MachineId, Start and Finish, so a machine cannot have two rows
  ''' with the same start and finish. AddColumn defines all three of these columns as not nullable.
  ''' </summary>
  Private Function AddKey(keyId As EKeyId) As Boolean
    Dim oColNames As New List(Of String)
    Select Case keyId
      Case EKeyId.PK_OEEData
        oColNames.Add(ColumnId.EColumnId.MachineId.ToString)
        oColNames.Add(ColumnId.EColumnId.Start.ToString)
        oColNames.Add(ColumnId.EColumnId.Finish.ToString)
      Case Else
        Return False
    End Select

    Return Keys.CreateAndAddPrimaryKey(keyId.ToString, oColNames.ToArray)
  End Function
#End Region

#Region "Overridables"
  ''' <summary>
  ''' Returns "OEEData". The count and lookup queries take the table name from here, while the
  ''' delete query uses the constant directly.
  ''' </summary>
  Public Overrides ReadOnly Property Name As String
    Get
      Return TableName
    End Get
  End Property
#End Region

#Region "Nested Classes"
  ''' <summary>
  ''' Wraps an EColumnId value for the base column machinery. BaseId exposes the enum's integer
  ''' value and BaseName exposes its member text, and the Shadows Id hides the base class Id.
  ''' </summary>
  Public Class ColumnId
    Inherits Sfm800DbStructure.Column.IdBase

#Region "Shared Members"
    ''' <summary>
    ''' Returns Nothing when an integer cast to EColumnId matches no member, which keeps undefined
    ''' ids out of the column collection.
    ''' </summary>
    Public Shared Shadows Function Create(id As EColumnId) As ColumnId
      If [Enum].IsDefined(GetType(EColumnId), id) Then
        Return New ColumnId(id)
      End If
      Return Nothing
    End Function

#End Region

#Region "Enums"
    ''' <summary>
    ''' The members have no explicit values, so each member's value is its position, counting from
    ''' 0. Inserting or reordering members changes the BaseId of the members after it and the order
    ''' of the table's columns.
    ''' </summary>
    Public Enum EColumnId
      MachineId
      MachineName
      Start
      Finish
      RoleId
      RoleName
      ActiveSessionCount
      TotalParts
      BadParts
      HasIdentifier
      IdentifierRawText
      IdentifierTypeId
      IdentifierTypeName
      IdentifierDescription
      IdentifierText
      IdentifierVersion
      NominalCycleTimeInSeconds
      NewestSessionItemId
      NewestSessionItemName
      NewestSessionHasJobNumber
      NewestSessionJobNumber
      NewestSessionHasEstimatedCycleTime
      NewestSessionEstimatedCycleTimeSeconds
      ElapsedSeconds
      IdleElapsedSeconds
      IdleSmallStopElapsedSeconds
      IdleLongStopElapsedSeconds
      InformationElapsedSeconds
      ProductionElapsedSeconds
      ProductionElapsedOverrunSeconds
      ProductionElapsedNominalSeconds
      ExceedsNominalTime
      ExceedsNominalTimeCount
      ExcessTimeSeconds
      InterruptedProductionElapsedSeconds
      PlannedDowntimeElapsedSeconds
      NotScheduledForWorkElapsedSeconds
      MachineNameRoleName
      MachineNameRoleNameSessionItemName
      MachineRoleSessionIdTextVersion
      StartDate
      StartTimeOfDay
      FinishDate
      FinishTimeOfDay
      IsUserLoggedIn
      UserLoginId
      UserLoginName
      HasJobNumber
      JobNumber
    End Enum
#End Region

#Region "Constructors"
    Private Sub New()
      MyBase.New()
    End Sub
    Private Sub New(id As EColumnId)
      Me.New
      Me.Id = id
    End Sub
#End Region

#Region "Properties"
    Private _id As EColumnId = EColumnId.MachineId
    Public Shadows Property Id As EColumnId
      Get
        Return _id
      End Get
      Private Set(value As EColumnId)
        _id = value
      End Set
    End Property

    Public ReadOnly Property Name As String
      Get
        Return Id.ToString
      End Get
    End Property

#End Region

#Region "Overridables"
    ''' <summary>
    ''' This is the enum's position value. For example, Finish gives 3 and MachineId gives 0.
    ''' </summary>
    Public Overrides ReadOnly Property BaseId As Integer
      Get
        Return CInt(Id)
      End Get
    End Property
    Public Overrides ReadOnly Property BaseName As String
      Get
        Return Name
      End Get
    End Property
#End Region
  End Class

  ''' <summary>
  ''' Each member's text becomes an index name in AddIndex, and every member must have a case there.
  ''' </summary>
  Private Enum EIndexId
    FinishIndex
    FinishDateIndex
    FinishTimeOfDayIndex
    StartIndex
    StartDateIndex
    StartTimeOfDayIndex
    RoleIdIndex
    MachineNameRoleNameIndex
    MachineNameRoleNameSessionItemNameIndex
    MachineIdIndex
    MachineNameIndex
    RoleNameIndex
    MachineIdRoleIdIndex
    IsUserLoggedInIndex
    UserLoginIdIndex
    UserLoginNameIndex
    HasJobNumberIndex
    JobNumberIndex
  End Enum

  Private Enum EKeyId
    PK_OEEData
  End Enum
#End Region

#Region "HasRecords"
  ''' <summary>
  ''' Counts this machine's rows and reports whether there is at least one. A failure while
  ''' connecting or querying surfaces as an InvalidOperationException that wraps the original
  ''' exception.
  ''' </summary>
  Public Function HasOEEDataRecords(uf As UserFeedback, mt As MachineTool) As Boolean
    Try
      Dim bHasRecords As Boolean = False

      Using oConnection = New OleDbConnection(Common.DbConfig.ConnectionString(Sfm800DbStructure.DbConfiguration.EDbType.Oee))
        oConnection.Open()
        Dim cmd As OleDbCommand = oConnection.CreateCommand

        cmd.CommandText = GetQueryGetRecordCount(mt)

        Using dr = cmd.ExecuteReader
          ' When the reader returns no row, bHasRecords keeps its initial False.
          If dr.Read Then
            Dim iRecordCount = dr.GetInt32(0)
            bHasRecords = iRecordCount > 0
          End If
        End Using

      End Using

      Return bHasRecords

    Catch ex As Exception
      Throw New InvalidOperationException("Failed to get data points", ex)
    End Try

  End Function

  ''' <summary>
  ''' The machine id is appended as literal text. For an Id of 7 the query is SELECT COUNT(*) FROM
  ''' the delimited table name WHERE the delimited MachineId = 7.
  ''' </summary>
  Private Function GetQueryGetRecordCount(mt As MachineTool) As String
    Return "SELECT COUNT(*) FROM " & Common.SQLDelimit(Me.Name) & _
      " WHERE " & Common.SQLDelimit(ColumnId.EColumnId.MachineId.ToString) & " = " & mt.Id
  End Function
#End Region

#Region "GetFirstAffectedOEEDataRecord"
  ''' <summary>
  ''' Finds the earliest-starting record for the machine whose Start to Finish span contains a
  ''' reference time. If no record contains it, the method falls back to the machine's
  ''' latest-starting record. It returns Nothing when oSDPs is Nothing or when the machine has no
  ''' rows.
  ''' </summary>
  Public Function GetFirstAffectedOEEDataRecord(oInterval As OEEDataPerformanceDataInterval,
                                                oSDPs As MEvSessionDataPoints,
                                                uf As UserFeedback,
                                                mt As MachineTool) As OEEDataRecord

    If oSDPs Is Nothing Then
      Return Nothing
    End If

    ' The reference time is the earliest of the interval's UpdateTime and the session starts that
    ' are present. For example, with an UpdateTime of 10:00 and session starts of 09:45 and 09:30,
    ' the reference time becomes 09:30. Points without a session start are ignored.
    Dim oReferenceDateTime As DateTime = oInterval.UpdateTime
    For Each oSDP In oSDPs.Items
      If oSDP.HasSessionStart Then
        If oSDP.SessionStart < oReferenceDateTime Then
          oReferenceDateTime = oSDP.SessionStart
        End If
      End If
    Next

    Try
      Dim oRecord As OEEDataRecord = Nothing

      Using oConnection = New OleDbConnection(Common.DbConfig.ConnectionString(Sfm800DbStructure.DbConfiguration.EDbType.Oee))
        oConnection.Open()
        Dim cmd As OleDbCommand = oConnection.CreateCommand

        cmd.CommandText = GetQueryGetFirstAffectedOEEDataRecord(mt, oReferenceDateTime)
        Using dr = cmd.ExecuteReader
          ' Only the first row is read. Because the query orders by Start, this is the covering
          ' record that starts earliest.
          If dr.Read Then
            oRecord = OEEDataRecord.ReadFromDataRecord(dr)
          End If
        End Using

        ' This fallback reuses the same open connection and command, and it runs only when no
        ' record contains the reference time.
        If oRecord Is Nothing Then
          cmd.CommandText = GetQueryGetLastOEEDataRecord(mt, oReferenceDateTime)
          Using dr = cmd.ExecuteReader
            If dr.Read Then
              oRecord = OEEDataRecord.ReadFromDataRecord(dr)
            End If
          End Using
        End If
      End Using

      Return oRecord

    Catch ex As Exception
      Throw New InvalidOperationException("Failed to get first affected OEEDataRecord", ex)
    End Try

  End Function
  Private Function GetQueryGetFirstAffectedOEEDataRecord(mt As MachineTool,
                                                         referenceDateTime As DateTime) As String
    ' The span is half-open. A record starting exactly at the reference time is included, while a
    ' record finishing exactly at it is not.
    Dim result As String = "SELECT * FROM " & Common.SQLDelimit(Me.Name) &
      " WHERE " & Common.SQLDelimit(ColumnId.EColumnId.MachineId.ToString) & " = " & mt.Id &
      " AND " & Common.SQLDelimit(ColumnId.EColumnId.Start.ToString) & " <= " &
      Common.SQLDateTime(referenceDateTime) &
      " AND " & Common.SQLDelimit(ColumnId.EColumnId.Finish.ToString) & " > " &
      Common.SQLDateTime(referenceDateTime) &
      " ORDER BY " & Common.SQLDelimit(ColumnId.EColumnId.Start.ToString)
    ' Debug.Print only produces output in builds with DEBUG defined.
    Debug.Print(result)
    Return result
  End Function
  Private Function GetQueryGetLastOEEDataRecord(mt As MachineTool,
                                                referenceDateTime As DateTime) As String
    ' This query ignores referenceDateTime. It sorts the machine's rows by Start, newest first, so
    ' the first row read is the latest one.
    Dim result As String = "SELECT * FROM " & Common.SQLDelimit(Me.Name) &
          " WHERE " & Common.SQLDelimit(ColumnId.EColumnId.MachineId.ToString) & " = " & mt.Id &
          " ORDER BY " & Common.SQLDelimit(ColumnId.EColumnId.Start.ToString) & " DESC"
    Debug.Print(result)
    Return result
  End Function
#End Region

#Region "CleanStaleData"
  ''' <summary>
  ''' Deletes the machine's rows and returns True whenever the delete completes, even when it
  ''' removes no rows. The number of deleted rows is only written to debug output.
  ''' </summary>
  Public Function CleanStaleData(mt As MachineTool, dp As ChtByDaysDataPoint) As Boolean
    Try
      Dim bSuccess As Boolean = False

      Using oConnection = New OleDbConnection(Common.DbConfig.ConnectionString(Sfm800DbStructure.DbConfiguration.EDbType.Oee))
        oConnection.Open()

        Dim cmd As OleDbCommand = oConnection.CreateCommand

        Dim oQuery = GetQueryCleanStaleData(mt, dp)
        Debug.Print("CleanStaleData query: " & oQuery)
        cmd.CommandText = oQuery

        Dim iNoOfDeletedRecords As Integer = cmd.ExecuteNonQuery()
        Debug.Print("Deleted records from OEEData: " & iNoOfDeletedRecords)

        bSuccess = True
      End Using

      Return bSuccess

    Catch ex As Exception
      Throw New InvalidOperationException("Failed to get data points", ex)
    End Try
  End Function

  ''' <summary>
  ''' When dp is Nothing, every row of the machine is deleted. Otherwise only rows whose Start is at
  ''' or after dp.DisplayedStartTime are deleted, so a row that starts earlier but finishes later is
  ''' kept.
  ''' </summary>
  Private Function GetQueryCleanStaleData(mt As MachineTool, dp As ChtByDaysDataPoint) As String
    If dp Is Nothing Then
      Return "DELETE FROM " & Common.SQLDelimit(TableName) &
             " WHERE " & Common.SQLDelimit(ColumnId.EColumnId.MachineId.ToString) & " = " & mt.Id
    Else
      Return "DELETE FROM " & Common.SQLDelimit(TableName) &
             " WHERE " & Common.SQLDelimit(ColumnId.EColumnId.Start.ToString) & " >= " &
                Common.SQLDateTime(dp.DisplayedStartTime) &
             " AND " & Common.SQLDelimit(ColumnId.EColumnId.MachineId.ToString) & " = " & mt.Id
    End If
  End Function
#End Region

End Class
