Namespace MachineEvent
  ''' <summary>
  ''' One value of a session or state list (004's MEvDataValue). A value may own a picklist for
  ''' its extra data, so it is also a membership member.
  ''' </summary>
  Public MustInherit Class ValueBase
    Inherits MdiValue
    Implements PicklistClient

    ''' <summary>
    ''' Stored in the DataTypeId column. The short names are the same values.
    ''' </summary>
    Public Enum ValueDataTypeIdEnum
      TextValue
      IntegerValue
      FloatValue
      Text = TextValue
      [Integer] = IntegerValue
      Int32 = IntegerValue
      Float = FloatValue
      [Double] = FloatValue
    End Enum

    ''' <summary>
    ''' Member names are the value tables' column names, matched to captions without case.
    ''' </summary>
    Public Enum ColumnEnum
      RecordId
      ListRecordId
      ValueNumber
      Description
      RRCLabel
      IsDefault
      HasData
      HasCycleDuration
      DataTypeId
      DataDescription
      IsFixed
    End Enum

    Protected Sub New(recordId As Integer, listRecordId As Integer, sortPosition As Integer, description As String, rrcLabel As String, isDefault As Boolean, hasData As Boolean, dataTypeId As ValueDataTypeIdEnum, dataDescription As String, isFixed As Boolean)
      _recordId = recordId
      _listRecordId = listRecordId
      _sortPosition = sortPosition
      _description = description
      _rrcLabel = rrcLabel
      _isDefault = isDefault
      _hasData = hasData
      _dataTypeId = dataTypeId
      _dataDescription = dataDescription
      _isFixed = isFixed
    End Sub

    Public MustOverride ReadOnly Property ValueTypeId As ValueTypeIdEnum

    Private _recordId As Integer
    Public ReadOnly Property RecordId As Integer
      Get
        Return _recordId
      End Get
    End Property

    Private _listRecordId As Integer
    Public ReadOnly Property ListRecordId As Integer
      Get
        Return _listRecordId
      End Get
    End Property

    Private _sortPosition As Integer
    Public ReadOnly Property SortPosition As Integer
      Get
        Return _sortPosition
      End Get
    End Property

    Private _description As String
    Public ReadOnly Property Description As String
      Get
        Return _description
      End Get
    End Property

    Private _rrcLabel As String
    ''' <summary>
    ''' The label sent for this value in a remote request command.
    ''' </summary>
    Public ReadOnly Property RemoteRequestCommandLabel As String
      Get
        Return _rrcLabel
      End Get
    End Property

    Private _isDefault As Boolean
    Public ReadOnly Property IsDefault As Boolean
      Get
        Return _isDefault
      End Get
    End Property

    Private _hasData As Boolean
    Public ReadOnly Property HasData As Boolean
      Get
        Return _hasData
      End Get
    End Property

    Private _dataTypeId As ValueDataTypeIdEnum
    Public ReadOnly Property DataTypeId As ValueDataTypeIdEnum
      Get
        Return _dataTypeId
      End Get
    End Property

    Private _dataDescription As String
    Public ReadOnly Property DataDescription As String
      Get
        Return _dataDescription
      End Get
    End Property

    Private _isFixed As Boolean
    Public ReadOnly Property IsFixed As Boolean
      Get
        Return _isFixed
      End Get
    End Property

    ''' <summary>
    ''' Session and state values number their records apart, so the key names the value type too;
    ''' State value 5 gives "State:5".
    ''' </summary>
    Public ReadOnly Property Key As String Implements Membership.Member.Key
      Get
        Return String.Format("{0}:{1}", ValueTypeId, RecordId)
      End Get
    End Property

    Public ReadOnly Property Id As Integer Implements Membership.Member.Id
      Get
        Return RecordId
      End Get
    End Property

    Public Function ToMembershipMember() As Membership.Member Implements Membership.Member.ToMembershipMember
      Return Me
    End Function

    Private _dataValuePicklistSelection As PicklistSelection = Nothing
    ''' <summary>
    ''' The picklist linked to this value for its extra data, looked up on first use.
    ''' </summary>
    Public ReadOnly Property DataValuePicklistSelection As PicklistSelection
      Get
        If _dataValuePicklistSelection Is Nothing Then
          Select Case ValueTypeId
            Case ValueTypeIdEnum.Session
              _dataValuePicklistSelection = PicklistSelection.GetPicklist(Me, PicklistClient.ClientTypeEnum.SessionValue)
            Case ValueTypeIdEnum.State
              _dataValuePicklistSelection = PicklistSelection.GetPicklist(Me, PicklistClient.ClientTypeEnum.StateValue)
          End Select
        End If
        Return _dataValuePicklistSelection
      End Get
    End Property

    ''' <summary>
    ''' The display name of the data type of this value, as DataItem.ItemDataTypeIdToString.
    ''' </summary>
    Public Function DataTypeIdToString() As String
      Select Case DataTypeId
        Case ValueDataTypeIdEnum.FloatValue
          Return My.Resources.DataTypeIdNameFloatValue
        Case ValueDataTypeIdEnum.IntegerValue
          Return My.Resources.DataTypeIdNameIntegerValue
        Case ValueDataTypeIdEnum.TextValue
          Return My.Resources.DataTypeIdNameTextValue
        Case Else
          Return String.Format(My.Resources.DataTypeIdNameUnknownValue, DataTypeId)
      End Select
    End Function

    Public Overrides Function ToString() As String
      Return Description
    End Function
  End Class
End Namespace
