' Holds the definition of one machine-event data item. The full constructor sets it once, and
' every property setter is private, so its configuration cannot change after construction. Derived
' views are built lazily and cached on the instance: validity, the identifier handler taken from
' the global data, the session and state value lists found through membership containers, and
' picklists for identifier, item data and job number. The value-list and picklist accessors pass
' the item itself to the membership or picklist code, which is why it also implements the member
' and picklist-client interfaces. Cycle-time limits and precision are fixed policy, the same for
' every item.
Imports ShopFloorManagerMDI.Membership
Imports Sfm800ToolsCommon
Imports Sfm800DbRules

Namespace MachineEvent
''' <summary>
''' Identity is the database record id. Equals compares only RecordId, and Id, Key and BaseRecordId
''' all return it, so two instances built from the same row compare equal.
''' </summary>
Public Class DataItem
    Implements Membership.Member, PicklistClient, Sfm800ToolsCommon.IMEvDataItem ' _ BR=02

#Region "Constructors"
    ''' <summary>
    ''' Parameterless construction is private, so callers outside the class must supply every field
    ''' through the full constructor.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Copies each argument through its private setter with no checks, because validation happens
    ''' later and lazily in IsValid. String arguments should be non-null because IsValid reads
    ''' DataItemName and ItemDataDescription without null tests.
    ''' </summary>
    Public Sub New(ByVal recordId As Integer, _
                   ByVal dataItemName As String, _
                   ByVal dataItemNumber As Integer, _
                   ByVal dataItemLabel As String, _
                   ByVal valueTypeId As MdiValue.ValueTypeIdEnum, _
                   ByVal requiresIdentifier As Boolean, _
                   ByVal identifierName As String, _
                   ByVal identifierObjectTypeId As IdentifierObjectInterface.TypeIdEnum, _
                   ByVal dataItemTypeId As DataItemTypeIdEnum, _
                   ByVal isModifiable As Boolean, _
                   ByVal isRemovable As Boolean, _
                   ByVal identifierObjectModeId As IdentifierObjectInterface.ModeIdEnum, _
                   ByVal hasItemData As Boolean, _
                   ByVal itemDataTypeId As ItemDataTypeIdEnum, _
                   ByVal itemDataDescription As String, _
                   ByVal utilizationRoleId As UtilizationRoleIdEnum, _
                   ByVal requiresJobNumber As Boolean, _
                   ByVal jobNumberDefault As String, _
                   ByVal requiresCycleTime As Boolean, _
                   ByVal cycleTimeSecondsDefault As Integer, _
                   ByVal cycleTimeMinutesTemplatePrefix As String)
        Me.RecordId = recordId
        Me.DataItemName = dataItemName
        Me.DataItemNumber = dataItemNumber
        Me.DataItemLabel = dataItemLabel
        Me.ValueTypeId = valueTypeId
        Me.RequiresIdentifier = requiresIdentifier
        Me.IdentifierName = identifierName
        Me.IdentifierObjectTypeId = identifierObjectTypeId
        Me.DataItemTypeId = dataItemTypeId
        Me.IsModifiable = isModifiable
        Me.IsRemovable = isRemovable
        Me.IdentifierObjectModeId = identifierObjectModeId
        Me.HasItemData = hasItemData
        Me.ItemDataTypeId = itemDataTypeId
        Me.ItemDataDescription = itemDataDescription
        Me.UtilizationRoleId = utilizationRoleId
        Me.RequiresJobNumber = requiresJobNumber
        Me.JobNumberDefault = jobNumberDefault
        Me.RequiresCycleTime = requiresCycleTime
        Me.CycleTimeSecondsDefault = cycleTimeSecondsDefault
        Me.CycleTimeMinutesTemplatePrefix = cycleTimeMinutesTemplatePrefix
    End Sub
#End Region ' Constructors

#Region "CycleTime Policy"
    ''' <summary>
    ''' Smallest cycle time a picker may accept, which is one unit of the requested precision. Day
    ''' gives 24 hours, Hour gives 1 hour and Minute gives 1 minute. Second, or any other unit,
    ''' falls back to 1 second. Called with CycleTimePrecision it yields 1 minute.
    ''' </summary>
    Public Function CycleTimeMin(ByVal precision As Sfm800DbRules.PickTimeSpanForm.PickerRules.ETimeUnits) _
    As System.TimeSpan
        Select Case precision
            Case PickTimeSpanForm.PickerRules.ETimeUnits.Day
                Return TimeSpan.FromDays(1)

            Case PickTimeSpanForm.PickerRules.ETimeUnits.Hour
                Return TimeSpan.FromHours(1)

            Case PickTimeSpanForm.PickerRules.ETimeUnits.Minute
                Return TimeSpan.FromMinutes(1)

            Case Else
                Return TimeSpan.FromSeconds(1)
        End Select
    End Function

    ''' <summary>
    ''' No upper bound beyond the largest TimeSpan the framework can represent.
    ''' </summary>
    Public Function CycleTimeMax() As System.TimeSpan
        Return TimeSpan.MaxValue
    End Function

    ''' <summary>
    ''' Every data item picks cycle times at minute precision. Passing this value to CycleTimeMin
    ''' gives the matching lower bound of one minute.
    ''' </summary>
    Public Function CycleTimePrecision() As PickTimeSpanForm.PickerRules.ETimeUnits
        Return PickTimeSpanForm.PickerRules.ETimeUnits.Minute
    End Function
#End Region ' CycleTime Policy

#Region "Properties"
    ''' <summary>
    ''' 3600 seconds, one hour. Referencing SecondsPerHour before its declaration compiles because
    ''' constants are resolved at compile time.
    ''' </summary>
    Public Const DefaultCycleTimeSecondsDefault As Integer = SecondsPerHour
    Private Const SecondsPerHour As Integer = 3600  ' For Documentation only
    Public Const DefaultRequiresCycleTime As Boolean = False
    ''' <summary>
    ''' Kept when the table has no JobNumberDefault column or the value is null.
    ''' </summary>
    Public Const DefaultJobNumberDefault As String = "NO JOB NUMBER"
    Public Const DefaultCycleTimeMinutesTemplatePrefix As String = "CYCLETIME="

    Public Enum DataItemTypeIdEnum
        Singleton = 0 ' Only one allowed
        Collection = 1 ' Either none, or many any number
    End Enum

    ''' <summary>
    ''' TextValue, IntegerValue and FloatValue are 0, 1 and 2. Every other member is an alias with
    ''' one of those values, so Text, [Integer], Int32, Float and [Double] compare equal to their
    ''' base members, and a Select Case on the base names covers them too.
    ''' </summary>
    Public Enum ItemDataTypeIdEnum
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
    ''' Information through Quality take the values 0 to 5 in order. A number read from the table
    ''' that is not 0 to 5 or 10 still casts into this enum and lands in the Case Else branches
    ''' below.
    ''' </summary>
    Public Enum UtilizationRoleIdEnum
        Information
        Production
        InterruptProduction
        PlannedDowntime
        NotScheduledForWork
        Quality
        ' Not one of the roles part 004 numbers (MEvConstants.EMEvUtilizationRoleId, up to 9).
        Gauge = 10
    End Enum

    ''' <summary>
    ''' These initializers match the defaults DataItems.Refresh uses for missing columns, but the
    ''' public constructor overwrites every one of them.
    ''' </summary>
    Private _recordId As Integer = 0
    Private _dataItemName As String = ""
    Private _dataItemNumber As Integer = 0
    Private _dataItemLabel As String = ""
    Private _valueTypeId As MdiValue.ValueTypeIdEnum = MdiValue.ValueTypeIdEnum.Generic
    Private _requiresIdentifier As Boolean = False
    Private _identifierName As String = ""
    Private _identifierObjectTypeId As IdentifierObjectInterface.TypeIdEnum = _
     IdentifierObjectInterface.TypeIdEnum.None
    Private _dataItemTypeId As DataItemTypeIdEnum = DataItemTypeIdEnum.Singleton
    Private _isModifiable As Boolean = False
    Private _isRemovable As Boolean = False
    Private _identifierObjectModeId As IdentifierObjectInterface.ModeIdEnum = _
     IdentifierObjectInterface.ModeIdEnum.Id
    Private _hasItemData As Boolean = False
    Private _itemDataTypeId As ItemDataTypeIdEnum = ItemDataTypeIdEnum.TextValue
    Private _itemDataDescription As String = ""
    Private _utilizationRoleId As UtilizationRoleIdEnum = UtilizationRoleIdEnum.Information
    Private _requiresCycleTime As Boolean = False
    Private _jobNumberDefault As String = DefaultJobNumberDefault
    Private _requiresJobNumber As Boolean ' _BR=02
    Private _cycleTimeSecondsDefault As Integer = DefaultCycleTimeSecondsDefault
    Private _cycleTimeMinutesTemplatePrefix As String = DefaultCycleTimeMinutesTemplatePrefix

    ''' <summary>
    ''' Zero means no database record, and IsValid rejects it.
    ''' </summary>
    Property RecordId As Integer
        Get
            Return _recordId
        End Get
        Private Set(ByVal value As Integer)
            _recordId = value
        End Set
    End Property

    ' Semantic ID within MachineEvent table
    Property DataItemName As String
        Get
            Return _dataItemName
        End Get
        Private Set(ByVal value As String)
            _dataItemName = value
        End Set
    End Property

    ' Semantic ID within MachineEvent table
    Property DataItemNumber As Integer
        Get
            Return _dataItemNumber
        End Get
        Private Set(ByVal value As Integer)
            _dataItemNumber = value
        End Set
    End Property

    ' Semantic ID within MachineEvent table
    Property DataItemLabel As String
        Get
            Return _dataItemLabel
        End Get
        Private Set(ByVal value As String)
            _dataItemLabel = value
        End Set
    End Property

    ' Generates ValueList elements
    Property ValueTypeId As MdiValue.ValueTypeIdEnum
        Get
            Return _valueTypeId
        End Get
        Private Set(ByVal value As MdiValue.ValueTypeIdEnum)
            _valueTypeId = value
        End Set
    End Property

    ' Always requires identifier (identifer object - ie NcFile) identifier value to be specified.
    Property RequiresIdentifier As Boolean
        Get
            Return _requiresIdentifier
        End Get
        Private Set(ByVal value As Boolean)
            _requiresIdentifier = value
        End Set
    End Property

    ' Semantic name for identifier
    Property IdentifierName As String
        Get
            Return _identifierName
        End Get
        Private Set(ByVal value As String)
            _identifierName = value
        End Set
    End Property

    ' Identifier object to use (Eg - NcFile table)
    Property IdentifierObjectTypeId As IdentifierObjectInterface.TypeIdEnum
        Get
            Return _identifierObjectTypeId
        End Get
        Private Set(ByVal value As IdentifierObjectInterface.TypeIdEnum)
            _identifierObjectTypeId = value
        End Set
    End Property

    ' Specify whether to allow a maximum of one instance of this Data Item,
    ' or to allow many instanaces to be paired with eachother in the UI.
    Property DataItemTypeId As DataItemTypeIdEnum
        Get
            Return _dataItemTypeId
        End Get
        Private Set(ByVal value As DataItemTypeIdEnum)
            _dataItemTypeId = value
        End Set
    End Property

    ' Specify whether or not the Data Item can be modified
    Property IsModifiable As Boolean
        Get
            Return _isModifiable
        End Get
        Private Set(ByVal value As Boolean)
            _isModifiable = value
        End Set
    End Property

    ' Specify whether or not the Data Item can be removed
    Property IsRemovable As Boolean
        Get
            Return _isRemovable
        End Get
        Private Set(ByVal value As Boolean)
            _isRemovable = value
        End Set
    End Property

    ' Specify whether the Identifier Object determine its enumerated value from its Name or ID.
    Property IdentifierObjectModeId As IdentifierObjectInterface.ModeIdEnum
        Get
            Return _identifierObjectModeId
        End Get
        Private Set(ByVal value As IdentifierObjectInterface.ModeIdEnum)
            _identifierObjectModeId = value
        End Set
    End Property

    ' Generates data for an item of the ItemData Table
    Property HasItemData As Boolean
        Get
            Return _hasItemData
        End Get
        Private Set(ByVal value As Boolean)
            _hasItemData = value
        End Set
    End Property

    ' Specify the type of ItemData for this Data Item
    Property ItemDataTypeId As ItemDataTypeIdEnum
        Get
            Return _itemDataTypeId
        End Get
        Private Set(ByVal value As ItemDataTypeIdEnum)
            _itemDataTypeId = value
        End Set
    End Property

    ' The display name of the ItemData type of this Data Item
    Public Function ItemDataTypeIdToString() As String
        ' Display names come from resource strings, so aliases such as Double share the FloatValue
        ' name. A number outside 0 to 2, for example 7 read from the table, reaches Case Else and
        ' is formatted into the unknown-value resource text as 7.
        Select Case Me.ItemDataTypeId
            Case ItemDataTypeIdEnum.FloatValue
                Return My.Resources.DataTypeIdNameFloatValue
            Case ItemDataTypeIdEnum.IntegerValue
                Return My.Resources.DataTypeIdNameIntegerValue
            Case ItemDataTypeIdEnum.TextValue
                Return My.Resources.DataTypeIdNameTextValue
            Case Else
                Return String.Format _
                (My.Resources.DataTypeIdNameUnknownValue, _
                 Me.ItemDataTypeId)
        End Select
    End Function

    ' The ItemData content describing this Data Item
    Property ItemDataDescription As String
        Get
            Return _itemDataDescription
        End Get
        Private Set(ByVal value As String)
            _itemDataDescription = value
        End Set
    End Property

    ' Specify the default UtilizationRole of this DataItem
    Property UtilizationRoleId As UtilizationRoleIdEnum
        Get
            Return _utilizationRoleId
        End Get
        Private Set(ByVal value As UtilizationRoleIdEnum)
            _utilizationRoleId = value
        End Set
    End Property

    Property RequiresCycleTime As Boolean
        Get
            Return _requiresCycleTime
        End Get
        Private Set(ByVal value As Boolean)
            _requiresCycleTime = value
        End Set
    End Property

    ''' <summary>
    ''' Holds NO JOB NUMBER unless the table supplies a value.
    ''' </summary>
    Property JobNumberDefault As String
        Get
            Return _jobNumberDefault
        End Get
        Private Set(ByVal value As String)
            _jobNumberDefault = value
        End Set
    End Property

    Property RequiresJobNumber As Boolean
        Get
            Return _requiresJobNumber
        End Get
        Private Set(value As Boolean)
            _requiresJobNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Measured in seconds, despite the minutes-based template prefix below, and 3600 unless the
    ''' table supplies a value.
    ''' </summary>
    Property CycleTimeSecondsDefault As Integer
        Get
            Return _cycleTimeSecondsDefault
        End Get
        Private Set(ByVal value As Integer)
            _cycleTimeSecondsDefault = value
        End Set
    End Property

    Property CycleTimeMinutesTemplatePrefix As String
        Get
            Return _cycleTimeMinutesTemplatePrefix
        End Get
        Private Set(ByVal value As String)
            _cycleTimeMinutesTemplatePrefix = value
        End Set
    End Property

    ''' <summary>
    ''' Only Session-type items get a role description; every other value type gets an empty string.
    ''' </summary>
    Public ReadOnly Property UtilizationRoleDescription As String
        Get
            ' We describe some categories 
            Select Case Me.ValueTypeId

                Case MdiValue.ValueTypeIdEnum.Session
                    Select Case Me.UtilizationRoleId

                        ' These three cases return nothing here and fall out of the inner Select
                        ' to the role's enum name, so Production gives "Production".
                        Case UtilizationRoleIdEnum.Information, _
                             UtilizationRoleIdEnum.Production, _
                             UtilizationRoleIdEnum.Quality
                            ' Described by the role name

                        Case UtilizationRoleIdEnum.InterruptProduction
                            Return "Interrupt Production"

                        Case UtilizationRoleIdEnum.PlannedDowntime
                            Return "Planned Break"

                        Case UtilizationRoleIdEnum.NotScheduledForWork
                            Return "Not Scheduled"

                        ' Gauge, and any role number the enum does not define, lands here.
                        Case Else
                            ' Not Applicable
                            Return ""
                    End Select
                    ' Reached only from the three role-named cases, since every other inner branch
                    ' returns.
                    Return Me.UtilizationRoleId.ToString()

                Case Else ' Not Applicable
                    Return ""

            End Select
        End Get
    End Property

#End Region ' Properties

    ''' <summary>
    ''' The text form of a data item is its name.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Me.DataItemName
    End Function

    ''' <summary>
    ''' Matches by RecordId only, so Contains and IndexOf on a DataItems list find an equal item
    ''' even when it came from an earlier Refresh. Any argument that is not a DataItem, Nothing
    ''' included, is never equal.
    ''' </summary>
    Public Overloads Overrides Function Equals(obj As Object) As Boolean
        Dim objAsDataItem As DataItem = TryCast(obj, DataItem)

        If objAsDataItem Is Nothing Then
            Return False
        End If

        Return objAsDataItem.RecordId = Me.RecordId
    End Function

    ' Handled the identifer (indentifier object) for this Data Item
    Private _identifierHandler As IdentifierHandlerInterface = Nothing

    ' Return a handler for a particular identifier object type.
    Private Function CreateIdentifierHandler(ByVal enmTypeId As IdentifierObjectInterface.TypeIdEnum) _
    As IdentifierHandlerInterface
        ' Users and NcFiles map to collections held by GlobalData.MyData; every other type yields
        ' Nothing.
        Select Case enmTypeId

            Case IdentifierObjectInterface.TypeIdEnum.Users
                Return GlobalData.MyData.Users

            Case IdentifierObjectInterface.TypeIdEnum.NcFiles
                Return GlobalData.MyData.NcFiles

            Case Else
                Return Nothing
        End Select
    End Function

    ' Return the Identifier Handler for this DataItem
    Public ReadOnly Property IdentifierHandler As IdentifierHandlerInterface
        Get
            ' None returns Nothing without touching the cache. Other types create the handler on
            ' first read and reuse it afterwards. When CreateIdentifierHandler returns Nothing the
            ' cache stays empty, so creation is retried on every read.
            Select Case Me.IdentifierObjectTypeId

                Case IdentifierObjectInterface.TypeIdEnum.None
                    Return Nothing

                Case Else
                    If _identifierHandler Is Nothing Then
                        _identifierHandler = CreateIdentifierHandler(Me.IdentifierObjectTypeId)
                    End If
                    Return _identifierHandler
            End Select
        End Get
    End Property

    ' Indicate whether or not this DataItem is defined, validly for use in an MDI display //
    Private _isValid As Boolean = False : Private Validated As Boolean = False
    ''' <summary>
    ''' Evaluated once per instance and then frozen. This stays correct because every input field is
    ''' set only by the constructor. The rules are a nonzero RecordId, a nonempty DataItemName, and
    ''' a nonempty ItemDataDescription when HasItemData is set. For example, RecordId 5, name
    ''' Spindle, HasItemData True and an empty description give False.
    ''' </summary>
    Public ReadOnly Property IsValid As Boolean
        Get
            If Not Me.Validated Then
                Me.Validated = True ' short circuit recursion

                ' Determine whether we have sufficient configuration information to use this data item
                ' The rules here should be aligned with the data entry applications.
                Me._isValid = Me.RecordId <> 0
                If Me._isValid Then
                    Me._isValid = Me.DataItemName.Length > 0
                End If

                If Me._isValid Then
                    If Me.HasItemData Then
                        Me._isValid = Me.ItemDataDescription.Length > 0
                    End If
                End If
            End If
            Return Me._isValid
        End Get
    End Property

#Region "DataItem Picklist Value Accessors"
    ' The point of these functions is encapsulation,
    ' in particular not recreating the SessionList and StateList 
    Public ReadOnly Property SessionList() As SessionList
        Get
            ' Finds the first value-list container this item belongs to under the session-list
            ' membership. A Nothing result, or a container that is not a SessionList, is not
            ' cached, so the lookup repeats on the next read.
            If _sessionList Is Nothing Then
                Me._sessionList = TryCast(GetValueList _
                (Membership.Membership.Create(Membership.Membership.TypeIdEnum.SessionListDataItem)), SessionList)
            End If
            Return Me._sessionList
        End Get
    End Property

    Public ReadOnly Property StateList() As StateList
        Get
            ' Same pattern as SessionList, using the state-list membership and a StateList cast.
            If _stateList Is Nothing Then
                Me._stateList = TryCast(GetValueList _
                (Membership.Membership.Create(Membership.Membership.TypeIdEnum.StateListDataItem)), StateList)
            End If
            Return Me._stateList
        End Get
    End Property

    ' Store list of "Values" associated with this "DescriptorValueType" so we dont read the database repeatedly
    Private _sessionList As SessionList = Nothing
    Private _stateList As StateList = Nothing

    ''' <summary>
    ''' Each picklist is built on first use from this item and a client type, then held for the
    ''' lifetime of the instance.
    ''' </summary>
    Private _picklistSelectionIdentifer As PicklistSelection = Nothing
    Private _picklistSelectionItemData As PicklistSelection = Nothing
    Private _picklistSelectionJobNumber As PicklistSelection = Nothing

    Public ReadOnly Property PicklistSelectionIdentifer As PicklistSelection
        Get
            ' NcFiles and Users, the two types CreateIdentifierHandler maps to a handler, get no
            ' picklist. Every other type, None included, gets a DataItemIdentifier picklist.
            Select Case IdentifierObjectTypeId
                Case IdentifierObjectInterface.TypeIdEnum.NcFiles, _
                     IdentifierObjectInterface.TypeIdEnum.Users
                    Return Nothing

                Case Else
                    ' Craete PickList on first use only
                    If _picklistSelectionIdentifer Is Nothing Then
                        _picklistSelectionIdentifer = PicklistSelection.GetPicklist _
                        (Me, PicklistClient.ClientTypeEnum.DataItemIdentifier)
                    End If
                    Return _picklistSelectionIdentifer
            End Select
        End Get
    End Property

    Public ReadOnly Property PicklistSelectionItemData() As PicklistSelection
        Get
            ' With no item data there is no picklist, and nothing is cached, so a later read still
            ' returns Nothing.
            If Me.HasItemData Then
                ' Create PickList on first use only
                If Me._picklistSelectionItemData Is Nothing Then
                    Me._picklistSelectionItemData = PicklistSelection.GetPicklist _
                    (Me, PicklistClient.ClientTypeEnum.DataItemItemData)
                End If
                Return Me._picklistSelectionItemData
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property PicklistSelectionJobNumber() As PicklistSelection
        Get
            ' Gated on RequiresJobNumber in the same way as the item-data picklist.
            If Me.RequiresJobNumber Then
                ' Create PickList on first use only
                If _picklistSelectionJobNumber Is Nothing Then
                    _picklistSelectionJobNumber = PicklistSelection.GetPicklist _
                    (Me, PicklistClient.ClientTypeEnum.DataItemJobNumber)
                End If
                Return _picklistSelectionJobNumber
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Resolves this item's containers under the given membership, refreshes them and returns the
    ''' first one as a ValueList. It returns Nothing for a null membership, no containers, an empty
    ''' set after refresh, or a first container of another type. Only index 0 is used, so an item
    ''' held by several lists of one kind sees only the first.
    ''' </summary>
    Private Function GetValueList(ByVal listMembership As Membership.Membership) As ValueList
        Dim containers As MemberContainers

        If listMembership Is Nothing Then
            Return Nothing
        End If

        containers = listMembership.MemberContainers(Me)

        If containers Is Nothing Then
            Return Nothing
        End If
        ' Count is read only after Refresh, so an empty result reflects the refreshed state.
        containers.Refresh()
        If containers.Count = 0 Then
            Return Nothing
        End If
        Return TryCast(containers(0), ValueList)
    End Function
#End Region ' DataItem Picklist Value Accessor

#Region "Member interface //" ' _ BR=02
    ' Provide common interface for all ME and MDV data types
#Region "IMember interface" '

    Public ReadOnly Property Id() As Integer Implements Membership.Member.Id
        Get
            Return Me.RecordId
        End Get
    End Property

    ''' <summary>
    ''' RecordId 42 gives the key K:42.
    ''' </summary>
    Public ReadOnly Property Key As String Implements Membership.Member.Key
        Get
            Return String.Format("K:{0}", Me.Id)
        End Get
    End Property

    ''' <summary>
    ''' The data item serves as its own membership member.
    ''' </summary>
    Public Function ToMembershipMember() As Membership.Member Implements Membership.Member.ToMembershipMember
        Return Me
    End Function

    ''' <summary>
    ''' These Base members expose the record id, name and number to the shared tools library through
    ''' IMEvDataItem.
    ''' </summary>
    Public ReadOnly Property BaseRecordId As Integer Implements IMEvDataItem.BaseRecordId
        Get
            Return Me.RecordId
        End Get
    End Property
    Public ReadOnly Property BaseDataItemName As String Implements IMEvDataItem.BaseDataItemName
        Get
            Return Me.DataItemName
        End Get
    End Property
    Public ReadOnly Property BaseDataItemNumber As Integer Implements IMEvDataItem.BaseDataItemNumber
        Get
            Return Me.DataItemNumber
        End Get
    End Property
#End Region ' IMember interface

#End Region ' Member interface // _BR=02
End Class
End Namespace
