''' <summary>
''' The keys of one table. The CreateAndAdd functions always build keys for this list's Parent,
''' but the inherited Add also accepts keys built for another table.
''' </summary>
Public Class Keys
    Inherits List(Of Key)

    Private _parent As Table = Nothing

    Private Sub New()

    End Sub

    Private Sub New(ByVal parent As Table)
        Me.Parent = parent
    End Sub

    Public Property Parent() As Table
        Get
            Return _parent
        End Get
        Private Set(ByVal value As Table)
            _parent = value
        End Set
    End Property

    ''' <summary>
    ''' parent must not be Nothing. The list starts empty.
    ''' </summary>
    Public Shared Function Create(ByVal parent As Table) As Keys
        If parent Is Nothing Then Throw New ArgumentNullException("parent")

        Return New Keys(parent)
    End Function

    ''' <summary>
    ''' Always returns True. Invalid arguments throw from the Key factory before anything is
    ''' added. Duplicate keys are not checked.
    ''' </summary>
    Public Function CreateAndAddPrimaryKey(ByVal name As String, ByVal columns() As String) As Boolean
        Dim newKey As Key = Key.CreatePrimaryKey(Me.Parent, name, columns)
        ' Table.BuildKeys runs the keys in list order, so a key that another constraint relies
        ' on has to be added before it.
        Me.Add(newKey)
        Return True
    End Function

    Public Function CreateAndAddUniqueKey(ByVal name As String, ByVal columns() As String) As Boolean
        Dim newKey As Key = Key.CreateUniqueKey(Me.Parent, name, columns)
        Me.Add(newKey)
        Return True
    End Function

    ''' <summary>
    ''' Create and add a new foreign key to the list.
    ''' </summary>
    ''' <param name="columns">name of fields in the local table (or parent table, if inverted)</param>
    ''' <param name="relatedTable">name of the related table</param>
    ''' <param name="relatedColumns">name(s) of fields in the related table (or child table, if inverted)</param>
    ''' <param name="deleteCascade">true if deleting a parent record should also delete child records (not applicable for inverted relationships)</param>
    ''' <param name="updateCascade">true if changing the value of the unique identifier on the parent tableshould also update all child records (not applicable for inverted relationships)</param>
    ''' <param name="isInverted">if this key is combining a primary key on another table with a unique index on this table, set this value to true</param>
    ''' <remarks>These implementations force the use of enumerated keys (normal approach for child relationships)</remarks>
    Public Function CreateAndAddForeignKey(ByVal columns() As String, ByVal relatedTable As String, ByVal relatedColumns() As String, _
           Optional ByVal deleteCascade As Boolean = False, Optional ByVal updateCascade As Boolean = False, _
                  Optional ByVal isInverted As Boolean = False) As Boolean
        ' The key is stored with IsEnumerated False and EnumeratedValue 0.
        Dim newKey As Key = Key.CreateForeignKey(Me.Parent, columns, relatedTable, relatedColumns, deleteCascade, updateCascade, isInverted)
        Me.Add(newKey)
        Return True
    End Function

    ''' <summary>
    ''' Create and add a new foreign key to the list - specify whether is is enumerated or not and (if so) the value.
    ''' </summary>
    ''' <param name="columns">name of fields in the local table (or parent table, if inverted)</param>
    ''' <param name="relatedTable">name of the related table</param>
    ''' <param name="relatedColumns">name(s) of fields in the related table (or child table, if inverted)</param>
    ''' <param name="isEnumerated">true if the key belongs to an enumerated table (a table with a field containing numeric keys and a matching text field used for lookup lists)</param>
    ''' <param name="enumeratedValue">numeric value for the key field, if the table is enumerated</param>
    ''' <param name="deleteCascade">true if deleting a parent record should also delete child records (not applicable for inverted relationships)</param>
    ''' <param name="updateCascade">true if changing the value of the unique identifier on the parent table should also update all child records (not applicable for inverted relationships)</param>
    ''' <param name="isInverted">if this key is combining a primary key on another table with a unique index on this table, set this value to true</param>
    ''' <remarks>These implementations include the ability to create enumerated keys (lookup lists that are childrelationships)</remarks>
    Public Function CreateAndAddForeignEnumerated(ByVal columns() As String, ByVal relatedTable As String, ByVal relatedColumns() As String, _
           ByVal isEnumerated As Boolean, ByVal enumeratedValue As Integer, _
           Optional ByVal deleteCascade As Boolean = False, Optional ByVal updateCascade As Boolean = False, _
                  Optional ByVal isInverted As Boolean = False) As Boolean
        ' The cascade flags are passed on for inverted keys too and appear in the SQL when
        ' set.
        Dim newKey As Key = Key.CreateForeignEnumerated(Me.Parent, columns, relatedTable, relatedColumns, isEnumerated, enumeratedValue, deleteCascade, updateCascade, isInverted)
        Me.Add(newKey)
        Return True
    End Function

End Class
