''' <summary>
''' Contract for a container that has an integer id, equality against any object or another
''' container, a type test, and read-only name, type name and key.
''' </summary>
Public Interface IMemberContainer
    ReadOnly Property ContainerId As Integer
    Overloads Function Equals(obj As Object) As Boolean
    Overloads Function Equals(obj As IMemberContainer) As Boolean
    Function IsMemberContainer(obj As Object) As Boolean

    ReadOnly Property ContainerName As String
    ReadOnly Property ContainerTypeName As String
    ReadOnly Property ContainerKey As String
End Interface
