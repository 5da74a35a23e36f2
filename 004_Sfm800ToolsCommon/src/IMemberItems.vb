''' <summary>
''' Contract for an item collection: two id field names, lookup by id, a type test, table and type
''' names, and a Refresh call.
''' </summary>
Public Interface IMemberItems
    ReadOnly Property IdField As String
    Function ItemById(intId As Integer) As IMemberItem
    ReadOnly Property ItemIdField As String
    Function IsMemberItem(obj As Object) As Boolean
    ReadOnly Property TableName As String
    ReadOnly Property TypeName As String
    ReadOnly Property TypeNamePlural As String
    Sub Refresh()
End Interface
