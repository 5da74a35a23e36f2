Namespace Membership
  ''' <summary>
  ''' One side of a link record: a data item or a value that containers hold (004's IMemberItem).
  ''' </summary>
  Public Interface Member
    ReadOnly Property Id As Integer
    ReadOnly Property Key As String
    Function ToMembershipMember() As Member
  End Interface

  ''' <summary>
  ''' The set a member comes from, described by its table and id columns (004's IMemberItems).
  ''' </summary>
  Public Interface Members
    ReadOnly Property TableName As String
    ReadOnly Property IdFieldName As String
    ReadOnly Property MemberIdFieldName As String
    Function IsValidMember(member As Object) As Boolean
    Sub Refresh()
  End Interface

  ''' <summary>
  ''' A list or picklist that holds members (004's IMemberContainer).
  ''' </summary>
  Public Interface Container
  End Interface

  ''' <summary>
  ''' The set a container comes from; MemberContainers builds its query from these names and
  ''' turns each row back into a container (004's IMemberContainers).
  ''' </summary>
  Public Interface Containers
    ReadOnly Property TableName As String
    ReadOnly Property IdFieldName As String
    ReadOnly Property ContainerIdFieldName As String
    Function IsValidContainer(container As Object) As Boolean
    Function LoadFromDataRow(dr As DataRow, dcs As DataColumnCollection) As Container
  End Interface
End Namespace
