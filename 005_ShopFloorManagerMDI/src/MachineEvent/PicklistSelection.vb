' Finds the picklist attached to a PicklistClient for a given client type, using the membership
' tables. GetPicklist checks its inputs and builds the selection. SelectedPicklist is resolved on
' first read: the client type is mapped to a membership type, the client's member containers are
' refreshed, and the first container is taken as a Picklist. The IsInitialized flag makes that
' lookup run once, even when it finds nothing.
Namespace MachineEvent
Public Class PicklistSelection
    Private _Client As PicklistClient = Nothing
    Public Property Client As PicklistClient
        Get
            Return _Client
        End Get
        Private Set(value As PicklistClient)
            _Client = value
        End Set
    End Property
    Private _clientType As PicklistClient.ClientTypeEnum = PicklistClient.ClientTypeEnum.DataItemIdentifier
    Public Property ClientType As PicklistClient.ClientTypeEnum
        Get
            Return _clientType
        End Get
        Private Set(value As PicklistClient.ClientTypeEnum)
            _clientType = value
        End Set
    End Property
    Private Sub New()
        MyBase.New()
    End Sub
    Private Sub New(thisClient As PicklistClient, clientType As PicklistClient.ClientTypeEnum)
        MyBase.New()
        Me.Client = thisClient
        Me.ClientType = clientType
    End Sub
    ''' <summary>
    ''' Returns Nothing for a null client or for a client type value the enum does not define, such
    ''' as CType(99, PicklistClient.ClientTypeEnum).
    ''' </summary>
    Public Shared Function GetPicklist(thisClient As PicklistClient, clientType As PicklistClient.ClientTypeEnum) As PicklistSelection
        If thisClient Is Nothing Then Return Nothing
        If Not [Enum].IsDefined(GetType(PicklistClient.ClientTypeEnum), clientType) Then Return Nothing

        Return New PicklistSelection(thisClient, clientType)
    End Function
    Private _selectedPicklist As Picklist = Nothing
    Public Property SelectedPicklist As Picklist
        Get
            ' The setter sets IsInitialized even when it stores Nothing, so a failed lookup is
            ' remembered and later reads return Nothing without querying again.
            If _selectedPicklist Is Nothing AndAlso Not IsInitialized Then InitializeSelectedPicklist()

            Return _selectedPicklist
        End Get
        Private Set(value As Picklist)
            _selectedPicklist = value
            IsInitialized = True
        End Set
    End Property
    Private _isInitialized As Boolean
    Private Property IsInitialized As Boolean
        Get
            Return _isInitialized
        End Get
        Set(value As Boolean)
            _isInitialized = value
        End Set
    End Property
    Private Sub InitializeSelectedPicklist()
        ' Assigning through the setter marks initialization before any early exit, so a missing
        ' membership or container list is not retried.
        SelectedPicklist = Nothing
        Dim thisMembership As Membership.Membership = Membership.Membership.Create(ClientTypeToMembershipType)
        If thisMembership Is Nothing Then Exit Sub

        Dim memberContainers As Membership.MemberContainers = thisMembership.MemberContainers(Client.ToMembershipMember)
        If memberContainers Is Nothing Then Exit Sub

        memberContainers.Refresh()
        ' Only the first container is considered. If it is not a Picklist, TryCast gives Nothing
        ' and the selection stays empty.
        For Each container As Membership.Container In memberContainers
            SelectedPicklist = TryCast(container, Picklist)
            Exit For
        Next
    End Sub
    Private Function ClientTypeToMembershipType() As Membership.Membership.TypeIdEnum
        Return ClientTypeToMembershipType(ClientType)

    End Function
    ''' <summary>
    ''' Maps each listed client type to the membership type of the same name; any other value maps
    ''' to Unknown.
    ''' </summary>
    Public Shared Function ClientTypeToMembershipType(clientType As PicklistClient.ClientTypeEnum) As Membership.Membership.TypeIdEnum
        Select Case clientType
            Case PicklistClient.ClientTypeEnum.DataItemIdentifier
                Return Membership.Membership.TypeIdEnum.DataItemIdentifier
            Case PicklistClient.ClientTypeEnum.DataItemItemData
                Return Membership.Membership.TypeIdEnum.DataItemItemData
            Case PicklistClient.ClientTypeEnum.DataItemJobNumber
                Return Membership.Membership.TypeIdEnum.DataItemJobNumber
            Case PicklistClient.ClientTypeEnum.SessionValue
                Return Membership.Membership.TypeIdEnum.SessionValue
            Case PicklistClient.ClientTypeEnum.StateValue
                Return Membership.Membership.TypeIdEnum.StateValue
            Case Else
                Return Membership.Membership.TypeIdEnum.Unknown
        End Select

    End Function
End Class
End Namespace
