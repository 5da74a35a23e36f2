' Defines the PerformanceData table's columns and the shared Create that assembles the whole
' structure. Create adds one column for each EColumnId value, then one single-column index per
' EIndexId, then the primary key per EKeyId. It returns Nothing as soon as any add reports
' failure. Column names are the enum member names, so AddIndex, AddKey and the delete query in
' PerformanceTableStructure all refer to columns through EColumnId.ToString. The ColumnId list is
' built once on first use and shared by every structure created.
Partial Public Class PerformanceTableStructure
    Public Class ColumnId
        Inherits Sfm800DbStructure.Column.IdBase

        ''' <summary>
        ''' Member names become column names and their order is the column order. Renaming a member
        ''' renames the column, and a new member needs a Case in AddColumn or Create fails.
        ''' </summary>
        Public Enum EColumnId
            Id
            MachineId
            MachineName
            Start
            Finish
            TotalParts
            BadParts
            HasNcFileReference
            NcFileId
            NcFileName
            NcFileVersion
            TotalCycleTimeInSeconds
            NonProductionCycleTimeInSeconds
            NominalCycleTimeInSeconds
            ActualCycleTimeInSeconds
            Performance
            NcFileNameVersion
            MachineNameNcFileNameVersion
            NcFileNameVersionMachineName
            JobNumber
            StartDate
            StartTimeOfDay
            FinishDate
            FinishTimeOfDay
            IsUserLoggedIn
            UserLoginId
            UserLoginName
            HasJobNumber
        End Enum

        ' Members
        Private _Id As EColumnId = EColumnId.Id
        Public Property Id() As EColumnId
            Get
                Return _Id
            End Get
            Private Set(ByVal Value As EColumnId)
                _Id = Value
            End Set
        End Property
        Public ReadOnly Property Name() As String
            Get
                Return Id.ToString
            End Get
        End Property

        ' Required overrides
        Public Overrides ReadOnly Property BaseId() As Integer
            Get
                ' BaseId is the enum's numeric value, for example 3 for Start.
                Return Id
            End Get
        End Property
        Public Overrides ReadOnly Property BaseName() As String
            Get
                Return Name
            End Get
        End Property

        ' Constructors
        Private Sub New()
            ' Default constructor
            MyBase.New()
        End Sub
        Private Sub New(ByVal newId As EColumnId)
            Me.Id = newId
        End Sub
        ''' <summary>
        ''' Returns Nothing for a value not defined in EColumnId, which AddColumn then rejects.
        ''' </summary>
        Public Shared Function Create(ByVal id As EColumnId) As ColumnId
            If [Enum].IsDefined(GetType(EColumnId), id) Then
                Return New ColumnId(id)
            Else
                Return Nothing
            End If
        End Function
    End Class

    Protected Class ColumnIdCollection
        Public ReadOnly Property Items() As ObjectModel.ReadOnlyCollection(Of ColumnId)
            Get
                Return _Items.AsReadOnly
            End Get
        End Property
        Private _Items As New System.Collections.Generic.List(Of ColumnId)

        ' Create
        Public Shared Function Create() As ColumnIdCollection
            ' Holds one ColumnId per enum value in ascending value order.
            Dim newList As New System.Collections.Generic.List(Of ColumnId)
            Dim cid As ColumnId
            For Each ceid As ColumnId.EColumnId In [Enum].GetValues(GetType(ColumnId.EColumnId))
                cid = ColumnId.Create(ceid)
                newList.Add(cid)
            Next
            Return New ColumnIdCollection(newList)
        End Function

        ' Constructors
        Private Sub New()
            ' Default constructor
            MyBase.New()
        End Sub
        Private Sub New(ByVal ids As System.Collections.Generic.List(Of ColumnId))
            ' Populating constructor
            Me._Items.Clear()
            Me._Items.AddRange(ids)
        End Sub
    End Class

    ' Private hidden storage
    Private Shared _columnIds As ColumnIdCollection = Nothing
    ' Read-only shared access
    Private Shared ReadOnly Property ColumnIds() As ColumnIdCollection
        Get
            ' Created on first access, then reused by every later Create.
            If _columnIds Is Nothing Then _columnIds = ColumnIdCollection.Create()
            Return _columnIds
        End Get
    End Property

    ' Constructors
    Private Sub New(ByVal providerId As Sfm800DbStructure.DbConfiguration.EProvider)
        MyBase.New(providerId)
    End Sub
    ''' <summary>
    ''' Order matters, because indexes and the key name columns that must already exist. Any failed
    ''' step discards the partial structure by returning Nothing.
    ''' </summary>
    Public Shared Function Create(ByVal providerId As Sfm800DbStructure.DbConfiguration.EProvider) As PerformanceTableStructure
        Dim newStructure As New PerformanceTableStructure(providerId)
        For Each cid In ColumnIds.Items
            If newStructure.AddColumn(cid) = False Then Return Nothing
        Next
        For Each indexId As EIndexId In [Enum].GetValues(GetType(EIndexId))
            If newStructure.AddIndex(indexId) = False Then Return Nothing
        Next
        For Each keyId As EKeyId In [Enum].GetValues(GetType(EKeyId))
            If newStructure.AddKey(keyId) = False Then Return Nothing
        Next
        Return newStructure
    End Function

    ' Procedures
    Private Function AddColumn(ByVal cid As ColumnId) As Boolean
        If cid Is Nothing Then Return False
        ' These defaults apply unless a Case overrides them: size 0, no auto-increment, not
        ' nullable.
        Dim dbType = Sfm800DbStructure.Column.EDbType.DbBit
        Dim size As Integer = 0
        Dim autoIncrement As Boolean = False
        Dim isNullable As Boolean = False
        Select Case cid.Id
            Case ColumnId.EColumnId.Id
                ' Id is the only auto-increment column and the sole primary-key column.
                dbType = Sfm800DbStructure.Column.EDbType.DbInteger
                autoIncrement = True
            Case ColumnId.EColumnId.MachineId
                dbType = Sfm800DbStructure.Column.EDbType.DbInteger
            Case ColumnId.EColumnId.MachineName
                dbType = Sfm800DbStructure.Column.EDbType.DbText
                ' Every text column in this table is capped at size 127.
                size = 127
            Case ColumnId.EColumnId.Finish
                dbType = Sfm800DbStructure.Column.EDbType.DbDateTime
            Case ColumnId.EColumnId.Start
                dbType = Sfm800DbStructure.Column.EDbType.DbDateTime
            Case ColumnId.EColumnId.TotalParts
                dbType = Sfm800DbStructure.Column.EDbType.DbInteger
            Case ColumnId.EColumnId.BadParts
                dbType = Sfm800DbStructure.Column.EDbType.DbInteger
            Case ColumnId.EColumnId.HasNcFileReference
                dbType = Sfm800DbStructure.Column.EDbType.DbBit
            Case ColumnId.EColumnId.NcFileId
                dbType = Sfm800DbStructure.Column.EDbType.DbInteger
                ' NcFileId, NcFileName and NcFileVersion accept nulls, while HasNcFileReference
                ' beside them is a non-nullable bit.
                isNullable = True
            Case ColumnId.EColumnId.NcFileName
                dbType = Sfm800DbStructure.Column.EDbType.DbText
                size = 127
                isNullable = True
            Case ColumnId.EColumnId.NcFileVersion
                dbType = Sfm800DbStructure.Column.EDbType.DbInteger
                isNullable = True
            Case ColumnId.EColumnId.TotalCycleTimeInSeconds
                dbType = Sfm800DbStructure.Column.EDbType.DbInteger
            Case ColumnId.EColumnId.NonProductionCycleTimeInSeconds
                dbType = Sfm800DbStructure.Column.EDbType.DbInteger
            Case ColumnId.EColumnId.NominalCycleTimeInSeconds
                dbType = Sfm800DbStructure.Column.EDbType.DbInteger
            Case ColumnId.EColumnId.ActualCycleTimeInSeconds
                dbType = Sfm800DbStructure.Column.EDbType.DbInteger
            Case ColumnId.EColumnId.Performance
                ' Performance is the only single-precision column; the four cycle-time columns are
                ' integers.
                dbType = Sfm800DbStructure.Column.EDbType.DbSingle
            Case ColumnId.EColumnId.NcFileNameVersion
                dbType = Sfm800DbStructure.Column.EDbType.DbText
                size = 127
            Case ColumnId.EColumnId.MachineNameNcFileNameVersion
                dbType = Sfm800DbStructure.Column.EDbType.DbText
                size = 127
            Case ColumnId.EColumnId.NcFileNameVersionMachineName
                dbType = Sfm800DbStructure.Column.EDbType.DbText
                size = 127
            Case ColumnId.EColumnId.JobNumber
                dbType = Sfm800DbStructure.Column.EDbType.DbText
                size = 127
            ' The date and time-of-day parts are each stored as full DateTime columns, alongside
            ' Start and Finish.
            Case ColumnId.EColumnId.StartDate
                dbType = Sfm800DbStructure.Column.EDbType.DbDateTime
            Case ColumnId.EColumnId.StartTimeOfDay
                dbType = Sfm800DbStructure.Column.EDbType.DbDateTime
            Case ColumnId.EColumnId.FinishDate
                dbType = Sfm800DbStructure.Column.EDbType.DbDateTime
            Case ColumnId.EColumnId.FinishTimeOfDay
                dbType = Sfm800DbStructure.Column.EDbType.DbDateTime
            Case ColumnId.EColumnId.IsUserLoggedIn
                dbType = Sfm800DbStructure.Column.EDbType.DbBit
            ' UserLoginId and UserLoginName accept nulls, unlike JobNumber and the bit flags.
            Case ColumnId.EColumnId.UserLoginId
                dbType = Sfm800DbStructure.Column.EDbType.DbInteger
                isNullable = True
            Case ColumnId.EColumnId.UserLoginName
                dbType = Sfm800DbStructure.Column.EDbType.DbText
                size = 127
                isNullable = True
            Case ColumnId.EColumnId.HasJobNumber
                dbType = Sfm800DbStructure.Column.EDbType.DbBit
            ' Reached only by an EColumnId member with no Case above, which makes Create return
            ' Nothing.
            Case Else
                Return False
        End Select
        Return Me.Columns.CreateAndAdd(cid, dbType, size, autoIncrement, isNullable)
    End Function
    ''' <summary>
    ''' Every index covers exactly one column and takes its EIndexId member name, for example
    ''' FinishIndex on Finish.
    ''' </summary>
    Private Function AddIndex(ByVal indexId As EIndexId) As Boolean
        Dim columnNames As New System.Collections.Generic.List(Of String)
        Select Case indexId
            Case EIndexId.FinishIndex
                columnNames.Add(ColumnId.EColumnId.Finish.ToString)
            Case EIndexId.FinishDateIndex
                columnNames.Add(ColumnId.EColumnId.FinishDate.ToString)
            Case EIndexId.FinishTimeOfDayIndex
                columnNames.Add(ColumnId.EColumnId.FinishTimeOfDay.ToString)
            Case EIndexId.StartIndex
                columnNames.Add(ColumnId.EColumnId.Start.ToString)
            Case EIndexId.StartDateIndex
                columnNames.Add(ColumnId.EColumnId.StartDate.ToString)
            Case EIndexId.StartTimeOfDayIndex
                columnNames.Add(ColumnId.EColumnId.StartTimeOfDay.ToString)
            Case EIndexId.MachineNameIndex
                columnNames.Add(ColumnId.EColumnId.MachineName.ToString)
            Case EIndexId.NcFileNameIndex
                columnNames.Add(ColumnId.EColumnId.NcFileName.ToString)
            Case EIndexId.NcFileVersionIndex
                columnNames.Add(ColumnId.EColumnId.NcFileVersion.ToString)
            Case EIndexId.NcFileNameVersionIndex
                columnNames.Add(ColumnId.EColumnId.NcFileNameVersion.ToString)
            Case EIndexId.MachineNameNcFileNameVersionIndex
                columnNames.Add(ColumnId.EColumnId.MachineNameNcFileNameVersion.ToString)
            Case EIndexId.NcFileNameVersionMachineNameIndex
                columnNames.Add(ColumnId.EColumnId.NcFileNameVersionMachineName.ToString)
            Case EIndexId.IsUserLoggedInIndex
                columnNames.Add(ColumnId.EColumnId.IsUserLoggedIn.ToString)
            Case EIndexId.UserLoginIdIndex
                columnNames.Add(ColumnId.EColumnId.UserLoginId.ToString)
            Case EIndexId.UserLoginNameIndex
                columnNames.Add(ColumnId.EColumnId.UserLoginName.ToString)
            Case EIndexId.HasJobNumberIndex
                columnNames.Add(ColumnId.EColumnId.HasJobNumber.ToString)
            Case EIndexId.JobNumberIndex
                columnNames.Add(ColumnId.EColumnId.JobNumber.ToString)
            Case Else
                Return False
        End Select
        Return Me.Indexes.CreateAndAdd(indexId.ToString, columnNames.ToArray)
    End Function
    ''' <summary>
    ''' The primary key is named PK_PerformanceData and covers only Id.
    ''' </summary>
    Private Function AddKey(ByVal keyId As EKeyId) As Boolean
        Dim columnNames As New System.Collections.Generic.List(Of String)
        Select Case keyId
            Case EKeyId.PK_PerformanceData
                columnNames.Add(ColumnId.EColumnId.Id.ToString)
            Case Else
                Return False
        End Select
        Return Me.Keys.CreateAndAddPrimaryKey(keyId.ToString, columnNames.ToArray)
    End Function
End Class
