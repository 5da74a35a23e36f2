Namespace MachineEvent
  ''' <summary>
  ''' Anything a picklist can be linked to. The client type picks the linking table.
  ''' </summary>
  Public Interface PicklistClient
    Inherits Membership.Member

    Enum ClientTypeEnum
      DataItemIdentifier
      DataItemItemData
      DataItemJobNumber
      SessionValue
      StateValue
    End Enum
  End Interface
End Namespace
