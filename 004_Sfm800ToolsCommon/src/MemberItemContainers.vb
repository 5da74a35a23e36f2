''' <summary>
''' The containers (session or state lists) that one member item belongs to. It is empty until
''' Refresh reads the linking table.
''' </summary>
Public Class MemberItemContainers
    Inherits List(Of IMemberContainer)

    Private Sub New(ByVal parent As Membership, ByVal member As IMemberItem)
        Me.Parent = parent
        Me.ActiveMember = member
    End Sub

    ''' <summary>
    ''' Returns Nothing for a missing membership or member.
    ''' </summary>
    Public Shared Function Create(ByVal parent As Membership, ByVal member As IMemberItem) As MemberItemContainers
        If parent Is Nothing OrElse member Is Nothing Then
            Return Nothing
        End If
        Return New MemberItemContainers(parent, member)
    End Function

    Private _parent As Membership = Nothing
    Public Property Parent As Membership
        Get
            Return _parent
        End Get
        Private Set(value As Membership)
            _parent = value
        End Set
    End Property

    Private _activeMember As IMemberItem = Nothing
    Public Property ActiveMember As IMemberItem
        Get
            Return _activeMember
        End Get
        Private Set(value As IMemberItem)
            _activeMember = value
        End Set
    End Property

    ''' <summary>
    ''' Reads the container ids linked to the member and adds the matching containers in the order
    ''' read. Ids the container collection does not know are skipped.
    ''' </summary>
    Public Sub Refresh()
        Clear()
        Using oDbConnection As New OleDb.OleDbConnection(Sfm800DbStructure.Common.DbConfig.ConnectionString())
            Using oDbCommand As New OleDb.OleDbCommand(SelectCommandText, oDbConnection)
                oDbCommand.Parameters.Add(MakeSelectParameter())
                oDbConnection.Open()
                Using oDataReader As OleDb.OleDbDataReader = oDbCommand.ExecuteReader()
                    Do While oDataReader.Read()
                        If oDataReader.IsDBNull(0) Then Continue Do
                        Dim oContainer As IMemberContainer = Parent.Containers.ContainerById(Convert.ToInt32(oDataReader.GetValue(0)))
                        If oContainer IsNot Nothing Then
                            Add(oContainer)
                        End If
                    Loop
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' SELECT of the container id column of the linking table for one member id, which goes in as
    ''' the one parameter.
    ''' </summary>
    Friend ReadOnly Property SelectCommandText As String
        Get
            Return "SELECT " & Sfm800DbStructure.Common.SQLDelimit(Parent.Containers.ContainerIdField) & _
                " FROM " & Sfm800DbStructure.Common.SQLDelimit(Parent.TableName) & _
                " WHERE " & Sfm800DbStructure.Common.SQLDelimit(Parent.Items.ItemIdField) & " = ?"
        End Get
    End Property

    ''' <summary>
    ''' The member's id, as the parameter of SelectCommandText.
    ''' </summary>
    Friend Function MakeSelectParameter() As OleDb.OleDbParameter
        Dim oParameter As New OleDb.OleDbParameter(Parent.Items.ItemIdField, OleDb.OleDbType.Integer)
        oParameter.Value = ActiveMember.ItemId
        Return oParameter
    End Function

End Class
