' Describes the MachEv2PerformanceData table for the Sfm800DbStructure layer. The shared Create
' builds one column per ColumnId.EColumnId value, then one primary key per EKeyId value, and
' returns Nothing if any step fails. Column types come from the Select Case in AddColumn, and the
' key spans every column listed in the enum. The list of ColumnId objects is built once and shared
' by every structure this class creates.
Imports Sfm800DbStructure

Public Class PerformanceMachEvTableStructure
    Inherits Table

    Private Const TableName = "MachEv2PerformanceData"
    Public ReadOnly Overrides Property Name() As String
        Get
            Return TableName
        End Get
    End Property

    Private Enum EKeyId
        PK_MachEv2PerformanceData
    End Enum

    ''' <summary>
    ''' Wraps one EColumnId value: its enum name is the column name and its numeric value is BaseId.
    ''' </summary>
    Public Class ColumnId
        Inherits Column.IdBase

        Public Enum EColumnId
            DataRecordId
            MachineId
            Start
            Finish
        End Enum

        ' Members
        Private _Id As EColumnId = EColumnId.DataRecordId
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
        ''' Returns Nothing for a value outside EColumnId, such as an integer 9 cast to the enum.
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
            ' Builds one ColumnId per enum value in ascending value order, so the table's column
            ' order follows the enum.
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
            ' Built on first access and reused by every later Create.
            If _columnIds Is Nothing Then _columnIds = ColumnIdCollection.Create()
            Return _columnIds
        End Get
    End Property

    ' Constructors
    Private Sub New(ByVal providerId As DbConfiguration.EProvider)
        MyBase.New(providerId)
    End Sub
    ''' <summary>
    ''' Columns are added before the key because the key refers to them by name. The first False
    ''' aborts and returns Nothing instead of a partial structure.
    ''' </summary>
    Public Shared Function Create(ByVal providerId As DbConfiguration.EProvider) As PerformanceMachEvTableStructure
        Dim newStructure As New PerformanceMachEvTableStructure(providerId)
        For Each cid In ColumnIds.Items
            If newStructure.AddColumn(cid) = False Then Return Nothing
        Next
        For Each keyId As EKeyId In [Enum].GetValues(GetType(EKeyId))
            If newStructure.AddKey(keyId) = False Then Return Nothing
        Next
        Return newStructure
    End Function

    ' Procedures
    Private Function AddColumn(ByVal cid As ColumnId) As Boolean
        If cid Is Nothing Then Return False
        ' Defaults are size 0, no auto-increment and not nullable; each column here changes only
        ' its type.
        Dim dbType = Column.EDbType.DbBit
        Dim size As Integer = 0
        Dim autoIncrement As Boolean = False
        Dim isNullable As Boolean = False
        Select Case cid.Id
            Case ColumnId.EColumnId.DataRecordId
                dbType = Column.EDbType.DbInteger
            Case ColumnId.EColumnId.MachineId
                dbType = Column.EDbType.DbInteger
            Case ColumnId.EColumnId.Finish
                dbType = Column.EDbType.DbDateTime
            Case ColumnId.EColumnId.Start
                dbType = Column.EDbType.DbDateTime
            ' Reached only by an EColumnId member with no Case above, which makes Create return
            ' Nothing, so a new enum member needs its own branch.
            Case Else
                Return False
        End Select
        Return Me.Columns.CreateAndAdd(cid, dbType, size, autoIncrement, isNullable)
    End Function
    Private Function AddKey(ByVal keyId As EKeyId) As Boolean
        Dim columnNames As New System.Collections.Generic.List(Of String)
        Select Case keyId
            Case EKeyId.PK_MachEv2PerformanceData
                ' The key takes every EColumnId name, so DataRecordId, MachineId, Start and Finish
                ' together form one composite primary key, and any column added to the enum joins
                ' it.
                For Each ceid As ColumnId.EColumnId In [Enum].GetValues(GetType(ColumnId.EColumnId))
                    columnNames.Add(ceid.ToString)
                Next
            Case Else
                Return False
        End Select
        Return Me.Keys.CreateAndAddPrimaryKey(keyId.ToString, columnNames.ToArray)
    End Function
End Class
