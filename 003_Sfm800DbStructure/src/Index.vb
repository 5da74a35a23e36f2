''' <summary>
''' Describes one (non-unique) index of a table and builds the CREATE INDEX statement. Instances
''' come only from the shared Create function.
''' </summary>
Public Class Index

#Region "Private members"
    Private _parent As Table = Nothing
    Private _name As String = ""
    Private _myColumns() As String = New String() {}
#End Region

    ' define a private constructor so that the class instance can only be created from inside this file
    Private Sub New()

    End Sub

    Private Sub New(ByVal parent As Table, ByVal name As String, ByVal columns() As String)
        Me.Parent = parent
        Me.Name = name
        Me.MyColumns = columns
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

    Public Property Name() As String
        Get
            Return _name
        End Get
        Private Set(ByVal value As String)
            _name = value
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
#End Region

#Region "Shared functions to create a new instance of this object"
    Public Shared Function Create(ByVal parent As Table, ByVal name As String, ByVal columns() As String) As Index
        Return New Index(parent, name, columns)
    End Function
#End Region

#Region "Public functions"
    ''' <summary>
    ''' Index "MachineIdRoleIdIndex" on OEEData over MachineId and RoleId gives
    ''' "CREATE INDEX [MachineIdRoleIdIndex] ON [OEEData] (MachineId, RoleId)". Column names go
    ''' in as given, as in Key.
    ''' </summary>
    Public Function CreateCommandText() As String
        Return "CREATE INDEX " & Common.SQLDelimit(Me.Name) & " ON " & Common.SQLDelimit(Me.Parent.Name) & _
            " (" & String.Join(", ", Me.MyColumns) & ")"
    End Function
#End Region

End Class
