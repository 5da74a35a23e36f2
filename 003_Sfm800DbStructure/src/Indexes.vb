''' <summary>
''' The indexes of one table, created in list order after the table.
''' </summary>
Public Class Indexes
    Inherits List(Of Index)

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
    ''' The list starts empty.
    ''' </summary>
    Public Shared Function Create(ByVal parent As Table) As Indexes
        Return New Indexes(parent)
    End Function

    ''' <summary>
    ''' Always returns True.
    ''' </summary>
    Public Function CreateAndAdd(ByVal name As String, ByVal columns() As String) As Boolean
        Dim newIndex As Index = Index.Create(Me.Parent, name, columns)
        Me.Add(newIndex)
        Return True
    End Function

End Class
