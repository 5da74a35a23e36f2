''' <summary>
''' Links the data items to the session lists or the state lists through a linking table. Indexed
''' by a data item, it gives the containers that item belongs to; MEvDataItems takes the first one
''' as the item's value list.
''' </summary>
Public Class Membership

    Public Enum EMembershipType
        MEvSessionListsToDataItems
        MEvStateListsToDataItems
    End Enum

    Private Sub New(ByVal containers As IMemberContainers, ByVal items As IMemberItems, ByVal id As Integer)
        Me.Containers = containers
        Me.Items = items
        Me.Id = id
    End Sub

    ''' <summary>
    ''' The containers and items are the handler's own collections. The id selects the linking
    ''' table: 0 gives the plain table, for example "ME2SessionListME2DataItem". A type without a
    ''' case returns Nothing.
    ''' </summary>
    Public Shared Function Create(ByVal membershipType As EMembershipType, ByVal id As Integer) As Membership
        Dim handler As MEvHandler = MyData.MachineEventHandler
        Select Case membershipType
            Case EMembershipType.MEvSessionListsToDataItems
                Return New Membership(handler.SessionLists, handler.DataItems, id)
            Case EMembershipType.MEvStateListsToDataItems
                Return New Membership(handler.StateLists, handler.DataItems, id)
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' A new, empty view on every read; Refresh loads it.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal member As IMemberItem) As MemberItemContainers
        Get
            Return MemberItemContainers.Create(Me, member)
        End Get
    End Property

    ''' <summary>
    ''' Container table name, then item table name, then the id unless it is 0.
    ''' </summary>
    Public ReadOnly Property TableName As String
        Get
            Dim strSuffix As String = ""
            If Me.Id <> 0 Then strSuffix = Me.Id.ToString
            Return Me.Containers.TableName & Me.Items.TableName & strSuffix
        End Get
    End Property

    Private _containers As IMemberContainers = Nothing
    Public Property Containers As IMemberContainers
        Get
            Return _containers
        End Get
        Private Set(value As IMemberContainers)
            _containers = value
        End Set
    End Property

    Private _items As IMemberItems = Nothing
    Public Property Items As IMemberItems
        Get
            Return _items
        End Get
        Private Set(value As IMemberItems)
            _items = value
        End Set
    End Property

    Private _id As Integer = 0
    Public Property Id As Integer
        Get
            Return _id
        End Get
        Private Set(value As Integer)
            _id = value
        End Set
    End Property

End Class
