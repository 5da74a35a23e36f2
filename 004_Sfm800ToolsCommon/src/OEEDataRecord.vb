''' <summary>
''' OEEDataRecord holds one row of OEE data: the machine, the time period, the utilization role,
''' part counts, identifier details, values from the newest session item, role durations and
''' login/job details. The shared ReadFromDataRecord method is the only code that fills an instance.
''' It walks every column of an OleDbDataReader row, maps each column name to an EColumnId member,
''' and copies the typed value into the matching property. Every setter is private, so code outside
''' the class can only read the values. Any column that is absent, null, unrecognized or fails to
''' convert leaves its property at the default declared on the backing field.
''' </summary>
Public Class OEEDataRecord

  ''' <summary>
  ''' Reads the OEE data record from the specified database record into
  ''' an OEEDataRecord instance.
  ''' </summary>
  ''' <param name="d">The database record from which the OEE data fields
  ''' are retrieved.</param>
  ''' <returns>
  ''' An OEEDataRecord instance constructed with all of the fields found
  ''' in the data record.
  ''' </returns>
  Public Shared Function ReadFromDataRecord(ByVal d As OleDb.OleDbDataReader) As OEEDataRecord
    ' Declared outside the loop so that the inner Catch can name the column that failed.
    Dim strColumnName As String
    Dim intColumnIndex As Integer
    Dim enmColumnId As OEETableStructure.ColumnId.EColumnId

    ' A missing reader produces Nothing instead of an exception, so callers must check the result
    ' for Nothing.
    If d Is Nothing Then
      Return Nothing
    End If
    ' The outer handler covers failures outside the per-column handling, such as reading
    ' FieldCount or GetName. In that case the record is discarded: a message box shows the
    ' exception text and Nothing is returned.
    Try
      ' The record starts with every field at its declared default, and only columns that are
      ' present and non-null overwrite those defaults.
      Dim OEERec As New OEEDataRecord()
      ' Columns are visited in the reader's own order. For example, a five-column row visits
      ' indices 0 through 4. That order matters for the UserLoginId, UserLoginName and JobNumber
      ' cases further down.
      For intColumnIndex = 0 To d.FieldCount - 1
        strColumnName = d.GetName(intColumnIndex)
        ' A DBNull column is skipped entirely, so its property keeps the default (0, "", False,
        ' Date.MinValue or the enum default) instead of raising a cast error.
        If Not d.IsDBNull(intColumnIndex) Then
          ' The per-column handler isolates failures. For example, if GetInt32 is called on a
          ' column holding text, the resulting InvalidCastException is only printed, and the loop
          ' moves on to the next column.
          Try
            ' IsDefined is case-sensitive and is checked first, so a column is used only when its
            ' name exactly matches an EColumnId member. Extra columns in the query are silently
            ' ignored.
            If [Enum].IsDefined(GetType(OEETableStructure.ColumnId.EColumnId), strColumnName) Then
              ' Parse is asked to ignore case, but since IsDefined has already required an exact
              ' match, the name always parses to the same member.
              enmColumnId = [Enum].Parse(GetType(OEETableStructure.ColumnId.EColumnId), strColumnName, True)
              Select Case enmColumnId
                ''
                ''  Primary Data Item Group
                ''
                Case OEETableStructure.ColumnId.EColumnId.MachineId
                  ' Each case uses the typed getter that matches the property. The database column
                  ' must really hold that type, because OleDbDataReader getters do not convert
                  ' between types.
                  OEERec.MachineId = d.GetInt32(intColumnIndex)
                Case OEETableStructure.ColumnId.EColumnId.MachineName
                  OEERec.MachineName = d.GetString(intColumnIndex)
                Case OEETableStructure.ColumnId.EColumnId.Start
                  OEERec.Start = d.GetDateTime(intColumnIndex)
                Case OEETableStructure.ColumnId.EColumnId.Finish
                  OEERec.Finish = d.GetDateTime(intColumnIndex)
                Case OEETableStructure.ColumnId.EColumnId.RoleId
                  ' The integer is stored directly in the EMEvUtilizationRoleId property. A value
                  ' with no matching enum member is kept as it is and is not rejected.
                  OEERec.RoleId = d.GetInt32(intColumnIndex)
                Case OEETableStructure.ColumnId.EColumnId.RoleName
                  OEERec.RoleName = d.GetString(intColumnIndex)
                Case OEETableStructure.ColumnId.EColumnId.ActiveSessionCount
                  OEERec.ActiveSessionCount = d.GetInt32(intColumnIndex)
                Case OEETableStructure.ColumnId.EColumnId.TotalParts
                  OEERec.TotalParts = d.GetInt32(intColumnIndex)
                Case OEETableStructure.ColumnId.EColumnId.BadParts
                  OEERec.BadParts = d.GetInt32(intColumnIndex)

                Case OEETableStructure.ColumnId.EColumnId.HasIdentifier
                  OEERec.HasIdentifier = d.GetBoolean(intColumnIndex)
                Case OEETableStructure.ColumnId.EColumnId.IdentifierRawText
                  OEERec.IdentifierRawText = d.GetString(intColumnIndex)
                Case OEETableStructure.ColumnId.EColumnId.IdentifierTypeId
                  ' As with RoleId, the raw integer becomes an OEEIdentifier.IdentifierTypeId
                  ' without any range check.
                  OEERec.IdentifierTypeId = d.GetInt32(intColumnIndex)
                Case OEETableStructure.ColumnId.EColumnId.IdentifierTypeName
                  OEERec.IdentifierTypeName = d.GetString(intColumnIndex)
                Case OEETableStructure.ColumnId.EColumnId.IdentifierDescription
                  OEERec.IdentifierDescription = d.GetString(intColumnIndex)
                Case OEETableStructure.ColumnId.EColumnId.IdentifierText
                  OEERec.IdentifierText = d.GetString(intColumnIndex)
                Case OEETableStructure.ColumnId.EColumnId.IdentifierVersion
                  OEERec.IdentifierVersion = d.GetInt32(intColumnIndex)

                Case OEETableStructure.ColumnId.EColumnId.NominalCycleTimeInSeconds
                  OEERec.NominalCycleTimeInSeconds = d.GetInt32(intColumnIndex)
                Case OEETableStructure.ColumnId.EColumnId.NewestSessionItemId
                  OEERec.NewestSessionItemId = d.GetInt32(intColumnIndex)
                Case OEETableStructure.ColumnId.EColumnId.NewestSessionItemName
                  OEERec.NewestSessionItemName = d.GetString(intColumnIndex)
                Case OEETableStructure.ColumnId.EColumnId.NewestSessionHasJobNumber
                  OEERec.NewestSessionHasJobNumber = d.GetBoolean(intColumnIndex)
                Case OEETableStructure.ColumnId.EColumnId.NewestSessionJobNumber
                  OEERec.NewestSessionJobNumber = d.GetString(intColumnIndex)
                Case OEETableStructure.ColumnId.EColumnId.NewestSessionHasEstimatedCycleTime
                  OEERec.NewestSessionHasEstimatedCycleTime = d.GetBoolean(intColumnIndex)
                Case OEETableStructure.ColumnId.EColumnId.NewestSessionEstimatedCycleTimeSeconds
                  OEERec.NewestSessionEstimatedCycleTimeSeconds = d.GetInt32(intColumnIndex)
                  ''
                  ''  Role Durations Group
                  ''
                Case OEETableStructure.ColumnId.EColumnId.ElapsedSeconds
                  ' The reader copies the total as it is stored. It does not check the total
                  ' against the individual role durations read below.
                  OEERec.ElapsedSeconds = d.GetInt32(intColumnIndex)

                Case OEETableStructure.ColumnId.EColumnId.IdleElapsedSeconds
                  OEERec.IdleElapsedSeconds = d.GetInt32(intColumnIndex)

                Case OEETableStructure.ColumnId.EColumnId.IdleSmallStopElapsedSeconds
                  OEERec.IdleSmallStopElapsedSeconds = d.GetInt32(intColumnIndex)

                Case OEETableStructure.ColumnId.EColumnId.IdleLongStopElapsedSeconds
                  OEERec.IdleLongStopElapsedSeconds = d.GetInt32(intColumnIndex)
                Case OEETableStructure.ColumnId.EColumnId.InformationElapsedSeconds
                  OEERec.InformationElapsedSeconds = d.GetInt32(intColumnIndex)
                Case OEETableStructure.ColumnId.EColumnId.ProductionElapsedSeconds
                  OEERec.ProductionElapsedSeconds = d.GetInt32(intColumnIndex)
                Case OEETableStructure.ColumnId.EColumnId.ProductionElapsedOverrunSeconds
                  OEERec.ProductionElapsedOverrunSeconds = d.GetInt32(intColumnIndex)
                Case OEETableStructure.ColumnId.EColumnId.ProductionElapsedNominalSeconds
                  OEERec.ProductionElapsedNominalSeconds = d.GetInt32(intColumnIndex)
                Case OEETableStructure.ColumnId.EColumnId.ExceedsNominalTime
                  OEERec.ExceedsNominalTime = d.GetBoolean(intColumnIndex)
                Case OEETableStructure.ColumnId.EColumnId.ExceedsNominalTimeCount
                  OEERec.ExceedsNominalTimeCount = d.GetInt32(intColumnIndex)
                Case OEETableStructure.ColumnId.EColumnId.ExcessTimeSeconds
                  OEERec.ExcessTimeSeconds = d.GetInt32(intColumnIndex)

                Case OEETableStructure.ColumnId.EColumnId.InterruptedProductionElapsedSeconds
                  OEERec.InterruptedProductionElapsedSeconds = d.GetInt32(intColumnIndex)
                Case OEETableStructure.ColumnId.EColumnId.PlannedDowntimeElapsedSeconds
                  OEERec.PlannedDowntimeElapsedSeconds = d.GetInt32(intColumnIndex)
                Case OEETableStructure.ColumnId.EColumnId.NotScheduledForWorkElapsedSeconds
                  OEERec.NotScheduledForWorkElapsedSeconds = d.GetInt32(intColumnIndex)

                Case OEETableStructure.ColumnId.EColumnId.MachineNameRoleName
                  OEERec.MachineNameRoleName = d.GetString(intColumnIndex)
                Case OEETableStructure.ColumnId.EColumnId.MachineNameRoleNameSessionItemName
                  OEERec.MachineNameRoleNameSessionItemName = d.GetString(intColumnIndex)
                Case OEETableStructure.ColumnId.EColumnId.MachineRoleSessionIdTextVersion
                  OEERec.MachineRoleSessionIdTextVersion = d.GetString(intColumnIndex)

                Case OEETableStructure.ColumnId.EColumnId.IsUserLoggedIn
                  OEERec.IsUserLoggedIn = d.GetBoolean(intColumnIndex)
                Case OEETableStructure.ColumnId.EColumnId.UserLoginId
                  ' The login id is read only if the IsUserLoggedIn column has already been
                  ' processed earlier in this same loop. If the reader puts UserLoginId before
                  ' IsUserLoggedIn, the id is skipped and stays 0.
                  If OEERec.IsUserLoggedIn Then
                    OEERec.UserLoginId = d.GetInt32(intColumnIndex)
                  End If
                Case OEETableStructure.ColumnId.EColumnId.UserLoginName
                  ' The same column-order rule applies here. UserLoginName stays "" unless
                  ' IsUserLoggedIn was already read as True.
                  If OEERec.IsUserLoggedIn Then
                    OEERec.UserLoginName = d.GetString(intColumnIndex)
                  End If
                Case OEETableStructure.ColumnId.EColumnId.HasJobNumber
                  OEERec.HasJobNumber = d.GetBoolean(intColumnIndex)
                Case OEETableStructure.ColumnId.EColumnId.JobNumber
                  ' JobNumber depends on HasJobNumber appearing earlier in the column order. If
                  ' HasJobNumber is False or comes later, JobNumber stays "".
                  If OEERec.HasJobNumber Then
                    OEERec.JobNumber = d.GetString(intColumnIndex)
                  End If

              End Select
            End If
          Catch ex As Exception
            ' Debug.Print compiles only into builds with DEBUG defined. In other builds a failed
            ' column leaves no trace apart from its default value.
            Debug.Print("Field: " & strColumnName & ": " & ex.Message)
          End Try

        End If
      Next intColumnIndex
      ' The record is returned even if some columns failed, so a caller cannot tell a default
      ' value from a value that was actually read.
      Return OEERec
    Catch ex As Exception
      ' MsgBox shows a modal dialog, so a failure here blocks the calling thread until the user
      ' dismisses it.
      MsgBox(ex.ToString)
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' Constructs an initial OEEDataRecord instance with null values.
  ''' </summary>
  Public Sub New()
    '' Intentionally left blank.
  End Sub

#Region "OEE_* Data item and Identifier items"
  ''' <summary>
  ''' OEEData element.
  ''' </summary>
  Public Property MachineId As Integer
    Get
      Return _MachineId
    End Get
    Private Set(value As Integer)
      _MachineId = value
    End Set
  End Property
  ''' <summary>
  ''' Stays 0 when the MachineId column is absent or null.
  ''' </summary>
  Private _MachineId As Integer = 0

  ''' <summary>
  ''' OEEData element.
  ''' </summary>
  Public Property MachineName As String
    Get
      Return _MachineName
    End Get
    Private Set(value As String)
      _MachineName = value
    End Set
  End Property
  Private _MachineName As String = ""

  ''' <summary>
  ''' OEE period.
  ''' </summary>
  Public Property Start As Date
    Get
      Return _Start
    End Get
    Private Set(value As Date)
      _Start = value
    End Set
  End Property
  ''' <summary>
  ''' Nothing for a Date is Date.MinValue, which is what an unread Start keeps.
  ''' OEEDataPerformanceDataInterval compares Start across machine tools to keep the earliest
  ''' affected record, then uses Start as the incremental interval start. An unread Start of
  ''' MinValue would therefore always win that comparison.
  ''' </summary>
  Private _Start As Date = Nothing

  ''' <summary>
  ''' OEEData element.
  ''' </summary>
  Public ReadOnly Property StartDate As Date
    Get
      ' Drops the time of day from Start. For example, a Start at 14:30 on some day gives midnight
      ' of that same day. An unread Start gives Date.MinValue.
      Return Start.Date
    End Get
  End Property


  ''' <summary>
  ''' OEEData element.
  ''' </summary>
  Public Property Finish As Date
    Get
      Return _Finish
    End Get
    Private Set(value As Date)
      _Finish = value
    End Set
  End Property
  ''' <summary>
  ''' Stays Date.MinValue when the Finish column is absent or null.
  ''' </summary>
  Private _Finish As Date = Nothing

  ''' <summary>
  ''' OEEDataItem element.
  ''' </summary>
  Public Property RoleId As MEvConstants.EMEvUtilizationRoleId
    Get
      Return _RoleId
    End Get
    Private Set(value As MEvConstants.EMEvUtilizationRoleId)
      _RoleId = value
    End Set
  End Property
  ''' <summary>
  ''' When the RoleId column is missing or null, the record reports the Information role rather than
  ''' a zero value.
  ''' </summary>
  Private _RoleId As MEvConstants.EMEvUtilizationRoleId = MEvConstants.EMEvUtilizationRoleId.Information

  ''' <summary>
  ''' OEEDataItem element.
  ''' </summary>
  Public Property RoleName As String
    Get
      Return _RoleName
    End Get
    Private Set(value As String)
      _RoleName = value
    End Set
  End Property
  Private _RoleName As String = ""

  Public Property ActiveSessionCount As Integer
    Get
      Return _ActiveSessionCount
    End Get
    Private Set(value As Integer)
      _ActiveSessionCount = value
    End Set
  End Property
  ''' <summary>
  ''' Filled only from the ActiveSessionCount column, with no derivation from other fields.
  ''' </summary>
  Private _ActiveSessionCount As Integer = 0

  ''' <summary>
  ''' Count element
  ''' </summary>
  Public Property TotalParts As Integer
    Get
      Return _TotalParts
    End Get
    Private Set(value As Integer)
      _TotalParts = value
    End Set
  End Property
  ''' <summary>
  ''' Filled only from the TotalParts column. BadParts is read separately, and the two are not
  ''' cross-checked.
  ''' </summary>
  Private _TotalParts As Integer = 0

  ''' <summary>
  ''' Count element
  ''' </summary>
  Public Property BadParts As Integer
    Get
      Return _BadParts
    End Get
    Private Set(value As Integer)
      _BadParts = value
    End Set
  End Property
  Private _BadParts As Integer = 0

  ''' <summary>
  ''' OEEIdentifier element.
  ''' </summary>
  Public Property HasIdentifier As Boolean
    Get
      Return _HasIdentifier
    End Get
    Private Set(value As Boolean)
      _HasIdentifier = value
    End Set
  End Property
  ''' <summary>
  ''' Read from its own column and not inferred from the presence of the other identifier fields.
  ''' </summary>
  Private _HasIdentifier As Boolean = False

  ''' <summary>
  ''' OEEIdentifier element.
  ''' </summary>
  Public Property IdentifierRawText As String
    Get
      Return _IdentifierRawText
    End Get
    Private Set(value As String)
      _IdentifierRawText = value
    End Set
  End Property
  Private _IdentifierRawText As String = ""

  ''' <summary>
  ''' OEEIdentifier element.
  ''' </summary>
  Public Property IdentifierTypeId As OEEIdentifier.IdentifierTypeId
    Get
      Return _IdentifierTypeId
    End Get
    Private Set(value As OEEIdentifier.IdentifierTypeId)
      _IdentifierTypeId = value
    End Set
  End Property
  ''' <summary>
  ''' Defaults to IdentifierTypeId.None when the column is missing or null.
  ''' </summary>
  Private _IdentifierTypeId As OEEIdentifier.IdentifierTypeId = OEEIdentifier.IdentifierTypeId.None

  ''' <summary>
  ''' OEEIdentifier element.
  ''' </summary>
  Public Property IdentifierTypeName As String
    Get
      Return _IdentifierTypeName
    End Get
    Private Set(value As String)
      _IdentifierTypeName = value
    End Set
  End Property
  Private _IdentifierTypeName As String = ""

  ''' <summary>
  ''' OEEIdentifier element.
  ''' </summary>
  Public Property IdentifierDescription As String
    Get
      Return _IdentifierDescription
    End Get
    Private Set(value As String)
      _IdentifierDescription = value
    End Set
  End Property
  Private _IdentifierDescription As String = ""

  ''' <summary>
  ''' OEEIdentifier element.
  ''' </summary>
  Public Property IdentifierText As String
    Get
      Return _IdentifierText
    End Get
    Private Set(value As String)
      _IdentifierText = value
    End Set
  End Property
  Private _IdentifierText As String = ""

  ''' <summary>
  ''' OEEIdentifier element.
  ''' </summary>
  Public Property IdentifierVersion As Integer
    Get
      Return _IdentifierVersion
    End Get
    Private Set(value As Integer)
      _IdentifierVersion = value
    End Set
  End Property
  Private _IdentifierVersion As Integer = 0
#End Region

#Region "The three newest session items' influence on the data record's OEE data values"
  Public Property NominalCycleTimeInSeconds As Integer
    Get
      Return _NominalCycleTimeInSeconds
    End Get
    Private Set(value As Integer)
      _NominalCycleTimeInSeconds = value
    End Set
  End Property
  ''' <summary>
  ''' Whole seconds, read as a 32-bit integer.
  ''' </summary>
  Private _NominalCycleTimeInSeconds As Integer = 0

  Public Property NewestSessionItemId As Integer
    Get
      Return _NewestSessionItemId
    End Get
    Private Set(value As Integer)
      _NewestSessionItemId = value
    End Set
  End Property
  ''' <summary>
  ''' Stays 0 when no newest session item column was read.
  ''' </summary>
  Private _NewestSessionItemId As Integer = 0

  Public Property NewestSessionItemName As String
    Get
      Return _NewestSessionItemName
    End Get
    Private Set(value As String)
      _NewestSessionItemName = value
    End Set
  End Property
  Private _NewestSessionItemName As String = ""

  Public Property NewestSessionHasJobNumber As Boolean
    Get
      Return _NewestSessionHasJobNumber
    End Get
    Private Set(value As Boolean)
      _NewestSessionHasJobNumber = value
    End Set
  End Property
  ''' <summary>
  ''' Read independently of NewestSessionJobNumber. Unlike HasJobNumber, this flag does not gate
  ''' whether the job number is read.
  ''' </summary>
  Private _NewestSessionHasJobNumber As Boolean = False

  Public Property NewestSessionJobNumber As String
    Get
      Return _NewestSessionJobNumber
    End Get
    Private Set(value As String)
      _NewestSessionJobNumber = value
    End Set
  End Property
  Private _NewestSessionJobNumber As String = ""

  Public Property NewestSessionHasEstimatedCycleTime As Boolean
    Get
      Return _NewestSessionHasEstimatedCycleTime
    End Get
    Private Set(value As Boolean)
      _NewestSessionHasEstimatedCycleTime = value
    End Set
  End Property
  ''' <summary>
  ''' Read independently of NewestSessionEstimatedCycleTimeSeconds. Each is copied when its own
  ''' column is non-null.
  ''' </summary>
  Private _NewestSessionHasEstimatedCycleTime As Boolean = False

  Public Property NewestSessionEstimatedCycleTimeSeconds As Integer
    Get
      Return _NewestSessionEstimatedCycleTimeSeconds
    End Get
    Private Set(value As Integer)
      _NewestSessionEstimatedCycleTimeSeconds = value
    End Set
  End Property
  Private _NewestSessionEstimatedCycleTimeSeconds As Integer = 0

#End Region

#Region "OEE_* Role durations"
  ''' <summary>
  ''' Total time spent for this data record, should equal the sum of the role durations.
  ''' </summary>
  Public Property ElapsedSeconds As Integer
    Get
      Return _ElapsedSeconds
    End Get
    Private Set(value As Integer)
      _ElapsedSeconds = value
    End Set
  End Property
  ''' <summary>
  ''' All duration fields are whole seconds in a 32-bit Integer. Each is filled only from its own
  ''' column, and nothing here sums or derives them.
  ''' </summary>
  Private _ElapsedSeconds As Integer = 0

  Public Property IdleElapsedSeconds As Integer
    Get
      Return _IdleElapsedSeconds
    End Get
    Private Set(value As Integer)
      _IdleElapsedSeconds = value
    End Set
  End Property
  Private _IdleElapsedSeconds As Integer = 0

  Public Property IdleSmallStopElapsedSeconds As Integer
    Get
      Return _IdleSmallStopElapsedSeconds
    End Get
    Private Set(value As Integer)
      _IdleSmallStopElapsedSeconds = value
    End Set
  End Property
  Private _IdleSmallStopElapsedSeconds As Integer = 0

  Public Property IdleLongStopElapsedSeconds As Integer
    Get
      Return _IdleLongStopElapsedSeconds
    End Get
    Private Set(value As Integer)
      _IdleLongStopElapsedSeconds = value
    End Set
  End Property
  Private _IdleLongStopElapsedSeconds As Integer = 0

  Public Property InformationElapsedSeconds As Integer
    Get
      Return _InformationElapsedSeconds
    End Get
    Private Set(value As Integer)
      _InformationElapsedSeconds = value
    End Set
  End Property
  Private _InformationElapsedSeconds As Integer = 0

  Public Property ProductionElapsedSeconds As Integer
    Get
      Return _ProductionElapsedSeconds
    End Get
    Private Set(value As Integer)
      _ProductionElapsedSeconds = value
    End Set
  End Property
  Private _ProductionElapsedSeconds As Integer = 0

  Public Property ProductionElapsedOverrunSeconds As Integer
    Get
      Return _ProductionElapsedOverrunSeconds
    End Get
    Private Set(value As Integer)
      _ProductionElapsedOverrunSeconds = value
    End Set
  End Property
  ''' <summary>
  ''' Copied as stored, not computed from ProductionElapsedSeconds or NominalCycleTimeInSeconds.
  ''' </summary>
  Private _ProductionElapsedOverrunSeconds As Integer = 0

  Public Property ProductionElapsedNominalSeconds As Integer
    Get
      Return _ProductionElapsedNominalSeconds
    End Get
    Private Set(value As Integer)
      _ProductionElapsedNominalSeconds = value
    End Set
  End Property
  Private _ProductionElapsedNominalSeconds As Integer = 0

  Public Property ExceedsNominalTime As Boolean
    Get
      Return _ExceedsNominalTime
    End Get
    Private Set(value As Boolean)
      _ExceedsNominalTime = value
    End Set
  End Property
  ''' <summary>
  ''' Read from its own column. It is not derived from ExceedsNominalTimeCount or ExcessTimeSeconds.
  ''' </summary>
  Private _ExceedsNominalTime As Boolean = False

  Public Property ExceedsNominalTimeCount As Integer
    Get
      Return _ExceedsNominalTimeCount
    End Get
    Private Set(value As Integer)
      _ExceedsNominalTimeCount = value
    End Set
  End Property
  Private _ExceedsNominalTimeCount As Integer = 0

  Public Property ExcessTimeSeconds As Integer
    Get
      Return _ExcessTimeSeconds
    End Get
    Private Set(value As Integer)
      _ExcessTimeSeconds = value
    End Set
  End Property
  Private _ExcessTimeSeconds As Integer = 0

  Public Property InterruptedProductionElapsedSeconds As Integer
    Get
      Return _InterruptedProductionElapsedSeconds
    End Get
    Private Set(value As Integer)
      _InterruptedProductionElapsedSeconds = value
    End Set
  End Property
  Private _InterruptedProductionElapsedSeconds As Integer = 0

  Public Property PlannedDowntimeElapsedSeconds As Integer
    Get
      Return _PlannedDowntimeElapsedSeconds
    End Get
    Private Set(value As Integer)
      _PlannedDowntimeElapsedSeconds = value
    End Set
  End Property
  Private _PlannedDowntimeElapsedSeconds As Integer = 0

  Public Property NotScheduledForWorkElapsedSeconds As Integer
    Get
      Return _NotScheduledForWorkElapsedSeconds
    End Get
    Private Set(value As Integer)
      _NotScheduledForWorkElapsedSeconds = value
    End Set
  End Property
  Private _NotScheduledForWorkElapsedSeconds As Integer = 0

  ''' <summary>
  ''' OEEData element.
  ''' </summary>
  Public Property MachineNameRoleName As String
    Get
      Return _MachineNameRoleName
    End Get
    Private Set(value As String)
      _MachineNameRoleName = value
    End Set
  End Property
  ''' <summary>
  ''' A stored composite text column, copied as is. It is not built from MachineName and RoleName.
  ''' </summary>
  Private _MachineNameRoleName As String = ""

  ''' <summary>
  ''' OEEData element.
  ''' </summary>
  Public Property MachineNameRoleNameSessionItemName As String
    Get
      Return _MachineNameRoleNameSessionItemName
    End Get
    Private Set(value As String)
      _MachineNameRoleNameSessionItemName = value
    End Set
  End Property
  Private _MachineNameRoleNameSessionItemName As String = ""

  ''' <summary>
  ''' OEEData element.
  ''' </summary>
  Public Property MachineRoleSessionIdTextVersion As String
    Get
      Return _MachineRoleSessionIdTextVersion
    End Get
    Private Set(value As String)
      _MachineRoleSessionIdTextVersion = value
    End Set
  End Property
  Private _MachineRoleSessionIdTextVersion As String = ""
#End Region

#Region "Associated Session Item"
  ''' <summary>
  ''' Yes/No property
  ''' </summary>
  Public Property IsUserLoggedIn As Boolean
    Get
      Return _IsUserLoggedIn
    End Get
    Private Set(value As Boolean)
      _IsUserLoggedIn = value
    End Set
  End Property
  ''' <summary>
  ''' Acts as the gate for UserLoginId and UserLoginName in ReadFromDataRecord. Those two fields are
  ''' set only after this flag has been read as True.
  ''' </summary>
  Private _IsUserLoggedIn As Boolean = False

  ''' <summary>
  ''' Zero if indeterminate, greater than zero indicates a user has been recorded.
  ''' </summary>
  Public Property UserLoginId As Integer
    Get
      Return _UserLoginId
    End Get
    Private Set(value As Integer)
      _UserLoginId = value
    End Set
  End Property
  ''' <summary>
  ''' Also stays 0 when IsUserLoggedIn was False, or had not yet been read when the UserLoginId
  ''' column came up.
  ''' </summary>
  Private _UserLoginId As Integer = 0

  ''' <summary>
  ''' Empty string when indeterminate, non-empty string when a user has been recorded.
  ''' </summary>
  Public Property UserLoginName As String
    Get
      Return _UserLoginName
    End Get
    Private Set(value As String)
      _UserLoginName = value
    End Set
  End Property
  ''' <summary>
  ''' Also stays "" under the same column-order condition as UserLoginId.
  ''' </summary>
  Private _UserLoginName As String = ""

  ''' <summary>
  ''' Yes/No property.  When True, the data item has a job number.  When True
  ''' but the job number is empty, the job number is unknown.
  ''' </summary>
  Public Property HasJobNumber As Boolean
    Get
      Return _HasJobNumber
    End Get
    Private Set(value As Boolean)
      _HasJobNumber = value
    End Set
  End Property
  ''' <summary>
  ''' Acts as the gate for JobNumber in ReadFromDataRecord, so a non-empty JobNumber implies this
  ''' flag was read as True.
  ''' </summary>
  Private _HasJobNumber As Boolean = False

  ''' <summary>
  ''' See property HasJobNumber for information on how to interpret the
  ''' job number.
  ''' </summary>
  Public Property JobNumber As String
    Get
      Return _JobNumber
    End Get
    Private Set(value As String)
      _JobNumber = value
    End Set
  End Property
  ''' <summary>
  ''' Stays "" unless HasJobNumber was read as True before the JobNumber column.
  ''' </summary>
  Private _JobNumber As String = ""
#End Region

End Class
