' Describes the database table MachEv2OEEData for the Sfm800DbStructure layer. Create builds a
' table object for a provider, adding one column per ColumnId.EColumnId member and a primary key
' over all of them. Column ids come from a shared, lazily built ColumnIdCollection. AddColumn and
' AddKey choose the type and key membership for each enum member. MakeQueryIdByMachine builds the
' SELECT that lists data record ids for one machine.
Imports System.Collections.ObjectModel

Public Class OEEMachEvTableStructure
    Inherits Sfm800DbStructure.Table

    Private Const TableName As String = "MachEv2OEEData"
    Private Shared _columnIds As ColumnIdCollection = Nothing
    ''' <summary>
    ''' Built on first access and then reused by every table created afterwards.
    ''' </summary>
    Private Shared ReadOnly Property ColumnIds() As ColumnIdCollection
        Get
            If _columnIds Is Nothing Then
                _columnIds = ColumnIdCollection.Create()
            End If
            Return _columnIds
        End Get
    End Property

    Private Sub New(ByVal providerId As Sfm800DbStructure.DbConfiguration.EProvider)
        MyBase.New(providerId)
    End Sub

    ''' <summary>
    ''' Returns Nothing as soon as any column or key cannot be added, so callers get a complete
    ''' table or none; an EColumnId member with no case in AddColumn makes every call fail.
    ''' </summary>
    Public Shared Function Create( _
        ByVal providerId As Sfm800DbStructure.DbConfiguration.EProvider _
        ) As OEEMachEvTableStructure
        Dim t As New OEEMachEvTableStructure(providerId)
        For Each cid As ColumnId In ColumnIds.Items
            If Not t.AddColumn(cid) Then
                Return Nothing
            End If
        Next

        '   Add the primary key
        For Each keyId As EKeyId In [System].Enum.GetValues(GetType(EKeyId))
            If Not t.AddKey(keyId) Then
                Return Nothing
            End If
        Next

        Return t
    End Function

    ''' <summary>
    ''' Example: a machine with Id 7 gives SELECT DataRecordId FROM MachEv2OEEData WHERE MachineId =
    ''' 7, with each name passed through SQLDelimit and the id written as an integer literal.
    ''' </summary>
    Public Function MakeQueryIdByMachine(ByVal mt As MachineTool) As String
        Return "SELECT " + _
            Sfm800DbStructure.Common.SQLDelimit(ColumnId.EColumnId.DataRecordId.ToString()) + _
            " FROM " + _
            Sfm800DbStructure.Common.SQLDelimit(TableName) + _
            " WHERE " + _
            Sfm800DbStructure.Common.SQLDelimit(ColumnId.EColumnId.MachineId.ToString()) + _
            " = " + _
            CStr(mt.Id)
    End Function

    ''' <summary>
    ''' DataRecordId and MachineId become Int, and Start and Finish become DateTime, all with size
    ''' 0, no auto-increment and no nulls; an unknown id returns False.
    ''' </summary>
    Private Function AddColumn(ByVal cid As ColumnId) As Boolean
        If cid Is Nothing Then
            Return False
        End If
        Dim eType As Sfm800DbStructure.Column.EDbType = Sfm800DbStructure.Column.EDbType.Other
        Dim size As Integer = 0
        Dim isAutoIncrement As Boolean = False
        Dim canBeNull As Boolean = False
        Select Case cid.Id
            Case ColumnId.EColumnId.DataRecordId, ColumnId.EColumnId.MachineId
                eType = Sfm800DbStructure.Column.EDbType.Int
            Case ColumnId.EColumnId.Start, ColumnId.EColumnId.Finish
                eType = Sfm800DbStructure.Column.EDbType.DateTime
            Case Else
                Return False
        End Select
        Return Me.Columns.CreateAndAdd( _
            cid, eType, size, isAutoIncrement, canBeNull _
            )
    End Function

    Private Function AddKey(ByVal keyId As EKeyId) As Boolean
        Dim colIds As New List(Of String)
        Select Case keyId
            ' Key names come from EColumnId.ToString, which matches ColumnId.BaseName, so the key
            ' lists exactly the table's columns.
            Case EKeyId.PK_MachEv2OEEData
                'Nothing to add. We use all columns. Just use this structure as the base for all columns.
                For Each cid As ColumnId.EColumnId In [System].Enum.GetValues(GetType(ColumnId.EColumnId))
                    colIds.Add(cid.ToString())
                Next
            Case Else
                Return False
        End Select
        Return Me.Keys.CreateAndAddPrimaryKey(keyId.ToString(), colIds.ToArray())
    End Function

#Region "Name"
    Public Overrides ReadOnly Property Name() As String
        Get
            Return TableName
        End Get
    End Property
#End Region

#Region "Nested types"
    ''' <summary>
    ''' Ties one EColumnId to the base column id type; BaseId is the enum ordinal (DataRecordId 0
    ''' through Finish 3) and BaseName is the member name.
    ''' </summary>
    Public Class ColumnId
        Inherits Sfm800DbStructure.Column.IdBase

        Public Enum EColumnId
            DataRecordId
            MachineId
            Start
            Finish
        End Enum

        Private Sub New()
        End Sub

        Private Sub New(ByVal id As ColumnId.EColumnId)
            Me.Id = id
        End Sub

        Public Shared Function Create(ByVal id As EColumnId) As ColumnId
            ' A value outside the enum, such as an integer 9 cast to EColumnId, yields Nothing
            ' instead of a ColumnId.
            If Not [System].Enum.IsDefined(GetType(ColumnId.EColumnId), id) Then
                Return Nothing
            End If
            Return New ColumnId(id)
        End Function

#Region "Id"
        Private _id As EColumnId = EColumnId.DataRecordId
        Public Property Id() As EColumnId
            Get
                Return _id
            End Get
            Private Set(ByVal value As EColumnId)
                _id = value
            End Set
        End Property
#End Region

#Region "Name"
        Public ReadOnly Property Name() As String
            Get
                Return Me.Id.ToString()
            End Get
        End Property
#End Region

#Region "Overrides"
        Public Overrides ReadOnly Property BaseId() As Integer
            Get
                Return CInt(Id)
            End Get
        End Property

        Public Overrides ReadOnly Property BaseName() As String
            Get
                Return Me.Name()
            End Get
        End Property
#End Region
    End Class

    Protected Class ColumnIdCollection
        Private Sub New()
        End Sub

        Private Sub New( _
            ByVal ids As List(Of ColumnId) _
            )
            _Items.Clear()
            _Items.AddRange(ids)
        End Sub

        ''' <summary>
        ''' Builds one ColumnId per enum member in declaration order; each member passes IsDefined,
        ''' so no Nothing enters the list.
        ''' </summary>
        Public Shared Function Create() As ColumnIdCollection
            Dim ids As New List(Of ColumnId)()
            Dim c As ColumnId
            Dim id As ColumnId.EColumnId
            For Each id In [System].Enum.GetValues(GetType(ColumnId.EColumnId))
                c = ColumnId.Create(id)
                ids.Add(c)
            Next
            Return New ColumnIdCollection(ids)
        End Function

        Private _Items As New List(Of ColumnId)

        ''' <summary>
        ''' Returns a read-only view of the list, so callers cannot add or remove ids.
        ''' </summary>
        Public ReadOnly Property Items() As ReadOnlyCollection(Of ColumnId)
            Get
                Return _Items.AsReadOnly()
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Create walks every member and AddKey rejects any member without a case, so a new key id
    ''' needs a matching case.
    ''' </summary>
    Private Enum EKeyId
        PK_MachEv2OEEData
    End Enum
#End Region

End Class
