''' <summary>
''' The columns of one table, in the order of CREATE TABLE.
''' </summary>
Public Class Columns
    Inherits List(Of Column)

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
    Public Shared Function Create(ByVal parent As Table) As Columns
        Return New Columns(parent)
    End Function

    ''' <summary>
    ''' Always returns True.
    ''' </summary>
    Public Function CreateAndAdd(ByVal columnId As Column.IdBase, ByVal dbType As Column.EDbType, ByVal size As Integer, _
                                 ByVal autoIncrement As Boolean, ByVal isNullable As Boolean) As Boolean
        Dim newColumn As Column = Column.Create(Me.Parent, columnId, dbType, size, autoIncrement, isNullable)
        Me.Add(newColumn)
        Return True
    End Function

End Class
