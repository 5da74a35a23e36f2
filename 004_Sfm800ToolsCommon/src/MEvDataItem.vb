' Represents one machine-event data item as a keyed record whose identity is Properties.RecordId,
' with all descriptive settings held in a separate MEvDataItemProperties object. Outside code must
' build instances through the Create factories because the constructor is private. The factories
' fill the properties and keep them consistent: identifier and item-data fields are dropped when
' their flags are off, and the value type falls back to Generic when the supplied list does not
' fit. Equality, ItemId, KeyedItemId and BaseRecordId all read RecordId. UpdateHasDataPoints is
' fed data points one at a time and accumulates presence flags.
Option Explicit On
Option Strict On
Option Infer Off

Public Class MEvDataItem
    Inherits KeyedItem
    Implements IMemberItem
    Implements IMEvDataItem

#Region " Construction And Initialization "

    Private m_Properties As MEvDataItemProperties = Nothing
    Private m_Arguments As MEvArguments = Nothing

    ''' <summary>
    ''' Private so instances come only from the Create factories, which set RecordId before handing
    ''' the object out.
    ''' </summary>
    Private Sub New()
      MyBase.New()
    End Sub

    ''' <summary>
    ''' Minimal factory that sets only RecordId and leaves every other property at its default. On
    ''' any exception it shows a message box and returns Nothing, so callers must check for Nothing.
    ''' </summary>
    Friend Shared Function Create(ByVal intRecordId As Integer) As MEvDataItem
      Dim oDataItem As MEvDataItem = New MEvDataItem()
      Try
        oDataItem.Properties.RecordId = intRecordId

        Return oDataItem

      Catch Exp As Exception
        MsgBox("Unable to create data item" & ControlChars.NewLine & Exp.ToString(), MsgBoxStyle.OkOnly, Nothing)
        Return Nothing
      End Try
    End Function
    ''' <summary>
    ''' Full factory. Several arguments are applied only when a controlling flag or type allows it,
    ''' so the resulting properties can differ from what was passed in. Like the short overload, it
    ''' returns Nothing after showing a message box if anything throws.
    ''' </summary>
    Friend Shared Function Create(intRecordId As Integer,
                                  intDataItemNumber As Integer,
                                  strDataItemName As String,
                                  strLabel As String,
                                  blnRequiresIdentifier As Boolean,
                                  strIdentifierName As String,
                                  enmIdentifierObjectTypeId As MEvConstants.EMEvIdentifierObjectTypeId,
                                  enmIdentifierObjectModeId As MEvConstants.EMEvIdentifierObjectModeId,
                                  enmDataItemTypeId As MEvConstants.EMEvDataItemTypeId,
                                  blnOkToModify As Boolean,
                                  blnOkToRemove As Boolean,
                                  enmValueTypeId As MEvConstants.EMEvValueTypeId,
                                  ByRef oValueList As MEvValueList,
                                  blnHasItemData As Boolean,
                                  enmItemDataTypeId As MEvConstants.EMEvItemDataTypeId,
                                  strItemDataDescription As String,
                                  enmUtilizationRoleId As MEvConstants.EMEvUtilizationRoleId,
                                  blnRequiresJobNumber As Boolean,
                                  blnRequiresCycleTime As Boolean) As MEvDataItem
      Dim oDataItem As MEvDataItem = New MEvDataItem()
      Try
        ' Properties is created lazily on first access, so writing through it on a fresh instance
        ' is enough to allocate it.
        With oDataItem.Properties
          .RecordId = intRecordId
          .DataItemNumber = intDataItemNumber
          .DataItemName = strDataItemName
          .Label = strLabel
          .RequiresIdentifier = blnRequiresIdentifier
          ' The identifier name, object type, object mode and DataItemTypeId are stored only when
          ' an identifier is required; otherwise they keep their defaults whatever was passed.
          If .RequiresIdentifier = True Then
            .IdentifierName = strIdentifierName
            .IdentifierObjectTypeId = enmIdentifierObjectTypeId
            .IdentifierObjectModeId = enmIdentifierObjectModeId
            .DataItemTypeId = enmDataItemTypeId
          End If
          .OkToRemove = blnOkToRemove
          .OkToModify = blnOkToModify
          ' Assigned before the checks below because the setter normalises it: any value other
          ' than SessionList or StateList becomes Generic, which then matches neither Case.
          .ValueTypeId = enmValueTypeId
          If oValueList Is Nothing = True Then
            .ValueTypeId = MEvConstants.EMEvValueTypeId.Generic   ' Force ValueList with defaults
          Else
            ' ValueList is stored only when its runtime type matches the value type, for example
            ' an MEvSessionList with SessionList. A mismatched list is discarded and the type is
            ' downgraded to Generic.
            Select Case .ValueTypeId
              Case MEvConstants.EMEvValueTypeId.SessionList
                If TypeOf oValueList Is MEvSessionList = True Then
                  .ValueList = oValueList
                  ' The utilization role is recorded only on the SessionList path; the other paths
                  ' leave UtilizationRoleId at its default.
                  .UtilizationRoleId = enmUtilizationRoleId
                Else
                  .ValueTypeId = MEvConstants.EMEvValueTypeId.Generic
                End If
              Case MEvConstants.EMEvValueTypeId.StateList
                If TypeOf oValueList Is MEvStateList = True Then
                  .ValueList = oValueList
                Else
                  .ValueTypeId = MEvConstants.EMEvValueTypeId.Generic
                End If
            End Select
          End If
          ' Item data type and description are kept only when HasItemData is True.
          ' ItemDataTypeId's setter maps undefined values to Text, and the description setter
          ' trims whitespace.
          .HasItemData = blnHasItemData
          If .HasItemData = True Then
            .ItemDataTypeId = enmItemDataTypeId
            .ItemDataDescription = strItemDataDescription
          End If
          ' Job number and cycle time flags are copied without any condition.
          .RequiresJobNumber = blnRequiresJobNumber
          .RequiresCycleTime = blnRequiresCycleTime
        End With
        Return oDataItem

      Catch Exp As Exception
        MsgBox("Unable to create data item" & ControlChars.NewLine & Exp.ToString(), MsgBoxStyle.OkOnly, Nothing)
        Return Nothing
      End Try
    End Function
#End Region

    ''' <summary>
    ''' Lazily created on first access, so this never returns Nothing and every caller shares the
    ''' same instance.
    ''' </summary>
    Public ReadOnly Property Properties As MEvDataItemProperties
      Get
        If m_Properties Is Nothing Then
          m_Properties = New MEvDataItemProperties()
        End If
        Return m_Properties
      End Get
    End Property
    ''' <summary>
    ''' Lazily created like Properties; nothing else in this class reads or fills it.
    ''' </summary>
    Public ReadOnly Property Arguments As MEvArguments
      Get
        If m_Arguments Is Nothing Then
          m_Arguments = New MEvArguments()
        End If
        Return m_Arguments
      End Get
    End Property
    ''' <summary>
    ''' Two data items are equal when their RecordIds match; all other properties are ignored.
    ''' </summary>
    Public Overloads Function Equals(obj As MEvDataItem) As Boolean
      If obj Is Nothing Then
        Return False
      End If
      Return (Me.Properties.RecordId = obj.Properties.RecordId)
    End Function
    ''' <summary>
    ''' Delegates to the typed overload only when IsMemberItem confirms an exact type match. A
    ''' Nothing argument or any other type gives False.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean Implements IMemberItem.Equals
      If Me.IsMemberItem(obj) = True Then
        Return Me.Equals(TryCast(obj, MEvDataItem))

      Else
        Return False

      End If
    End Function
    Public Overloads Function Equals(obj As IMemberItem) As Boolean Implements IMemberItem.Equals
      If Me.IsMemberItem(obj) = True Then
        Return Me.Equals(TryCast(obj, MEvDataItem))

      Else
        Return False

      End If
    End Function
    Public Function IsMemberItem(obj As Object) As Boolean Implements IMemberItem.IsMemberItem
      If obj Is Nothing Then
        Return False
      End If
      ' Requires the exact runtime type, so an instance of a derived class never counts as a
      ' member item of this class or equals it.
      Return obj.GetType().Equals(Me.GetType())
    End Function
    Public ReadOnly Property ItemId As Integer Implements IMemberItem.ItemId
      Get
        Return Me.Properties.RecordId
      End Get
    End Property
    Public ReadOnly Property ItemName As String Implements IMemberItem.ItemName
      Get
        Return Me.Properties.DataItemName
      End Get
    End Property
    Public ReadOnly Property ItemTypeName As String Implements IMemberItem.ItemTypeName
      Get
        Return "Machine Event Data Item"
      End Get
    End Property
    Public Overrides ReadOnly Property KeyedItemId As Integer
      Get
        Return Me.Properties.RecordId
      End Get
    End Property
    Public Overrides ReadOnly Property KeyedItemType As KeyedItem.EKeyedItemType
      Get
        Return EKeyedItemType.MEvDataItem
      End Get
    End Property

#Region " DataPoints "

    ''' <summary>
    ''' A Nothing argument changes nothing. Each non-null point sets HasDataPointsAny and exactly
    ''' one of the exception or normal flags, according to dp.IsException.
    ''' </summary>
    Public Sub UpdateHasDataPoints(dp As MEvDataPoint)
      If dp Is Nothing = False Then
        Me.HasDataPointsAny = True
        If dp.IsException = True Then
          Me.HasDataPointsException = True
        Else
          Me.HasDataPointsNormal = True
        End If
      End If
    End Sub

    ''' <summary>
    ''' These flags only ever move from False to True: their setters are private, and
    ''' UpdateHasDataPoints is the only caller and assigns only True.
    ''' </summary>
    Private m_blnHasDataPointsAny As Boolean = False
    Public Property HasDataPointsAny As Boolean
      Get
        Return m_blnHasDataPointsAny
      End Get
      Private Set(value As Boolean)
        m_blnHasDataPointsAny = value
      End Set
    End Property

    Private m_blnHasDataPointsException As Boolean = False
    Public Property HasDataPointsException As Boolean
      Get
        Return m_blnHasDataPointsException
      End Get
      Private Set(value As Boolean)
        m_blnHasDataPointsException = value
      End Set
    End Property

    Private m_blnHasDataPointsNormal As Boolean = False
    Public Property HasDataPointsNormal As Boolean
      Get
        Return m_blnHasDataPointsNormal
      End Get
      Private Set(value As Boolean)
        m_blnHasDataPointsNormal = value
      End Set
    End Property

#End Region

#Region " IMEvDataItem "

    Public ReadOnly Property BaseRecordId As Integer Implements IMEvDataItem.BaseRecordId
      Get
        Return Me.Properties.RecordId
      End Get
    End Property
    Public ReadOnly Property BaseDataItemName As String Implements IMEvDataItem.BaseDataItemName
      Get
        Return Me.Properties.DataItemName
      End Get
    End Property
    Public ReadOnly Property BaseDataItemNumber As Integer Implements IMEvDataItem.BaseDataItemNumber
      Get
        Return Me.Properties.DataItemNumber
      End Get
    End Property

#End Region

  End Class

  ''' <summary>
  ''' Holds the settings of a data item. Most are plain public fields, while ValueTypeId and the
  ''' item-data properties normalise the values assigned to them.
  ''' </summary>
  Public Class MEvDataItemProperties

#Region " Auto Properties "

    ' This is exposed so that it can be assigned to a GridView rowtag for easy lookup
    ' When the rowtag is defined using a field numeric Id the lookup is more robust
    Public RecordId As Integer

    Public Label As String
    Public DataItemNumber As Integer
    Public DataItemName As String


    Public GroupNumber As Long
    Public GroupName As String

    Public IdentifierName As String
    Public IdentifierObjectTypeId As MEvConstants.EMEvIdentifierObjectTypeId
    Public IdentifierObjectModeId As MEvConstants.EMEvIdentifierObjectModeId
    Public DataItemTypeId As MEvConstants.EMEvDataItemTypeId

    Public OkToRemove As Boolean
    Public OkToModify As Boolean

    Public RequiresIdentifier As Boolean

    Public ValueList As MEvValueList

    Public UtilizationRoleId As MEvConstants.EMEvUtilizationRoleId

    Public RequiresJobNumber As Boolean
    Public RequiresCycleTime As Boolean

#End Region
#Region " Normalized Utilization Role "
    Public Enum NormalizedUtilizationRoleId
      Overrun = 0
      IdleLongStop = 1
      IdleSmallStop = 2
      IdleGeneric = 3
      Information = 4
      Production = 5
      InterruptedProduction = 6
      PlannedDowntime = 7
      NotScheduledForWork = 8
      Quality = 9
    End Enum
    ''' <summary>
    ''' Translates the stored role into the local enum one case at a time, so the result does not
    ''' depend on how the numeric values of the two enums line up.
    ''' </summary>
    Public ReadOnly Property NormalizedUtilizationRole() As NormalizedUtilizationRoleId
      Get
        Select Case Me.UtilizationRoleId
          Case MEvConstants.EMEvUtilizationRoleId.IdleGeneric
            Return NormalizedUtilizationRoleId.IdleGeneric
          Case MEvConstants.EMEvUtilizationRoleId.IdleLongStop
            Return NormalizedUtilizationRoleId.IdleLongStop
          Case MEvConstants.EMEvUtilizationRoleId.IdleSmallStop
            Return NormalizedUtilizationRoleId.IdleSmallStop
          Case MEvConstants.EMEvUtilizationRoleId.Information
            Return NormalizedUtilizationRoleId.Information
          Case MEvConstants.EMEvUtilizationRoleId.InterruptedProduction
            Return NormalizedUtilizationRoleId.InterruptedProduction
          Case MEvConstants.EMEvUtilizationRoleId.NotScheduledForWork
            Return NormalizedUtilizationRoleId.NotScheduledForWork
          Case MEvConstants.EMEvUtilizationRoleId.Overrun
            Return NormalizedUtilizationRoleId.Overrun
          Case MEvConstants.EMEvUtilizationRoleId.PlannedDowntime
            Return NormalizedUtilizationRoleId.PlannedDowntime
          Case MEvConstants.EMEvUtilizationRoleId.Production
            Return NormalizedUtilizationRoleId.Production
          Case MEvConstants.EMEvUtilizationRoleId.Quality
            Return NormalizedUtilizationRoleId.Quality
          Case Else
            ' Thrown for any role value with no Case above, including a numeric value that is not
            ' a defined member.
            Throw New InvalidOperationException(String.Format("Invalid utilization role id {0}", Me.UtilizationRoleId.ToString()))
        End Select
      End Get
    End Property
#End Region
#Region " DataItemType "
    Public Function DataItemTypeName() As String
      Return MEvConstants.DataItemTypeName(Me.DataItemTypeId)
    End Function
#End Region

    Private m_enmValueTypeId As MEvConstants.EMEvValueTypeId
    Public Property ValueTypeId As MEvConstants.EMEvValueTypeId
      Get
        Return m_enmValueTypeId
      End Get
      Friend Set(value As MEvConstants.EMEvValueTypeId)
        ' Only SessionList and StateList are kept; for example, assigning any other member or an
        ' undefined number stores Generic.
        Select Case value
          Case MEvConstants.EMEvValueTypeId.SessionList, MEvConstants.EMEvValueTypeId.StateList
            m_enmValueTypeId = value
          Case Else
            m_enmValueTypeId = MEvConstants.EMEvValueTypeId.Generic
        End Select
      End Set
    End Property

    Friend ReadOnly Property ValueTypeName As String
      Get
        Return MEvConstants.ValueTypeName(ValueTypeId)
      End Get
    End Property
    Public ReadOnly Property UtilizationRoleName() As String
      Get
        ' Roles that are not defined members get an "Undefined Role n" text instead of falling
        ' into the Select.
        If [Enum].IsDefined(GetType(MEvConstants.EMEvUtilizationRoleId), Me.UtilizationRoleId) Then
          Select Case Me.UtilizationRoleId
            Case MEvConstants.EMEvUtilizationRoleId.InterruptedProduction
              Return "Interrupted Production"
            Case MEvConstants.EMEvUtilizationRoleId.NotScheduledForWork
              Return "Not Scheduled"
            Case MEvConstants.EMEvUtilizationRoleId.PlannedDowntime
              Return "Planned Downtime"
            Case MEvConstants.EMEvUtilizationRoleId.IdleLongStop
              Return "Long Stop"
            Case MEvConstants.EMEvUtilizationRoleId.IdleSmallStop
              Return "Small Stop"
            Case MEvConstants.EMEvUtilizationRoleId.IdleGeneric
              Return "Idle"
            Case MEvConstants.EMEvUtilizationRoleId.Overrun
              Return "Production Overrun"
            ' Defined roles without a friendlier label, such as Production, Information and
            ' Quality, show their enum member name.
            Case Else
              Return Me.UtilizationRoleId.ToString()
          End Select

        Else
          Return String.Format("Undefined Role {0}", Me.UtilizationRoleId)
        End If
      End Get
    End Property

    Public ReadOnly Property IsUserLogin() As Boolean
      Get
        ' Standard items are numbered as the negative of their standard id, so this is True only
        ' when DataItemNumber is -3.
        Return Me.DataItemNumber = DataItemStandardIdToNumber(EMEvDataItemStandardId.UserLogin)
      End Get
    End Property

    Private Enum EMEvDataItemStandardId
      Undefined = 0
      Run = 1
      Quality = 2
      UserLogin = 3
    End Enum
    ' The argument should be one of the EMEvDataItemStandardId
    Private Function DataItemStandardIdToNumber(enmId As EMEvDataItemStandardId) As Long
      ' Defined ids above Undefined are negated, for example UserLogin (3) gives -3, while
      ' Undefined stays 0. Any value that is not a defined member throws
      ' ArgumentOutOfRangeException.
      If [Enum].IsDefined(GetType(EMEvDataItemStandardId), enmId) = True Then
        If enmId > EMEvDataItemStandardId.Undefined Then
          Return (0 - CInt(enmId))

        Else
          Return CInt(enmId)

        End If
      Else
        Throw New ArgumentOutOfRangeException("enmId is not a valid Standard Data Item id")
      End If
    End Function

#Region " Item Data FIELDS "
    Private m_blnHasItemData As Boolean
    Friend Property HasItemData As Boolean
      Get
        Return m_blnHasItemData
      End Get
      Set(value As Boolean)
        m_blnHasItemData = value
      End Set
    End Property

    Private m_strItemDataDescription As String
    Friend Property ItemDataDescription As String
      Get
        Return m_strItemDataDescription
      End Get
      Set(value As String)
        ' Leading and trailing spaces are removed on assignment, so the stored description never
        ' keeps surrounding spaces.
        m_strItemDataDescription = Trim(value)
      End Set
    End Property

    Private m_enmItemDataTypeId As MEvConstants.EMEvItemDataTypeId
    Friend Property ItemDataTypeId As MEvConstants.EMEvItemDataTypeId
      Get
        Return m_enmItemDataTypeId
      End Get
      Set(value As MEvConstants.EMEvItemDataTypeId)
        ' Any value that is not a defined member is stored as Text rather than rejected.
        If [Enum].IsDefined(GetType(MEvConstants.EMEvItemDataTypeId), value) = True Then
          m_enmItemDataTypeId = value
        Else
          m_enmItemDataTypeId = MEvConstants.EMEvItemDataTypeId.Text
        End If
      End Set
    End Property
#End Region

  End Class
