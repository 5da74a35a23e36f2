''' <summary>
''' Contract for a container collection: lookup by integer id, the id field name, a type test, a
''' table name and singular and plural type names.
''' </summary>
Public Interface IMemberContainers
    Function ContainerById(intId As Integer) As IMemberContainer
    ReadOnly Property ContainerIdField As String
    Function IsMemberContainer(obj As Object) As Boolean

    ReadOnly Property TableName As String
    ReadOnly Property TypeName As String
    ReadOnly Property TypeNamePlural As String
End Interface
