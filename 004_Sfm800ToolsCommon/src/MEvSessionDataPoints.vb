''' <summary>
''' Holds session event points and turns them into a seven-day chart: each day is split into the
''' sessions' own categories, idle time before each session and no-data time. It is the session
''' twin of MEvStateDataPoints and feeds the 7-day, 1-day and utilization charts and the OEE and
''' performance evaluation.
''' </summary>
Public Class MEvSessionDataPoints
    Inherits MEvDataPoints
#Region "Definitions, Enums and Constants"

    ''' <summary>
    ''' Whether a chart point lies inside the shift. Only in-shift points give parts and nominal
    ''' time to the day summary.
    ''' </summary>
    Public Enum GetInShiftStatusResult
        InShift
        OutOfShift
    End Enum

    ''' <summary>
    ''' Numbers of the two categories every session chart starts with; data item categories follow.
    ''' </summary>
    Private Const m_intcCategoryNoData As Integer = 0
    Private Const m_intcCategoryIdle As Integer = 1

#End Region
#Region "Data Points and Data Points Elements"
    Public ReadOnly Property Items As System.Collections.ObjectModel.ReadOnlyCollection(Of MEvSessionDataPoint)
        Get
            Return _Items.AsReadOnly
        End Get
    End Property
    Private _Items As List(Of MEvSessionDataPoint)

#End Region
#Region "Creation"
    Private Sub New(ByVal startDateTime As MEvStartEndDateTime, _
                   ByVal endDateTime As MEvStartEndDateTime, _
                   ByVal shift As MEvShift, _
                   ByVal styleId As MEvDataPoints.StyleId, _
                   ByVal pdtr As MEvDataRecords.ProductionDateTimeRange)
        MyBase.New(startDateTime, endDateTime, shift, styleId, pdtr)
        _Items = New List(Of MEvSessionDataPoint)
    End Sub
    ''' <summary>
    ''' The window is chosen as for state points: it starts at the earlier of the filter start (or
    ''' the update time when no start is enabled) and midnight six days before the update date, and
    ''' runs seven days. The effective dates of the parameters are set to it as a side effect.
    ''' </summary>
    Public Shared Function Create(ByVal styleId As MEvDataPoints.StyleId, _
                                  ByVal dtmUpdateTime As System.DateTime, _
                                  ByVal shift As MEvShift, _
                                  ByVal pdtr As MEvDataRecords.ProductionDateTimeRange) As MEvSessionDataPoints
        Dim tsStartDate As System.DateTime
        If modUtility.Parameters.Filter.EnabledTimeSpanStartDate Then
            tsStartDate = modUtility.Parameters.Filter.TimeSpanStartDate
        Else
            tsStartDate = dtmUpdateTime
        End If
        Dim tsMinStartDate As System.DateTime = DateAdd("d", -6, dtmUpdateTime.Date)
        If tsMinStartDate < tsStartDate Then
            tsStartDate = tsMinStartDate
        End If

        Dim startDateTime As MEvStartEndDateTime = MEvStartEndDateTime.CreateDateTime(MEvStartEndDateTime.ETypeId.Start, tsStartDate)
        Dim endDateTime As MEvStartEndDateTime = MEvStartEndDateTime.CreateDateTime(MEvStartEndDateTime.ETypeId.End, DateAdd("d", 7, tsStartDate))
        Dim dps As MEvSessionDataPoints = New MEvSessionDataPoints(startDateTime, endDateTime, shift, styleId, pdtr)
        dps.UpdateEffectiveDates(dtmUpdateTime)
        Return dps
    End Function
    ''' <summary>
    ''' Tells the parameters which range is charted. Nothing happens without parameters.
    ''' </summary>
    Private Sub UpdateEffectiveDates(ByVal dtmUpdateTime As System.DateTime)
        If modUtility.Parameters Is Nothing Then Exit Sub
        modUtility.Parameters.EffectiveStartDate = Me.StartDateTime.DateTimeStamp
        modUtility.Parameters.EffectiveEndDate = Me.EndDateTime.DateTimeStamp
        modUtility.Parameters.EffectiveDateCalculationTime = dtmUpdateTime
    End Sub
#End Region
#Region "Add and Merge Data Points"
    Public Sub Add(ByVal p As MEvSessionDataPoint)
        _Items.Add(p)
    End Sub

    ''' <summary>
    ''' Returns a new set holding the points of both sets in session start order; on equal starts
    ''' this set's points come first. Its window runs from the earlier start to the later end of the
    ''' two sets, with the given shift, this set's style and production range. If the feedback
    ''' finishes, the points merged so far are returned. Example: this set 1 to 8 January, other set
    ''' 3 to 10 January give 1 to 10 January.
    ''' </summary>
    Public Function Merge(ByVal uf As UserFeedback, _
                          ByVal other As MEvSessionDataPoints, _
                          ByVal dtmUpdateTime As System.DateTime, _
                          ByVal shift As MEvShift) As MEvSessionDataPoints
        Dim startDateTime As MEvStartEndDateTime = Me.StartDateTime
        Dim endDateTime As MEvStartEndDateTime = Me.EndDateTime
        If other IsNot Nothing Then
            If other.StartDateTime.DateTimeStamp < startDateTime.DateTimeStamp Then startDateTime = other.StartDateTime
            If other.EndDateTime.DateTimeStamp > endDateTime.DateTimeStamp Then endDateTime = other.EndDateTime
        End If
        Dim merged As New MEvSessionDataPoints(startDateTime, endDateTime, shift, Me.Style, Me.ProductionDateTimeRange)
        merged._Items.AddRange(Me._Items)
        If other IsNot Nothing Then
            For Each p As MEvSessionDataPoint In other._Items
                If uf.IsFinished Then Exit For
                ' Inserted after every point that starts at or before it.
                Dim i As Integer = merged._Items.Count
                While i > 0 AndAlso p.SessionStart < merged._Items(i - 1).SessionStart
                    i -= 1
                End While
                merged._Items.Insert(i, p)
            Next
        End If
        merged.UpdateEffectiveDates(dtmUpdateTime)
        Return merged
    End Function

#End Region
#Region "7 Day Charts"

    ''' <summary>
    ''' Returns Nothing when there is no filter. Points whose data item has no category are left
    ''' out. Each day runs from its begin to its end or the update time, whichever is earlier. The
    ''' time before a session is idle from the session's idle start and no data before that; the
    ''' session then fills its own category up to its end (or the update time for an open session).
    ''' A session that overlaps an earlier one only fills the time after the earlier one's end.
    ''' The time after the last session is no data. Every day is padded with empty points up to the
    ''' longest day's count. If the feedback finishes, the days done so far are returned.
    ''' </summary>
    Public Function Make7DayDataPointsSet(ByVal uf As UserFeedback, _
                                          ByVal cps As ChartParameters, _
                                          ByVal dtmUpdateTime As System.DateTime, _
                                          ByVal styleId As MEvDataPoints.StyleId) As Cht7DayDataPointsSet
        Dim oFilter As ChartFilter = cps.Filter
        If oFilter Is Nothing Then Return Nothing
        MakeCategories(oFilter, cps.GetEventDataItemList())
        Dim dps As Cht7DayDataPointsSet = _
            Cht7DayDataPointsSet.Create(ChtByDaysDataPoint.EDataClass.MachineEvent, _
                           Me.Items, Me.StartDateTime.DateTimeStamp, _
                           Me.EndDateTime.DateTimeStamp, _
                           Me.Shift, Me.Categories, styleId)
        If dps Is Nothing Then Return Nothing

        Dim points As List(Of MEvSessionDataPoint) = ToCategorizedList()
        Dim cNoData As Cht7DayDataCategory = Me.Categories.StandardMissingValue
        Dim cIdle As Cht7DayDataCategory = Me.Categories.Find(Function(c) c.Number = m_intcCategoryIdle)
        For Each dp As ChtByDaysDataPoints In dps.DataPointsSet
            If uf.IsFinished Then Exit For
            Dim dpsByDay As Cht7DayDataPoints = TryCast(dp, Cht7DayDataPoints)
            If dpsByDay Is Nothing Then Continue For
            Dim dtmDpsEndTime As System.DateTime = dpsByDay.EndTime
            If dtmUpdateTime < dtmDpsEndTime Then dtmDpsEndTime = dtmUpdateTime
            Dim dtmCursor As System.DateTime = dpsByDay.BeginTime
            For Each p As MEvSessionDataPoint In points
                If dtmDpsEndTime <= dtmCursor Then Exit For
                Dim dtmSessionStart As System.DateTime = p.SessionStart
                If dtmDpsEndTime <= dtmSessionStart Then Exit For
                Dim dtmSessionEnd As System.DateTime = dtmUpdateTime
                If p.HasSessionEnd Then dtmSessionEnd = p.SessionEnd
                If dtmSessionEnd <= dtmCursor Then Continue For
                If dtmCursor < dtmSessionStart Then
                    Dim dtmIdleStart As System.DateTime = dtmSessionStart
                    If p.HasIdleStart Then
                        dtmIdleStart = p.IdleStart
                        If dtmIdleStart < dtmCursor Then dtmIdleStart = dtmCursor
                        If dtmSessionStart < dtmIdleStart Then dtmIdleStart = dtmSessionStart
                    End If
                    AddSpan(dpsByDay, dtmUpdateTime, dtmCursor, dtmIdleStart, dtmCursor, cNoData, Nothing)
                    AddSpan(dpsByDay, dtmUpdateTime, dtmIdleStart, dtmSessionStart, dtmIdleStart, cIdle, Nothing)
                    dtmCursor = dtmSessionStart
                End If
                Dim dtmSpanEnd As System.DateTime = dtmSessionEnd
                If dtmDpsEndTime < dtmSpanEnd Then dtmSpanEnd = dtmDpsEndTime
                AddSpan(dpsByDay, dtmUpdateTime, dtmCursor, dtmSpanEnd, dtmSessionStart, p.Category, p)
                dtmCursor = dtmSpanEnd
            Next
            AddSpan(dpsByDay, dtmUpdateTime, dtmCursor, dtmDpsEndTime, dtmCursor, cNoData, Nothing)
        Next

        'then pad with nulls
        Dim intMaxPointCount As Integer
        For Each dp As ChtByDaysDataPoints In dps.DataPointsSet
            If dp Is Nothing Then Continue For
            If intMaxPointCount < dp.Points.Count Then
                intMaxPointCount = dp.Points.Count
            End If
        Next
        For Each dp As ChtByDaysDataPoints In dps.DataPointsSet
            Dim cht7DayDp As Cht7DayDataPoints = TryCast(dp, Cht7DayDataPoints)
            If cht7DayDp Is Nothing Then Continue For
            While cht7DayDp.Points.Count < intMaxPointCount
                cht7DayDp.AddEmpty()
            End While
        Next
        Return dps
    End Function

    ''' <summary>
    ''' Adds one chart point from dtmBegin to dtmEnd when that span is not empty. A session point
    ''' gives its own record's utilization role and is the point's base data; idle and no-data
    ''' spans take the generic idle role and have no base data.
    ''' </summary>
    Private Sub AddSpan(ByVal dpsByDay As Cht7DayDataPoints, _
                        ByVal dtmUpdateTime As System.DateTime, _
                        ByVal dtmBegin As System.DateTime, _
                        ByVal dtmEnd As System.DateTime, _
                        ByVal dtmActualStartTime As System.DateTime, _
                        ByVal c As Cht7DayDataCategory, _
                        ByVal p As MEvSessionDataPoint)
        If c Is Nothing OrElse dtmEnd <= dtmBegin Then Exit Sub
        Dim tms As Cht7DayDataCategory.Times
        tms.Init(dtmBegin, dtmEnd, Me.Style, dtmActualStartTime)
        Dim enmUtilizationRoleId As MEvConstants.EMEvUtilizationRoleId = MEvConstants.EMEvUtilizationRoleId.IdleGeneric
        Dim dpEventLogged As ChtDataPoints = Nothing
        If p IsNot Nothing Then
            enmUtilizationRoleId = p.EvDataRecord.UtilizationRoleId
            dpEventLogged = New ChtDataPoints
            dpEventLogged.Add(p)
        End If
        dpsByDay.Add(dtmUpdateTime, tms.DisplayedStartTime, tms.EndTime, tms.DisplayedDuration, c, _
                     enmUtilizationRoleId, tms.ActualStartTime, tms.ActualDuration, dpEventLogged, _
                     GetInShiftStatus(dtmBegin))
    End Sub

    Private Function GetInShiftStatus(ByVal dtmTime As System.DateTime) As GetInShiftStatusResult
        If Me.Shift Is Nothing OrElse Me.Shift.IsInShift(dtmTime) Then
            Return GetInShiftStatusResult.InShift
        Else
            Return GetInShiftStatusResult.OutOfShift
        End If
    End Function

    ''' <summary>
    ''' Categorized copies of the points in session start order. A point whose category is found is
    ''' merged into the previous point of the same category when that point accepts it (same data
    ''' item, within the configured combine time), so short sessions show as one.
    ''' </summary>
    Private Function ToCategorizedList() As List(Of MEvSessionDataPoint)
        Dim list As List(Of MEvSessionDataPoint) = New List(Of MEvSessionDataPoint)
        Dim dpLast As MEvSessionDataPoint = Nothing
        For Each dp As MEvSessionDataPoint In Me.Items.OrderBy(Function(x) x.SessionStart)
            If dp.GetCategory(Me.Categories) Is Nothing Then Continue For
            Dim dpNew As MEvSessionDataPoint = TryCast(dp.ToCategorized(Me.Categories), MEvSessionDataPoint)
            If dpNew Is Nothing Then Continue For
            If dpLast IsNot Nothing AndAlso dpLast.Category.Number = dpNew.Category.Number Then
                If dpLast.TryConsolidate(dpNew) Then Continue For
            End If
            list.Add(dpNew)
            dpLast = dpNew
        Next
        Return list
    End Function

    ''' <summary>
    ''' Builds the categories from the session items charted, in list order, not from this
    ''' machine's points, so that every machine of a chart has the same ones
    ''' (BuildUtilizationChartRun finds each machine's series by category name): 0 No Data (the
    ''' standard missing value), 1 Idle, then per item its active categories. An item that needs an
    ''' identifier, with an identifier enabled in the filter, gets a matching and an other category,
    ''' each with an exception twin; any other item gets one category and its exception twin. Items
    ''' of the not-scheduled-for-work role share one category.
    ''' </summary>
    Private Sub MakeCategories(ByVal oFilter As ChartFilter, ByVal lstDataItems As List(Of MEvDataItem))
        Me.Categories = New Cht7DayDataCategories(Cht7DayDataCategory.EDisplayNoDataRule.NamedCategory)
        Me.Categories.AddCategorySession(m_intcCategoryNoData, "No Data", Cht7DayDataCategory.EStandardMissingValueRule.IsStandardValue, _
                                         Cht7DayDataCategory.EShowAssociatedDataRule.DoesNotShow, ESeriesCategory.NoData, _
                                         ESeriesSubcategoryActive.NoIdentifierA1, Nothing)
        Me.Categories.AddCategorySession(m_intcCategoryIdle, "Idle", Cht7DayDataCategory.EStandardMissingValueRule.NotStandardValue, _
                                         Cht7DayDataCategory.EShowAssociatedDataRule.DoesNotShow, ESeriesCategory.Idle, _
                                         ESeriesSubcategoryActive.NoIdentifierA1, Nothing)
        Dim intNumber As Integer = m_intcCategoryIdle + 1
        Dim blnHasNotScheduled As Boolean = False
        Dim lstItemIds As New List(Of Integer)
        For Each item As MEvDataItem In lstDataItems
            If item Is Nothing OrElse item.Properties.ValueTypeId <> MEvConstants.EMEvValueTypeId.Session OrElse lstItemIds.Contains(item.ItemId) Then Continue For
            lstItemIds.Add(item.ItemId)
            If item.Properties.UtilizationRoleId = MEvConstants.EMEvUtilizationRoleId.NotScheduledForWork Then
                If Not blnHasNotScheduled Then
                    Me.Categories.AddCategorySession(intNumber, "Not Scheduled For Work", Cht7DayDataCategory.EStandardMissingValueRule.NotStandardValue, _
                                                     Cht7DayDataCategory.EShowAssociatedDataRule.Shows, ESeriesCategory.NotScheduledForWork, _
                                                     ESeriesSubcategoryActive.NotScheduledForWork, Nothing)
                    intNumber += 1
                    blnHasNotScheduled = True
                End If
                Continue For
            End If
            Dim strName As String = item.ItemName
            If item.Properties.RequiresIdentifier AndAlso oFilter.EnabledEventIdentifier AndAlso Len(oFilter.EventIdentifierValue) > 0 Then
                Dim strMatching As String = String.Format("{0} ({1})", strName, oFilter.EventIdentifierValue)
                Dim strOther As String = String.Format("{0} (other)", strName)
                AddCategoryActive(intNumber, strMatching, ESeriesSubcategoryActive.MatchingIdentifierA, item)
                AddCategoryActive(intNumber, strOther, ESeriesSubcategoryActive.OtherIdentifierA, item)
                AddCategoryActive(intNumber, strMatching & " exception", ESeriesSubcategoryActive.MatchingIdentifierException, item)
                AddCategoryActive(intNumber, strOther & " exception", ESeriesSubcategoryActive.OtherIdentifierException, item)
            Else
                AddCategoryActive(intNumber, strName, ESeriesSubcategoryActive.NoIdentifierA1, item)
                AddCategoryActive(intNumber, strName & " exception", ESeriesSubcategoryActive.NoIdentifierException, item)
            End If
        Next
    End Sub

    Private Sub AddCategoryActive(ByRef intNumber As Integer, ByVal strName As String, _
                                  ByVal enmActive As ESeriesSubcategoryActive, ByVal item As MEvDataItem)
        Me.Categories.AddCategorySession(intNumber, strName, Cht7DayDataCategory.EStandardMissingValueRule.NotStandardValue, _
                                         Cht7DayDataCategory.EShowAssociatedDataRule.Shows, ESeriesCategory.Active, enmActive, item)
        intNumber += 1
    End Sub
#End Region
End Class
