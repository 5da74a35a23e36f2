' Maps a membership kind to a pair of global collections, containers and members, plus a subtype,
' and hands out lookup lists in both directions. Create picks the pair from GlobalData.MyData by
' type id and returns Nothing for Unknown or when a collection is unset. The default indexer gives
' the members of one container and refreshes that list on every access. MemberContainers gives the
' containers of one member and does not refresh. Each direction caches only the last object it
' returned and replaces it when a different container or member is requested. The subtype is
' passed on to MemberContainers, where SubtypeTablenameExtension uses it to complete the link
' table name.
Imports Sfm800DbRules
Imports Sfm800DbStructure

Namespace Membership
  Public Class Membership
    Public Enum TypeIdEnum
      Unknown
      SessionListDataItem
      StateListDataItem
      DataItemIdentifier
      DataItemItemData
      DataItemJobNumber
      SessionValue
      StateValue
    End Enum
    Public Enum SubtypeIdEnum
      None
      Identifier
      ItemData
      JobNumber
    End Enum

    Private Sub New()
    End Sub
    Private Sub New(containers As Containers, members As Members, typeId As TypeIdEnum, subtypeId As SubtypeIdEnum)
      Me.Containers = containers
      Me.Members = members
      Me.TypeId = typeId
      Me.SubtypeId = subtypeId
    End Sub
    Public Shared Function Create(ByVal typeId As TypeIdEnum) As Membership
      Dim containers As Containers = Nothing
      Dim members As Members = Nothing
      Dim subtypeId As SubtypeIdEnum = SubtypeIdEnum.None

      Select Case typeId
        ' The three DataItem picklist kinds share Picklists and DataItems and differ only in
        ' subtype, so each one reaches its own link table. SessionValue and StateValue keep
        ' subtype None.
        Case TypeIdEnum.SessionListDataItem
          containers = GlobalData.MyData.SessionLists
          members = GlobalData.MyData.DataItems
        Case TypeIdEnum.StateListDataItem
          containers = GlobalData.MyData.StateLists
          members = GlobalData.MyData.DataItems
        Case TypeIdEnum.DataItemIdentifier
          containers = GlobalData.MyData.Picklists
          members = GlobalData.MyData.DataItems
          subtypeId = SubtypeIdEnum.Identifier
        Case TypeIdEnum.DataItemItemData
          containers = GlobalData.MyData.Picklists
          members = GlobalData.MyData.DataItems
          subtypeId = SubtypeIdEnum.ItemData
        Case TypeIdEnum.DataItemJobNumber
          containers = GlobalData.MyData.Picklists
          members = GlobalData.MyData.DataItems
          subtypeId = SubtypeIdEnum.JobNumber
        Case TypeIdEnum.SessionValue
          containers = GlobalData.MyData.Picklists
          members = GlobalData.MyData.SessionValues
        Case TypeIdEnum.StateValue
          containers = GlobalData.MyData.Picklists
          members = GlobalData.MyData.StateValues
      End Select
      ' Unknown matches no Case and leaves both variables Nothing, so it ends here, as does any
      ' kind whose global collection is not loaded.
      If containers Is Nothing OrElse members Is Nothing Then
        Return Nothing
      End If
      Return New Membership(containers, members, typeId, subtypeId)
    End Function
    ''' <summary>
    ''' Worked example: None gives "", and JobNumber gives "JobNumber". Case Else is reached only
    ''' for a value outside the enum, and 7 gives "STN7" because ToString on an undefined value
    ''' returns its number.
    ''' </summary>
    Public Shared Function SubtypeTablenameExtension(ByVal subtypeId As SubtypeIdEnum) As String '*used in completing the tablename for a container member table
      Select Case subtypeId
        Case SubtypeIdEnum.None
          Return ""
        Case SubtypeIdEnum.Identifier, SubtypeIdEnum.ItemData, SubtypeIdEnum.JobNumber
          Return subtypeId.ToString
        Case Else
          Return "STN" & subtypeId.ToString
      End Select
    End Function
    ''' <summary>
    ''' The cached object is reused only when its ActiveContainer equals the requested container. It
    ''' is refreshed anyway, so each read queries the database again. A container that fails
    ''' IsValidContainer clears the cache and returns Nothing.
    ''' </summary>
    Default Public ReadOnly Property ContainerMembers(container As Container) As ContainerMembers
      Get
        If _containerMembers IsNot Nothing Then
          If _containerMembers.ActiveContainer.Equals(container) Then
            _containerMembers.Refresh()
            Return _containerMembers
          Else
            _containerMembers = Nothing
          End If
        End If

        If Me.Containers.IsValidContainer(container) Then
          _containerMembers = Global.ShopFloorManagerMDI.Membership.ContainerMembers.Create(Me.Containers, Me.Members, container)
          _containerMembers.Refresh()
        Else
          _containerMembers = Nothing
        End If
        Return _containerMembers
      End Get
    End Property
    ''' <summary>
    ''' Holds the last ContainerMembers returned by the indexer, for the reuse check above.
    ''' </summary>
    Private _containerMembers As ContainerMembers = Nothing

    ''' <summary>
    ''' Unlike the indexer, this property never calls Refresh, either on a cache hit or on a new
    ''' object. The caller must refresh before the list has contents.
    ''' </summary>
    Public ReadOnly Property MemberContainers(member As Member) As MemberContainers
      Get
        If _memberContainers IsNot Nothing Then
          If _memberContainers.ActiveMember.Equals(member) Then
            Return _memberContainers
          Else
            _memberContainers = Nothing
          End If
        End If

        ' The member is validated here and checked again inside MemberContainers.Create.
        If Me.Members.IsValidMember(member) Then
          _memberContainers = Global.ShopFloorManagerMDI.Membership.MemberContainers.Create(Me.Containers, Me.Members, member, SubtypeId)
        Else
          _memberContainers = Nothing
        End If
        Return _memberContainers
      End Get
    End Property
    ''' <summary>
    ''' Holds the last MemberContainers returned, compared with the requested member through
    ''' ActiveMember.Equals.
    ''' </summary>
    Private _memberContainers As MemberContainers = Nothing

    Private _containers As Containers = Nothing
    Public Property Containers() As Containers
      Get
        Return _containers
      End Get
      Private Set(value As Containers)
        _containers = value
      End Set
    End Property

    Private _members As Members = Nothing
    Public Property Members() As Members
      Get
        Return _members
      End Get
      Private Set(value As Members)
        _members = value
      End Set
    End Property

    Public Property TypeId() As TypeIdEnum '* What this instance of membershipData is for
      Get
        Return _typeId
      End Get
      Private Set(value As TypeIdEnum)
        _typeId = value
      End Set
    End Property
    Private _typeId As TypeIdEnum = TypeIdEnum.Unknown

    Public Property SubtypeId() As SubtypeIdEnum '* What this instance of membershipData is for
      Get
        Return _subtypeId
      End Get
      Private Set(value As SubtypeIdEnum)
        _subtypeId = value
      End Set
    End Property
    Private _subtypeId As SubtypeIdEnum

  End Class

End Namespace
