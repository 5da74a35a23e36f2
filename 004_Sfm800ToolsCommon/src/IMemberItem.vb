''' <summary>
''' Contract for an item that has an integer id, equality against any object or another item, a type
''' test, and read-only name and type name.
''' </summary>
Public Interface IMemberItem
    ReadOnly Property ItemId As Integer
    Overloads Function Equals(obj As IMemberItem) As Boolean
    Overloads Function Equals(obj As Object) As Boolean
    Function IsMemberItem(obj As Object) As Boolean
    ReadOnly Property ItemName As String
    ReadOnly Property ItemTypeName As String
End Interface
