' Builds the ordered column layouts that session-history list views show, and picks a layout from
' a data item's identifier settings and the kind of view requested. Callers start at
' ColumnDefinitionsFactory, which resolves an IMEvDataItem to its MEvDataItem. It then either asks
' ColumnDefinitions.Create for a List, Identity or Data record layout, or picks a session-mark
' layout from the item's value list. Each concrete collection walks its own nested EColumnId enum
' in value order and adds one column object per member, so the enum's declaration order is the
' column order. Each column maps its local id to the shared EBaseColumnId, and the base class
' derives the header text and the binding string from that id. A record-layout request with no
' data item or an unknown view kind gets a one-column "Missing Definition" layout instead of
' Nothing.
Imports System.Collections.ObjectModel

''' <summary>
''' Serves as a container for the layout types. Every collection and column nested here keeps the
''' MEvDataItem it was built for, and only ColumnDefinitionsFactory and the two abstract bases are
''' public.
''' </summary>
Public Class MEvSessionHistoryListViewData

  ''' <summary>
  ''' Abstract ordered set of ColumnDefinition objects for one data item. Concrete subclasses fill
  ''' MyList inside their shared Create builders, and the shared Create here decides which subclass
  ''' to build for a data item and TypeId.
  ''' </summary>
  Public MustInherit Class ColumnDefinitions

    ''' <summary>
    ''' Selects the record view kind. Observed has the same underlying value as Data (2), so the
    ''' Select Case in Create cannot tell them apart and an Observed request builds exactly the Data
    ''' layout.
    ''' </summary>
    Public Enum TypeId
      List
      Identity
      Data
      Observed = Data
    End Enum

    ''' <summary>
    ''' This is the only place DataItem is assigned, because its setter is private.
    ''' DataItemMissingColumnDefinitions passes Nothing here, so DataItem can be Nothing for that
    ''' layout alone.
    ''' </summary>
    Public Sub New(di As MEvDataItem)
      DataItem = di
    End Sub
    ''' <summary>
    ''' The parameterless constructor is private, so subclasses cannot skip the data item. Each must
    ''' chain to New(di), even when it passes Nothing.
    ''' </summary>
    Private Sub New()
      ' do nothing
    End Sub

    Private _dataItem As MEvDataItem = Nothing
    ''' <summary>
    ''' Outside code can read this but not change it. It is Nothing only on the missing-definition
    ''' layout, so reading DataItem.Properties from an arbitrary collection needs that case in mind.
    ''' </summary>
    Public Property DataItem As MEvDataItem
      Get
        Return _dataItem
      End Get
      Private Set(value As MEvDataItem)
        _dataItem = value
      End Set
    End Property

    ''' <summary>
    ''' Holds the columns in display order. It is Protected so each subclass's shared Create can add
    ''' to the instance it just constructed, and nothing in this file changes it after Create
    ''' returns.
    ''' </summary>
    Protected MyList As New List(Of ColumnDefinition)
    ''' <summary>
    ''' Wraps MyList in a read-only view, so callers can walk the columns in order and index them
    ''' but cannot add, remove or reorder them. The wrapper reads through to MyList rather than
    ''' copying it.
    ''' </summary>
    Public ReadOnly Property Items As ReadOnlyCollection(Of ColumnDefinition)
      Get
        Return Me.MyList.AsReadOnly
      End Get
    End Property

    ''' <summary>
    ''' Friend entry point used by ColumnDefinitionsFactory.GetRecordColumnDefintions. A Nothing
    ''' data item goes straight to the missing layout before anything touches Properties. The three
    ''' Create helpers below rely on that, because they dereference di.Properties without checking
    ''' it.
    ''' </summary>
    Friend Shared Function Create(di As MEvDataItem, typeId As TypeId) As MEvSessionHistoryListViewData.ColumnDefinitions
      If di Is Nothing Then
        Return DataItemMissingColumnDefinitions.Create
      End If
      ' TypeId has three distinct values, 0 to 2. Any other number cast into it, for example
      ' CType(7, TypeId), reaches Case Else and also gets the missing layout rather than Nothing.
      Select Case typeId
        Case TypeId.List
          Return CreateList(di)
        Case TypeId.Identity
          Return CreateIdentity(di)
        Case TypeId.Data
          Return CreateData(di)
        Case Else
          Return DataItemMissingColumnDefinitions.Create
      End Select
    End Function

    ''' <summary>
    ''' Chooses the List layout from up to three properties of the data item. With no identifier
    ''' required, the plain layout is used. A UtilizationRole identifier splits further on
    ''' UtilizationRoleId, a UserId identifier gives user name and id columns, and any other
    ''' identifier object type falls back to the free-text IdText column.
    ''' </summary>
    Private Shared Function CreateList(di As MEvDataItem) As MEvSessionHistoryListViewData.ColumnDefinitions
      If di.Properties.RequiresIdentifier Then
        Select Case di.Properties.IdentifierObjectTypeId
          Case MEvConstants.EMEvIdentifierObjectTypeId.UtilizationRole
            ' Only Production is tested by name. Every other role id lands on the non-production
            ' layout, which differs only in lacking the BadPartsThisCycle column.
            Select Case di.Properties.UtilizationRoleId
              Case MEvConstants.EMEvUtilizationRoleId.Production
                Return IdentifierDncFileProductionListColumnDefinitions.Create(di)
              Case Else
                Return IdentifierDncFileNonProductionListColumnDefinitions.Create(di)
            End Select
          Case MEvConstants.EMEvIdentifierObjectTypeId.UserId
            Return IdentifierUserListColumnDefinitions.Create(di)
          Case Else
            Return IdentifierTextListColumnDefinitions.Create(di)
        End Select
      Else
        Return IdentifierNoneListColumnDefinitions.Create(di)
      End If
    End Function

    ''' <summary>
    ''' Identity layouts use the same identifier tests as CreateList but never look at
    ''' UtilizationRoleId. A UtilizationRole-identified item therefore gets one Identity column set,
    ''' whatever its role.
    ''' </summary>
    Private Shared Function CreateIdentity(di As MEvDataItem) As MEvSessionHistoryListViewData.ColumnDefinitions
      If di.Properties.RequiresIdentifier Then
        Select Case di.Properties.IdentifierObjectTypeId
          Case MEvConstants.EMEvIdentifierObjectTypeId.UtilizationRole
            Return IdentifierDncFileIdentityColumnDefinitions.Create(di)
          Case MEvConstants.EMEvIdentifierObjectTypeId.UserId
            Return IdentifierUserIdentityColumnDefinitions.Create(di)
          Case Else
            Return IdentifierTextIdentityColumnDefinitions.Create(di)
        End Select
      Else
        Return IdentifierNoneIdentityColumnDefinitions.Create(di)
      End If
    End Function

    ''' <summary>
    ''' Mirrors CreateList's branching, including the Production role split. The Data layouts it
    ''' returns start with HasPendingChanges and leave out the serial-number and identifier-value
    ''' columns that the List layouts carry.
    ''' </summary>
    Private Shared Function CreateData(di As MEvDataItem) As MEvSessionHistoryListViewData.ColumnDefinitions
      If di.Properties.RequiresIdentifier Then
        Select Case di.Properties.IdentifierObjectTypeId
          Case MEvConstants.EMEvIdentifierObjectTypeId.UtilizationRole
            Select Case di.Properties.UtilizationRoleId
              Case MEvConstants.EMEvUtilizationRoleId.Production
                Return IdentifierDncFileProductionDataColumnDefinitions.Create(di)
              Case Else
                Return IdentifierDncFileNonProductionDataColumnDefinitions.Create(di)
            End Select
          Case MEvConstants.EMEvIdentifierObjectTypeId.UserId
            Return IdentifierUserDataColumnDefinitions.Create(di)
          Case Else
            Return IdentifierTextDataColumnDefinitions.Create(di)
        End Select
      Else
        Return IdentifierNoneDataColumnDefinitions.Create(di)
      End If
    End Function

  End Class

  ''' <summary>
  ''' Abstract single column. A subclass supplies BaseColumnId from its own private EColumnId, and
  ''' this class turns that shared id into header text and a binding string. DataItem is kept so
  ''' that identifier-based headers can show the item's configured identifier name.
  ''' </summary>
  Public MustInherit Class ColumnDefinition

    ''' <summary>
    ''' Protected, so only nested column types can construct a column. The private parameterless
    ''' constructor below forces them through this one, so every column records a data item,
    ''' possibly Nothing.
    ''' </summary>
    Protected Sub New(di As MEvDataItem)
      Me.DataItem = di
    End Sub
    Private Sub New()
      ' do nothing
    End Sub

    ''' <summary>
    ''' Shared id space for every column any layout can show. Local EColumnId enums map onto it by
    ''' member name, not by number. Undefined is 0, the value a BaseColumnId getter yields if it
    ''' ends without a Return. Member names also serve as binding strings through BindingSource, so
    ''' renaming a member changes what consumers bind to.
    ''' </summary>
    Public Enum EBaseColumnId
      Undefined
      MissingDefinition
      StartSerialNumber
      SerialNumber
      RecordId
      DncFileName
      DncFileVersion
      DncFileId
      IdleStartTimestamp
      IdleTime
      RunStartTimestamp
      StartTimeException
      RunEndTimestamp
      EndTimeException
      CycleTime
      PartsPerCycle
      BadPartsThisCycle
      UserName
      UserId
      IdText
      RecordDateTimeStamp
      DataDescription
      DataStatus
      DataValue
      DateTimeStamp
      HasData
      ValueDescription
      ValueStatus
      HasExtraData
      ExtraData
      RecordVersion
      EditSourceRecordId
      EditedDate
      EditedByUserName
      EditedByUserId
      SuppressedDate
      SuppressedByUserName
      SuppressedByUserId
      ValueRoleDescription
      HasPendingChanges
    End Enum

    Private _dataItem As MEvDataItem = Nothing
    ''' <summary>
    ''' Nothing only for the missing-definition column. Header checks for Nothing before it reads
    ''' Properties in the three identifier-based cases.
    ''' </summary>
    Public Property DataItem As MEvDataItem
      Get
        Return _dataItem
      End Get
      Private Set(value As MEvDataItem)
        _dataItem = value
      End Set
    End Property

    Private _header As String = ""
    ''' <summary>
    ''' Overridable so identity columns can relabel SerialNumber. Labels are fixed per base id,
    ''' except DncFileName, UserId and IdText, which prefer the data item's trimmed IdentifierName.
    ''' Embedded vbCrLf breaks narrow labels over two or three lines; for example, HasExtraData
    ''' shows "Has", "Extra" and "Data" stacked.
    ''' </summary>
    Public Overridable ReadOnly Property Header As String
      Get
        Select Case Me.BaseColumnId
          Case EBaseColumnId.MissingDefinition
            Return "Missing Definition"
          ' Example: an IdentifierName of "  Program A " gives the header "Program A". A missing
          ' data item, or a name that is only spaces, falls through to the fixed label after the
          ' If blocks.
          Case EBaseColumnId.DncFileName
            If Me.DataItem IsNot Nothing Then
              Dim s As String = Me.DataItem.Properties.IdentifierName.Trim
              If s.Length > 0 Then
                Return s
              End If
            End If
            Return "ShopNCFile Name"
          Case EBaseColumnId.StartSerialNumber
            Return "Start Serial Number"
          Case EBaseColumnId.SerialNumber
            Return "End Serial Number"
          Case EBaseColumnId.RecordId
            Return "Record Id"
          Case EBaseColumnId.DncFileVersion
            Return "Version"
          Case EBaseColumnId.DncFileId
            Return "Id"
          Case EBaseColumnId.RunStartTimestamp
            Return "Run Start"
          ' StartTimeException and EndTimeException share the label "(Ex)". In every layout here,
          ' each sits directly after its timestamp column, Run Start or Run End, which is the only
          ' visible difference between them.
          Case EBaseColumnId.StartTimeException
            Return "(Ex)"
          Case EBaseColumnId.IdleStartTimestamp
            Return "Idle Start"
          Case EBaseColumnId.IdleTime
            Return "Idle Time"
          Case EBaseColumnId.RunEndTimestamp
            Return "Run End"
          Case EBaseColumnId.EndTimeException
            Return "(Ex)"
          Case EBaseColumnId.CycleTime
            Return "Cycle Time"
          Case EBaseColumnId.PartsPerCycle
            Return "Parts/" & vbCrLf & "Cycle"
          Case EBaseColumnId.BadPartsThisCycle
            Return "Bad" & vbCrLf & "Parts"
          Case EBaseColumnId.UserName
            Return "User Name"
          Case EBaseColumnId.UserId
            ' Same identifier-name preference as DncFileName, with a two-line fallback. Only
            ' UserId uses the identifier name; the UserName column keeps its fixed "User Name"
            ' label.
            If Me.DataItem IsNot Nothing Then
              Dim s As String = Me.DataItem.Properties.IdentifierName.Trim
              If s.Length > 0 Then
                Return s
              End If
            End If
            Return "User" & vbCrLf & "Id"
          Case EBaseColumnId.IdText
            If Me.DataItem IsNot Nothing Then
              Dim s As String = Me.DataItem.Properties.IdentifierName.Trim
              If s.Length > 0 Then
                Return s
              End If
            End If
            Return "Id Text"
          Case EBaseColumnId.RecordDateTimeStamp
            Return "Record Timestamp"
          Case EBaseColumnId.DataDescription
            Return "Description"
          Case EBaseColumnId.DataStatus
            Return "Status"
          Case EBaseColumnId.DataValue
            Return "Value"
          Case EBaseColumnId.DateTimeStamp
            Return "Date/Time"
          Case EBaseColumnId.HasData
            Return "Has" & vbCrLf & "Data"
          Case EBaseColumnId.ValueDescription
            Return "Description"
          Case EBaseColumnId.ValueStatus
            Return "Status"
          Case EBaseColumnId.HasExtraData
            Return "Has" & vbCrLf & "Extra" & vbCrLf & "Data"
          Case EBaseColumnId.ExtraData
            Return "Extra" & vbCrLf & "Data"
          ' Several labels repeat across ids: "Version" for DncFileVersion and RecordVersion, "Id"
          ' for DncFileId, EditedByUserId and SuppressedByUserId, and "Description" and "Status"
          ' for both the data and value pairs. A header alone therefore does not identify a
          ' column; BaseColumnId and BindingSource do.
          Case EBaseColumnId.RecordVersion
            Return "Version"
          Case EBaseColumnId.EditSourceRecordId
            Return "Source Id"
          Case EBaseColumnId.EditedByUserName
            Return "By User"
          Case EBaseColumnId.EditedByUserId
            Return "Id"
          Case EBaseColumnId.EditedDate
            Return "Edited Date"
          Case EBaseColumnId.SuppressedByUserName
            Return "By User"
          Case EBaseColumnId.SuppressedByUserId
            Return "Id"
          Case EBaseColumnId.SuppressedDate
            Return "Suppressed Date"
          Case EBaseColumnId.ValueRoleDescription
            Return "Role"
          Case EBaseColumnId.HasPendingChanges
            Return "Has" & vbCrLf & "Unsaved" & vbCrLf & "Changes"
          ' Every named member except Undefined has a case above, so this branch is reached only
          ' by Undefined or by a number outside the enum. The enum formats as its name when there
          ' is one, so Undefined gives "Column Id Undefined" and a raw 99 gives "Column Id 99".
          Case Else
            Return String.Format("Column Id {0}", Me.BaseColumnId)
        End Select
      End Get
    End Property

    ''' <summary>
    ''' Each concrete column maps its private ColumnId here. Header and BindingSource both read this
    ''' value, so this mapping alone decides a column's label and its binding.
    ''' </summary>
    Public MustOverride ReadOnly Property BaseColumnId As EBaseColumnId
    ''' <summary>
    ''' Returns the base id's member name, for example "CycleTime" for EBaseColumnId.CycleTime.
    ''' Within one layout, distinct local members map to distinct base ids, so no two columns in a
    ''' layout share a binding string.
    ''' </summary>
    Public ReadOnly Property BindingSource As String
      Get
        Return Me.BaseColumnId.ToString
      End Get
    End Property

  End Class

  ''' <summary>
  ''' Public entry point bound to one resolved MEvDataItem. It hands out record layouts by TypeId
  ''' and session-mark layouts by value-list settings. Its DataItem is never Nothing, because Create
  ''' returns Nothing rather than build a factory without one.
  ''' </summary>
  Public Class ColumnDefinitionsFactory

    ''' <summary>
    ''' Resolves the interface through the application-wide DataItems collection held by
    ''' MachineEventHandler. When that lookup gives Nothing, the factory itself is Nothing, so
    ''' callers must test the result before asking for columns.
    ''' </summary>
    Public Shared Function Create(idi As IMEvDataItem) As ColumnDefinitionsFactory
      Dim di As MEvDataItem = Nothing
      di = modUtility.MyData.MachineEventHandler.DataItems.ItemByReference(idi)
      If di IsNot Nothing Then
        Return New ColumnDefinitionsFactory(di)
      Else
        Return Nothing
      End If
    End Function
    ''' <summary>
    ''' With both constructors private, Create is the only way to obtain a factory and the only
    ''' place the non-Nothing rule on DataItem is enforced.
    ''' </summary>
    Private Sub New()
      ' do nothing
    End Sub
    Private Sub New(di As MEvDataItem)
      Me.DataItem = di
    End Sub

    Private _dataItem As MEvDataItem = Nothing
    Public Property DataItem As MEvDataItem
      Get
        Return _dataItem
      End Get
      Private Set(value As MEvDataItem)
        _dataItem = value
      End Set
    End Property

    ''' <summary>
    ''' A pass-through to ColumnDefinitions.Create. Because this factory's DataItem is never
    ''' Nothing, the missing layout comes back from here only for a typeId outside List, Identity
    ''' and Data.
    ''' </summary>
    Public Function GetRecordColumnDefintions(typeId As ColumnDefinitions.TypeId) As ColumnDefinitions
      Return ColumnDefinitions.Create(Me.DataItem, typeId)
    End Function

    ''' <summary>
    ''' The with-data layout adds HasData, DataDescription, DataStatus and DataValue between
    ''' ValueStatus and HasExtraData. The without-data layout leaves those four out and keeps the
    ''' ExtraData pair.
    ''' </summary>
    Public Function GetMarkColumnDefinitions() As ColumnDefinitions
      ' determined based on ValueList.ValuesCanHaveExtraData True/False
      Dim vl As MEvValueList = Me.DataItem.Properties.ValueList
      ' Unlike the record path, a data item without a value list gets Nothing here rather than the
      ' missing layout, so callers must handle a Nothing result from both factory methods.
      If vl Is Nothing Then
        Return Nothing
      End If
      If vl.ValuesCanHaveExtraData Then
        Return SessionMarkWithMarkDataColumnDefinitions.Create(Me.DataItem)
      Else
        Return SessionMarkWithoutMarkDataColumnDefinitions.Create(Me.DataItem)
      End If
    End Function

  End Class

#Region "Session Mark"

  ''' <summary>
  ''' Layout for session marks whose values can carry extra data. It has seventeen columns, from
  ''' HasPendingChanges through EditedByUserId, in the declaration order of
  ''' SessionMarkWithMarkDataColumnDefinition.EColumnId.
  ''' </summary>
  Private Class SessionMarkWithMarkDataColumnDefinitions
    Inherits ColumnDefinitions

    Protected Sub New(di As MEvDataItem)
      MyBase.New(di)
    End Sub
    ''' <summary>
    ''' Shadows hides the inherited shared Create(di, typeId), so this name builds this layout.
    ''' [Enum].GetValues returns the members sorted by value, here 0, 1, 2 and on in declaration
    ''' order, so the list follows the enum. The values it returns are all defined, so the IsDefined
    ''' test always passes and the Nothing check never skips a column; every other layout's Create
    ''' below works the same way.
    ''' </summary>
    Public Shared Shadows Function Create(di As MEvDataItem) As SessionMarkWithMarkDataColumnDefinitions
      Dim o As New SessionMarkWithMarkDataColumnDefinitions(di)
      Dim i As SessionMarkWithMarkDataColumnDefinition.EColumnId
      For Each i In [Enum].GetValues(GetType(SessionMarkWithMarkDataColumnDefinition.EColumnId))
        Dim c As SessionMarkWithMarkDataColumnDefinition = SessionMarkWithMarkDataColumnDefinition.Create(i, di)
        If c IsNot Nothing Then
          o.MyList.Add(c)
        End If
      Next
      Return o
    End Function

  End Class

  ''' <summary>
  ''' Maps each mark-layout id to the base id of the same name. The local numbering differs from the
  ''' base numbering: RecordId is 1 here but 4 in EBaseColumnId, so casting the number directly
  ''' would pick a different column.
  ''' </summary>
  Private Class SessionMarkWithMarkDataColumnDefinition
    Inherits ColumnDefinition

    ''' <summary>
    ''' Declaration order is display order. Inserting a member here shifts every later column and
    ''' needs a matching case in BaseColumnId.
    ''' </summary>
    Public Enum EColumnId
      HasPendingChanges
      RecordId
      DateTimeStamp
      ValueDescription
      ValueStatus
      HasData
      DataDescription
      DataStatus
      DataValue
      HasExtraData
      ExtraData
      RecordDateTimeStamp
      RecordVersion
      EditedDate
      EditSourceRecordId
      EditedByUserName
      EditedByUserId
    End Enum

    ''' <summary>
    ''' Private, so only Create builds instances, and only after it has checked the id.
    ''' </summary>
    Private Sub New(columnId As EColumnId, di As MEvDataItem)
      MyBase.New(di)
      Me.ColumnId = columnId
    End Sub
    ''' <summary>
    ''' Returns Nothing for a value outside EColumnId, such as CType(40, EColumnId). The
    ''' collection's loop would skip such a value instead of adding a column.
    ''' </summary>
    Public Shared Shadows Function Create(columnId As EColumnId, di As MEvDataItem) As SessionMarkWithMarkDataColumnDefinition
      If [Enum].IsDefined(GetType(EColumnId), columnId) Then
        Return New SessionMarkWithMarkDataColumnDefinition(columnId, di)
      Else
        Return Nothing
      End If
    End Function

    ''' <summary>
    ''' The initializer is always replaced by the constructor's argument. The property is Private,
    ''' so a column's id is fixed once it is built.
    ''' </summary>
    Private Property ColumnId As EColumnId = EColumnId.HasPendingChanges
    ''' <summary>
    ''' There is no Case Else, and every member has a case. A member added to EColumnId without a
    ''' case would make this getter return EBaseColumnId.Undefined, whose header reads "Column Id
    ''' Undefined".
    ''' </summary>
    Public Overrides ReadOnly Property BaseColumnId As EBaseColumnId
      Get
        Select Case Me.ColumnId
          Case EColumnId.RecordId
            Return EBaseColumnId.RecordId
          Case EColumnId.DateTimeStamp
            Return EBaseColumnId.DateTimeStamp
          Case EColumnId.ValueDescription
            Return EBaseColumnId.ValueDescription
          Case EColumnId.ValueStatus
            Return EBaseColumnId.ValueStatus
          Case EColumnId.HasData
            Return EBaseColumnId.HasData
          Case EColumnId.DataDescription
            Return EBaseColumnId.DataDescription
          Case EColumnId.DataStatus
            Return EBaseColumnId.DataStatus
          Case EColumnId.DataValue
            Return EBaseColumnId.DataValue
          Case EColumnId.HasExtraData
            Return EBaseColumnId.HasExtraData
          Case EColumnId.ExtraData
            Return EBaseColumnId.ExtraData
          Case EColumnId.EditedDate
            Return EBaseColumnId.EditedDate
          Case EColumnId.RecordDateTimeStamp
            Return EBaseColumnId.RecordDateTimeStamp
          Case EColumnId.RecordVersion
            Return EBaseColumnId.RecordVersion
          Case EColumnId.EditSourceRecordId
            Return EBaseColumnId.EditSourceRecordId
          Case EColumnId.EditedByUserName
            Return EBaseColumnId.EditedByUserName
          Case EColumnId.EditedByUserId
            Return EBaseColumnId.EditedByUserId
          Case EColumnId.HasPendingChanges
            Return EBaseColumnId.HasPendingChanges
        End Select
      End Get
    End Property
  End Class

  ''' <summary>
  ''' Suppressed variant of the with-data mark layout. It appends SuppressedDate,
  ''' SuppressedByUserName and SuppressedByUserId after EditedByUserId, giving twenty columns.
  ''' </summary>
  Private Class SuppressedSessionMarkWithMarkDataColumnDefinitions
    Inherits ColumnDefinitions

    Protected Sub New(di As MEvDataItem)
      MyBase.New(di)
    End Sub
    Public Shared Shadows Function Create(di As MEvDataItem) As SuppressedSessionMarkWithMarkDataColumnDefinitions
      Dim o As New SuppressedSessionMarkWithMarkDataColumnDefinitions(di)
      Dim i As SuppressedSessionMarkWithMarkDataColumnDefinition.EColumnId
      For Each i In [Enum].GetValues(GetType(SuppressedSessionMarkWithMarkDataColumnDefinition.EColumnId))
        Dim c As SuppressedSessionMarkWithMarkDataColumnDefinition = SuppressedSessionMarkWithMarkDataColumnDefinition.Create(i, di)
        If c IsNot Nothing Then
          o.MyList.Add(c)
        End If
      Next
      Return o
    End Function

  End Class

  ''' <summary>
  ''' Column set for the suppressed with-data mark layout. The three suppression ids map to base ids
  ''' whose headers are "Suppressed Date", "By User" and "Id".
  ''' </summary>
  Private Class SuppressedSessionMarkWithMarkDataColumnDefinition
    Inherits ColumnDefinition

    Public Enum EColumnId
      HasPendingChanges
      RecordId
      DateTimeStamp
      ValueDescription
      ValueStatus
      HasData
      DataDescription
      DataStatus
      DataValue
      HasExtraData
      ExtraData
      RecordDateTimeStamp
      RecordVersion
      EditedDate
      EditSourceRecordId
      EditedByUserName
      EditedByUserId
      SuppressedDate
      SuppressedByUserName
      SuppressedByUserId
    End Enum

    Private Sub New(columnId As EColumnId, di As MEvDataItem)
      MyBase.New(di)
      Me.ColumnId = columnId
    End Sub
    Public Shared Shadows Function Create(columnId As EColumnId, di As MEvDataItem) As SuppressedSessionMarkWithMarkDataColumnDefinition
      If [Enum].IsDefined(GetType(EColumnId), columnId) Then
        Return New SuppressedSessionMarkWithMarkDataColumnDefinition(columnId, di)
      Else
        Return Nothing
      End If
    End Function

    Private Property ColumnId As EColumnId = EColumnId.HasPendingChanges
    ''' <summary>
    ''' The suppression cases sit just before HasPendingChanges; their position here has no effect,
    ''' since column order comes only from EColumnId.
    ''' </summary>
    Public Overrides ReadOnly Property BaseColumnId As EBaseColumnId
      Get
        Select Case Me.ColumnId
          Case EColumnId.RecordId
            Return EBaseColumnId.RecordId
          Case EColumnId.DateTimeStamp
            Return EBaseColumnId.DateTimeStamp
          Case EColumnId.ValueDescription
            Return EBaseColumnId.ValueDescription
          Case EColumnId.ValueStatus
            Return EBaseColumnId.ValueStatus
          Case EColumnId.HasData
            Return EBaseColumnId.HasData
          Case EColumnId.DataDescription
            Return EBaseColumnId.DataDescription
          Case EColumnId.DataStatus
            Return EBaseColumnId.DataStatus
          Case EColumnId.DataValue
            Return EBaseColumnId.DataValue
          Case EColumnId.HasExtraData
            Return EBaseColumnId.HasExtraData
          Case EColumnId.ExtraData
            Return EBaseColumnId.ExtraData
          Case EColumnId.EditedDate
            Return EBaseColumnId.EditedDate
          Case EColumnId.RecordDateTimeStamp
            Return EBaseColumnId.RecordDateTimeStamp
          Case EColumnId.RecordVersion
            Return EBaseColumnId.RecordVersion
          Case EColumnId.EditSourceRecordId
            Return EBaseColumnId.EditSourceRecordId
          Case EColumnId.EditedByUserName
            Return EBaseColumnId.EditedByUserName
          Case EColumnId.EditedByUserId
            Return EBaseColumnId.EditedByUserId
          Case EColumnId.SuppressedDate
            Return EBaseColumnId.SuppressedDate
          Case EColumnId.SuppressedByUserName
            Return EBaseColumnId.SuppressedByUserName
          Case EColumnId.SuppressedByUserId
            Return EBaseColumnId.SuppressedByUserId
          Case EColumnId.HasPendingChanges
            Return EBaseColumnId.HasPendingChanges
        End Select
      End Get
    End Property
  End Class

  ''' <summary>
  ''' Layout for session marks whose values cannot carry mark data. It has thirteen columns: the
  ''' with-data set minus HasData, DataDescription, DataStatus and DataValue, with the ExtraData
  ''' pair still kept.
  ''' </summary>
  Private Class SessionMarkWithoutMarkDataColumnDefinitions
    Inherits ColumnDefinitions

    Protected Sub New(di As MEvDataItem)
      MyBase.New(di)
    End Sub
    Public Shared Shadows Function Create(di As MEvDataItem) As SessionMarkWithoutMarkDataColumnDefinitions
      Dim o As New SessionMarkWithoutMarkDataColumnDefinitions(di)
      Dim i As SessionMarkWithoutMarkDataColumnDefinition.EColumnId
      For Each i In [Enum].GetValues(GetType(SessionMarkWithoutMarkDataColumnDefinition.EColumnId))
        Dim c As SessionMarkWithoutMarkDataColumnDefinition = SessionMarkWithoutMarkDataColumnDefinition.Create(i, di)
        If c IsNot Nothing Then
          o.MyList.Add(c)
        End If
      Next
      Return o
    End Function

  End Class

  ''' <summary>
  ''' Column set for the without-data mark layout. It shares base ids with the with-data set, so a
  ''' column such as ValueStatus gets the same "Status" header and "ValueStatus" binding in both
  ''' layouts.
  ''' </summary>
  Private Class SessionMarkWithoutMarkDataColumnDefinition
    Inherits ColumnDefinition

    Public Enum EColumnId
      HasPendingChanges
      RecordId
      DateTimeStamp
      ValueDescription
      ValueStatus
      HasExtraData
      ExtraData
      RecordDateTimeStamp
      RecordVersion
      EditedDate
      EditSourceRecordId
      EditedByUserName
      EditedByUserId
    End Enum

    Private Sub New(columnId As EColumnId, di As MEvDataItem)
      MyBase.New(di)
      Me.ColumnId = columnId
    End Sub
    Public Shared Shadows Function Create(columnId As EColumnId, di As MEvDataItem) As SessionMarkWithoutMarkDataColumnDefinition
      If [Enum].IsDefined(GetType(EColumnId), columnId) Then
        Return New SessionMarkWithoutMarkDataColumnDefinition(columnId, di)
      Else
        Return Nothing
      End If
    End Function

    Private Property ColumnId As EColumnId = EColumnId.HasPendingChanges
    ''' <summary>
    ''' Every member has a case. As in the other mark columns, a missing case would fall through to
    ''' Undefined rather than throw.
    ''' </summary>
    Public Overrides ReadOnly Property BaseColumnId As EBaseColumnId
      Get
        Select Case Me.ColumnId
          Case EColumnId.RecordId
            Return EBaseColumnId.RecordId
          Case EColumnId.DateTimeStamp
            Return EBaseColumnId.DateTimeStamp
          Case EColumnId.ValueDescription
            Return EBaseColumnId.ValueDescription
          Case EColumnId.ValueStatus
            Return EBaseColumnId.ValueStatus
          Case EColumnId.HasExtraData
            Return EBaseColumnId.HasExtraData
          Case EColumnId.ExtraData
            Return EBaseColumnId.ExtraData
          Case EColumnId.EditedDate
            Return EBaseColumnId.EditedDate
          Case EColumnId.RecordDateTimeStamp
            Return EBaseColumnId.RecordDateTimeStamp
          Case EColumnId.RecordVersion
            Return EBaseColumnId.RecordVersion
          Case EColumnId.EditSourceRecordId
            Return EBaseColumnId.EditSourceRecordId
          Case EColumnId.EditedByUserName
            Return EBaseColumnId.EditedByUserName
          Case EColumnId.EditedByUserId
            Return EBaseColumnId.EditedByUserId
          Case EColumnId.HasPendingChanges
            Return EBaseColumnId.HasPendingChanges
        End Select
      End Get
    End Property
  End Class

  ''' <summary>
  ''' Suppressed variant of the without-data mark layout: the thirteen without-data columns followed
  ''' by the three suppression columns, sixteen in all.
  ''' </summary>
  Private Class SuppressedSessionMarkWithoutMarkDataColumnDefinitions
    Inherits ColumnDefinitions

    Protected Sub New(di As MEvDataItem)
      MyBase.New(di)
    End Sub
    Public Shared Shadows Function Create(di As MEvDataItem) As SuppressedSessionMarkWithoutMarkDataColumnDefinitions
      Dim o As New SuppressedSessionMarkWithoutMarkDataColumnDefinitions(di)
      Dim i As SuppressedSessionMarkWithoutMarkDataColumnDefinition.EColumnId
      For Each i In [Enum].GetValues(GetType(SuppressedSessionMarkWithoutMarkDataColumnDefinition.EColumnId))
        Dim c As SuppressedSessionMarkWithoutMarkDataColumnDefinition = SuppressedSessionMarkWithoutMarkDataColumnDefinition.Create(i, di)
        If c IsNot Nothing Then
          o.MyList.Add(c)
        End If
      Next
      Return o
    End Function

  End Class

  ''' <summary>
  ''' Column set for the suppressed without-data mark layout. Its enum is the without-data enum with
  ''' SuppressedDate, SuppressedByUserName and SuppressedByUserId appended, so the shared columns
  ''' keep their numbers.
  ''' </summary>
  Private Class SuppressedSessionMarkWithoutMarkDataColumnDefinition
    Inherits ColumnDefinition

    Public Enum EColumnId
      HasPendingChanges
      RecordId
      DateTimeStamp
      ValueDescription
      ValueStatus
      HasExtraData
      ExtraData
      RecordDateTimeStamp
      RecordVersion
      EditedDate
      EditSourceRecordId
      EditedByUserName
      EditedByUserId
      SuppressedDate
      SuppressedByUserName
      SuppressedByUserId
    End Enum

    Private Sub New(columnId As EColumnId, di As MEvDataItem)
      MyBase.New(di)
      Me.ColumnId = columnId
    End Sub
    Public Shared Shadows Function Create(columnId As EColumnId, di As MEvDataItem) As SuppressedSessionMarkWithoutMarkDataColumnDefinition
      If [Enum].IsDefined(GetType(EColumnId), columnId) Then
        Return New SuppressedSessionMarkWithoutMarkDataColumnDefinition(columnId, di)
      Else
        Return Nothing
      End If
    End Function

    Private Property ColumnId As EColumnId = EColumnId.HasPendingChanges
    Public Overrides ReadOnly Property BaseColumnId As EBaseColumnId
      Get
        Select Case Me.ColumnId
          Case EColumnId.RecordId
            Return EBaseColumnId.RecordId
          Case EColumnId.DateTimeStamp
            Return EBaseColumnId.DateTimeStamp
          Case EColumnId.ValueDescription
            Return EBaseColumnId.ValueDescription
          Case EColumnId.ValueStatus
            Return EBaseColumnId.ValueStatus
          Case EColumnId.HasExtraData
            Return EBaseColumnId.HasExtraData
          Case EColumnId.ExtraData
            Return EBaseColumnId.ExtraData
          Case EColumnId.EditedDate
            Return EBaseColumnId.EditedDate
          Case EColumnId.RecordDateTimeStamp
            Return EBaseColumnId.RecordDateTimeStamp
          Case EColumnId.RecordVersion
            Return EBaseColumnId.RecordVersion
          Case EColumnId.EditSourceRecordId
            Return EBaseColumnId.EditSourceRecordId
          Case EColumnId.EditedByUserName
            Return EBaseColumnId.EditedByUserName
          Case EColumnId.EditedByUserId
            Return EBaseColumnId.EditedByUserId
          Case EColumnId.SuppressedDate
            Return EBaseColumnId.SuppressedDate
          Case EColumnId.SuppressedByUserName
            Return EBaseColumnId.SuppressedByUserName
          Case EColumnId.SuppressedByUserId
            Return EBaseColumnId.SuppressedByUserId
          Case EColumnId.HasPendingChanges
            Return EBaseColumnId.HasPendingChanges
        End Select
      End Get
    End Property
  End Class

  ''' <summary>
  ''' Fallback layout with a single "Missing Definition" column and a Nothing DataItem.
  ''' ColumnDefinitions.Create returns it so that an unresolvable record-layout request still yields
  ''' one column rather than Nothing.
  ''' </summary>
  Private Class DataItemMissingColumnDefinitions
    Inherits ColumnDefinitions

    ''' <summary>
    ''' Private and parameterless, because this layout never has a data item; it chains Nothing to
    ''' the base constructor.
    ''' </summary>
    Private Sub New()
      MyBase.New(Nothing)
    End Sub

    ''' <summary>
    ''' Shadows the base Create with a parameterless version. The loop walks the single EColumnId
    ''' member, so the list always ends with exactly one column.
    ''' </summary>
    Public Shared Shadows Function Create() As DataItemMissingColumnDefinitions
      Dim o As New DataItemMissingColumnDefinitions
      Dim i As DataItemMissingColumnDefinition.EColumnId
      For Each i In [Enum].GetValues(GetType(DataItemMissingColumnDefinition.EColumnId))
        Dim c As DataItemMissingColumnDefinition = DataItemMissingColumnDefinition.Create(i)
        If c IsNot Nothing Then
          o.MyList.Add(c)
        End If
      Next
      Return o
    End Function

  End Class

  ''' <summary>
  ''' The lone column of the fallback layout. Its header comes from the base's MissingDefinition
  ''' case, which does not read DataItem, so the Nothing data item is never dereferenced.
  ''' </summary>
  Private Class DataItemMissingColumnDefinition
    Inherits ColumnDefinition

    Public Enum EColumnId
      MissingDefinition
    End Enum

    Private Sub New(columnId As EColumnId, di As MEvDataItem)
      MyBase.New(di)
      Me.ColumnId = columnId
    End Sub
    ''' <summary>
    ''' Takes no data item and passes Nothing, which is the one place a column is built without one.
    ''' </summary>
    Public Shared Shadows Function Create(columnId As EColumnId) As DataItemMissingColumnDefinition
      If [Enum].IsDefined(GetType(EColumnId), columnId) Then
        Return New DataItemMissingColumnDefinition(columnId, Nothing)
      Else
        Return Nothing
      End If
    End Function

    Private Property ColumnId As EColumnId = EColumnId.MissingDefinition
    ''' <summary>
    ''' The Case Else throw cannot be reached through Create, since IsDefined admits only
    ''' MissingDefinition and ColumnId has a private setter.
    ''' </summary>
    Public Overrides ReadOnly Property BaseColumnId As EBaseColumnId
      Get
        Select Case Me.ColumnId
          Case EColumnId.MissingDefinition
            Return EBaseColumnId.MissingDefinition
          Case Else
            Throw New InvalidOperationException("Invalid ColumnId value")
        End Select
      End Get
    End Property

  End Class
#End Region

#Region "Identifier DncFile"

  ''' <summary>
  ''' List layout for UtilizationRole-identified items with a non-Production role. It has sixteen
  ''' columns: start and end serial numbers, record id, the DncFile name, version and id, idle and
  ''' run timings with their two "(Ex)" columns, cycle time, parts per cycle, and the record
  ''' timestamp and version.
  ''' </summary>
  Private Class IdentifierDncFileNonProductionListColumnDefinitions
    Inherits ColumnDefinitions

    Protected Sub New(di As MEvDataItem)
      MyBase.New(di)
    End Sub

    Public Shared Shadows Function Create(di As MEvDataItem) As IdentifierDncFileNonProductionListColumnDefinitions
      Dim o As New IdentifierDncFileNonProductionListColumnDefinitions(di)
      Dim i As IdentifierDncFileNonProductionListColumnDefinition.EColumnId
      For Each i In [Enum].GetValues(GetType(IdentifierDncFileNonProductionListColumnDefinition.EColumnId))
        Dim c As IdentifierDncFileNonProductionListColumnDefinition = IdentifierDncFileNonProductionListColumnDefinition.Create(i, di)
        If c IsNot Nothing Then
          o.MyList.Add(c)
        End If
      Next
      Return o
    End Function

  End Class

  ''' <summary>
  ''' Columns for the non-production DncFile list. The DncFileName column's header is the data
  ''' item's identifier name when that name is non-blank, so this layout's first identifier column
  ''' is labelled from the item itself.
  ''' </summary>
  Private Class IdentifierDncFileNonProductionListColumnDefinition
    Inherits ColumnDefinition

    Public Enum EColumnId
      StartSerialNumber
      SerialNumber
      RecordId
      DncFileName
      DncFileVersion
      DncFileId
      IdleStartTimestamp
      IdleTime
      RunStartTimestamp
      StartTimeException
      RunEndTimestamp
      EndTimeException
      CycleTime
      PartsPerCycle
      RecordDateTimeStamp
      RecordVersion
    End Enum

    Private Sub New(columnId As EColumnId, di As MEvDataItem)
      MyBase.New(di)
      Me.ColumnId = columnId
    End Sub
    Public Shared Shadows Function Create(columnId As EColumnId, di As MEvDataItem) As IdentifierDncFileNonProductionListColumnDefinition
      If [Enum].IsDefined(GetType(EColumnId), columnId) Then
        Return New IdentifierDncFileNonProductionListColumnDefinition(columnId, di)
      Else
        Return Nothing
      End If
    End Function

    ''' <summary>
    ''' The initializer is always replaced by the constructor. The property is Private, so
    ''' BaseColumnId always sees the id that Create validated.
    ''' </summary>
    Private Property ColumnId As EColumnId = EColumnId.StartSerialNumber
    ''' <summary>
    ''' These cases are not in enum order, and that does not matter: column order comes only from
    ''' EColumnId. There is no Case Else, so an unmapped member would return Undefined.
    ''' </summary>
    Public Overrides ReadOnly Property BaseColumnId As EBaseColumnId
      Get
        Select Case Me.ColumnId
          Case EColumnId.CycleTime
            Return EBaseColumnId.CycleTime
          Case EColumnId.RecordDateTimeStamp
            Return EBaseColumnId.RecordDateTimeStamp
          Case EColumnId.DncFileId
            Return EBaseColumnId.DncFileId
          Case EColumnId.DncFileName
            Return EBaseColumnId.DncFileName
          Case EColumnId.DncFileVersion
            Return EBaseColumnId.DncFileVersion
          Case EColumnId.EndTimeException
            Return EBaseColumnId.EndTimeException
          Case EColumnId.IdleStartTimestamp
            Return EBaseColumnId.IdleStartTimestamp
          Case EColumnId.IdleTime
            Return EBaseColumnId.IdleTime
          Case EColumnId.PartsPerCycle
            Return EBaseColumnId.PartsPerCycle
          Case EColumnId.RunEndTimestamp
            Return EBaseColumnId.RunEndTimestamp
          Case EColumnId.RunStartTimestamp
            Return EBaseColumnId.RunStartTimestamp
          Case EColumnId.SerialNumber
            Return EBaseColumnId.SerialNumber
          Case EColumnId.RecordId
            Return EBaseColumnId.RecordId
          Case EColumnId.StartSerialNumber
            Return EBaseColumnId.StartSerialNumber
          Case EColumnId.StartTimeException
            Return EBaseColumnId.StartTimeException
          Case EColumnId.RecordVersion
            Return EBaseColumnId.RecordVersion
        End Select
      End Get
    End Property

  End Class


  ''' <summary>
  ''' List layout for Production-role items. It has the sixteen non-production columns plus
  ''' BadPartsThisCycle, placed between PartsPerCycle and RecordDateTimeStamp, for seventeen
  ''' columns.
  ''' </summary>
  Private Class IdentifierDncFileProductionListColumnDefinitions
    Inherits ColumnDefinitions

    Protected Sub New(di As MEvDataItem)
      MyBase.New(di)
    End Sub

    Public Shared Shadows Function Create(di As MEvDataItem) As IdentifierDncFileProductionListColumnDefinitions
      Dim o As New IdentifierDncFileProductionListColumnDefinitions(di)
      Dim i As IdentifierDncFileProductionListColumnDefinition.EColumnId
      For Each i In [Enum].GetValues(GetType(IdentifierDncFileProductionListColumnDefinition.EColumnId))
        Dim c As IdentifierDncFileProductionListColumnDefinition = IdentifierDncFileProductionListColumnDefinition.Create(i, di)
        If c IsNot Nothing Then
          o.MyList.Add(c)
        End If
      Next
      Return o
    End Function

  End Class

  ''' <summary>
  ''' Columns for the production DncFile list. BadPartsThisCycle maps to a base id with the two-line
  ''' header "Bad" and "Parts"; every other member matches the non-production list.
  ''' </summary>
  Private Class IdentifierDncFileProductionListColumnDefinition
    Inherits ColumnDefinition

    Public Enum EColumnId
      StartSerialNumber
      SerialNumber
      RecordId
      DncFileName
      DncFileVersion
      DncFileId
      IdleStartTimestamp
      IdleTime
      RunStartTimestamp
      StartTimeException
      RunEndTimestamp
      EndTimeException
      CycleTime
      PartsPerCycle
      BadPartsThisCycle
      RecordDateTimeStamp
      RecordVersion
    End Enum

    Private Sub New(columnId As EColumnId, di As MEvDataItem)
      MyBase.New(di)
      Me.ColumnId = columnId
    End Sub
    Public Shared Shadows Function Create(columnId As EColumnId, di As MEvDataItem) As IdentifierDncFileProductionListColumnDefinition
      If [Enum].IsDefined(GetType(EColumnId), columnId) Then
        Return New IdentifierDncFileProductionListColumnDefinition(columnId, di)
      Else
        Return Nothing
      End If
    End Function

    Private Property ColumnId As EColumnId = EColumnId.StartSerialNumber
    Public Overrides ReadOnly Property BaseColumnId As EBaseColumnId
      Get
        ' BadPartsThisCycle is the only case this mapping has beyond the non-production list's
        ' mapping.
        Select Case Me.ColumnId
          Case EColumnId.BadPartsThisCycle
            Return EBaseColumnId.BadPartsThisCycle
          Case EColumnId.CycleTime
            Return EBaseColumnId.CycleTime
          Case EColumnId.RecordDateTimeStamp
            Return EBaseColumnId.RecordDateTimeStamp
          Case EColumnId.DncFileId
            Return EBaseColumnId.DncFileId
          Case EColumnId.DncFileName
            Return EBaseColumnId.DncFileName
          Case EColumnId.DncFileVersion
            Return EBaseColumnId.DncFileVersion
          Case EColumnId.EndTimeException
            Return EBaseColumnId.EndTimeException
          Case EColumnId.IdleStartTimestamp
            Return EBaseColumnId.IdleStartTimestamp
          Case EColumnId.IdleTime
            Return EBaseColumnId.IdleTime
          Case EColumnId.PartsPerCycle
            Return EBaseColumnId.PartsPerCycle
          Case EColumnId.RunEndTimestamp
            Return EBaseColumnId.RunEndTimestamp
          Case EColumnId.RunStartTimestamp
            Return EBaseColumnId.RunStartTimestamp
          Case EColumnId.SerialNumber
            Return EBaseColumnId.SerialNumber
          Case EColumnId.RecordId
            Return EBaseColumnId.RecordId
          Case EColumnId.StartSerialNumber
            Return EBaseColumnId.StartSerialNumber
          Case EColumnId.StartTimeException
            Return EBaseColumnId.StartTimeException
          Case EColumnId.RecordVersion
            Return EBaseColumnId.RecordVersion
        End Select
      End Get
    End Property

  End Class


  ''' <summary>
  ''' Identity layout for UtilizationRole-identified items of any role. It has fifteen columns,
  ''' beginning with ValueRoleDescription, whose header is "Role", and carrying one serial number,
  ''' the DncFile name, version and id, parts per cycle, the extra-data pair and the edit history.
  ''' </summary>
  Private Class IdentifierDncFileIdentityColumnDefinitions
    Inherits ColumnDefinitions

    Protected Sub New(di As MEvDataItem)
      MyBase.New(di)
    End Sub

    Public Shared Shadows Function Create(di As MEvDataItem) As IdentifierDncFileIdentityColumnDefinitions
      Dim o As New IdentifierDncFileIdentityColumnDefinitions(di)
      Dim i As IdentifierDncFileIdentityColumnDefinition.EColumnId
      For Each i In [Enum].GetValues(GetType(IdentifierDncFileIdentityColumnDefinition.EColumnId))
        Dim c As IdentifierDncFileIdentityColumnDefinition = IdentifierDncFileIdentityColumnDefinition.Create(i, di)
        If c IsNot Nothing Then
          o.MyList.Add(c)
        End If
      Next
      Return o
    End Function

  End Class

  ''' <summary>
  ''' Suppressed variant of the DncFile identity layout. It appends the three suppression columns
  ''' after EditedByUserId, giving eighteen columns.
  ''' </summary>
  Private Class SuppressedIdentifierDncFileIdentityColumnDefinitions
    Inherits ColumnDefinitions

    Protected Sub New(di As MEvDataItem)
      MyBase.New(di)
    End Sub

    Public Shared Shadows Function Create(di As MEvDataItem) As SuppressedIdentifierDncFileIdentityColumnDefinitions
      Dim o As New SuppressedIdentifierDncFileIdentityColumnDefinitions(di)
      Dim i As SuppressedIdentifierDncFileIdentityColumnDefinition.EColumnId
      For Each i In [Enum].GetValues(GetType(SuppressedIdentifierDncFileIdentityColumnDefinition.EColumnId))
        Dim c As SuppressedIdentifierDncFileIdentityColumnDefinition = SuppressedIdentifierDncFileIdentityColumnDefinition.Create(i, di)
        If c IsNot Nothing Then
          o.MyList.Add(c)
        End If
      Next
      Return o
    End Function

  End Class


  ''' <summary>
  ''' Columns for the DncFile identity layout. They share the base Header except for SerialNumber,
  ''' which the override below relabels.
  ''' </summary>
  Private Class IdentifierDncFileIdentityColumnDefinition
    Inherits ColumnDefinition

    Public Enum EColumnId
      ValueRoleDescription
      SerialNumber
      RecordId
      DncFileName
      DncFileVersion
      DncFileId
      PartsPerCycle
      HasExtraData
      ExtraData
      RecordDateTimeStamp
      RecordVersion
      EditedDate
      EditSourceRecordId
      EditedByUserName
      EditedByUserId
    End Enum

    Private Sub New(columnId As EColumnId, di As MEvDataItem)
      MyBase.New(di)
      Me.ColumnId = columnId
    End Sub
    Public Shared Shadows Function Create(columnId As EColumnId, di As MEvDataItem) As IdentifierDncFileIdentityColumnDefinition
      If [Enum].IsDefined(GetType(EColumnId), columnId) Then
        Return New IdentifierDncFileIdentityColumnDefinition(columnId, di)
      Else
        Return Nothing
      End If
    End Function

    Private Property ColumnId As EColumnId = EColumnId.ValueRoleDescription
    ''' <summary>
    ''' Shows SerialNumber as "Serial Number" instead of the base "End Serial Number"; identity
    ''' layouts carry no StartSerialNumber column. Every other id, including the identifier-name
    ''' lookup for DncFileName, goes through MyBase.Header.
    ''' </summary>
    Public Overrides ReadOnly Property Header As String
      Get
        Select Case Me.ColumnId
          Case EColumnId.SerialNumber
            Return "Serial Number"
          Case Else
            Return MyBase.Header
        End Select
      End Get
    End Property
    ''' <summary>
    ''' Maps all fifteen members. There is no Case Else, so adding a member here without a case
    ''' returns Undefined rather than throwing.
    ''' </summary>
    Public Overrides ReadOnly Property BaseColumnId As EBaseColumnId
      Get
        Select Case Me.ColumnId
          Case EColumnId.RecordDateTimeStamp
            Return EBaseColumnId.RecordDateTimeStamp
          Case EColumnId.DncFileId
            Return EBaseColumnId.DncFileId
          Case EColumnId.DncFileName
            Return EBaseColumnId.DncFileName
          Case EColumnId.DncFileVersion
            Return EBaseColumnId.DncFileVersion
          Case EColumnId.PartsPerCycle
            Return EBaseColumnId.PartsPerCycle
          Case EColumnId.SerialNumber
            Return EBaseColumnId.SerialNumber
          Case EColumnId.RecordId
            Return EBaseColumnId.RecordId
          Case EColumnId.RecordVersion
            Return EBaseColumnId.RecordVersion
          Case EColumnId.EditSourceRecordId
            Return EBaseColumnId.EditSourceRecordId
          Case EColumnId.EditedByUserName
            Return EBaseColumnId.EditedByUserName
          Case EColumnId.EditedByUserId
            Return EBaseColumnId.EditedByUserId
          Case EColumnId.HasExtraData
            Return EBaseColumnId.HasExtraData
          Case EColumnId.ExtraData
            Return EBaseColumnId.ExtraData
          Case EColumnId.EditedDate
            Return EBaseColumnId.EditedDate
          Case EColumnId.ValueRoleDescription
            Return EBaseColumnId.ValueRoleDescription
        End Select
      End Get
    End Property
  End Class

  ''' <summary>
  ''' Columns for the suppressed DncFile identity layout. The SerialNumber relabel and the base-id
  ''' mapping match the unsuppressed class, plus the three suppression ids.
  ''' </summary>
  Private Class SuppressedIdentifierDncFileIdentityColumnDefinition
    Inherits ColumnDefinition

    Public Enum EColumnId
      ValueRoleDescription
      SerialNumber
      RecordId
      DncFileName
      DncFileVersion
      DncFileId
      PartsPerCycle
      HasExtraData
      ExtraData
      RecordDateTimeStamp
      RecordVersion
      EditedDate
      EditSourceRecordId
      EditedByUserName
      EditedByUserId
      SuppressedDate
      SuppressedByUserName
      SuppressedByUserId
    End Enum

    Private Sub New(columnId As EColumnId, di As MEvDataItem)
      MyBase.New(di)
      Me.ColumnId = columnId
    End Sub
    Public Shared Shadows Function Create(columnId As EColumnId, di As MEvDataItem) As SuppressedIdentifierDncFileIdentityColumnDefinition
      If [Enum].IsDefined(GetType(EColumnId), columnId) Then
        Return New SuppressedIdentifierDncFileIdentityColumnDefinition(columnId, di)
      Else
        Return Nothing
      End If
    End Function

    Private Property ColumnId As EColumnId = EColumnId.ValueRoleDescription
    ''' <summary>
    ''' Same SerialNumber relabel as the unsuppressed DncFile identity column, so both variants show
    ''' matching headers for their shared columns.
    ''' </summary>
    Public Overrides ReadOnly Property Header As String
      Get
        Select Case Me.ColumnId
          Case EColumnId.SerialNumber
            Return "Serial Number"
          Case Else
            Return MyBase.Header
        End Select
      End Get
    End Property
    ''' <summary>
    ''' Covers all eighteen members. The suppression ids map to the base ids with the same names, so
    ''' their binding strings are "SuppressedDate", "SuppressedByUserName" and "SuppressedByUserId".
    ''' </summary>
    Public Overrides ReadOnly Property BaseColumnId As EBaseColumnId
      Get
        Select Case Me.ColumnId
          Case EColumnId.RecordDateTimeStamp
            Return EBaseColumnId.RecordDateTimeStamp
          Case EColumnId.DncFileId
            Return EBaseColumnId.DncFileId
          Case EColumnId.DncFileName
            Return EBaseColumnId.DncFileName
          Case EColumnId.DncFileVersion
            Return EBaseColumnId.DncFileVersion
          Case EColumnId.PartsPerCycle
            Return EBaseColumnId.PartsPerCycle
          Case EColumnId.SerialNumber
            Return EBaseColumnId.SerialNumber
          Case EColumnId.RecordId
            Return EBaseColumnId.RecordId
          Case EColumnId.RecordVersion
            Return EBaseColumnId.RecordVersion
          Case EColumnId.EditSourceRecordId
            Return EBaseColumnId.EditSourceRecordId
          Case EColumnId.EditedByUserName
            Return EBaseColumnId.EditedByUserName
          Case EColumnId.EditedByUserId
            Return EBaseColumnId.EditedByUserId
          Case EColumnId.HasExtraData
            Return EBaseColumnId.HasExtraData
          Case EColumnId.ExtraData
            Return EBaseColumnId.ExtraData
          Case EColumnId.EditedDate
            Return EBaseColumnId.EditedDate
          Case EColumnId.SuppressedByUserId
            Return EBaseColumnId.SuppressedByUserId
          Case EColumnId.SuppressedByUserName
            Return EBaseColumnId.SuppressedByUserName
          Case EColumnId.SuppressedDate
            Return EBaseColumnId.SuppressedDate
          Case EColumnId.ValueRoleDescription
            Return EBaseColumnId.ValueRoleDescription
        End Select
      End Get
    End Property
  End Class

  ''' <summary>
  ''' Data layout for non-production UtilizationRole items. It has ten columns: HasPendingChanges,
  ''' record id, idle and run timings with their "(Ex)" columns, cycle time and parts per cycle.
  ''' There are no serial-number or DncFile columns.
  ''' </summary>
  Private Class IdentifierDncFileNonProductionDataColumnDefinitions
    Inherits ColumnDefinitions

    Protected Sub New(di As MEvDataItem)
      MyBase.New(di)
    End Sub

    Public Shared Shadows Function Create(di As MEvDataItem) As IdentifierDncFileNonProductionDataColumnDefinitions
      Dim o As New IdentifierDncFileNonProductionDataColumnDefinitions(di)
      Dim i As IdentifierDncFileNonProductionDataColumnDefinition.EColumnId
      For Each i In [Enum].GetValues(GetType(IdentifierDncFileNonProductionDataColumnDefinition.EColumnId))
        Dim c As IdentifierDncFileNonProductionDataColumnDefinition = IdentifierDncFileNonProductionDataColumnDefinition.Create(i, di)
        If c IsNot Nothing Then
          o.MyList.Add(c)
        End If
      Next
      Return o
    End Function

  End Class

  ''' <summary>
  ''' Columns for the non-production DncFile data layout. PartsPerCycle is the only column that sets
  ''' it apart from the user, text and no-identifier data layouts.
  ''' </summary>
  Private Class IdentifierDncFileNonProductionDataColumnDefinition
    Inherits ColumnDefinition

    Public Enum EColumnId
      HasPendingChanges
      RecordId
      IdleStartTimestamp
      IdleTime
      RunStartTimestamp
      StartTimeException
      RunEndTimestamp
      EndTimeException
      CycleTime
      PartsPerCycle
    End Enum


    Private Sub New(columnId As EColumnId, di As MEvDataItem)
      MyBase.New(di)
      Me.ColumnId = columnId
    End Sub
    Public Shared Shadows Function Create(columnId As EColumnId, di As MEvDataItem) As IdentifierDncFileNonProductionDataColumnDefinition
      If [Enum].IsDefined(GetType(EColumnId), columnId) Then
        Return New IdentifierDncFileNonProductionDataColumnDefinition(columnId, di)
      Else
        Return Nothing
      End If
    End Function

    Private Property ColumnId As EColumnId = EColumnId.HasPendingChanges
    ''' <summary>
    ''' There is no Case Else; all ten members are mapped, and an unmapped addition would return
    ''' Undefined.
    ''' </summary>
    Public Overrides ReadOnly Property BaseColumnId As EBaseColumnId
      Get
        Select Case Me.ColumnId
          Case EColumnId.CycleTime
            Return EBaseColumnId.CycleTime
          Case EColumnId.IdleStartTimestamp
            Return EBaseColumnId.IdleStartTimestamp
          Case EColumnId.IdleTime
            Return EBaseColumnId.IdleTime
          Case EColumnId.PartsPerCycle
            Return EBaseColumnId.PartsPerCycle
          Case EColumnId.RunEndTimestamp
            Return EBaseColumnId.RunEndTimestamp
          Case EColumnId.RunStartTimestamp
            Return EBaseColumnId.RunStartTimestamp
          Case EColumnId.RecordId
            Return EBaseColumnId.RecordId
          Case EColumnId.StartTimeException
            Return EBaseColumnId.StartTimeException
          Case EColumnId.EndTimeException
            Return EBaseColumnId.EndTimeException
          Case EColumnId.HasPendingChanges
            Return EBaseColumnId.HasPendingChanges
        End Select
      End Get
    End Property

  End Class


  ''' <summary>
  ''' Data layout for Production-role items: the ten non-production data columns with
  ''' BadPartsThisCycle added last, giving eleven columns.
  ''' </summary>
  Private Class IdentifierDncFileProductionDataColumnDefinitions
    Inherits ColumnDefinitions

    Protected Sub New(di As MEvDataItem)
      MyBase.New(di)
    End Sub

    Public Shared Shadows Function Create(di As MEvDataItem) As IdentifierDncFileProductionDataColumnDefinitions
      Dim o As New IdentifierDncFileProductionDataColumnDefinitions(di)
      Dim i As IdentifierDncFileProductionDataColumnDefinition.EColumnId
      For Each i In [Enum].GetValues(GetType(IdentifierDncFileProductionDataColumnDefinition.EColumnId))
        Dim c As IdentifierDncFileProductionDataColumnDefinition = IdentifierDncFileProductionDataColumnDefinition.Create(i, di)
        If c IsNot Nothing Then
          o.MyList.Add(c)
        End If
      Next
      Return o
    End Function

  End Class

  ''' <summary>
  ''' Columns for the production DncFile data layout. The only addition over the non-production set
  ''' is BadPartsThisCycle.
  ''' </summary>
  Private Class IdentifierDncFileProductionDataColumnDefinition
    Inherits ColumnDefinition

    Public Enum EColumnId
      HasPendingChanges
      RecordId
      IdleStartTimestamp
      IdleTime
      RunStartTimestamp
      StartTimeException
      RunEndTimestamp
      EndTimeException
      CycleTime
      PartsPerCycle
      BadPartsThisCycle
    End Enum


    Private Sub New(columnId As EColumnId, di As MEvDataItem)
      MyBase.New(di)
      Me.ColumnId = columnId
    End Sub
    Public Shared Shadows Function Create(columnId As EColumnId, di As MEvDataItem) As IdentifierDncFileProductionDataColumnDefinition
      If [Enum].IsDefined(GetType(EColumnId), columnId) Then
        Return New IdentifierDncFileProductionDataColumnDefinition(columnId, di)
      Else
        Return Nothing
      End If
    End Function

    Private Property ColumnId As EColumnId = EColumnId.HasPendingChanges
    ''' <summary>
    ''' BadPartsThisCycle is the one case beyond the non-production data mapping; the rest map name
    ''' for name.
    ''' </summary>
    Public Overrides ReadOnly Property BaseColumnId As EBaseColumnId
      Get
        Select Case Me.ColumnId
          Case EColumnId.BadPartsThisCycle
            Return EBaseColumnId.BadPartsThisCycle
          Case EColumnId.CycleTime
            Return EBaseColumnId.CycleTime
          Case EColumnId.IdleStartTimestamp
            Return EBaseColumnId.IdleStartTimestamp
          Case EColumnId.IdleTime
            Return EBaseColumnId.IdleTime
          Case EColumnId.PartsPerCycle
            Return EBaseColumnId.PartsPerCycle
          Case EColumnId.RunEndTimestamp
            Return EBaseColumnId.RunEndTimestamp
          Case EColumnId.RunStartTimestamp
            Return EBaseColumnId.RunStartTimestamp
          Case EColumnId.RecordId
            Return EBaseColumnId.RecordId
          Case EColumnId.StartTimeException
            Return EBaseColumnId.StartTimeException
          Case EColumnId.EndTimeException
            Return EBaseColumnId.EndTimeException
          Case EColumnId.HasPendingChanges
            Return EBaseColumnId.HasPendingChanges
        End Select
      End Get
    End Property

  End Class

#End Region

#Region "Identifier User"

  ''' <summary>
  ''' List layout for items identified by user. It has fourteen columns: the twelve columns of the
  ''' no-identifier list with UserName and UserId inserted after RecordId. Unlike the DncFile lists,
  ''' it has no PartsPerCycle column.
  ''' </summary>
  Private Class IdentifierUserListColumnDefinitions
    Inherits ColumnDefinitions

    Protected Sub New(di As MEvDataItem)
      MyBase.New(di)
    End Sub

    Public Shared Shadows Function Create(di As MEvDataItem) As IdentifierUserListColumnDefinitions
      Dim o As New IdentifierUserListColumnDefinitions(di)
      Dim i As IdentifierUserListColumnDefinition.EColumnId
      For Each i In [Enum].GetValues(GetType(IdentifierUserListColumnDefinition.EColumnId))
        Dim c As IdentifierUserListColumnDefinition = IdentifierUserListColumnDefinition.Create(i, di)
        If c IsNot Nothing Then
          o.MyList.Add(c)
        End If
      Next
      Return o
    End Function

  End Class

  ''' <summary>
  ''' Columns for the user list. The UserId header prefers the item's identifier name and falls back
  ''' to "User" and "Id" on two lines, while UserName keeps the fixed label.
  ''' </summary>
  Private Class IdentifierUserListColumnDefinition
    Inherits ColumnDefinition

    Public Enum EColumnId
      StartSerialNumber
      SerialNumber
      RecordId
      UserName
      UserId
      IdleStartTimestamp
      IdleTime
      RunStartTimestamp
      StartTimeException
      RunEndTimestamp
      EndTimeException
      CycleTime
      RecordDateTimeStamp
      RecordVersion
    End Enum

    Private Sub New(columnId As EColumnId, di As MEvDataItem)
      MyBase.New(di)
      Me.ColumnId = columnId
    End Sub
    Public Shared Shadows Function Create(columnId As EColumnId, di As MEvDataItem) As IdentifierUserListColumnDefinition
      If [Enum].IsDefined(GetType(EColumnId), columnId) Then
        Return New IdentifierUserListColumnDefinition(columnId, di)
      Else
        Return Nothing
      End If
    End Function

    Private Property ColumnId As EColumnId = EColumnId.StartSerialNumber
    ''' <summary>
    ''' Case Else throws InvalidOperationException. It cannot be reached through Create, because
    ''' ColumnId only ever holds members that passed IsDefined.
    ''' </summary>
    Public Overrides ReadOnly Property BaseColumnId As EBaseColumnId
      Get
        Select Case Me.ColumnId
          Case EColumnId.CycleTime
            Return EBaseColumnId.CycleTime
          Case EColumnId.RecordDateTimeStamp
            Return EBaseColumnId.RecordDateTimeStamp
          Case EColumnId.RecordVersion
            Return EBaseColumnId.RecordVersion
          Case EColumnId.EndTimeException
            Return EBaseColumnId.EndTimeException
          Case EColumnId.IdleStartTimestamp
            Return EBaseColumnId.IdleStartTimestamp
          Case EColumnId.IdleTime
            Return EBaseColumnId.IdleTime
          Case EColumnId.RunEndTimestamp
            Return EBaseColumnId.RunEndTimestamp
          Case EColumnId.RunStartTimestamp
            Return EBaseColumnId.RunStartTimestamp
          Case EColumnId.SerialNumber
            Return EBaseColumnId.SerialNumber
          Case EColumnId.RecordId
            Return EBaseColumnId.RecordId
          Case EColumnId.StartSerialNumber
            Return EBaseColumnId.StartSerialNumber
          Case EColumnId.StartTimeException
            Return EBaseColumnId.StartTimeException
          Case EColumnId.UserId
            Return EBaseColumnId.UserId
          Case EColumnId.UserName
            Return EBaseColumnId.UserName
          Case Else
            Throw New InvalidOperationException("Invalid ColumnId value")
        End Select
      End Get
    End Property

  End Class


  ''' <summary>
  ''' Identity layout for user-identified items. It has thirteen columns: role, serial number,
  ''' record id, UserName and UserId, the extra-data pair, record timestamp and version, and the
  ''' edit history.
  ''' </summary>
  Private Class IdentifierUserIdentityColumnDefinitions
    Inherits ColumnDefinitions

    Protected Sub New(di As MEvDataItem)
      MyBase.New(di)
    End Sub

    Public Shared Shadows Function Create(di As MEvDataItem) As IdentifierUserIdentityColumnDefinitions
      Dim o As New IdentifierUserIdentityColumnDefinitions(di)
      Dim i As IdentifierUserIdentityColumnDefinition.EColumnId
      For Each i In [Enum].GetValues(GetType(IdentifierUserIdentityColumnDefinition.EColumnId))
        Dim c As IdentifierUserIdentityColumnDefinition = IdentifierUserIdentityColumnDefinition.Create(i, di)
        If c IsNot Nothing Then
          o.MyList.Add(c)
        End If
      Next
      Return o
    End Function

  End Class

  ''' <summary>
  ''' Suppressed variant of the user identity layout, with the three suppression columns appended
  ''' for sixteen in all.
  ''' </summary>
  Private Class SuppressedIdentifierUserIdentityColumnDefinitions
    Inherits ColumnDefinitions

    Protected Sub New(di As MEvDataItem)
      MyBase.New(di)
    End Sub

    Public Shared Shadows Function Create(di As MEvDataItem) As SuppressedIdentifierUserIdentityColumnDefinitions
      Dim o As New SuppressedIdentifierUserIdentityColumnDefinitions(di)
      Dim i As SuppressedIdentifierUserIdentityColumnDefinition.EColumnId
      For Each i In [Enum].GetValues(GetType(SuppressedIdentifierUserIdentityColumnDefinition.EColumnId))
        Dim c As SuppressedIdentifierUserIdentityColumnDefinition = SuppressedIdentifierUserIdentityColumnDefinition.Create(i, di)
        If c IsNot Nothing Then
          o.MyList.Add(c)
        End If
      Next
      Return o
    End Function

  End Class


  ''' <summary>
  ''' Columns for the user identity layout. They share the SerialNumber relabel used by every
  ''' identity column class here.
  ''' </summary>
  Private Class IdentifierUserIdentityColumnDefinition
    Inherits ColumnDefinition

    Public Enum EColumnId
      ValueRoleDescription
      SerialNumber
      RecordId
      UserName
      UserId
      HasExtraData
      ExtraData
      RecordDateTimeStamp
      RecordVersion
      EditedDate
      EditSourceRecordId
      EditedByUserName
      EditedByUserId
    End Enum

    Private Sub New(columnId As EColumnId, di As MEvDataItem)
      MyBase.New(di)
      Me.ColumnId = columnId
    End Sub
    Public Shared Shadows Function Create(columnId As EColumnId, di As MEvDataItem) As IdentifierUserIdentityColumnDefinition
      If [Enum].IsDefined(GetType(EColumnId), columnId) Then
        Return New IdentifierUserIdentityColumnDefinition(columnId, di)
      Else
        Return Nothing
      End If
    End Function

    Private Property ColumnId As EColumnId = EColumnId.ValueRoleDescription
    ''' <summary>
    ''' Relabels SerialNumber as "Serial Number". UserId still reaches the base Header and so still
    ''' prefers the item's identifier name.
    ''' </summary>
    Public Overrides ReadOnly Property Header As String
      Get
        Select Case Me.ColumnId
          Case EColumnId.SerialNumber
            Return "Serial Number"
          Case Else
            Return MyBase.Header
        End Select
      End Get
    End Property
    ''' <summary>
    ''' Maps all thirteen members. The Case Else throw is unreachable through Create, for the same
    ''' IsDefined reason as in the user list column.
    ''' </summary>
    Public Overrides ReadOnly Property BaseColumnId As EBaseColumnId
      Get
        Select Case Me.ColumnId
          Case EColumnId.RecordDateTimeStamp
            Return EBaseColumnId.RecordDateTimeStamp
          Case EColumnId.RecordVersion
            Return EBaseColumnId.RecordVersion
          Case EColumnId.EditSourceRecordId
            Return EBaseColumnId.EditSourceRecordId
          Case EColumnId.EditedByUserName
            Return EBaseColumnId.EditedByUserName
          Case EColumnId.EditedByUserId
            Return EBaseColumnId.EditedByUserId
          Case EColumnId.HasExtraData
            Return EBaseColumnId.HasExtraData
          Case EColumnId.ExtraData
            Return EBaseColumnId.ExtraData
          Case EColumnId.EditedDate
            Return EBaseColumnId.EditedDate
          Case EColumnId.SerialNumber
            Return EBaseColumnId.SerialNumber
          Case EColumnId.RecordId
            Return EBaseColumnId.RecordId
          Case EColumnId.UserId
            Return EBaseColumnId.UserId
          Case EColumnId.UserName
            Return EBaseColumnId.UserName
          Case EColumnId.ValueRoleDescription
            Return EBaseColumnId.ValueRoleDescription
          Case Else
            Throw New InvalidOperationException("Invalid ColumnId value")
        End Select
      End Get
    End Property
  End Class

  ''' <summary>
  ''' Columns for the suppressed user identity layout: the user identity ids followed by
  ''' SuppressedDate, SuppressedByUserName and SuppressedByUserId.
  ''' </summary>
  Private Class SuppressedIdentifierUserIdentityColumnDefinition
    Inherits ColumnDefinition

    Public Enum EColumnId
      ValueRoleDescription
      SerialNumber
      RecordId
      UserName
      UserId
      HasExtraData
      ExtraData
      RecordDateTimeStamp
      RecordVersion
      EditedDate
      EditSourceRecordId
      EditedByUserName
      EditedByUserId
      SuppressedDate
      SuppressedByUserName
      SuppressedByUserId
    End Enum

    Private Sub New(columnId As EColumnId, di As MEvDataItem)
      MyBase.New(di)
      Me.ColumnId = columnId
    End Sub
    Public Shared Shadows Function Create(columnId As EColumnId, di As MEvDataItem) As SuppressedIdentifierUserIdentityColumnDefinition
      If [Enum].IsDefined(GetType(EColumnId), columnId) Then
        Return New SuppressedIdentifierUserIdentityColumnDefinition(columnId, di)
      Else
        Return Nothing
      End If
    End Function

    Private Property ColumnId As EColumnId = EColumnId.ValueRoleDescription
    ''' <summary>
    ''' Same SerialNumber relabel as the unsuppressed user identity column; other ids defer to the
    ''' base.
    ''' </summary>
    Public Overrides ReadOnly Property Header As String
      Get
        Select Case Me.ColumnId
          Case EColumnId.SerialNumber
            Return "Serial Number"
          Case Else
            Return MyBase.Header
        End Select
      End Get
    End Property
    ''' <summary>
    ''' All sixteen members are mapped. An id outside the enum would throw here instead of showing
    ''' an Undefined header.
    ''' </summary>
    Public Overrides ReadOnly Property BaseColumnId As EBaseColumnId
      Get
        Select Case Me.ColumnId
          Case EColumnId.RecordDateTimeStamp
            Return EBaseColumnId.RecordDateTimeStamp
          Case EColumnId.RecordVersion
            Return EBaseColumnId.RecordVersion
          Case EColumnId.EditSourceRecordId
            Return EBaseColumnId.EditSourceRecordId
          Case EColumnId.EditedByUserName
            Return EBaseColumnId.EditedByUserName
          Case EColumnId.EditedByUserId
            Return EBaseColumnId.EditedByUserId
          Case EColumnId.HasExtraData
            Return EBaseColumnId.HasExtraData
          Case EColumnId.ExtraData
            Return EBaseColumnId.ExtraData
          Case EColumnId.EditedDate
            Return EBaseColumnId.EditedDate
          Case EColumnId.SuppressedByUserId
            Return EBaseColumnId.SuppressedByUserId
          Case EColumnId.SuppressedByUserName
            Return EBaseColumnId.SuppressedByUserName
          Case EColumnId.SuppressedDate
            Return EBaseColumnId.SuppressedDate
          Case EColumnId.SerialNumber
            Return EBaseColumnId.SerialNumber
          Case EColumnId.RecordId
            Return EBaseColumnId.RecordId
          Case EColumnId.UserId
            Return EBaseColumnId.UserId
          Case EColumnId.UserName
            Return EBaseColumnId.UserName
          Case EColumnId.ValueRoleDescription
            Return EBaseColumnId.ValueRoleDescription
          Case Else
            Throw New InvalidOperationException("Invalid ColumnId value")
        End Select
      End Get
    End Property
  End Class

  ''' <summary>
  ''' Data layout for user-identified items. It has nine columns, HasPendingChanges through
  ''' CycleTime, the same set as the text and no-identifier data layouts and without any user
  ''' columns.
  ''' </summary>
  Private Class IdentifierUserDataColumnDefinitions
    Inherits ColumnDefinitions

    Protected Sub New(di As MEvDataItem)
      MyBase.New(di)
    End Sub

    Public Shared Shadows Function Create(di As MEvDataItem) As IdentifierUserDataColumnDefinitions
      Dim o As New IdentifierUserDataColumnDefinitions(di)
      Dim i As IdentifierUserDataColumnDefinition.EColumnId
      For Each i In [Enum].GetValues(GetType(IdentifierUserDataColumnDefinition.EColumnId))
        Dim c As IdentifierUserDataColumnDefinition = IdentifierUserDataColumnDefinition.Create(i, di)
        If c IsNot Nothing Then
          o.MyList.Add(c)
        End If
      Next
      Return o
    End Function

  End Class

  ''' <summary>
  ''' Columns for the user data layout. Its members and their order match
  ''' IdentifierTextDataColumnDefinition and IdentifierNoneDataColumnDefinition exactly.
  ''' </summary>
  Private Class IdentifierUserDataColumnDefinition
    Inherits ColumnDefinition

    Public Enum EColumnId
      HasPendingChanges
      RecordId
      IdleStartTimestamp
      IdleTime
      RunStartTimestamp
      StartTimeException
      RunEndTimestamp
      EndTimeException
      CycleTime
    End Enum


    Private Sub New(columnId As EColumnId, di As MEvDataItem)
      MyBase.New(di)
      Me.ColumnId = columnId
    End Sub
    Public Shared Shadows Function Create(columnId As EColumnId, di As MEvDataItem) As IdentifierUserDataColumnDefinition
      If [Enum].IsDefined(GetType(EColumnId), columnId) Then
        Return New IdentifierUserDataColumnDefinition(columnId, di)
      Else
        Return Nothing
      End If
    End Function

    Private Property ColumnId As EColumnId = EColumnId.HasPendingChanges
    ''' <summary>
    ''' Maps the nine members and throws for anything else. Through Create, the throw is
    ''' unreachable.
    ''' </summary>
    Public Overrides ReadOnly Property BaseColumnId As EBaseColumnId
      Get
        Select Case Me.ColumnId
          Case EColumnId.CycleTime
            Return EBaseColumnId.CycleTime
          Case EColumnId.EndTimeException
            Return EBaseColumnId.EndTimeException
          Case EColumnId.IdleStartTimestamp
            Return EBaseColumnId.IdleStartTimestamp
          Case EColumnId.IdleTime
            Return EBaseColumnId.IdleTime
          Case EColumnId.RunEndTimestamp
            Return EBaseColumnId.RunEndTimestamp
          Case EColumnId.RunStartTimestamp
            Return EBaseColumnId.RunStartTimestamp
          Case EColumnId.RecordId
            Return EBaseColumnId.RecordId
          Case EColumnId.StartTimeException
            Return EBaseColumnId.StartTimeException
          Case EColumnId.HasPendingChanges
            Return EBaseColumnId.HasPendingChanges
          Case Else
            Throw New InvalidOperationException("Invalid ColumnId value")
        End Select
      End Get
    End Property

  End Class

#End Region

#Region "Identifier Text"

  ''' <summary>
  ''' List layout for items whose identifier is neither a utilization role nor a user. It has
  ''' thirteen columns: the no-identifier list with IdText inserted after RecordId.
  ''' </summary>
  Private Class IdentifierTextListColumnDefinitions
    Inherits ColumnDefinitions

    Protected Sub New(di As MEvDataItem)
      MyBase.New(di)
    End Sub

    Public Shared Shadows Function Create(di As MEvDataItem) As IdentifierTextListColumnDefinitions
      Dim o As New IdentifierTextListColumnDefinitions(di)
      Dim i As IdentifierTextListColumnDefinition.EColumnId
      For Each i In [Enum].GetValues(GetType(IdentifierTextListColumnDefinition.EColumnId))
        Dim c As IdentifierTextListColumnDefinition = IdentifierTextListColumnDefinition.Create(i, di)
        If c IsNot Nothing Then
          o.MyList.Add(c)
        End If
      Next
      Return o
    End Function

  End Class

  ''' <summary>
  ''' Columns for the text-identifier list. The IdText header prefers the item's identifier name and
  ''' otherwise reads "Id Text".
  ''' </summary>
  Private Class IdentifierTextListColumnDefinition
    Inherits ColumnDefinition

    Public Enum EColumnId
      StartSerialNumber
      SerialNumber
      RecordId
      IdText
      IdleStartTimestamp
      IdleTime
      RunStartTimestamp
      StartTimeException
      RunEndTimestamp
      EndTimeException
      CycleTime
      RecordDateTimeStamp
      RecordVersion
    End Enum

    Private Sub New(columnId As EColumnId, di As MEvDataItem)
      MyBase.New(di)
      Me.ColumnId = columnId
    End Sub
    Public Shared Shadows Function Create(columnId As EColumnId, di As MEvDataItem) As IdentifierTextListColumnDefinition
      If [Enum].IsDefined(GetType(EColumnId), columnId) Then
        Return New IdentifierTextListColumnDefinition(columnId, di)
      Else
        Return Nothing
      End If
    End Function

    ''' <summary>
    ''' Unlike most column classes here, ColumnId is Public with a public setter, so code inside
    ''' this container can retarget a built column. Header and BindingSource follow the new value,
    ''' and setting a value outside EColumnId makes BaseColumnId throw.
    ''' </summary>
    Public Property ColumnId As EColumnId = EColumnId.StartSerialNumber
    Public Overrides ReadOnly Property BaseColumnId As EBaseColumnId
      Get
        ' Maps all thirteen members; the Case Else throw guards only values set directly through
        ' the public ColumnId.
        Select Case Me.ColumnId
          Case EColumnId.CycleTime
            Return EBaseColumnId.CycleTime
          Case EColumnId.RecordDateTimeStamp
            Return EBaseColumnId.RecordDateTimeStamp
          Case EColumnId.RecordVersion
            Return EBaseColumnId.RecordVersion
          Case EColumnId.EndTimeException
            Return EBaseColumnId.EndTimeException
          Case EColumnId.IdleStartTimestamp
            Return EBaseColumnId.IdleStartTimestamp
          Case EColumnId.IdleTime
            Return EBaseColumnId.IdleTime
          Case EColumnId.IdText
            Return EBaseColumnId.IdText
          Case EColumnId.RunEndTimestamp
            Return EBaseColumnId.RunEndTimestamp
          Case EColumnId.RunStartTimestamp
            Return EBaseColumnId.RunStartTimestamp
          Case EColumnId.SerialNumber
            Return EBaseColumnId.SerialNumber
          Case EColumnId.RecordId
            Return EBaseColumnId.RecordId
          Case EColumnId.StartSerialNumber
            Return EBaseColumnId.StartSerialNumber
          Case EColumnId.StartTimeException
            Return EBaseColumnId.StartTimeException
          Case Else
            Throw New InvalidOperationException("Invalid ColumnId value")
        End Select
      End Get
    End Property

  End Class


  ''' <summary>
  ''' Identity layout for text-identified items. It has twelve columns: role, serial number, record
  ''' id, IdText, the extra-data pair, record timestamp and version, and the edit history.
  ''' </summary>
  Private Class IdentifierTextIdentityColumnDefinitions
    Inherits ColumnDefinitions

    Protected Sub New(di As MEvDataItem)
      MyBase.New(di)
    End Sub

    Public Shared Shadows Function Create(di As MEvDataItem) As IdentifierTextIdentityColumnDefinitions
      Dim o As New IdentifierTextIdentityColumnDefinitions(di)
      Dim i As IdentifierTextIdentityColumnDefinition.EColumnId
      For Each i In [Enum].GetValues(GetType(IdentifierTextIdentityColumnDefinition.EColumnId))
        Dim c As IdentifierTextIdentityColumnDefinition = IdentifierTextIdentityColumnDefinition.Create(i, di)
        If c IsNot Nothing Then
          o.MyList.Add(c)
        End If
      Next
      Return o
    End Function

  End Class

  ''' <summary>
  ''' Suppressed variant of the text identity layout, with the three suppression columns appended
  ''' for fifteen in all.
  ''' </summary>
  Private Class SuppressedIdentifierTextIdentityColumnDefinitions
    Inherits ColumnDefinitions

    Protected Sub New(di As MEvDataItem)
      MyBase.New(di)
    End Sub

    Public Shared Shadows Function Create(di As MEvDataItem) As SuppressedIdentifierTextIdentityColumnDefinitions
      Dim o As New SuppressedIdentifierTextIdentityColumnDefinitions(di)
      Dim i As SuppressedIdentifierTextIdentityColumnDefinition.EColumnId
      For Each i In [Enum].GetValues(GetType(SuppressedIdentifierTextIdentityColumnDefinition.EColumnId))
        Dim c As SuppressedIdentifierTextIdentityColumnDefinition = SuppressedIdentifierTextIdentityColumnDefinition.Create(i, di)
        If c IsNot Nothing Then
          o.MyList.Add(c)
        End If
      Next
      Return o
    End Function

  End Class


  ''' <summary>
  ''' Columns for the text identity layout. Like the text list column, it exposes ColumnId publicly,
  ''' so the SerialNumber relabel applies to whatever value ColumnId currently holds.
  ''' </summary>
  Private Class IdentifierTextIdentityColumnDefinition
    Inherits ColumnDefinition

    Public Enum EColumnId
      ValueRoleDescription
      SerialNumber
      RecordId
      IdText
      HasExtraData
      ExtraData
      RecordDateTimeStamp
      RecordVersion
      EditedDate
      EditSourceRecordId
      EditedByUserName
      EditedByUserId
    End Enum

    Private Sub New(columnId As EColumnId, di As MEvDataItem)
      MyBase.New(di)
      Me.ColumnId = columnId
    End Sub
    Public Shared Shadows Function Create(columnId As EColumnId, di As MEvDataItem) As IdentifierTextIdentityColumnDefinition
      If [Enum].IsDefined(GetType(EColumnId), columnId) Then
        Return New IdentifierTextIdentityColumnDefinition(columnId, di)
      Else
        Return Nothing
      End If
    End Function

    ''' <summary>
    ''' Public and settable, as in the text list column. Changing it after Create changes this
    ''' column's header and binding string in place.
    ''' </summary>
    Public Property ColumnId As EColumnId = EColumnId.ValueRoleDescription
    ''' <summary>
    ''' Relabels SerialNumber as "Serial Number"; IdText and every other id take the base label.
    ''' </summary>
    Public Overrides ReadOnly Property Header As String
      Get
        Select Case Me.ColumnId
          Case EColumnId.SerialNumber
            Return "Serial Number"
          Case Else
            Return MyBase.Header
        End Select
      End Get
    End Property
    ''' <summary>
    ''' Maps all twelve members. The Case Else throw is reachable only by assigning an undefined
    ''' value to the public ColumnId.
    ''' </summary>
    Public Overrides ReadOnly Property BaseColumnId As EBaseColumnId
      Get
        Select Case Me.ColumnId
          Case EColumnId.RecordDateTimeStamp
            Return EBaseColumnId.RecordDateTimeStamp
          Case EColumnId.RecordVersion
            Return EBaseColumnId.RecordVersion
          Case EColumnId.EditSourceRecordId
            Return EBaseColumnId.EditSourceRecordId
          Case EColumnId.EditedByUserName
            Return EBaseColumnId.EditedByUserName
          Case EColumnId.EditedByUserId
            Return EBaseColumnId.EditedByUserId
          Case EColumnId.HasExtraData
            Return EBaseColumnId.HasExtraData
          Case EColumnId.ExtraData
            Return EBaseColumnId.ExtraData
          Case EColumnId.EditedDate
            Return EBaseColumnId.EditedDate
          Case EColumnId.IdText
            Return EBaseColumnId.IdText
          Case EColumnId.SerialNumber
            Return EBaseColumnId.SerialNumber
          Case EColumnId.RecordId
            Return EBaseColumnId.RecordId
          Case EColumnId.ValueRoleDescription
            Return EBaseColumnId.ValueRoleDescription
          Case Else
            Throw New InvalidOperationException("Invalid ColumnId value")
        End Select
      End Get
    End Property
  End Class

  ''' <summary>
  ''' Columns for the suppressed text identity layout: the text identity ids plus the three
  ''' suppression ids, fifteen in all.
  ''' </summary>
  Private Class SuppressedIdentifierTextIdentityColumnDefinition
    Inherits ColumnDefinition

    Public Enum EColumnId
      ValueRoleDescription
      SerialNumber
      RecordId
      IdText
      HasExtraData
      ExtraData
      RecordDateTimeStamp
      RecordVersion
      EditedDate
      EditSourceRecordId
      EditedByUserName
      EditedByUserId
      SuppressedDate
      SuppressedByUserName
      SuppressedByUserId
    End Enum

    Private Sub New(columnId As EColumnId, di As MEvDataItem)
      MyBase.New(di)
      Me.ColumnId = columnId
    End Sub
    Public Shared Shadows Function Create(columnId As EColumnId, di As MEvDataItem) As SuppressedIdentifierTextIdentityColumnDefinition
      If [Enum].IsDefined(GetType(EColumnId), columnId) Then
        Return New SuppressedIdentifierTextIdentityColumnDefinition(columnId, di)
      Else
        Return Nothing
      End If
    End Function

    ''' <summary>
    ''' Public and settable, like the other text-identifier column classes; only code inside this
    ''' container can reach it, because the class is Private.
    ''' </summary>
    Public Property ColumnId As EColumnId = EColumnId.ValueRoleDescription
    ''' <summary>
    ''' Same SerialNumber relabel as the other identity columns; everything else falls through to
    ''' MyBase.Header.
    ''' </summary>
    Public Overrides ReadOnly Property Header As String
      Get
        Select Case Me.ColumnId
          Case EColumnId.SerialNumber
            Return "Serial Number"
          Case Else
            Return MyBase.Header
        End Select
      End Get
    End Property
    ''' <summary>
    ''' Maps all fifteen members, with the suppression ids listed before IdText. The case order does
    ''' not affect column order.
    ''' </summary>
    Public Overrides ReadOnly Property BaseColumnId As EBaseColumnId
      Get
        Select Case Me.ColumnId
          Case EColumnId.RecordDateTimeStamp
            Return EBaseColumnId.RecordDateTimeStamp
          Case EColumnId.RecordVersion
            Return EBaseColumnId.RecordVersion
          Case EColumnId.EditSourceRecordId
            Return EBaseColumnId.EditSourceRecordId
          Case EColumnId.EditedByUserName
            Return EBaseColumnId.EditedByUserName
          Case EColumnId.EditedByUserId
            Return EBaseColumnId.EditedByUserId
          Case EColumnId.HasExtraData
            Return EBaseColumnId.HasExtraData
          Case EColumnId.ExtraData
            Return EBaseColumnId.ExtraData
          Case EColumnId.EditedDate
            Return EBaseColumnId.EditedDate
          Case EColumnId.SuppressedByUserId
            Return EBaseColumnId.SuppressedByUserId
          Case EColumnId.SuppressedByUserName
            Return EBaseColumnId.SuppressedByUserName
          Case EColumnId.SuppressedDate
            Return EBaseColumnId.SuppressedDate
          Case EColumnId.IdText
            Return EBaseColumnId.IdText
          Case EColumnId.SerialNumber
            Return EBaseColumnId.SerialNumber
          Case EColumnId.RecordId
            Return EBaseColumnId.RecordId
          Case EColumnId.ValueRoleDescription
            Return EBaseColumnId.ValueRoleDescription
          Case Else
            Throw New InvalidOperationException("Invalid ColumnId value")
        End Select
      End Get
    End Property
  End Class

  ''' <summary>
  ''' Data layout for text-identified items: the same nine columns as the user and no-identifier
  ''' data layouts, with no IdText column.
  ''' </summary>
  Private Class IdentifierTextDataColumnDefinitions
    Inherits ColumnDefinitions

    Protected Sub New(di As MEvDataItem)
      MyBase.New(di)
    End Sub

    Public Shared Shadows Function Create(di As MEvDataItem) As IdentifierTextDataColumnDefinitions
      Dim o As New IdentifierTextDataColumnDefinitions(di)
      Dim i As IdentifierTextDataColumnDefinition.EColumnId
      For Each i In [Enum].GetValues(GetType(IdentifierTextDataColumnDefinition.EColumnId))
        Dim c As IdentifierTextDataColumnDefinition = IdentifierTextDataColumnDefinition.Create(i, di)
        If c IsNot Nothing Then
          o.MyList.Add(c)
        End If
      Next
      Return o
    End Function

  End Class

  ''' <summary>
  ''' Columns for the text data layout. Its enum matches the user and no-identifier data enums
  ''' member for member, so the three layouts produce identical column lists.
  ''' </summary>
  Private Class IdentifierTextDataColumnDefinition
    Inherits ColumnDefinition

    Public Enum EColumnId
      HasPendingChanges
      RecordId
      IdleStartTimestamp
      IdleTime
      RunStartTimestamp
      StartTimeException
      RunEndTimestamp
      EndTimeException
      CycleTime
    End Enum


    Private Sub New(columnId As EColumnId, di As MEvDataItem)
      MyBase.New(di)
      Me.ColumnId = columnId
    End Sub
    Public Shared Shadows Function Create(columnId As EColumnId, di As MEvDataItem) As IdentifierTextDataColumnDefinition
      If [Enum].IsDefined(GetType(EColumnId), columnId) Then
        Return New IdentifierTextDataColumnDefinition(columnId, di)
      Else
        Return Nothing
      End If
    End Function

    ''' <summary>
    ''' Public and settable, as in the other text-identifier columns. A new value takes effect the
    ''' next time BaseColumnId is read.
    ''' </summary>
    Public Property ColumnId As EColumnId = EColumnId.HasPendingChanges
    ''' <summary>
    ''' Maps the nine members. The throw is reachable only through a direct assignment of an
    ''' undefined value to ColumnId.
    ''' </summary>
    Public Overrides ReadOnly Property BaseColumnId As EBaseColumnId
      Get
        Select Case Me.ColumnId
          Case EColumnId.CycleTime
            Return EBaseColumnId.CycleTime
          Case EColumnId.EndTimeException
            Return EBaseColumnId.EndTimeException
          Case EColumnId.IdleStartTimestamp
            Return EBaseColumnId.IdleStartTimestamp
          Case EColumnId.IdleTime
            Return EBaseColumnId.IdleTime
          Case EColumnId.RunEndTimestamp
            Return EBaseColumnId.RunEndTimestamp
          Case EColumnId.RunStartTimestamp
            Return EBaseColumnId.RunStartTimestamp
          Case EColumnId.RecordId
            Return EBaseColumnId.RecordId
          Case EColumnId.StartTimeException
            Return EBaseColumnId.StartTimeException
          Case EColumnId.HasPendingChanges
            Return EBaseColumnId.HasPendingChanges
          Case Else
            Throw New InvalidOperationException("Invalid ColumnId value")
        End Select
      End Get
    End Property

  End Class

#End Region

#Region "Identifier None"

  ''' <summary>
  ''' List layout for items that require no identifier. It has twelve columns: start and end serial
  ''' numbers, record id, idle and run timings with their "(Ex)" columns, cycle time, and the record
  ''' timestamp and version.
  ''' </summary>
  Private Class IdentifierNoneListColumnDefinitions
    Inherits ColumnDefinitions

    Protected Sub New(di As MEvDataItem)
      MyBase.New(di)
    End Sub

    Public Shared Shadows Function Create(di As MEvDataItem) As IdentifierNoneListColumnDefinitions
      Dim o As New IdentifierNoneListColumnDefinitions(di)
      Dim i As IdentifierNoneListColumnDefinition.EColumnId
      For Each i In [Enum].GetValues(GetType(IdentifierNoneListColumnDefinition.EColumnId))
        Dim c As IdentifierNoneListColumnDefinition = IdentifierNoneListColumnDefinition.Create(i, di)
        If c IsNot Nothing Then
          o.MyList.Add(c)
        End If
      Next
      Return o
    End Function

  End Class

  ''' <summary>
  ''' Columns for the no-identifier list. None of its ids reads the data item's identifier name, so
  ''' every header here is a fixed label.
  ''' </summary>
  Private Class IdentifierNoneListColumnDefinition
    Inherits ColumnDefinition

    Public Enum EColumnId
      StartSerialNumber
      SerialNumber
      RecordId
      IdleStartTimestamp
      IdleTime
      RunStartTimestamp
      StartTimeException
      RunEndTimestamp
      EndTimeException
      CycleTime
      RecordDateTimeStamp
      RecordVersion
    End Enum

    Private Sub New(columnId As EColumnId, di As MEvDataItem)
      MyBase.New(di)
      Me.ColumnId = columnId
    End Sub
    Public Shared Shadows Function Create(columnId As EColumnId, di As MEvDataItem) As IdentifierNoneListColumnDefinition
      If [Enum].IsDefined(GetType(EColumnId), columnId) Then
        Return New IdentifierNoneListColumnDefinition(columnId, di)
      Else
        Return Nothing
      End If
    End Function

    ''' <summary>
    ''' Private, with the first member as initial value; Create always replaces it.
    ''' </summary>
    Private Property ColumnId As EColumnId = EColumnId.StartSerialNumber
    ''' <summary>
    ''' The cases follow enum order here. Case Else throws, but Create's IsDefined check keeps it
    ''' unreachable.
    ''' </summary>
    Public Overrides ReadOnly Property BaseColumnId As EBaseColumnId
      Get
        Select Case Me.ColumnId
          Case EColumnId.StartSerialNumber
            Return EBaseColumnId.StartSerialNumber
          Case EColumnId.SerialNumber
            Return EBaseColumnId.SerialNumber
          Case EColumnId.RecordId
            Return EBaseColumnId.RecordId
          Case EColumnId.IdleStartTimestamp
            Return EBaseColumnId.IdleStartTimestamp
          Case EColumnId.IdleTime
            Return EBaseColumnId.IdleTime
          Case EColumnId.RunStartTimestamp
            Return EBaseColumnId.RunStartTimestamp
          Case EColumnId.StartTimeException
            Return EBaseColumnId.StartTimeException
          Case EColumnId.RunEndTimestamp
            Return EBaseColumnId.RunEndTimestamp
          Case EColumnId.EndTimeException
            Return EBaseColumnId.EndTimeException
          Case EColumnId.CycleTime
            Return EBaseColumnId.CycleTime
          Case EColumnId.RecordDateTimeStamp
            Return EBaseColumnId.RecordDateTimeStamp
          Case EColumnId.RecordVersion
            Return EBaseColumnId.RecordVersion
          Case Else
            Throw New InvalidOperationException("Invalid ColumnId value")
        End Select
      End Get
    End Property

  End Class

  ''' <summary>
  ''' Identity layout for items without an identifier. It has eleven columns: role, serial number,
  ''' record id, the extra-data pair, record timestamp and version, and the edit history.
  ''' </summary>
  Private Class IdentifierNoneIdentityColumnDefinitions
    Inherits ColumnDefinitions

    Protected Sub New(di As MEvDataItem)
      MyBase.New(di)
    End Sub

    Public Shared Shadows Function Create(di As MEvDataItem) As IdentifierNoneIdentityColumnDefinitions
      Dim o As New IdentifierNoneIdentityColumnDefinitions(di)
      Dim i As IdentifierNoneIdentityColumnDefinition.EColumnId
      For Each i In [Enum].GetValues(GetType(IdentifierNoneIdentityColumnDefinition.EColumnId))
        Dim c As IdentifierNoneIdentityColumnDefinition = IdentifierNoneIdentityColumnDefinition.Create(i, di)
        If c IsNot Nothing Then
          o.MyList.Add(c)
        End If
      Next
      Return o
    End Function

  End Class

  ''' <summary>
  ''' Suppressed variant of the no-identifier identity layout, with the three suppression columns
  ''' appended for fourteen in all.
  ''' </summary>
  Private Class SuppressedIdentifierNoneIdentityColumnDefinitions
    Inherits ColumnDefinitions

    Protected Sub New(di As MEvDataItem)
      MyBase.New(di)
    End Sub

    Public Shared Shadows Function Create(di As MEvDataItem) As SuppressedIdentifierNoneIdentityColumnDefinitions
      Dim o As New SuppressedIdentifierNoneIdentityColumnDefinitions(di)
      Dim i As SuppressedIdentifierNoneIdentityColumnDefinition.EColumnId
      For Each i In [Enum].GetValues(GetType(SuppressedIdentifierNoneIdentityColumnDefinition.EColumnId))
        Dim c As SuppressedIdentifierNoneIdentityColumnDefinition = SuppressedIdentifierNoneIdentityColumnDefinition.Create(i, di)
        If c IsNot Nothing Then
          o.MyList.Add(c)
        End If
      Next
      Return o
    End Function

  End Class


  ''' <summary>
  ''' Columns for the no-identifier identity layout, the smallest identity set. It uses the usual
  ''' SerialNumber relabel.
  ''' </summary>
  Private Class IdentifierNoneIdentityColumnDefinition
    Inherits ColumnDefinition

    Public Enum EColumnId
      ValueRoleDescription
      SerialNumber
      RecordId
      HasExtraData
      ExtraData
      RecordDateTimeStamp
      RecordVersion
      EditedDate
      EditSourceRecordId
      EditedByUserName
      EditedByUserId
    End Enum

    Private Sub New(columnId As EColumnId, di As MEvDataItem)
      MyBase.New(di)
      Me.ColumnId = columnId
    End Sub
    Public Shared Shadows Function Create(columnId As EColumnId, di As MEvDataItem) As IdentifierNoneIdentityColumnDefinition
      If [Enum].IsDefined(GetType(EColumnId), columnId) Then
        Return New IdentifierNoneIdentityColumnDefinition(columnId, di)
      Else
        Return Nothing
      End If
    End Function

    Private Property ColumnId As EColumnId = EColumnId.ValueRoleDescription
    ''' <summary>
    ''' Relabels SerialNumber as "Serial Number"; the other ten ids use the base labels.
    ''' </summary>
    Public Overrides ReadOnly Property Header As String
      Get
        Select Case Me.ColumnId
          Case EColumnId.SerialNumber
            Return "Serial Number"
          Case Else
            Return MyBase.Header
        End Select
      End Get
    End Property
    ''' <summary>
    ''' Maps all eleven members. The Case Else throw is unreachable through Create.
    ''' </summary>
    Public Overrides ReadOnly Property BaseColumnId As EBaseColumnId
      Get
        Select Case Me.ColumnId
          Case EColumnId.SerialNumber
            Return EBaseColumnId.SerialNumber
          Case EColumnId.RecordId
            Return EBaseColumnId.RecordId
          Case EColumnId.RecordDateTimeStamp
            Return EBaseColumnId.RecordDateTimeStamp
          Case EColumnId.RecordVersion
            Return EBaseColumnId.RecordVersion
          Case EColumnId.EditSourceRecordId
            Return EBaseColumnId.EditSourceRecordId
          Case EColumnId.EditedByUserName
            Return EBaseColumnId.EditedByUserName
          Case EColumnId.EditedByUserId
            Return EBaseColumnId.EditedByUserId
          Case EColumnId.HasExtraData
            Return EBaseColumnId.HasExtraData
          Case EColumnId.ExtraData
            Return EBaseColumnId.ExtraData
          Case EColumnId.EditedDate
            Return EBaseColumnId.EditedDate
          Case EColumnId.ValueRoleDescription
            Return EBaseColumnId.ValueRoleDescription
          Case Else
            Throw New InvalidOperationException("Invalid ColumnId value")
        End Select
      End Get
    End Property
  End Class

  ''' <summary>
  ''' Columns for the suppressed no-identifier identity layout: the eleven identity ids plus the
  ''' three suppression ids.
  ''' </summary>
  Private Class SuppressedIdentifierNoneIdentityColumnDefinition
    Inherits ColumnDefinition

    Public Enum EColumnId
      ValueRoleDescription
      SerialNumber
      RecordId
      HasExtraData
      ExtraData
      RecordDateTimeStamp
      RecordVersion
      EditedDate
      EditSourceRecordId
      EditedByUserName
      EditedByUserId
      SuppressedDate
      SuppressedByUserName
      SuppressedByUserId
    End Enum

    Private Sub New(columnId As EColumnId, di As MEvDataItem)
      MyBase.New(di)
      Me.ColumnId = columnId
    End Sub
    Public Shared Shadows Function Create(columnId As EColumnId, di As MEvDataItem) As SuppressedIdentifierNoneIdentityColumnDefinition
      If [Enum].IsDefined(GetType(EColumnId), columnId) Then
        Return New SuppressedIdentifierNoneIdentityColumnDefinition(columnId, di)
      Else
        Return Nothing
      End If
    End Function

    Private Property ColumnId As EColumnId = EColumnId.ValueRoleDescription
    ''' <summary>
    ''' Same SerialNumber relabel as the unsuppressed class, so a switch between the two layouts
    ''' keeps that column's header unchanged.
    ''' </summary>
    Public Overrides ReadOnly Property Header As String
      Get
        Select Case Me.ColumnId
          Case EColumnId.SerialNumber
            Return "Serial Number"
          Case Else
            Return MyBase.Header
        End Select
      End Get
    End Property
    ''' <summary>
    ''' Maps all fourteen members, with the suppression ids placed before ValueRoleDescription. Only
    ''' the enum decides column order.
    ''' </summary>
    Public Overrides ReadOnly Property BaseColumnId As EBaseColumnId
      Get
        Select Case Me.ColumnId
          Case EColumnId.SerialNumber
            Return EBaseColumnId.SerialNumber
          Case EColumnId.RecordId
            Return EBaseColumnId.RecordId
          Case EColumnId.RecordDateTimeStamp
            Return EBaseColumnId.RecordDateTimeStamp
          Case EColumnId.RecordVersion
            Return EBaseColumnId.RecordVersion
          Case EColumnId.EditSourceRecordId
            Return EBaseColumnId.EditSourceRecordId
          Case EColumnId.EditedByUserName
            Return EBaseColumnId.EditedByUserName
          Case EColumnId.EditedByUserId
            Return EBaseColumnId.EditedByUserId
          Case EColumnId.HasExtraData
            Return EBaseColumnId.HasExtraData
          Case EColumnId.ExtraData
            Return EBaseColumnId.ExtraData
          Case EColumnId.EditedDate
            Return EBaseColumnId.EditedDate
          Case EColumnId.SuppressedByUserId
            Return EBaseColumnId.SuppressedByUserId
          Case EColumnId.SuppressedByUserName
            Return EBaseColumnId.SuppressedByUserName
          Case EColumnId.SuppressedDate
            Return EBaseColumnId.SuppressedDate
          Case EColumnId.ValueRoleDescription
            Return EBaseColumnId.ValueRoleDescription
          Case Else
            Throw New InvalidOperationException("Invalid ColumnId value")
        End Select
      End Get
    End Property
  End Class

  ''' <summary>
  ''' Data layout for items without an identifier: nine columns, HasPendingChanges through
  ''' CycleTime. CreateData returns it whenever RequiresIdentifier is false.
  ''' </summary>
  Private Class IdentifierNoneDataColumnDefinitions
    Inherits ColumnDefinitions

    Protected Sub New(di As MEvDataItem)
      MyBase.New(di)
    End Sub

    Public Shared Shadows Function Create(di As MEvDataItem) As IdentifierNoneDataColumnDefinitions
      Dim o As New IdentifierNoneDataColumnDefinitions(di)
      Dim i As IdentifierNoneDataColumnDefinition.EColumnId
      For Each i In [Enum].GetValues(GetType(IdentifierNoneDataColumnDefinition.EColumnId))
        Dim c As IdentifierNoneDataColumnDefinition = IdentifierNoneDataColumnDefinition.Create(i, di)
        If c IsNot Nothing Then
          o.MyList.Add(c)
        End If
      Next
      Return o
    End Function

  End Class

  ''' <summary>
  ''' Columns for the no-identifier data layout, identical in members and order to the user and text
  ''' data layouts.
  ''' </summary>
  Private Class IdentifierNoneDataColumnDefinition
    Inherits ColumnDefinition

    Public Enum EColumnId
      HasPendingChanges
      RecordId
      IdleStartTimestamp
      IdleTime
      RunStartTimestamp
      StartTimeException
      RunEndTimestamp
      EndTimeException
      CycleTime
    End Enum

    Private Sub New(columnId As EColumnId, di As MEvDataItem)
      MyBase.New(di)
      Me.ColumnId = columnId
    End Sub
    Public Shared Shadows Function Create(columnId As EColumnId, di As MEvDataItem) As IdentifierNoneDataColumnDefinition
      If [Enum].IsDefined(GetType(EColumnId), columnId) Then
        Return New IdentifierNoneDataColumnDefinition(columnId, di)
      Else
        Return Nothing
      End If
    End Function

    Private Property ColumnId As EColumnId = EColumnId.HasPendingChanges
    ''' <summary>
    ''' Maps all nine members in enum order and throws for anything else. Through Create, the throw
    ''' is never reached.
    ''' </summary>
    Public Overrides ReadOnly Property BaseColumnId As EBaseColumnId
      Get
        Select Case Me.ColumnId
          Case EColumnId.RecordId
            Return EBaseColumnId.RecordId
          Case EColumnId.IdleStartTimestamp
            Return EBaseColumnId.IdleStartTimestamp
          Case EColumnId.IdleTime
            Return EBaseColumnId.IdleTime
          Case EColumnId.RunStartTimestamp
            Return EBaseColumnId.RunStartTimestamp
          Case EColumnId.StartTimeException
            Return EBaseColumnId.StartTimeException
          Case EColumnId.RunEndTimestamp
            Return EBaseColumnId.RunEndTimestamp
          Case EColumnId.EndTimeException
            Return EBaseColumnId.EndTimeException
          Case EColumnId.CycleTime
            Return EBaseColumnId.CycleTime
          Case EColumnId.HasPendingChanges
            Return EBaseColumnId.HasPendingChanges
          Case Else
            Throw New InvalidOperationException("Invalid ColumnId value")
        End Select
      End Get
    End Property


  End Class

#End Region


End Class
