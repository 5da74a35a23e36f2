' Presents one mark data record of a session as a row in the session history list, turning the
' record's value, status and edit details into display strings. The mark record is passed to the
' base item and read back as DataRecord. The session's end record and the mark column definitions
' are kept here, and Create will not build an item without either of them. Pending changes arrive
' through UpdatePendingChange; a mark-time change replaces the shown DateTimeStamp until
' ClearPendingChanges runs. Every change notification goes through SignalPropertyChanged, which
' maps a base column id to the binding name of the first matching column definition.
Option Explicit On
Option Strict On

Imports Sfm800ToolsCommon.MEvSessionHistoryListViewData
Imports Sfm800ToolsCommon.MEvConstants

Public Class MEvSessionMarkItem
  Inherits MEvHistoryListItem

#Region "Constructor"

  ' ------------------------------------------------------------------------------
  ' Constructor
  ' ------------------------------------------------------------------------------

  Private Sub New(ByVal columnDefinitions As MEvSessionHistoryListViewData.ColumnDefinitions, ByVal parentEndRecord As MEvDataRecord, ByVal markRecord As MEvDataRecord, ByVal startRecord As MEvDataRecord)
    MyBase.New(markRecord, startRecord)

    ' Stored here for SignalPropertyChanged; the parent end record is the session record that
    ' MEvSessionMarkItems hands in.
    Me.ColumnDefinitions = columnDefinitions
    Me.ParentEndRecord = parentEndRecord
  End Sub

  ' Create 
  Friend Shared Function Create(ByVal columnDefinitions As MEvSessionHistoryListViewData.ColumnDefinitions, ByVal parentEndRecord As MEvDataRecord, ByVal markRecord As MEvDataRecord, ByVal startRecord As MEvDataRecord) As MEvSessionMarkItem
    ' The column definitions and the parent end record are both required, because
    ' SignalPropertyChanged walks the definitions; mark and start records are passed on unchecked,
    ' and every column property below dereferences MarkRecord.
    If (columnDefinitions Is Nothing) Or (parentEndRecord Is Nothing) Then
      Return Nothing
    Else
      Return New MEvSessionMarkItem(columnDefinitions, parentEndRecord, markRecord, startRecord)
    End If
  End Function

#End Region   ' Constructor

#Region "ColumnDefinitions"

  Private _columnDefinitions As MEvSessionHistoryListViewData.ColumnDefinitions = Nothing

  ' ColumnDefinitions 
  Public Property ColumnDefinitions() As MEvSessionHistoryListViewData.ColumnDefinitions
    Get
      Return _columnDefinitions
    End Get
    Private Set(ByVal value As MEvSessionHistoryListViewData.ColumnDefinitions)
      _columnDefinitions = value
    End Set
  End Property

#End Region   ' ColumnDefinitions

#Region "ParentEndRecord" 

  ' ParentEndRecord
  Private _parentEndRecord As MEvDataRecord

  Public Property ParentEndRecord() As MEvDataRecord
    Get
      Return _parentEndRecord
    End Get
    Private Set(ByVal value As MEvDataRecord)
      _parentEndRecord = value
    End Set
  End Property

#End Region   ' ParentEndRecord

#Region "MarkRecord"

  ' MarkRecord
  Public ReadOnly Property MarkRecord() As MEvDataRecord
    Get
      ' Gives the base DataRecord a mark-specific name; all column values below read from it.
      Return DataRecord
    End Get
  End Property

#End Region   '  MarkRecord

#Region "Column Values"

  ' ------------------------------------------------------------------------------
  ' Column Values (in left-to-right order)
  ' ------------------------------------------------------------------------------

#Region "DataDescription"

  ' DataDescription
  Public ReadOnly Property DataDescription() As String
    Get
      Return MarkRecord.Value.DataDescription
    End Get
  End Property

#End Region   ' DataDescription 

#Region "DataStatus"

  ' DataStatus
  Public ReadOnly Property DataStatus() As String
    Get
      Return MarkRecord.Value.DataStatusDescription
    End Get
  End Property

#End Region   ' DataStatus 

#Region "DataValue"

  ' DataValue 
  Public ReadOnly Property DataValue() As String
    Get
      Return MarkRecord.Value.DataValueToString()
    End Get
  End Property

#End Region   ' DataValue 

#Region "DateTimeStamp"

  ' DateTimeStamp
  Public ReadOnly Property DateTimeStamp() As DateTime
    Get
      ' A pending mark-time change takes precedence: with a pending NewTimestamp of 10:05 and a
      ' stored stamp of 10:00, the column shows 10:05 until the change is cleared.
      If Me.PendingChangeMarkTime IsNot Nothing Then
        Return Me.PendingChangeMarkTime.NewTimestamp
      Else
        Return MarkRecord.DateTimeStamp
      End If
    End Get
  End Property

#End Region   ' DateTimeStamp 

#Region "HasData"

  ' HasData
  Public ReadOnly Property HasData() As String
    Get
      ' Present shows "X" and Absent shows an empty cell; any other status shows its description
      ' text.
      Select Case Me.MarkRecord().Value.DataStatusId
        Case EMEvDataStatusId.Present
          Return "X"

        Case EMEvDataStatusId.Absent
          Return ""

        Case Else
          Return MarkRecord().Value.DataStatusDescription
      End Select
    End Get
  End Property

#End Region   ' HasData

#Region "ValueDescription"

  ' ValueDescription
  Public ReadOnly Property ValueDescription() As String
    Get
      Return MarkRecord.Value.Description
    End Get
  End Property

#End Region   ' ValueDescription 

#Region "ValueStatus"

  ' ValueStatus
  Public ReadOnly Property ValueStatus() As String
    Get
      Dim enmStatusId As EMEvValueStatusId = MarkRecord.Value.StatusId
      ' A Normal status is left blank; every other status is shown by its description.
      Select Case enmStatusId
        Case EMEvValueStatusId.Normal
          Return ""

        Case Else
          Return MarkRecord.Value.StatusDescription
      End Select
    End Get
  End Property

#End Region   ' ValueStatus

#Region "HasExtraData"

  ' HasExtraData
  Public ReadOnly Property HasExtraData() As String
    Get
      If MarkRecord.Value.HasExtraData Then
        Return "X"
      Else
        Return ""
      End If
    End Get
  End Property

#End Region   ' HasExtraData 

#Region "ExtraData"

  ' ExtraData
  Public ReadOnly Property ExtraData() As String
    Get
      Return MarkRecord.Value.ExtraData
    End Get
  End Property

  Public Overrides ReadOnly Property RecordId As Integer
    Get
      ' The row id is the mark record's own Id, not the parent session's.
      Return MarkRecord.Id
    End Get
  End Property

#End Region   ' ExtraData 

  ' ------------------------------------------------------------------------------
  ' MEvEvent Properties (alphabetical order)
  ' ------------------------------------------------------------------------------

#Region "RecordVersion"

  ' Version
  Public ReadOnly Property RecordVersion() As Integer
    Get
      Return MarkRecord.RecordVersion
    End Get
  End Property

#End Region   ' RecordVersion

#Region "EditSourceRecordId"

  ' EditSourceId
  Public ReadOnly Property EditSourceRecordId() As String
    Get
      ' Edit details appear only for edited versions: version 1 leaves the column blank, and
      ' version 2 or higher shows the edit source id; the other Edited properties apply the same
      ' test.
      If RecordVersion > 1 Then
        Return MarkRecord.EditSourceRecordId.ToString
      Else
        Return ""
      End If
    End Get
  End Property

#End Region   ' EditSourceId

#Region "EditedByUserRecordId"

  ' EditedByUserId
  Public ReadOnly Property EditedByUserId() As String
    Get
      If RecordVersion > 1 Then
        Return MarkRecord.EditedByUserId.ToString
      Else
        Return ""
      End If
    End Get
  End Property

#End Region   ' EditedByUserId

#Region "EditedByUserName"

  ' EditedByUserName
  Public ReadOnly Property EditedByUserName() As String
    Get
      If RecordVersion > 1 Then
        Return MarkRecord.EditedByUserName
      Else
        Return ""
      End If
    End Get
  End Property

#End Region   ' EditedByUserName

#Region "EditedDate"

  ' EditedDate
  Public ReadOnly Property EditedDate() As String
    Get
      If RecordVersion > 1 Then
        Return MarkRecord.EditedDate.ToString
      Else
        Return ""
      End If
    End Get
  End Property

#End Region   ' EditedDate

#Region "SuppressedByUserRecordId"

  ' SuppressedByUserId
  Public ReadOnly Property SuppressedByUserId() As String
    Get
      Dim enmEditStatusId As EMEvEditStatusId = MarkRecord.EditStatusId()
      ' Suppression details are blank while the record's edit status is Current; any other status
      ' shows the suppressing user's id, and the name and date properties below use the same rule.
      Select Case enmEditStatusId
        Case EMEvEditStatusId.Current
          Return ""

        Case Else
          Return MarkRecord.SuppressedByUserId().ToString

      End Select
    End Get
  End Property

#End Region   ' SuppressedByUserId

#Region "SuppressedByUserName"

  ' SuppressedByUserName
  Public ReadOnly Property SuppressedByUserName() As String
    Get
      Dim enmEditStatusId As EMEvEditStatusId = MarkRecord.EditStatusId()
      Select Case enmEditStatusId
        Case EMEvEditStatusId.Current
          Return ""

        Case Else
          Return MarkRecord.SuppressedByUserName()
      End Select
    End Get
  End Property

#End Region   ' SuppressedByUserName

#Region "SuppressedDate"

  ' SuppressedDate
  Public ReadOnly Property SuppressedDate() As String
    Get
      Dim enmEditStatusId As EMEvEditStatusId = MarkRecord.EditStatusId()
      Select Case enmEditStatusId
        Case EMEvEditStatusId.Current
          Return ""

        Case Else
          Return MarkRecord.SuppressedDate().ToString
      End Select
    End Get
  End Property

#End Region   ' SuppressedDate

  ' ------------------------------------------------------------------------------
  ' MEvDataRecord Properties (alphabetical order)
  ' ------------------------------------------------------------------------------

#Region "RecordDateTimeStamp"

  ' RecordDateTimeStamp
  Public ReadOnly Property RecordDateTimeStamp() As DateTime
    Get
      ' Unlike DateTimeStamp, this always comes from the stored record and ignores pending
      ' mark-time changes.
      Return MarkRecord.RecordDateTimeStamp()
    End Get
  End Property

#End Region   ' RecordDateTimeStamp

#End Region   ' Column Values

#Region "UpdatePendingChange"

  ' UpdatePendingChange
  Public Overrides Sub UpdatePendingChange(pc As PendingChange)
    ' A Nothing change is ignored and raises no notification.
    If pc Is Nothing Then
      Exit Sub
    End If

    ' Every change is kept in the base MyPendingChanges list, and only a MarkTime change is also
    ' remembered separately; a later MarkTime change replaces the earlier one for DateTimeStamp,
    ' while both stay in the list.
    Me.MyPendingChanges.Add(pc)

    Select Case pc.ChangeId
      Case PendingChange.EChangeId.MarkTime
        ' Assigning through the property raises the DateTimeStamp notification before
        ' HasPendingChanges is signalled below.
        Me.PendingChangeMarkTime = pc
    End Select

    SignalPropertyChanged(MEvSessionHistoryListViewData.ColumnDefinition.EBaseColumnId.HasPendingChanges)
  End Sub

#End Region   ' UpdatePendingChange

#Region "ClearPendingChanges"

  ' ClearPendingChanges
  Public Sub ClearPendingChanges()
    ' Clearing goes through the property setter, so a DateTimeStamp change is raised.
    ' HasPendingChanges is signalled afterwards.
    MyPendingChanges.Clear()
    Me.PendingChangeMarkTime = Nothing
    SignalPropertyChanged(MEvSessionHistoryListViewData.ColumnDefinition.EBaseColumnId.HasPendingChanges)
  End Sub

#End Region   ' ClearPendingChanges

#Region "Changes"

#Region "PendingChangeMarkTime"

  ' PendingChangeMarkTime
  Private _PendingChangeMarkTime As PendingChange = Nothing

  Public Property PendingChangeMarkTime As PendingChange
    Get
      Return _PendingChangeMarkTime
    End Get
    Private Set(value As PendingChange)
      ' Raises the DateTimeStamp notification on every assignment, even when the value does not
      ' change.
      _PendingChangeMarkTime = value
      SignalPropertyChanged(MEvSessionHistoryListViewData.ColumnDefinition.EBaseColumnId.DateTimeStamp)
    End Set
  End Property

#End Region   ' PendingChangeMarkTime

#End Region   ' Changes

#Region "SignalPropertyChanged"

  ' SignalPropertyChanged
  Private Sub SignalPropertyChanged(ByVal columnId As MEvSessionHistoryListViewData.ColumnDefinition.EBaseColumnId)
    ' Walks the column definitions in order and raises the change for the first one whose
    ' BaseColumnId matches, using its BindingSource as the property name; if no column carries
    ' that id, no event is raised.
    For Each oColumnDefinition As MEvSessionHistoryListViewData.ColumnDefinition In Me.ColumnDefinitions.Items
      If oColumnDefinition.BaseColumnId = columnId Then
        OnPropertyChanged(oColumnDefinition.BindingSource)
        Exit Sub
      End If
    Next
  End Sub

#End Region   ' SignalPropertyChanged

End Class
