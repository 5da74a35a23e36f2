Imports System.ComponentModel
Imports System.Text
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports Sfm800DbRules
Imports Sfm800DbRules.DateTimePickerForm
Imports Sfm800DbStructure
Imports Sfm800ToolsCommon
Imports Sfm800ToolsCommon.MEvConstants

Public Class EditSelectedSessionWindow

    ''' <summary>
    ''' Accumulate changes to Machine Event History session.
    ''' </summary>
    Private ReadOnly _myPendingChanges As New PendingChanges
    ''' <summary>
    ''' Accumulate changes to Machine Event History session.
    ''' </summary>
    Public ReadOnly Property MyPendingChanges() As PendingChanges
        Get
            Return _myPendingChanges
        End Get
    End Property

    ''' <summary>
    ''' Set to indicate action was completed (e.g., changes have been made).
    ''' Default action is cancelled.
    ''' </summary>
    Private _CompletedAction As CompletedActionId = CompletedActionId.Cancelled
    ''' <summary>
    ''' Set to indicate action was completed (e.g., changes have been made).
    ''' Default action is cancelled.
    ''' </summary>
    Private Property CompletedAction() As CompletedActionId
        Get
            Return _CompletedAction
        End Get
        Set(ByVal value As CompletedActionId)
            ' The state only escalates: Cancelled, then ModifiedCurrent, then
            ' ModifiedCurrentAndNext. A later Apply that saves only the current session cannot
            ' narrow an earlier, wider result. Setting Cancelled is ignored, so it is never reset.
            Select Case value
                Case CompletedActionId.ModifiedCurrent
                    Select Case _CompletedAction
                        Case CompletedActionId.Cancelled
                            _CompletedAction = value
                        Case Else
                            'Do not change state
                    End Select
                Case CompletedActionId.ModifiedCurrentAndNext
                    Select Case _CompletedAction
                        Case CompletedActionId.Cancelled, _
                                CompletedActionId.ModifiedCurrent
                            _CompletedAction = value
                        Case Else
                            'Do not change state
                    End Select
                Case Else
                    'Ignore invalid values
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Get action code for user activity.
    ''' Edit Selected History Record or Session
    ''' </summary>
    ''' <param name="originalCurrent">non-nothing selected session to edit.</param>
    Public Function Edit(ByVal uf As UserFeedback, ByVal originalCurrent As MEvSessionHistoryItem) As EditResult
        ' The passed item is treated as the end record of the session. Its start record is fetched
        ' separately so both can be shown and edited.
        OriginalCurrentHistoryItemEnd = originalCurrent
        OriginalCurrentHistoryItemStart = originalCurrent.GetStartItem()
        ' The next session's start is the latest allowed end time. An edited end time is also
        ' copied to it as that session's new start.
        OriginalNextHistoryItemEnd = originalCurrent.GetNextSession(uf)
        SetupDisplay()
        WindowStartupLocation = Windows.WindowStartupLocation.CenterOwner
        ' ShowDialog blocks until the window closes. CompletedAction is read only afterwards, so
        ' it reflects every Apply made during the dialog.
        ShowDialog()

        ' A Modified* value is set only after SaveNewItem has stored the matching
        ' Modified*HistoryItem. So the items dereferenced below are never Nothing when reached.
        Select Case CompletedAction
            Case CompletedActionId.ModifiedCurrent
                Return EditResult.CreateChangedCurrent(ModifiedCurrentHistoryItem.SessionRecord)
            Case CompletedActionId.ModifiedCurrentAndNext
                Return EditResult.CreateChangedCurrentAndNext(ModifiedCurrentHistoryItem.SessionRecord, ModifiedNextHistoryItem.SessionRecord)
            Case Else
                Return EditResult.CreateNoChange()
        End Select
    End Function

    ''' <summary>
    ''' Backup actual session data so edited changes can be 
    ''' abandoned before saving to database.
    ''' </summary>
    Private _OriginalCurrentHistoryItemStart As MEvSessionHistoryItem = Nothing
    ''' <summary>
    ''' Backup actual session data so edited changes can be 
    ''' abandoned before saving to database.
    ''' </summary>
    Private Property OriginalCurrentHistoryItemStart() As MEvSessionHistoryItem
        Get
            Return _OriginalCurrentHistoryItemStart
        End Get
        Set(ByVal value As MEvSessionHistoryItem)
            _OriginalCurrentHistoryItemStart = value
        End Set
    End Property

    ''' <summary>
    ''' Backup actual session data so edited changes can be 
    ''' abandoned before saving to database.
    ''' </summary>
    Private _OriginalCurrentHistoryItemEnd As MEvSessionHistoryItem = Nothing
    ''' <summary>
    ''' Backup actual session data so edited changes can be 
    ''' abandoned before saving to database.
    ''' </summary>
    Private Property OriginalCurrentHistoryItemEnd() As MEvSessionHistoryItem
        Get
            Return _OriginalCurrentHistoryItemEnd
        End Get
        Set(ByVal value As MEvSessionHistoryItem)
            _OriginalCurrentHistoryItemEnd = value
        End Set
    End Property

    ''' <summary>
    ''' Backup actual session data so edited changes can be 
    ''' abandoned before saving to database.
    ''' </summary>
    Private _OriginalNextHistoryItemEnd As MEvSessionHistoryItem = Nothing
    ''' <summary>
    ''' Backup actual session data so edited changes can be 
    ''' abandoned before saving to database.
    ''' </summary>
    Private Property OriginalNextHistoryItemEnd() As MEvSessionHistoryItem
        Get
            Return _OriginalNextHistoryItemEnd
        End Get
        Set(ByVal value As MEvSessionHistoryItem)
            _OriginalNextHistoryItemEnd = value
        End Set
    End Property

    ''' <summary>
    ''' Backup actual marks data so edited changes can be 
    ''' abandoned before saving to database.
    ''' </summary>
    Private _OriginalMarks As MEvSessionMarkItems = Nothing
    ''' <summary>
    ''' Backup actual marks data so edited changes can be 
    ''' abandoned before saving to database.
    ''' </summary>
    Private Property OriginalMarks() As MEvSessionMarkItems
        Get
            Return _OriginalMarks
        End Get
        Set(ByVal value As MEvSessionMarkItems)
            _OriginalMarks = value
        End Set
    End Property

    ''' <summary>
    ''' After changes have been saved, reference to new MEvSessionHistoryItem
    ''' to edit when no changes are pending.
    ''' </summary>
    Private _ModifiedCurrentHistoryItem As MEvSessionHistoryItem = Nothing
    ''' <summary>
    ''' After changes have been saved, reference to new MEvSessionHistoryItem
    ''' to edit when no changes are pending.
    ''' </summary>
    Private Property ModifiedCurrentHistoryItem() As MEvSessionHistoryItem
        Get
            Return _ModifiedCurrentHistoryItem
        End Get
        Set(ByVal value As MEvSessionHistoryItem)
            _ModifiedCurrentHistoryItem = value
        End Set
    End Property

    ''' <summary>
    ''' After changes have been saved, reference to new MEvSessionHistoryItem
    ''' to edit when no changes are pending.
    ''' </summary>
    Private _ModifiedNextHistoryItem As MEvSessionHistoryItem = Nothing
    ''' <summary>
    ''' After changes have been saved, reference to new MEvSessionHistoryItem
    ''' to edit when no changes are pending.
    ''' </summary>
    Private Property ModifiedNextHistoryItem() As MEvSessionHistoryItem
        Get
            Return _ModifiedNextHistoryItem
        End Get
        Set(ByVal value As MEvSessionHistoryItem)
            _ModifiedNextHistoryItem = value
        End Set
    End Property

    ''' <summary>
    ''' Set controls to display original or modified values.
    ''' </summary>
    Private Sub SetupDisplay()
        Dim dataItemProperties As MEvDataItemProperties = OriginalCurrentHistoryItemEnd.DataItem.Properties
        Title = String.Format("Edit Machine Event Record: {0} ({1})", _
                                     dataItemProperties.DataItemName, _
                                     dataItemProperties.UtilizationRoleName)
        SetupTimeLimitLabels()
        SetupSessionListView(SessionIdentityListView, MEvSessionHistoryListViewData.ColumnDefinitions.TypeId.Identity)
        SetupSessionListView(SessionDataListView, MEvSessionHistoryListViewData.ColumnDefinitions.TypeId.Observed)
        SetupSessionMarksListView()

        Select Case dataItemProperties.UtilizationRoleId
            Case EMEvUtilizationRoleId.Production
                ' Hidden rather than Collapsed keeps the button row laid out the same for every
                ' utilization role.
                EditBadPartsButton.Visibility = Windows.Visibility.Visible
            Case Else
                EditBadPartsButton.Visibility = Windows.Visibility.Hidden
        End Select

        UpdateButtons()
    End Sub

    ''' <summary>
    ''' Setup labels with time limits on move session.
    ''' </summary>
    Private Sub SetupTimeLimitLabels()
        ' These labels show the bounds also enforced by the start-time, end-time and move pickers.
        EarliestStartTimeLabel.Content = String.Format("Earliest Start Time: {0}", OriginalCurrentHistoryItemEnd.IdleStartTimestamp)
        LatestEndTimeLabel.Content = String.Format("Latest End Time: {0}", OriginalNextHistoryItemEnd.RunStartTimestamp)
    End Sub

    ''' <summary>
    ''' Prepare listview to display session records.
    ''' </summary>
    ''' <param name="lvw">ListView to populate</param>
    ''' <param name="typeId">Selected column view type</param>
    Private Sub SetupSessionListView(ByVal lvw As ListView, ByVal typeId As MEvSessionHistoryListViewData.ColumnDefinitions.TypeId)
        If lvw Is Nothing Then
            Exit Sub
        End If

        Try
            'Setup grid view columns based on TypeId
            Dim gv As New GridView()
            gv.AllowsColumnReorder = False

            Dim cds As MEvSessionHistoryListViewData.ColumnDefinitions
            cds = OriginalCurrentHistoryItemEnd.ColumnDefinitionsFactory.GetRecordColumnDefintions(typeId)
            For Each dfn As MEvSessionHistoryListViewData.ColumnDefinition In cds.Items
                Dim gvc As New GridViewColumn()
                gvc.Header = dfn.Header
                ' NaN sizes the column automatically to its content.
                gvc.Width = System.Double.NaN
                gvc.DisplayMemberBinding = New Binding(dfn.BindingSource)
                gv.Columns.Add(gvc)
            Next

            lvw.View = gv
            lvw.Items.Clear()
            ' The identity view lists the start item above the end item. The observed-data view
            ' lists only the end item.
            Select Case typeId
                Case MEvSessionHistoryListViewData.ColumnDefinitions.TypeId.Identity
                    lvw.Items.Add(OriginalCurrentHistoryItemStart)
                Case Else
                    'Do nothing
            End Select
            lvw.Items.Add(OriginalCurrentHistoryItemEnd)

        Catch ex As Exception
            MessageBox.Show(String.Format("Cannot display session view '{0}'", typeId.ToString))
        End Try
    End Sub

    ''' <summary>
    ''' Prepare listview to display session marks.
    ''' </summary>
    Private Sub SetupSessionMarksListView()
        Dim mlvw As ListView = SessionMarksListView
        '''Backup actual marks data so edited changes can be 
        '''abandoned before saving to database.
        OriginalMarks = OriginalCurrentHistoryItemEnd.GetMarks()
        Dim marks As MEvSessionMarkItems = OriginalMarks

        MarksListLabel.Content = String.Format("Marks Count: {0}", marks.Items.Count)

        If 0 = marks.Items.Count Then
            mlvw.Visibility = Windows.Visibility.Hidden
            EditMarkTimeButton.Visibility = Windows.Visibility.Hidden
            ' With no marks, the count label stays visible only for JSON-valued items. It then
            ' says so when the item defines no mark values.
            If OriginalCurrentHistoryItemEnd.DataItem.Properties.ValueTypeId = EMEvValueTypeId.JSON Then
                MarksListLabel.Visibility = Windows.Visibility.Visible

                If 0 = OriginalCurrentHistoryItemEnd.DataItem.Properties.ValueList.ValueListValues.Count Then
                    MarksListLabel.Content = "This data item does not define any Session Mark values"
                End If
            Else
                MarksListLabel.Visibility = Windows.Visibility.Hidden
            End If
        Else
            MarksListLabel.Visibility = Windows.Visibility.Visible
            mlvw.Visibility = Windows.Visibility.Visible

            Try
                Dim gv As New GridView()
                gv.AllowsColumnReorder = False
                Dim cds As MEvSessionHistoryListViewData.ColumnDefinitions
                cds = marks.ColumnDefinitions
                For Each dfn As MEvSessionHistoryListViewData.ColumnDefinition In cds.Items
                    Dim gvc As New GridViewColumn()
                    gvc.Header = dfn.Header
                    gvc.Width = System.Double.NaN
                    gvc.DisplayMemberBinding = New Binding(dfn.BindingSource)
                    gv.Columns.Add(gvc)
                Next

                mlvw.View = gv
            Catch ex As Exception
                MessageBox.Show("Cannot display session list view")
            End Try
            ' ItemsSource is detached before Items.Clear. WPF throws if Items is modified while
            ' ItemsSource is in use.
            mlvw.ItemsSource = Nothing
            mlvw.Items.Clear()
            mlvw.ItemsSource = marks.Items
        End If
    End Sub

    ''' <summary>
    ''' Edit the number of bad parts to remove from the session.
    ''' 
    ''' If completed, offer resulting change as pending.
    ''' </summary>
    Private Sub EditBadParts(ByVal sender As Object)
        Try
            Dim selectRules As SelectIntegerFromRangeForm.SelectRules
            selectRules = GetEditBadPartsRules(sender, OriginalCurrentHistoryItemEnd)
            Dim newCount As Integer = EditBadPartsHandler.HandleEditBadPartsClick(selectRules)
            ' An unchanged count records nothing, so a no-op edit does not enable Apply.
            If newCount.Equals(selectRules.InitialValue) Then
                'no change
            Else
                RecordResultEditBadParts(newCount)
                UpdateButtons()
            End If
        Catch ex As Exception
            MsgBox(Common.FormatMessage(ex))
        End Try
    End Sub

    ''' <summary>
    ''' Edit a time associated with a session.
    ''' 
    ''' * Edit Start
    ''' * Edit Mark
    ''' 
    ''' If completed, offer resulting change as pending.
    ''' </summary>
    ''' <param name="typeId">Type of time to be edited</param>
    Private Sub EditTime(ByVal sender As Object, _
                         ByVal typeId As EditTimeTypeId)
        Try
            Dim pickerRules As Sfm800DbRules.DateTimePickerForm.PickerRules
            pickerRules = GetPickDateTimeRules(sender, typeId)
            Dim pickResult As Sfm800DbRules.PickDateTimeResult = PickDateTimeHandler.HandleEditDateTimeClick(pickerRules)
            ' Nothing or a non-success status leaves everything unchanged. A value equal to the
            ' initial one records no pending change, so Apply and OK stay disabled.
            If pickResult Is Nothing Then
            ElseIf pickResult.Status = Sfm800DbRules.SpecifyValueResult.StatusCode.Success Then
                If pickResult.Value.Equals(pickerRules.InitialValue) Then
                    'no change
                Else
                    RecordResult(typeId, pickResult.Value)
                    UpdateButtons()
                End If
            End If

        Catch ex As Exception
            MsgBox(Common.FormatMessage(ex))
        End Try
    End Sub

    ''' <summary>
    ''' Edit a time associated with a session.
    ''' 
    ''' * Move Session
    ''' * Edit Start
    ''' * Edit Mark
    ''' </summary>
    ''' <param name="typeId">Type of time to be edited</param>
    Private Sub RecordResult(ByVal typeId As EditTimeTypeId, _
                             ByVal newTimestamp As DateTime)
        Select Case typeId
            Case EditTimeTypeId.EditEndTime
                RecordResultEditEndTime(newTimestamp)
            Case EditTimeTypeId.EditMarkTime
                RecordResultEditMarkTime(newTimestamp)
            Case EditTimeTypeId.EditStartTime
                RecordResultEditStartTime(newTimestamp)
            Case EditTimeTypeId.MoveSession
                RecordResultMoveSession(newTimestamp)
            Case Else
                'Ignore unexpected values
        End Select
    End Sub

    ''' <summary>
    ''' If completed, offer resulting change as pending.
    ''' </summary>
    Private Sub RecordResultEditBadParts(ByVal newCount As Integer)
        Dim original As MEvSessionHistoryItem = OriginalCurrentHistoryItemEnd
        Dim newProductionSeconds As Integer = 0
        ' Production time is kept in proportion to the bad-part count. newCount at or above
        ' PartsPerCycle keeps the full nominal time, and zero or less gives 0. Example: 600
        ' nominal seconds, 4 parts per cycle, 1 bad part gives 150. The division is reached only
        ' when PartsPerCycle > newCount > 0, so it never divides by zero.
        If newCount >= original.PartsPerCycle Then
            newProductionSeconds = original.SessionRecord.NominalProductionSeconds
        ElseIf newCount > 0 Then
            newProductionSeconds = Convert.ToInt32((original.SessionRecord.NominalProductionSeconds * newCount) / original.PartsPerCycle)
        End If
        Dim pc As PendingChange = PendingChange.CreateBadPartsThisCycle(newCount, newProductionSeconds)
        MyPendingChanges.Add(pc)
        original.UpdatePendingChange(pc)
    End Sub

    ''' <summary>
    ''' If completed, offer resulting change as pending.
    ''' </summary>
    Private Sub RecordResultEditEndTime(ByVal newTimestamp As DateTime)
        RecordPendingChange(PendingChange.EChangeId.EditSessionEndTime, newTimestamp, OriginalCurrentHistoryItemEnd)
        ' The current end and the next start always get the same timestamp so no gap or overlap is
        ' recorded between the two sessions.
        RecordPendingChange(PendingChange.EChangeId.EditSessionNextStartTime, newTimestamp, OriginalNextHistoryItemEnd)
    End Sub

    ''' <summary>
    ''' If completed, offer resulting change as pending.
    ''' </summary>
    Private Sub RecordResultEditMarkTime(ByVal newTimestamp As DateTime)
        Dim mark As MEvSessionMarkItem = SelectedMark
        If mark Is Nothing Then
            'nop
        Else
            RecordPendingChange(PendingChange.EChangeId.EditMarkTime, newTimestamp, mark)
        End If
    End Sub

    ''' <summary>
    ''' If completed, offer resulting change as pending.
    ''' </summary>
    Private Function RecordResultEditStartTime(ByVal newTimestamp As DateTime) As Boolean
        ' The session start is carried by the start item, the end item and every mark. Each gets
        ' its own pending change, keyed by its own record id.
        RecordPendingChange(PendingChange.EChangeId.EditSessionStartTime, newTimestamp, OriginalCurrentHistoryItemStart)
        RecordPendingChange(PendingChange.EChangeId.EditSessionStartTime, newTimestamp, OriginalCurrentHistoryItemEnd)
        For Each item As MEvSessionMarkItem In OriginalMarks.Items
            RecordPendingChange(PendingChange.EChangeId.EditSessionStartTime, newTimestamp, item)
        Next
    End Function

    ''' <summary>
    ''' If completed, offer resulting change as pending.
    ''' </summary>
    Private Function RecordResultMoveSession(ByVal newTimestamp As DateTime) As Boolean
        Dim result As Boolean = False
        ' The offset must be taken before the new start is recorded. Afterwards GetEditedStartTime
        ' would return the new value and the offset would be zero.
        Dim originalStartTimestamp As DateTime = GetEditedStartTime()
        ' Every other time moves by this offset. Example: start 08:00, end 09:30, mark 08:45,
        ' moved to 08:20. The offset is +20 min, so the mark becomes 09:05, the end 09:50, and the
        ' next session starts at 09:50.
        Dim timeSpan As TimeSpan = newTimestamp.Subtract(originalStartTimestamp)
        Dim message As New Text.StringBuilder()

        RecordPendingChange(PendingChange.EChangeId.EditSessionStartTime, newTimestamp, OriginalCurrentHistoryItemStart)
        RecordPendingChange(PendingChange.EChangeId.EditSessionStartTime, newTimestamp, OriginalCurrentHistoryItemEnd)

        For Each item As MEvSessionMarkItem In OriginalMarks.Items
            ' The mark's current edited time is read before its new time is recorded, so earlier
            ' pending mark edits are shifted rather than discarded.
            Dim markTime As DateTime = GetEditedMarkTime(item)
            'Fix start time
            RecordPendingChange(PendingChange.EChangeId.EditSessionStartTime, newTimestamp, item)

            'Fix mark time
            RecordPendingChange(PendingChange.EChangeId.EditMarkTime, _
                                markTime.Add(timeSpan), _
                                item)
        Next

        'Fix end time
        Dim originalEndTimestamp As DateTime = GetEditedEndTime()
        RecordPendingChange(PendingChange.EChangeId.EditSessionEndTime, originalEndTimestamp.Add(timeSpan), OriginalCurrentHistoryItemEnd)
        ' The next session's start is set to the same instant as this session's end, keeping the
        ' two sessions contiguous.
        RecordPendingChange(PendingChange.EChangeId.EditSessionNextStartTime, originalEndTimestamp.Add(timeSpan), OriginalNextHistoryItemEnd)

        Return result
    End Function

    ''' <summary>
    ''' Record pending change(s) based on new edited values.
    ''' </summary>
    ''' <param name="changeId">Machine Event History session change type (session, mark)</param>
    ''' <param name="newTimestamp">DateTime value to set</param>
    ''' <param name="item">item to update</param>
    Private Sub RecordPendingChange(ByVal changeId As PendingChange.EChangeId _
                                    , ByVal newTimestamp As DateTime _
                                    , ByVal item As MEvHistoryListItem)
        'Make new pending change
        Dim pc As PendingChange = PendingChange.CreateEditedTime(changeId, newTimestamp, item.RecordId)
        'Add change
        MyPendingChanges.Add(pc)
        'Update record
        item.UpdatePendingChange(pc)
    End Sub

    ''' <summary>
    ''' Clear pending change proxies in each edited object.
    ''' </summary>
    Private Sub ClearPendingChanges()
        ' Both the per-item proxies and the collection must be cleared. Clearing only one leaves
        ' list views and HasPendingChanges out of step.
        OriginalCurrentHistoryItemStart.ClearPendingChanges()
        OriginalCurrentHistoryItemEnd.ClearPendingChanges()
        ' The mark items currently displayed are iterated. Entries that are not MEvSessionMarkItem
        ' are skipped.
        For Each item As Object In SessionMarksListView.Items
            Dim mi As MEvSessionMarkItem = TryCast(item, MEvSessionMarkItem)
            If mi Is Nothing Then
            Else
                mi.ClearPendingChanges()
            End If
        Next
        OriginalNextHistoryItemEnd.ClearPendingChanges()
        MyPendingChanges.Clear()
    End Sub

    ''' <summary>
    ''' Get date and time picker rules for the selected type of edit.
    ''' </summary>
    ''' <param name="typeId">Type of time to be edited</param>
    Private Function GetPickDateTimeRules(ByVal sender As Object, ByVal typeId As EditTimeTypeId) As PickerRules
        Select Case typeId
            Case EditTimeTypeId.EditEndTime
                Return EditEndTimeGetInitialValues(sender)

            Case EditTimeTypeId.EditMarkTime
                Return EditMarkTimeGetInitialValues(sender)

            Case EditTimeTypeId.EditStartTime
                Return EditStartTimeGetInitialValues(sender)

            Case EditTimeTypeId.MoveSession
                Return MoveSessionGetInitialValues(sender)

            Case Else
                ' Any other type yields no rules.
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Get selection rules for editing the bad parts count.
    ''' </summary>
    Private Function GetEditBadPartsRules(ByVal sender As Object, _
                                          ByVal item As MEvHistoryListItem _
                                          ) As SelectIntegerFromRangeForm.SelectRules
        Dim nextActionDate As DateTime = OriginalNextHistoryItemEnd.RunStartTimestamp
        Dim initialDate As DateTime = GetEditedStartTime()

        Dim marks As MEvSessionMarkItems = OriginalCurrentHistoryItemEnd.GetMarks()
        Dim markTime As DateTime
        If Not marks Is Nothing Then
            For Each mark As MEvSessionMarkItem In marks.Items
                markTime = GetEditedMarkTime(mark)
                If initialDate < markTime Then
                    initialDate = markTime
                End If
            Next
        End If

        Return EditBadPartsHandler.MakeRules(sender, item)
    End Function

    ''' <summary>
    ''' Get effective start time for the selected session, applying 
    ''' any pending changes.
    ''' </summary>
    Private Function GetEditedStartTime() As DateTime
        Dim pc As PendingChange = MyPendingChanges(PendingChange.MakeKey(PendingChange.EChangeId.EditSessionStartTime, 0))
        If pc Is Nothing Then
            Return OriginalCurrentHistoryItemEnd.RunStartTimestamp
        Else
            Return pc.NewTimestamp
        End If
    End Function

    ''' <summary>
    ''' Get effective end time for the selected session, applying 
    ''' any pending changes.
    ''' </summary>
    Private Function GetEditedEndTime() As DateTime
        Dim pc As PendingChange = MyPendingChanges(PendingChange.MakeKey(PendingChange.EChangeId.EditSessionEndTime, 0))
        If pc Is Nothing Then
            Return OriginalCurrentHistoryItemEnd.RunEndTimestamp
        Else
            Return pc.NewTimestamp
        End If
    End Function

    ''' <summary>
    ''' Get effective time for the selected mark, applying 
    ''' any pending changes.
    ''' </summary>
    Private Function GetEditedMarkTime(ByVal mark As MEvSessionMarkItem) As DateTime
        Dim pc As PendingChange = MyPendingChanges(PendingChange.MakeKey(PendingChange.EChangeId.EditMarkTime, mark.RecordId))
        If pc Is Nothing Then
            Return mark.DateTimeStamp
        Else
            Return pc.NewTimestamp
        End If
    End Function

    ''' <summary>
    ''' Get validation rules for editing end time.
    ''' </summary>
    Private Function EditEndTimeGetInitialValues(ByVal sender As Object) As PickerRules
        Dim nextActionDate As DateTime = OriginalNextHistoryItemEnd.RunStartTimestamp
        Dim initialDate As DateTime = GetEditedStartTime()

        'Make sure end date is after all marks
        Dim marks As MEvSessionMarkItems = OriginalCurrentHistoryItemEnd.GetMarks()
        Dim markTime As DateTime
        If Not marks Is Nothing Then
            For Each item As MEvSessionMarkItem In marks.Items
                markTime = GetEditedMarkTime(item)
                If initialDate < markTime Then
                    initialDate = markTime
                End If
            Next
        End If

        Return PickDateTimeHandler.MakeRules(sender, initialDate, nextActionDate, GetEditedEndTime())
    End Function

    ''' <summary>
    ''' Get validation rules for editing mark time for selected mark.
    ''' </summary>
    Private Function EditMarkTimeGetInitialValues(ByVal sender As Object) As PickerRules
        ' Requires a selected mark. UpdateButtons enables Edit Mark Time only when one is
        ' selected. The range is the edited start through the edited end.
        Return PickDateTimeHandler.MakeRules(sender, GetEditedStartTime(), GetEditedEndTime(), GetEditedMarkTime(SelectedMark))
    End Function

    ''' <summary>
    ''' Get selected SessionMarksListView item, if available
    ''' </summary>
    ''' <returns>Selected MEvSessionMarkItem or Nothing</returns>
    Private ReadOnly Property SelectedMark() As MEvSessionMarkItem
        Get
            Return TryCast(SessionMarksListView.SelectedItem, MEvSessionMarkItem)
        End Get
    End Property

    ''' <summary>
    ''' Get validation rules for editing start time.
    ''' </summary>
    Private Function EditStartTimeGetInitialValues(ByVal sender As Object) As PickerRules
        ' The earliest start is the beginning of the idle period before this session, matching the
        ' Earliest Start Time label.
        Dim previousActionDate As DateTime = OriginalCurrentHistoryItemEnd.IdleStartTimestamp
        Dim initialDate As DateTime = GetEditedEndTime()

        'Make sure start date is before all marks
        Dim marks As MEvSessionMarkItems = OriginalCurrentHistoryItemEnd.GetMarks()
        Dim markTime As DateTime
        If Not marks Is Nothing Then
            For Each item As MEvSessionMarkItem In marks.Items
                markTime = GetEditedMarkTime(item)
                ' The latest start is the earlier of the edited end and every edited mark time, so
                ' the start can never pass a mark.
                If initialDate > markTime Then
                    initialDate = markTime
                End If
            Next
        End If

        Return PickDateTimeHandler.MakeRules(sender, previousActionDate, initialDate, GetEditedStartTime())
    End Function

    ''' <summary>
    ''' Get validation rules for moving the session.
    ''' </summary>
    Private Function MoveSessionGetInitialValues(ByVal sender As Object) As PickerRules
        Dim previousActionDate As DateTime = OriginalCurrentHistoryItemEnd.IdleStartTimestamp
        Dim nextActionDate As DateTime = OriginalNextHistoryItemEnd.RunStartTimestamp
        ' The upper bound is the next session's start minus the current duration, so the moved
        ' session still fits. Example: duration 90 min and next start 12:00 give a latest start of
        ' 10:30. Marks move with the session, so they need no separate bound.
        Dim timeSpan As TimeSpan = GetEditedEndTime().Subtract(GetEditedStartTime())
        Dim initialDate As DateTime = nextActionDate.Subtract(timeSpan)

        Return PickDateTimeHandler.MakeRules(sender, previousActionDate, initialDate, GetEditedStartTime())
    End Function

    '=================================================================
    ' *** BEGIN click button handlers ***
    '=================================================================
    ''' <summary>
    ''' Handle click button event from ui.
    ''' </summary>
    Private Sub MoveSessionButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            EditTime(sender, EditTimeTypeId.MoveSession)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Handle click button event from ui.
    ''' </summary>
    Private Sub EditStartTimeButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            EditTime(sender, EditTimeTypeId.EditStartTime)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Handle click button event from ui.
    ''' </summary>
    Private Sub EditMarkTimeButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            EditTime(sender, EditTimeTypeId.EditMarkTime)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Handle click button event from ui.
    ''' </summary>
    Private Sub EditEndTimeButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            EditTime(sender, EditTimeTypeId.EditEndTime)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Handle click button event from ui.
    ''' </summary>
    Private Sub EditBadPartsButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            EditBadParts(sender)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Apply pending changes.
    ''' </summary>
    ''' <returns>true -> success, false -> fails.</returns>
    Private Function ApplyChanges() As Boolean
        Try
            Dim uf As UserFeedbackMDI = UserFeedbackMDI.Create
            ' Save first, then clear pending proxies if the save succeeded, then rebuild the
            ' display from the items SaveChanges replaced. Rebuilding before clearing would show
            ' stale pending values.
            Dim result As Boolean = SaveChanges(uf)
            If result Then
                ClearPendingChanges()
            End If
            SetupDisplay()
            Return result
        Catch ex As Exception
            MsgBox(Common.FormatMessage(ex))
            ' If an error leaves changes pending, this returns False, so OK keeps the window open
            ' and the edits can be retried or cancelled.
            Return Not HasPendingChanges
        End Try
    End Function

    ''' <summary>
    ''' Apply pending changes.
    ''' </summary>
    ''' <param name="uf">User feedback interface.</param>
    ''' <returns>true -> success, false -> fails.</returns>
    Private Function SaveChanges(ByVal uf As UserFeedback) As Boolean
        Dim result As Boolean = True
        Dim usa As MEvDataRecords.EditingUserAndDate = MEvDataRecords.EditingUserAndDate.Create(GlobalData.MyData.ActiveUser, DateTime.Now)
        Dim modifiedCurrentRecord As MEvDataRecord = Nothing
        Dim modifiedStartRecord As MEvDataRecord
        ' Seeded with the current session's start record. The values left in modifiedCurrentRecord
        ' and modifiedStartRecord after the call are used to build the replacement items.
        modifiedStartRecord = OriginalCurrentHistoryItemEnd.StartRecord

        'Update current session
        If Sfm800ToolsCommon.Utility.MyData.MachineEventHandler.DataRecords.SaveChanges(uf, _
                                              MEvDataRecords.EChangeType.Edit, _
                                              OriginalCurrentHistoryItemEnd, _
                                              usa, _
                                              modifiedCurrentRecord, _
                                              modifiedStartRecord) Then
            'Obsolete records and save new marks
            If modifiedStartRecord Is Nothing Then
                'Nop
            Else
                ' A start record present after the save replaces the displayed start item. The end
                ' item below is built with it as its start record.
                UpdateModifiedItem(EItemTypeId.CurrentItemStart, modifiedStartRecord, Nothing)
            End If
            UpdateModifiedItem(EItemTypeId.CurrentItemEnd, modifiedCurrentRecord, modifiedStartRecord)
        ElseIf OriginalCurrentHistoryItemEnd.GetUpdatedValues.HasChanges Then
            ' False with no pending changes only means there was nothing to save.
            result = False
        End If

        'Update session marks
        For Each item As MEvSessionMarkItem In OriginalMarks.Items
            ' Each mark is saved as its own edit. Its return value is not checked, so mark saves
            ' do not affect CompletedAction.
            Sfm800ToolsCommon.Utility.MyData.MachineEventHandler.DataRecords.SaveChanges(uf, _
                                               MEvDataRecords.EChangeType.EditMark, _
                                               item, _
                                               usa, _
                                               modifiedCurrentRecord, _
                                               modifiedStartRecord)
        Next

        'Update next session start
        modifiedStartRecord = OriginalNextHistoryItemEnd.StartRecord
        If Sfm800ToolsCommon.Utility.MyData.MachineEventHandler.DataRecords.SaveChanges(uf, _
                                              MEvDataRecords.EChangeType.Edit, _
                                              OriginalNextHistoryItemEnd, _
                                              usa, _
                                              modifiedCurrentRecord, _
                                              modifiedStartRecord) Then
            UpdateModifiedItem(EItemTypeId.NextItem, modifiedCurrentRecord, modifiedStartRecord)
        ElseIf OriginalNextHistoryItemEnd.GetUpdatedValues.HasChanges Then
            result = False
        End If
        ' Marks are reloaded because the current item may have been replaced by the save above.
        SetupSessionMarksListView()
        Return result
    End Function

    ''' <summary>
    ''' Get list of items that may be changed.
    ''' </summary>
    ''' <remarks>Order is not important.</remarks>
    Private Function GetOriginalItems() As List(Of MEvHistoryListItem)
        Dim items As New List(Of MEvHistoryListItem)
        ' Current end, all marks, then next session end. The start item is not included.
        items.Add(OriginalCurrentHistoryItemEnd)
        For Each mark As MEvSessionMarkItem In OriginalMarks.Items
            items.Add(mark)
        Next
        items.Add(OriginalNextHistoryItemEnd)

        Return items
    End Function

    ''' <summary>
    ''' Types of items that are edited.
    ''' Edit session controls use recordid instead of typeid.
    ''' (Index may no longer be efficent)
    ''' </summary>
    Private Enum EItemTypeId As Integer
        ''' <summary>
        ''' The numbering follows declaration order, starting at 0.
        ''' </summary>
        CurrentItemEnd = 0

        CurrentItemStart
        MarkItem
        NextItem
    End Enum

    ''' <summary>
    ''' Get original item reported by TypeId.
    ''' </summary>
    Private Function GetOriginalItem(ByVal typeId As EItemTypeId) As MEvSessionHistoryItem
        ' MarkItem has no single original item and returns Nothing here.
        Select Case typeId
            Case EItemTypeId.CurrentItemEnd
                Return OriginalCurrentHistoryItemEnd
            Case EItemTypeId.NextItem
                Return OriginalNextHistoryItemEnd
            Case EItemTypeId.CurrentItemStart
                Return OriginalCurrentHistoryItemStart
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Update data items following a save.
    ''' </summary>
    Private Sub UpdateModifiedItem(ByVal typeId As EItemTypeId, _
                                ByVal dr As MEvDataRecord, _
                                ByVal sr As MEvDataRecord)
        ' Nothing from the save means that item was not changed. The displayed item is kept and
        ' CompletedAction is not raised.
        If dr Is Nothing Then
            Exit Sub
        End If
        Dim originalItem As MEvSessionHistoryItem = GetOriginalItem(typeId)
        ' The new item reuses the column definitions, data item and machine tool of the item it
        ' replaces. typeId must not be MarkItem, since GetOriginalItem returns Nothing for it.
        SaveNewItem(typeId, MEvSessionHistoryItem.Create(originalItem.ColumnDefinitionsFactory, dr, sr, originalItem.DataItem, originalItem.MachineTool))
        ' SaveNewItem has already stored the new item, which Edit relies on when it reads the
        ' Modified* items.
        Select Case typeId
            Case EItemTypeId.MarkItem
                'No action to record
            Case EItemTypeId.CurrentItemEnd
                CompletedAction = CompletedActionId.ModifiedCurrent
            Case EItemTypeId.NextItem
                CompletedAction = CompletedActionId.ModifiedCurrentAndNext
            Case EItemTypeId.CurrentItemStart
                'no action

            Case Else
                'no action
        End Select
    End Sub

    ''' <summary>
    ''' Save new edited values.
    ''' </summary>
    Private Sub SaveNewItem(ByVal typeId As EItemTypeId, ByVal item As MEvSessionHistoryItem)
        ' The Original* reference is replaced too, so further edits in this dialog start from the
        ' saved record, not the one passed to Edit.
        Select Case typeId
            Case EItemTypeId.CurrentItemEnd
                ModifiedCurrentHistoryItem = item
                OriginalCurrentHistoryItemEnd = item
            Case EItemTypeId.CurrentItemStart
                OriginalCurrentHistoryItemStart = item
            Case EItemTypeId.NextItem
                ModifiedNextHistoryItem = item
                OriginalNextHistoryItemEnd = item
            Case Else
                'no action
        End Select
    End Sub

    ''' <summary>
    ''' True -> unsaved changes are still pending.
    ''' </summary>
    Private ReadOnly Property HasPendingChanges() As Boolean
        Get
            Return 0 < MyPendingChanges.Items.Count
        End Get
    End Property

    ''' <summary>
    ''' Enable or disable buttons.
    ''' </summary>
    Private Sub UpdateButtons()
        ' Apply and OK are enabled only while something is pending. The Close button then reads
        ' Cancel, since closing would discard work.
        ApplyButton.IsEnabled = HasPendingChanges
        OKButton.IsEnabled = HasPendingChanges
        If HasPendingChanges Then
            CancelButton.Content = "_Cancel"
        Else
            CancelButton.Content = "_Close"
        End If

        ' Edit Mark Time needs a selected mark, because EditMarkTimeGetInitialValues and
        ' RecordResultEditMarkTime act on SelectedMark.
        If SessionMarksListView.SelectedItem Is Nothing Then
            EditMarkTimeButton.IsEnabled = False
        Else
            EditMarkTimeButton.IsEnabled = True
        End If
    End Sub

    ''' <summary>
    ''' Allow user to abandon pending changes.
    ''' </summary>
    ''' <returns>True -> abandon; false -> keep pending changes.</returns>
    Private Function ConfirmAbandonChanges() As Boolean
        ' With nothing pending, closing needs no confirmation.
        If Not HasPendingChanges Then
            Return True
        End If

        Dim result As MsgBoxResult
        ' DefaultButton2 makes Cancel the default, so pressing Enter keeps the pending changes.
        result = MsgBox("You have not saved your changes." & vbCrLf & vbCrLf & _
                        "Do you want to abandon these changes?", _
                        MsgBoxStyle.OkCancel Or MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.Question, _
                        "Cancel " & Me.Title)
        If result = MsgBoxResult.Ok Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Handle click button event from ui.
    ''' </summary>
    Private Sub ApplyButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ApplyChanges()
    End Sub

    ''' <summary>
    ''' Handle click button event from ui.
    ''' </summary>
    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' The window closes only when the apply succeeded. The Closing handler then finds nothing
        ' pending and does not prompt.
        If ApplyChanges() Then
            Close()
        End If
    End Sub

    ''' <summary>
    ''' Handle click button event from ui.
    ''' </summary>
    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If ConfirmAbandonChanges() Then
            ' Pending changes are cleared before Close so the Closing handler does not ask the
            ' same question a second time.
            ClearPendingChanges()
            Close()
        End If
    End Sub

    ''' <summary>
    ''' Action code for user activity.
    ''' 
    ''' NoChangeToStartOrEndTimes
    ''' ChangedStartOrEndTimes
    ''' </summary>
    Public Class EditResult
        Public Enum ResultId As Integer
            NoChangeToStartOrEndTimes = 0
            ChangedStartOrEndTimes
        End Enum
        ''' <summary>
        ''' Constructors are private, so instances come only from the Create* factories.
        ''' </summary>
        Private Sub New()

        End Sub
        Private Sub New(ByVal value As ResultId _
                        , ByVal modifiedCurrent As MEvDataRecord _
                        , ByVal modifiedNext As MEvDataRecord)
            Me.Value = value
            Me.ModifiedCurrentRecord = modifiedCurrent
            Me.ModifiedNextRecord = modifiedNext
        End Sub

        ''' <summary>
        ''' Edit SelectedSession result code
        ''' </summary>
        Private _value As ResultId
        ''' <summary>
        ''' Edit SelectedSession result code
        ''' </summary>
        Public Property Value() As ResultId
            Get
                Return _value
            End Get
            Private Set(ByVal value As ResultId)
                _value = value
            End Set
        End Property

        ''' <summary>
        ''' Edit SelectedSession modified current session data record
        ''' </summary>
        Private _modifiedCurrentRecord As MEvDataRecord
        ''' <summary>
        ''' Edit SelectedSession modified current session data record
        ''' </summary>
        Public Property ModifiedCurrentRecord() As MEvDataRecord
            Get
                Return _modifiedCurrentRecord
            End Get
            Private Set(ByVal value As MEvDataRecord)
                _modifiedCurrentRecord = value
            End Set
        End Property

        ''' <summary>
        ''' Edit SelectedSession modified next session data record
        ''' </summary>
        Private _modifiedNextRecord As MEvDataRecord
        ''' <summary>
        ''' Edit SelectedSession modified next session data record
        ''' </summary>
        Public Property ModifiedNextRecord() As MEvDataRecord
            Get
                Return _modifiedNextRecord
            End Get
            Private Set(ByVal value As MEvDataRecord)
                _modifiedNextRecord = value
            End Set
        End Property

        ''' <summary>
        ''' Create store object to return result of no changes made.
        ''' Edit session or operations session not approved for edit.
        ''' </summary>
        ''' <returns>New EditResult</returns>
        Public Shared Function CreateNoChange() As EditResult
            Return New EditResult(ResultId.NoChangeToStartOrEndTimes, Nothing, Nothing)
        End Function

        ''' <summary>
        ''' Create store object to return result of changing current session.
        ''' </summary>
        ''' <param name="modifiedCurrent">Changed session</param>
        ''' <returns>New EditResult</returns>
        Public Shared Function CreateChangedCurrent(ByVal modifiedCurrent As MEvDataRecord) As EditResult
            ' Only the current session was saved, so the next record is Nothing.
            Return New EditResult(ResultId.ChangedStartOrEndTimes, modifiedCurrent, Nothing)
        End Function

        ''' <summary>
        ''' Create store object to return result of changing current and next sessions.
        ''' </summary>
        ''' <param name="modifiedCurrent">Changed session</param>
        ''' <param name="modifiedNext">Changed next session</param>
        ''' <returns>New EditResult</returns>
        Public Shared Function CreateChangedCurrentAndNext(ByVal modifiedCurrent As MEvDataRecord _
                                                           , ByVal modifiedNext As MEvDataRecord) As EditResult
            Return New EditResult(ResultId.ChangedStartOrEndTimes, modifiedCurrent, modifiedNext)
        End Function
    End Class

    ''' <summary>
    ''' Action code for user activity.
    ''' 
    ''' MoveSession
    ''' EditStartTime
    ''' EditEndTime
    ''' EditMarkTime
    ''' </summary>
    Private Enum EditTimeTypeId As Integer
        MoveSession = 0

        EditStartTime
        EditEndTime
        EditMarkTime
    End Enum

    ''' <summary>
    ''' Action code for user activity.
    ''' 
    ''' Cancelled
    ''' Modified Current
    ''' Modified Current and Next
    ''' </summary>
    Private Enum CompletedActionId As Integer
        ''' <summary>
        ''' Cancelled must stay the lowest value. The CompletedAction setter only moves from it
        ''' toward ModifiedCurrentAndNext.
        ''' </summary>
        Cancelled = 0

        ModifiedCurrent
        ModifiedCurrentAndNext
    End Enum

    ''' <summary>
    ''' Selection changes enable or disable Edit Mark Time.
    ''' </summary>
    Private Sub SessionMarksListView_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles SessionMarksListView.SelectionChanged
        UpdateButtons()
    End Sub

    ''' <summary>
    ''' This also runs for title-bar and keyboard closes, so every close path asks before discarding
    ''' edits.
    ''' </summary>
    Private Sub EditSelectedSessionWindow_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If ConfirmAbandonChanges() Then
            'Clean up
            ClearPendingChanges()
        Else
            ' Cancelling the close keeps the window and its pending changes.
            e.Cancel = True
        End If
    End Sub

End Class
