''' <summary>
''' Describes one column of a table and builds its definition inside CREATE TABLE. Instances
''' come only from the shared Create function.
''' </summary>
Public Class Column

    ''' <summary>
    ''' The SQL type of a column. The table structures spell the same types in different ways:
    ''' _Logical = DbBit, Int = DbInteger, _String = DbText, _Date = DateTime = DbDateTime.
    ''' Other is a starting value only and has no SQL type.
    ''' </summary>
    Public Enum EDbType
        Other = 0
        DbBit = 1
        DbInteger = 2
        DbSingle = 3
        _Double = 4
        DbText = 5
        DbDateTime = 6
        _Logical = DbBit
        Int = DbInteger
        _String = DbText
        _Date = DbDateTime
        DateTime = DbDateTime
    End Enum

    ''' <summary>
    ''' Base of the column ids of a table structure: BaseName is the column name.
    ''' </summary>
    Public MustInherit Class IdBase
        Protected Sub New()

        End Sub

        Public MustOverride ReadOnly Property BaseId() As Integer
        Public MustOverride ReadOnly Property BaseName() As String
    End Class

#Region "Private members"
    Private _parent As Table = Nothing
    Private _columnId As IdBase = Nothing
    Private _dbType As EDbType = EDbType.Other
    Private _size As Integer = 0
    Private _autoIncrement As Boolean = False
    Private _isNullable As Boolean = False
#End Region

    ' define a private constructor so that the class instance can only be created from inside this file
    Private Sub New()

    End Sub

    Private Sub New(ByVal parent As Table, ByVal columnId As IdBase, ByVal dbType As EDbType, ByVal size As Integer, _
                    ByVal autoIncrement As Boolean, ByVal isNullable As Boolean)
        Me.Parent = parent
        Me.ColumnId = columnId
        Me.DbType = dbType
        Me.Size = size
        Me.AutoIncrement = autoIncrement
        Me.IsNullable = isNullable
    End Sub

#Region "Public properties"
    Public Property Parent() As Table
        Get
            Return _parent
        End Get
        Private Set(ByVal value As Table)
            _parent = value
        End Set
    End Property

    Public Property ColumnId() As IdBase
        Get
            Return _columnId
        End Get
        Private Set(ByVal value As IdBase)
            _columnId = value
        End Set
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return Me.ColumnId.BaseName
        End Get
    End Property

    Public Property DbType() As EDbType
        Get
            Return _dbType
        End Get
        Private Set(ByVal value As EDbType)
            _dbType = value
        End Set
    End Property

    ' number of characters of a text column; other types ignore it
    Public Property Size() As Integer
        Get
            Return _size
        End Get
        Private Set(ByVal value As Integer)
            _size = value
        End Set
    End Property

    ' the database generates the value; INSERT commands leave the column out
    Public Property AutoIncrement() As Boolean
        Get
            Return _autoIncrement
        End Get
        Private Set(ByVal value As Boolean)
            _autoIncrement = value
        End Set
    End Property

    Public Property IsNullable() As Boolean
        Get
            Return _isNullable
        End Get
        Private Set(ByVal value As Boolean)
            _isNullable = value
        End Set
    End Property

    ''' <summary>
    ''' The column's definition inside CREATE TABLE, in the parent table's dialect, for example
    ''' "[JobNumber] TEXT(127) NULL" on Jet or "[Id] int IDENTITY(1,1) NOT NULL" on SQL Server.
    ''' </summary>
    Public ReadOnly Property ColumnSQLDescription() As String
        Get
            Dim strResult As String = Common.SQLDelimit(Me.Name) & " " & Me.SQLTypeName
            If Me.IsNullable Then
                strResult &= " NULL"
            Else
                strResult &= " NOT NULL"
            End If
            Return strResult
        End Get
    End Property
#End Region

#Region "Shared functions to create a new instance of this object"
    Public Shared Function Create(ByVal parent As Table, ByVal columnId As IdBase, ByVal dbType As EDbType, ByVal size As Integer, _
                                  ByVal autoIncrement As Boolean, ByVal isNullable As Boolean) As Column
        Return New Column(parent, columnId, dbType, size, autoIncrement, isNullable)
    End Function
#End Region

#Region "Implied properties"
    Private ReadOnly Property SQLTypeName() As String
        Get
            If Common.IsJetProvider(Me.Parent.ProviderId) Then
                Select Case Me.DbType
                    Case EDbType.DbBit
                        Return "BIT"
                    Case EDbType.DbInteger
                        If Me.AutoIncrement Then Return "COUNTER"
                        Return "INTEGER"
                    Case EDbType.DbSingle
                        Return "REAL"
                    Case EDbType._Double
                        Return "DOUBLE"
                    Case EDbType.DbText
                        Return "TEXT(" & Me.Size & ")"
                    Case EDbType.DbDateTime
                        Return "DATETIME"
                End Select
            Else
                Select Case Me.DbType
                    Case EDbType.DbBit
                        Return "bit"
                    Case EDbType.DbInteger
                        If Me.AutoIncrement Then Return "int IDENTITY(1,1)"
                        Return "int"
                    Case EDbType.DbSingle
                        Return "real"
                    Case EDbType._Double
                        Return "float"
                    Case EDbType.DbText
                        Return "nvarchar(" & Me.Size & ")"
                    Case EDbType.DbDateTime
                        Return "datetime"
                End Select
            End If
            Throw New ApplicationException("invalid column type " & Me.DbType.ToString)
        End Get
    End Property
#End Region

End Class
