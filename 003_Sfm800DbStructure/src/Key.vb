' Key describes one primary, unique or foreign key constraint on a Table and renders it as an
' ALTER TABLE ... ADD CONSTRAINT statement. Instances come only from the shared Create functions.
' These check the arguments, then a private constructor fills the properties through private
' setters, so a key cannot change after creation. CreateCommandText builds the statement from
' private derived properties that choose the base and secondary side from TypeId and IsInverted. A
' foreign key's name is never stored from input; the Name getter rebuilds it from the two table
' names on every read.
Imports System.Text

Public Class Key

    ''' <summary>
    ''' The numeric values are fixed explicitly; only KeyTypeName and the Select Case blocks
    ''' interpret them.
    ''' </summary>
    Public Enum EKeyType
        Primary = 0
        Unique = 1
        Foreign = 2
    End Enum

#Region "Private members"
    Private _parent As Table = Nothing
    Private _typeId As EKeyType = EKeyType.Primary
    ''' <summary>
    ''' Holds the caller's name for primary and unique keys; for foreign keys the Name getter
    ''' overwrites it each time it is read.
    ''' </summary>
    Private _name As String = ""
    ''' <summary>
    ''' Starts as an empty array rather than Nothing, so Columns can call ToList even on an instance
    ''' no constructor has filled.
    ''' </summary>
    Private _myColumns() As String = New String() {}
    Private _relatedTable As String = ""
    Private _myRelatedColumns() As String = New String() {}
    Private _isEnumerated As Boolean = False
    Private _enumeratedValue As Integer = 0
    Private _deleteCascade As Boolean = False
    Private _updateCascade As Boolean = False
    Private _isInverted As Boolean = False
#End Region

    ' define a private constructor so that the class instance can only be created from inside this file
    Private Sub New()

    End Sub

    ''' <summary>
    ''' TypeId is assigned before Name because the Name setter reads TypeId to decide whether to
    ''' keep the value.
    ''' </summary>
    Private Sub New(ByVal parent As Table, ByVal typeId As EKeyType, ByVal name As String, ByVal columns() As String)
        Me.Parent = parent
        Me.TypeId = typeId
        Me.Name = name
        Me.MyColumns = columns
    End Sub

    ''' <summary>
    ''' Used only for foreign keys. Name is never assigned here, so _name stays empty until the Name
    ''' getter derives it from Parent.Name and RelatedTable.
    ''' </summary>
    Private Sub New(ByVal parent As Table, _
        ByVal columns() As String, ByVal relatedTable As String, ByVal relatedColumns() As String, _
        ByVal isEnumerated As Boolean, ByVal enumeratedValue As Integer, _
        ByVal deleteCascade As Boolean, ByVal updateCascade As Boolean, ByVal isInverted As Boolean)
        Me.Parent = parent
        Me.TypeId = EKeyType.Foreign
        Me.MyColumns = columns
        Me.RelatedTable = relatedTable
        Me.MyRelatedColumns = relatedColumns
        Me.IsEnumerated = isEnumerated
        Me.EnumeratedValue = enumeratedValue
        Me.DeleteCascade = deleteCascade
        Me.UpdateCascade = updateCascade
        Me.IsInverted = isInverted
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

    Public Property TypeId() As EKeyType
        Get
            Return _typeId
        End Get
        Private Set(ByVal value As EKeyType)
            _typeId = value
        End Set
    End Property

    ''' <summary>
    ''' Both branches give Parent.Name followed by RelatedTable. For example, with parent "Orders"
    ''' and related "Customers", not inverted gives BaseTable "Orders" &amp; SecondaryTable
    ''' "Customers". Inverted gives SecondaryTable "Orders" &amp; BaseTable "Customers". Either way
    ''' the result is "OrdersCustomers".
    ''' </summary>
    Public Property Name() As String
        Get
            Select Case Me.TypeId
                Case EKeyType.Foreign
                    If Me.IsInverted Then
                        ' This is the child table - use the related table name as the start of our key name
                        _name = Me.SecondaryTable & Me.BaseTable
                    Else
                        ' This is the parent table - use our table name as the start of our key name
                        _name = Me.BaseTable & Me.SecondaryTable
                    End If

            End Select
            Return _name
        End Get
        Private Set(ByVal value As String)
            ' Any value passed for a foreign key is discarded, because its name is derived in the
            ' getter instead.
            Select Case Me.TypeId
                Case EKeyType.Primary, EKeyType.Unique
                    _name = value

                Case Else
                    _name = ""

            End Select

        End Set
    End Property

    Public Property MyColumns() As String()
        Get
            Return _myColumns
        End Get
        Private Set(ByVal value As String())
            _myColumns = value
        End Set
    End Property

    ''' <summary>
    ''' ToList copies the array, so each read returns a fresh read-only snapshot, not a live view of
    ''' MyColumns.
    ''' </summary>
    Public ReadOnly Property Columns() As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
        Get
            Return Me.MyColumns.ToList.AsReadOnly
        End Get
    End Property

    Public Property RelatedTable() As String
        Get
            Return _relatedTable
        End Get
        Private Set(ByVal value As String)
            _relatedTable = value
        End Set
    End Property

    Public Property MyRelatedColumns() As String()
        Get
            Return _myRelatedColumns
        End Get
        Private Set(ByVal value As String())
            _myRelatedColumns = value
        End Set
    End Property

    Public ReadOnly Property RelatedColumns() As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
        Get
            Return Me.MyRelatedColumns.ToList.AsReadOnly
        End Get
    End Property

    Public Property IsEnumerated() As Boolean
        Get
            Return _isEnumerated
        End Get
        Private Set(ByVal value As Boolean)
            _isEnumerated = value
        End Set
    End Property

    Public Property EnumeratedValue() As Integer
        Get
            Return _enumeratedValue
        End Get
        Private Set(ByVal value As Integer)
            _enumeratedValue = value
        End Set
    End Property

    Public Property DeleteCascade() As Boolean
        Get
            Return _deleteCascade
        End Get
        Private Set(ByVal value As Boolean)
            _deleteCascade = value
        End Set
    End Property

    Public Property UpdateCascade() As Boolean
        Get
            Return _updateCascade
        End Get
        Private Set(ByVal value As Boolean)
            _updateCascade = value
        End Set
    End Property

    Public Property IsInverted() As Boolean
        Get
            Return _isInverted
        End Get
        Private Set(ByVal value As Boolean)
            _isInverted = value
        End Set
    End Property
#End Region

#Region "Shared functions to create a new instance of this object"
    ''' <summary>
    ''' The name must be non-empty and the column list non-empty, so the generated constraint always
    ''' has a name and a column list.
    ''' </summary>
    Public Shared Function CreatePrimaryKey(ByVal parent As Table, ByVal name As String, ByVal columns() As String) As Key
        If parent Is Nothing Then Throw New ArgumentNullException("parent")
        If name.Length = 0 Then Throw New ArgumentException("invalid length = 0", "name")
        If columns Is Nothing Then Throw New ArgumentNullException("columns")
        If columns.Count = 0 Then Throw New ArgumentException("empty list", "columns")
        Return New Key(parent, EKeyType.Primary, name, columns)
    End Function

    Public Shared Function CreateUniqueKey(ByVal parent As Table, ByVal name As String, ByVal columns() As String) As Key
        If parent Is Nothing Then Throw New ArgumentNullException("parent")
        If name.Length = 0 Then Throw New ArgumentException("invalid length = 0", "name")
        If columns Is Nothing Then Throw New ArgumentNullException("columns")
        If columns.Count = 0 Then Throw New ArgumentException("empty list", "columns")
        Return New Key(parent, EKeyType.Unique, name, columns)
    End Function

    ''' <summary>
    ''' Delegates to CreateForeignEnumerated with isEnumerated False and enumeratedValue 0, so both
    ''' paths share one set of checks.
    ''' </summary>
    Public Shared Function CreateForeignKey(ByVal parent As Table, ByVal columns() As String, ByVal relatedTable As String, ByVal relatedColumns() As String, _
           Optional ByVal deleteCascade As Boolean = False, Optional ByVal updateCascade As Boolean = False, _
                  Optional ByVal isInverted As Boolean = False) As Key
        Return CreateForeignEnumerated(parent, columns, relatedTable, relatedColumns, False, 0, deleteCascade, updateCascade, isInverted)
    End Function

    ''' <summary>
    ''' Both column arrays and the related table name are checked. The cascade flags, isInverted and
    ''' the enumerated settings are accepted as given.
    ''' </summary>
    Public Shared Function CreateForeignEnumerated(ByVal parent As Table, ByVal columns() As String, ByVal relatedTable As String, ByVal relatedColumns() As String, _
           ByVal isEnumerated As Boolean, ByVal enumeratedValue As Integer, _
           Optional ByVal deleteCascade As Boolean = False, Optional ByVal updateCascade As Boolean = False, _
                  Optional ByVal isInverted As Boolean = False) As Key
        If parent Is Nothing Then Throw New ArgumentNullException("parent")
        If columns Is Nothing Then Throw New ArgumentNullException("columns")
        If columns.Count = 0 Then Throw New ArgumentException("empty list", "columns")
        If relatedTable.Length = 0 Then Throw New ArgumentException("zero length", "relatedTable")
        If relatedColumns Is Nothing Then Throw New ArgumentNullException("relatedColumns")
        If relatedColumns.Count = 0 Then Throw New ArgumentException("empty list", "relatedColumns")

        Return New Key(parent, columns, relatedTable, relatedColumns, isEnumerated, enumeratedValue, deleteCascade, updateCascade, isInverted)
    End Function
#End Region

#Region "Public functions"
    ''' <summary>
    ''' Each clause goes on its own line. For example, a non-inverted foreign key from Orders
    ''' (CustomerId) to Customers (Id) becomes ALTER TABLE [Orders], ADD CONSTRAINT
    ''' [OrdersCustomers] FOREIGN KEY, (CustomerId), REFERENCES [Customers], (Id), with brackets
    ''' standing for whatever Common.SQLDelimit produces. Inverted, the same key is placed on
    ''' Customers with (Id) as the key columns, referencing Orders (CustomerId).
    ''' </summary>
    Public Function CreateCommandText() As String
        Dim sbResult As New StringBuilder()
        sbResult.AppendLine("ALTER TABLE " & Common.SQLDelimit(Me.BaseTable))
        sbResult.AppendLine(vbTab & " ADD CONSTRAINT " & Common.SQLDelimit(Me.Name) & " " & Me.KeyTypeName)
        sbResult.AppendLine(vbTab & Me.BaseColumnsList)
        Select Case Me.TypeId
            Case EKeyType.Foreign
                sbResult.AppendLine(vbTab & "REFERENCES " & Common.SQLDelimit(Me.SecondaryTable))
                sbResult.AppendLine(vbTab & Me.SecondaryColumnsList)
                ' The cascade clauses are appended after the referenced column list, without the
                ' leading tab.
                If Me.DeleteCascade Then sbResult.AppendLine("ON DELETE CASCADE")
                If Me.UpdateCascade Then sbResult.AppendLine("ON UPDATE CASCADE")

            Case EKeyType.Primary, EKeyType.Unique
                'Nothing more required

        End Select

        Return sbResult.ToString
    End Function
#End Region

#Region "Implied properties"
    ' table on which the CREATE CONSTRAINT command is applied
    Private ReadOnly Property BaseTable() As String
        Get

            ' Inverted foreign keys put the constraint on the related table rather than on the
            ' owning table. The Case Else branch is reached only by a TypeId outside the three
            ' enum members.
            Select Case Me.TypeId
                Case EKeyType.Foreign
                    If Me.IsInverted Then
                        Return Me.RelatedTable
                    Else
                        Return Me.Parent.Name
                    End If

                Case EKeyType.Primary, EKeyType.Unique
                    Return Me.Parent.Name

                Case Else
                    Throw New ApplicationException("invalid key type " & Me.TypeId.ToString)

            End Select
        End Get
    End Property

    ' other table that is referenced in the CREATE CONSTRAINT command
    Private ReadOnly Property SecondaryTable() As String
        Get

            ' Throws for primary and unique keys. CreateCommandText and the Name getter read this
            ' property only inside their Foreign branches.
            Select Case Me.TypeId
                Case EKeyType.Foreign
                    If Me.IsInverted Then
                        Return Me.Parent.Name
                    Else
                        Return Me.RelatedTable
                    End If

                Case Else
                    Throw New ApplicationException("invalid key type " & Me.TypeId.ToString)

            End Select
        End Get
    End Property

    ''' <summary>
    ''' Supplies the constraint keyword that follows the constraint name in CreateCommandText.
    ''' </summary>
    Private ReadOnly Property KeyTypeName() As String
        Get
            Select Case Me.TypeId
                Case EKeyType.Foreign
                    Return "FOREIGN KEY"

                Case EKeyType.Primary
                    Return "PRIMARY KEY"

                Case EKeyType.Unique
                    Return "UNIQUE"

                Case Else
                    Throw New ApplicationException("invalid key type " & Me.TypeId.ToString)

            End Select
        End Get
    End Property

    ''' <summary>
    ''' Mirrors BaseTable: the columns listed after the constraint keyword always belong to the
    ''' table being altered.
    ''' </summary>
    Private ReadOnly Property BaseColumnsList() As String
        Get
            Select Case Me.TypeId
                Case EKeyType.Foreign
                    If Me.IsInverted Then
                        Return MakeColumnList(Me.RelatedColumns)
                    Else
                        Return MakeColumnList(Me.Columns)
                    End If

                Case EKeyType.Primary, EKeyType.Unique
                    Return MakeColumnList(Me.Columns)

                Case Else
                    Throw New ApplicationException("invalid key type " & Me.TypeId.ToString)

            End Select
        End Get
    End Property

    ''' <summary>
    ''' Mirrors SecondaryTable: the columns after REFERENCES belong to the referenced table, and
    ''' swap places with BaseColumnsList when IsInverted is set.
    ''' </summary>
    Private ReadOnly Property SecondaryColumnsList() As String
        Get
            Select Case Me.TypeId
                Case EKeyType.Foreign
                    If Me.IsInverted Then
                        Return MakeColumnList(Me.Columns)
                    Else
                        Return MakeColumnList(Me.RelatedColumns)
                    End If

                Case Else
                    Throw New ApplicationException("invalid key type " & Me.TypeId.ToString)

            End Select
        End Get
    End Property

    ''' <summary>
    ''' Joins the names with a comma and a space and wraps them in parentheses; for example {"A",
    ''' "B"} gives "(A, B)". Column names are inserted as they are, without Common.SQLDelimit,
    ''' unlike table and constraint names. An empty collection throws rather than producing "()".
    ''' </summary>
    Private Function MakeColumnList(ByVal columns As System.Collections.ObjectModel.ReadOnlyCollection(Of String)) As String
        If columns Is Nothing Then Throw New ArgumentNullException("columns")
        If columns.Count = 0 Then Throw New ArgumentException("columns is empty")

        Dim result As String = ""
        Dim notFirstTime As Boolean = False

        For Each column As String In columns
            If notFirstTime Then
                result &= ", "
            Else
                notFirstTime = True
            End If

            result &= column
        Next

        Return "(" & result & ")"
    End Function
#End Region

End Class
