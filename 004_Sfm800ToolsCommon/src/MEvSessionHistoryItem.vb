Option Explicit On
Option Strict On

''' <summary>
''' One session of the session history list and edit window: its end record (or, for the start
''' item, its start record) with the session's start record. It exposes the session layouts'
''' column values, keeps pending edits, and raises property-changed for the bound columns they
''' affect. Column names are the binding names of MEvSessionHistoryListViewData.
''' </summary>
Public Class MEvSessionHistoryItem
  Inherits MEvHistoryListItem

#Region "Constructor"

  Private Sub New(ByVal factory As MEvSessionHistoryListViewData.ColumnDefinitionsFactory, ByVal sessionRecord As MEvDataRecord, ByVal startRecord As MEvDataRecord, ByVal dataItem As MEvDataItem, ByVal machineTool As MachineToolBase)
    MyBase.New(sessionRecord, startRecord)

    Me.ColumnDefinitionsFactory = factory
    Me.DataItem = dataItem
    Me.MachineTool = machineTool
  End Sub

  ''' <summary>
  ''' Returns Nothing when the session record is missing. The start record may be Nothing; the run
  ''' start then comes from the session record alone.
  ''' </summary>
  Public Shared Function Create(ByVal factory As MEvSessionHistoryListViewData.ColumnDefinitionsFactory, ByVal sessionRecord As MEvDataRecord, ByVal startRecord As MEvDataRecord, ByVal dataItem As MEvDataItem, ByVal machineTool As MachineToolBase) As MEvSessionHistoryItem
    If sessionRecord Is Nothing Then
      Return Nothing
    End If
    Return New MEvSessionHistoryItem(factory, sessionRecord, startRecord, dataItem, machineTool)
  End Function

#End Region   ' Constructor

#Region "Properties"

  Private _columnDefinitionsFactory As MEvSessionHistoryListViewData.ColumnDefinitionsFactory = Nothing
  Public Property ColumnDefinitionsFactory() As MEvSessionHistoryListViewData.ColumnDefinitionsFactory
    Get
      Return _columnDefinitionsFactory
    End Get
    Private Set(ByVal value As MEvSessionHistoryListViewData.ColumnDefinitionsFactory)
      _columnDefinitionsFactory = value
    End Set
  End Property

  Private _dataItem As MEvDataItem = Nothing
  Public Property DataItem() As MEvDataItem
    Get
      Return _dataItem
    End Get
    Private Set(ByVal value As MEvDataItem)
      _dataItem = value
    End Set
  End Property

  Private _machineTool As MachineToolBase = Nothing
  Public Property MachineTool() As MachineToolBase
    Get
      Return _machineTool
    End Get
    Private Set(ByVal value As MachineToolBase)
      _machineTool = value
    End Set
  End Property

  Public ReadOnly Property SessionRecord() As MEvDataRecord
    Get
      Return DataRecord
    End Get
  End Property

  ''' <summary>
  ''' True for a session end record, the only kind that carries the run end.
  ''' </summary>
  Private ReadOnly Property IsSessionEnd() As Boolean
    Get
      Return SessionRecord.Value.RoleId = MEvConstants.EMEvValueRoleId.SessionClose
    End Get
  End Property

#End Region   ' Properties

#Region "Column Values"

  ' ------------------------------------------------------------------------------
  ' Column Values (in the order of EBaseColumnId)
  ' ------------------------------------------------------------------------------

  Public ReadOnly Property StartSerialNumber() As String
    Get
      Return SessionRecord.StartSerialNumber
    End Get
  End Property

  Public ReadOnly Property SerialNumber() As String
    Get
      Return SessionRecord.SerialNumber
    End Get
  End Property

  Public Overrides ReadOnly Property RecordId As Integer
    Get
      Return SessionRecord.Id
    End Get
  End Property

  Public ReadOnly Property DncFileName() As String
    Get
      Return SessionRecord.IdentifierObjectName
    End Get
  End Property

  Public ReadOnly Property DncFileVersion() As String
    Get
      Return SessionRecord.IdentifierObjectVersion
    End Get
  End Property

  Public ReadOnly Property DncFileId() As String
    Get
      Return SessionRecord.IdentifierObjectId
    End Get
  End Property

  ''' <summary>
  ''' A pending next-idle-start edit overrides the stored value. Without an idle time the idle start
  ''' is the run start, so the idle time is zero.
  ''' </summary>
  Public ReadOnly Property IdleStartTimestamp() As DateTime
    Get
      Dim pc As PendingChange = GetPendingChange(PendingChange.EChangeId.NextIdleStart)
      If pc IsNot Nothing Then Return pc.NewTimestamp
      If SessionRecord.IdleTime.Exists Then Return SessionRecord.IdleTime.StartTime
      If StartRecord IsNot Nothing AndAlso StartRecord.IdleTime.Exists Then Return StartRecord.IdleTime.StartTime
      Return RunStartTimestamp
    End Get
  End Property

  Public ReadOnly Property IdleTime() As TimeSpan
    Get
      Return RunStartTimestamp.Subtract(IdleStartTimestamp)
    End Get
  End Property

  ''' <summary>
  ''' A pending start-time edit overrides the stored value. Otherwise an end record gives the start
  ''' of its elapsed time, and any other record the start record's timestamp, or its own.
  ''' </summary>
  Public ReadOnly Property RunStartTimestamp() As DateTime
    Get
      Dim pc As PendingChange = GetPendingChange(PendingChange.EChangeId.StartTime)
      If pc IsNot Nothing Then Return pc.NewTimestamp
      If IsSessionEnd AndAlso SessionRecord.ElapsedTime.Exists Then Return SessionRecord.ElapsedTime.StartTime
      If StartRecord IsNot Nothing Then Return StartRecord.DateTimeStamp
      Return SessionRecord.DateTimeStamp
    End Get
  End Property

  ''' <summary>
  ''' "X" when the start record's value status is not Normal, blank otherwise.
  ''' </summary>
  Public ReadOnly Property StartTimeException() As String
    Get
      Dim r As MEvDataRecord = StartRecord
      If r Is Nothing Then r = SessionRecord
      Return ExceptionText(r)
    End Get
  End Property

  ''' <summary>
  ''' A pending end-time edit overrides the stored value. Only an end record has a run end; any
  ''' other record gives Date.MinValue.
  ''' </summary>
  Public ReadOnly Property RunEndTimestamp() As DateTime
    Get
      Dim pc As PendingChange = GetPendingChange(PendingChange.EChangeId.EndTime)
      If pc IsNot Nothing Then Return pc.NewTimestamp
      If IsSessionEnd Then Return SessionRecord.DateTimeStamp
      Return DateTime.MinValue
    End Get
  End Property

  ''' <summary>
  ''' "X" when the end record's value status is not Normal, blank otherwise and for a start record.
  ''' </summary>
  Public ReadOnly Property EndTimeException() As String
    Get
      If Not IsSessionEnd Then Return ""
      Return ExceptionText(SessionRecord)
    End Get
  End Property

  ''' <summary>
  ''' Run end less run start, pending edits included. Example: run 08:00 to 09:30 gives 01:30:00.
  ''' A record without a run end gives zero.
  ''' </summary>
  Public ReadOnly Property CycleTime() As TimeSpan
    Get
      If Not IsSessionEnd AndAlso GetPendingChange(PendingChange.EChangeId.EndTime) Is Nothing Then Return TimeSpan.Zero
      Return RunEndTimestamp.Subtract(RunStartTimestamp)
    End Get
  End Property

  Public ReadOnly Property PartsPerCycle() As Integer
    Get
      Return SessionRecord.IdObjectPartsPerCycle
    End Get
  End Property

  ''' <summary>
  ''' A pending bad-parts edit overrides the stored count.
  ''' </summary>
  Public ReadOnly Property BadPartsThisCycle() As Integer
    Get
      Dim pc As PendingChange = GetPendingChange(PendingChange.EChangeId.BadParts)
      If pc IsNot Nothing Then Return pc.BadPartsThisCycle
      Return SessionRecord.BadPartsThisCycle
    End Get
  End Property

  ''' <summary>
  ''' The identified user's name when the identifier object was loaded, else the logged-in user.
  ''' </summary>
  Public ReadOnly Property UserName() As String
    Get
      If SessionRecord.HasIdentifierObjectName Then Return SessionRecord.IdentifierObjectName
      Return SessionRecord.UserLoginName
    End Get
  End Property

  Public ReadOnly Property UserId() As String
    Get
      Return SessionRecord.IdentifierValue
    End Get
  End Property

  Public ReadOnly Property IdText() As String
    Get
      Return SessionRecord.IdentifierValue
    End Get
  End Property

  Public ReadOnly Property RecordDateTimeStamp() As DateTime
    Get
      Return SessionRecord.RecordDateTimeStamp
    End Get
  End Property

  Public ReadOnly Property RecordVersion() As Integer
    Get
      Return SessionRecord.RecordVersion
    End Get
  End Property

  ''' <summary>
  ''' The edit columns are filled only when RecordVersion is above 1, as for marks.
  ''' </summary>
  Public ReadOnly Property EditSourceRecordId() As String
    Get
      If RecordVersion > 1 Then Return SessionRecord.EditSourceRecordId.ToString
      Return ""
    End Get
  End Property

  Public ReadOnly Property EditedDate() As String
    Get
      If RecordVersion > 1 Then Return SessionRecord.EditedDate.ToString
      Return ""
    End Get
  End Property

  Public ReadOnly Property EditedByUserName() As String
    Get
      If RecordVersion > 1 Then Return SessionRecord.EditedByUserName
      Return ""
    End Get
  End Property

  Public ReadOnly Property EditedByUserId() As String
    Get
      If RecordVersion > 1 Then Return SessionRecord.EditedByUserId.ToString
      Return ""
    End Get
  End Property

  ''' <summary>
  ''' The suppression columns are blank while the edit status is Current, as for marks.
  ''' </summary>
  Public ReadOnly Property SuppressedDate() As String
    Get
      If SessionRecord.EditStatusId = MEvConstants.EMEvEditStatusId.Current Then Return ""
      Return SessionRecord.SuppressedDate.ToString
    End Get
  End Property

  Public ReadOnly Property SuppressedByUserName() As String
    Get
      If SessionRecord.EditStatusId = MEvConstants.EMEvEditStatusId.Current Then Return ""
      Return SessionRecord.SuppressedByUserName
    End Get
  End Property

  Public ReadOnly Property SuppressedByUserId() As String
    Get
      If SessionRecord.EditStatusId = MEvConstants.EMEvEditStatusId.Current Then Return ""
      Return SessionRecord.SuppressedByUserId.ToString
    End Get
  End Property

  Public ReadOnly Property ValueRoleDescription() As String
    Get
      Return SessionRecord.Value.RoleName
    End Get
  End Property

  Private Shared Function ExceptionText(ByVal r As MEvDataRecord) As String
    If r.Value.StatusId = MEvConstants.EMEvValueStatusId.Normal Then Return ""
    Return "X"
  End Function

#End Region   ' Column Values

#Region "Related Items"

  ''' <summary>
  ''' The session's start record as an item of its own; it is read again when this item has none.
  ''' </summary>
  Public Function GetStartItem() As MEvSessionHistoryItem
    Dim sr As MEvDataRecord = StartRecord
    If sr Is Nothing Then sr = MyData.MachineEventHandler.DataRecords.GetStart(SessionRecord)
    Return Create(ColumnDefinitionsFactory, sr, sr, DataItem, MachineTool)
  End Function

  ''' <summary>
  ''' The first session end of the same machine and data item stamped after this record, with its
  ''' start record, or Nothing when there is none.
  ''' </summary>
  Public Function GetNextSession(ByVal uf As UserFeedback) As MEvSessionHistoryItem
    Dim records As MEvDataRecords = MyData.MachineEventHandler.DataRecords
    Dim nr As MEvDataRecord = records.GetNextRecord(uf, MEvConstants.EMEvValueRoleId.SessionClose, SessionRecord, DataItem)
    If nr Is Nothing Then Return Nothing
    Return Create(ColumnDefinitionsFactory, nr, records.GetStart(nr), DataItem, MachineTool)
  End Function

  Public Function GetMarks() As MEvSessionMarkItems
    Return MEvSessionMarkItems.Create(Me)
  End Function

#End Region   ' Related Items

#Region "Pending Changes"

  Private Function GetPendingChange(ByVal changeId As PendingChange.EChangeId) As PendingChange
    Return MyPendingChanges(PendingChange.MakeKey(changeId, 0))
  End Function

  ''' <summary>
  ''' Keeps the change (a later change of the same kind replaces the earlier one) and signals the
  ''' columns whose value it changes, then HasPendingChanges. Nothing is ignored.
  ''' </summary>
  Public Overrides Sub UpdatePendingChange(ByVal pc As PendingChange)
    If pc Is Nothing Then
      Exit Sub
    End If
    Me.MyPendingChanges.Add(pc)
    SignalChangedColumns(pc.ChangeId)
    SignalPropertyChanged(MEvSessionHistoryListViewData.ColumnDefinition.EBaseColumnId.HasPendingChanges)
  End Sub

  ''' <summary>
  ''' Drops every pending change and signals the columns they had changed.
  ''' </summary>
  Public Sub ClearPendingChanges()
    Dim changes As System.Collections.ObjectModel.ReadOnlyCollection(Of PendingChange) = MyPendingChanges.Items
    MyPendingChanges.Clear()
    For Each pc As PendingChange In changes
      SignalChangedColumns(pc.ChangeId)
    Next
    SignalPropertyChanged(MEvSessionHistoryListViewData.ColumnDefinition.EBaseColumnId.HasPendingChanges)
  End Sub

  Private Sub SignalChangedColumns(ByVal changeId As PendingChange.EChangeId)
    Select Case changeId
      Case PendingChange.EChangeId.StartTime
        SignalPropertyChanged(MEvSessionHistoryListViewData.ColumnDefinition.EBaseColumnId.RunStartTimestamp)
        SignalPropertyChanged(MEvSessionHistoryListViewData.ColumnDefinition.EBaseColumnId.IdleTime)
        SignalPropertyChanged(MEvSessionHistoryListViewData.ColumnDefinition.EBaseColumnId.CycleTime)
      Case PendingChange.EChangeId.EndTime
        SignalPropertyChanged(MEvSessionHistoryListViewData.ColumnDefinition.EBaseColumnId.RunEndTimestamp)
        SignalPropertyChanged(MEvSessionHistoryListViewData.ColumnDefinition.EBaseColumnId.CycleTime)
      Case PendingChange.EChangeId.NextIdleStart
        SignalPropertyChanged(MEvSessionHistoryListViewData.ColumnDefinition.EBaseColumnId.IdleStartTimestamp)
        SignalPropertyChanged(MEvSessionHistoryListViewData.ColumnDefinition.EBaseColumnId.IdleTime)
      Case PendingChange.EChangeId.BadParts
        SignalPropertyChanged(MEvSessionHistoryListViewData.ColumnDefinition.EBaseColumnId.BadPartsThisCycle)
    End Select
  End Sub

  ''' <summary>
  ''' The binding name of a column is its EBaseColumnId name, in every layout this item shows in.
  ''' </summary>
  Private Sub SignalPropertyChanged(ByVal columnId As MEvSessionHistoryListViewData.ColumnDefinition.EBaseColumnId)
    OnPropertyChanged(columnId.ToString)
  End Sub

#End Region   ' Pending Changes

End Class
