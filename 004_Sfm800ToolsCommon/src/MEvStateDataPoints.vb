Imports Sfm800ToolsCommon.MEvDataRecord
Imports Sfm800ToolsCommon.MEvConstants
Imports Sfm800ToolsCommon.Cht7DayDataCategory

''' <summary>
''' Holds state event points and turns them into a seven-day chart. Each day is split by category,
''' and gaps get the missing category.
''' </summary>
Public Class MEvStateDataPoints
    Inherits MEvDataPoints
#Region "Definitions, Enums and Constants"

#End Region
#Region "Data Points and Data Points Elements"
    Public ReadOnly Property Items As System.Collections.ObjectModel.ReadOnlyCollection(Of MEvStateDataPoint)
        Get
            Return _Items.AsReadOnly
        End Get
    End Property
    Private _Items As List(Of MEvStateDataPoint)

#End Region
#Region "Creation"
    Private Sub New(ByVal startDateTime As MEvStartEndDateTime, _
                   ByVal endDateTime As MEvStartEndDateTime, _
                   ByVal shift As MEvShift, _
                   ByVal styleId As MEvDataPoints.StyleId)
        MyBase.New(startDateTime, endDateTime, shift, styleId)
        _Items = New List(Of MEvStateDataPoint)
    End Sub
    ''' <summary>
    ''' Returns Nothing unless the item's value type is State. On success it also sets the effective
    ''' date parameters as a side effect.
    ''' </summary>
    Public Shared Function Create(ByVal edi As MEvDataItem, _
                                 ByVal styleId As StyleId, _
                               ByVal dtmUpdateTime As System.DateTime, _
                               ByVal shift As MEvShift) As MEvStateDataPoints
        If edi IsNot Nothing Then System.Diagnostics.Debug.Print(TypeName(edi.Properties.ValueList))
        Dim tsStartDate As System.DateTime
        If modUtility.Parameters.Filter.EnabledTimeSpanStartDate Then
            tsStartDate = modUtility.Parameters.Filter.TimeSpanStartDate
        Else
            tsStartDate = dtmUpdateTime
        End If
        ' The start is the earlier of the filter start (or the update time) and six days before
        ' the update date. Example: update time on day D at 14:30, no filter enabled. Midnight of
        ' D-6 is earlier, so the start is D-6 00:00 and the end is D+1 00:00, covering days D-6
        ' through D.
        Dim tsMinStartDate As System.DateTime = DateAdd("d", -6, dtmUpdateTime.Date)
        If tsMinStartDate < tsStartDate Then
            tsStartDate = tsMinStartDate
        End If

        Dim startDateTime As MEvStartEndDateTime = MEvStartEndDateTime.CreateDateTime(MEvStartEndDateTime.ETypeId.Start, tsStartDate)
        Dim endDateTime As MEvStartEndDateTime = MEvStartEndDateTime.CreateDateTime(MEvStartEndDateTime.ETypeId.End, DateAdd("d", 7, tsStartDate))
        Dim dps As MEvStateDataPoints = New MEvStateDataPoints(startDateTime, endDateTime, shift, styleId)

        If edi Is Nothing Then
            Return Nothing
        Else
            Select Case edi.Properties.ValueTypeId
                Case EMEvValueTypeId.State

                Case Else
                    Return Nothing
            End Select
            If TypeOf edi.Properties.ValueList Is MEvStateList Then
                Dim oStateList As MEvStateList = TryCast(edi.Properties.ValueList, MEvStateList)
                oStateList.Values.Refresh()
                ' Category 0 is reserved for missing data. It is added only when the state list
                ' does not define value 0 itself.
                Dim blnMissingValueIsDefined As Boolean = False
                Dim strategy As Cht7DayDataCategory.EStandardMissingValueRule = EStandardMissingValueRule.NotStandardValue
                For Each evValue As MEvStateValue In oStateList.Values
                    With evValue
                        dps.Categories.AddCategoryState(.Number, .Description, .StandardMissingValueRule, _
                                                                 EShowAssociatedDataRule.Shows, _
                                                                 ESeriesCategory.Active)
                        If .Number = 0 Then
                            blnMissingValueIsDefined = True
                        End If
                    End With
                Next
                ' The added Missing category becomes the standard missing value only if no listed
                ' state already claimed that role.
                If Not blnMissingValueIsDefined Then
                    If dps.Categories.StandardMissingValue Is Nothing Then
                        strategy = EStandardMissingValueRule.IsStandardValue
                    End If
                    dps.Categories.AddCategoryState(0, "Missing", strategy, _
                                                    EShowAssociatedDataRule.DoesNotShow, _
                                                    ESeriesCategory.NoData)
                End If
            End If
            ' These are set only when a data set is returned, so they describe the range actually
            ' charted.
            modUtility.Parameters.EffectiveStartDate = dps.StartDateTime.DateTimeStamp
            modUtility.Parameters.EffectiveEndDate = dps.EndDateTime.DateTimeStamp
            modUtility.Parameters.EffectiveDateCalculationTime = dtmUpdateTime
            Return dps
        End If
    End Function
#End Region
#Region "Add and Remove Individual Data Points"
    Public Sub Add(ByVal p As MEvStateDataPoint)
        _Items.Add(p)
    End Sub
    Public Function Remove(ByVal p As MEvStateDataPoint) As Boolean
        Return _Items.Remove(p)
    End Function

#End Region
#Region "Analysis and Charting Data"
#End Region
#Region "7 Day Charts"

    ''' <summary>
    ''' Returns Nothing when there are no filter parameters. Items is copied into a buffer and
    ''' consumed from the front, so each day assumes the points are in ascending StateStart order.
    ''' </summary>
    Public Function Make7DayDataPointsSet(ByVal dtmUpdateTime As System.DateTime) As Cht7DayDataPointsSet
        Dim dps As Cht7DayDataPointsSet = _
            Cht7DayDataPointsSet.Create(ChtByDaysDataPoint.EDataClass.MachineEvent, _
                           Nothing, Me.StartDateTime.DateTimeStamp, _
                           Me.EndDateTime.DateTimeStamp, _
                           Me.Shift, Me.Categories, Me.Style)
        Dim oFilterParameters As ChartFilter = modUtility.Parameters.Filter
        If oFilterParameters Is Nothing Then Return Nothing
        Dim points As List(Of MEvStateDataPoint) = New List(Of MEvStateDataPoint)
        points.AddRange(Me.Items)
        Dim lngDpsIndex As Long
        Dim blnAddBaseChartDataPoint As Boolean
        Dim dtmCalculationTime As System.DateTime = Now
        For Each dp As ChtByDaysDataPoints In dps.DataPointsSet
            Dim dpsByDay As Cht7DayDataPoints = TryCast(dp, Cht7DayDataPoints)
            Dim dtmDpsStartTime As System.DateTime = dpsByDay.BeginTime
            Dim dtmDpsEndTime As System.DateTime = dpsByDay.EndTime
            ' Today's range is cut off at the current time, so time not yet reached is never
            ' charted.
            If dtmCalculationTime < dtmDpsEndTime Then dtmDpsEndTime = dtmCalculationTime 'this is placed here to shorten the time range when loading current days chart information
            Dim intDpsCount As Integer = 0
            Dim dpLastDp As MEvStateDataPoint = Nothing 'this is the data point from the evt log
            Dim blnIsLastEvtDpOutsideDpsEndtime As Boolean = False
            While 0 < points.Count And dtmDpsStartTime < dtmDpsEndTime
                ' The array is sized to the highest category number plus one, so category numbers
                ' index it directly and must lie from 0 to HighestNumber. It is recreated for each
                ' event, so only that event's spans are emitted.
                Dim dicTimes(dps.Categories.HighestNumber) As Cht7DayDataCategory.Times
                Dim dpCurrEvtDp As MEvStateDataPoint = points.First 'this is always the last data point from the queried EVT log
                points.Remove(dpCurrEvtDp)
                If dpCurrEvtDp IsNot Nothing Then
                    ' The event belongs to a later day. If an earlier event was already charted,
                    ' the rest of this day is filled with the missing category.
                    If dtmDpsEndTime <= dpCurrEvtDp.StateStart Then 'the point from the logged events is greater than the dpsEndTime, no further points will be added to the points buffer at beginning of next iteration, so the loop needs to terminate after loading the last chart point
                        blnIsLastEvtDpOutsideDpsEndtime = True
                        If blnAddBaseChartDataPoint And dtmDpsStartTime < dtmDpsEndTime Then
                            Dim tms As Cht7DayDataCategory.Times
                            tms.Init(dtmDpsStartTime, dtmDpsEndTime, Me.Style)
                            Dim dpEventlogged As ChtDataPoints = Nothing 'must be null for missing data point
                            Dim dpDps As ChtByDaysDataPoint = dpsByDay.Add(dtmUpdateTime, tms.DisplayedStartTime, _
                                                                          tms.EndTime, tms.DisplayedDuration, _
                                                                          dps.Categories.StandardMissingValue, _
                                                                          EMEvUtilizationRoleId.Production, dpEventlogged, _
                                                                          False, _
                                                                          MEvSessionDataPoints.GetInShiftStatusResult.InShift)
                            dtmDpsStartTime = dtmDpsEndTime
                        End If 'otherwise no chart data point is appended to the data
                        ' so, there would be neither enough info nor time to build a chart data point
                        ' so... don't build not additional chart data point, just exit the loop
                    Else
                        'the first time through the state values must be computed accounting for any non-defined, uncategorized values
                        'also, the START times must be adjusted to account for the 'last' not-required to display condition
                        '... this must deal with the cases of missing data....... in the beginning when the last event point preceeds the dps start time, it is not necessary to add in the last value if it is the missing value and if it would result in less than Me.TimeThresholdForDisplayOfSmallPeriods
                        dpCurrEvtDp = TryCast(dpCurrEvtDp.ToCategorized(Me.Categories), MEvStateDataPoint)
                        ' Handles a gap before the event starts. Once any point has been charted,
                        ' the gap becomes its own missing point. Before that, the gap goes into
                        ' the missing slot and is emitted with the event's own spans.
                        If dtmDpsStartTime < dpCurrEvtDp.StateStart Then
                            If blnAddBaseChartDataPoint Then
                                Dim tms As Cht7DayDataCategory.Times
                                tms.Init(dtmDpsStartTime, dpCurrEvtDp.StateStart, Me.Style)
                                Dim dpEventlogged As ChtDataPoints = Nothing 'must be null for missing data point
                                Dim dpDps As ChtByDaysDataPoint = dpsByDay.Add(dtmUpdateTime, tms.DisplayedStartTime, _
                                                                              tms.EndTime, tms.DisplayedDuration, _
                                                                              dps.Categories.StandardMissingValue, _
                                                                              EMEvUtilizationRoleId.Production, dpEventlogged, _
                                                                              False, _
                                                                              MEvSessionDataPoints.GetInShiftStatusResult.InShift)
                            Else
                                dicTimes(dps.Categories.StandardMissingValue.Number).Init(dtmDpsStartTime, dpCurrEvtDp.StateStart, Me.Style)
                            End If
                            ' Moves the day cursor up to the event start.
                            dtmDpsStartTime = dpCurrEvtDp.StateStart
                        End If
                        'the last state, when complete, should terminate at the dtmDpsEndTime, but when incomplete, 
                        '   a category of not defined should result... this defaults to not displayed to the left and displayed right half as incomplete to the right
                        Select Case dpCurrEvtDp.EvDataRecord.Value.RoleId
                            ' A complete state always runs to the end of the day. An end state
                            ' runs to the end of the day only when its end lies beyond it.
                            ' Otherwise it stops at StateEnd, and the cursor moves there.
                            Case EMEvValueRoleId.StateComplete
                                blnIsLastEvtDpOutsideDpsEndtime = True
                            Case EMEvValueRoleId.StateEnd
                                blnIsLastEvtDpOutsideDpsEndtime = dtmDpsEndTime < dpCurrEvtDp.StateEnd
                        End Select
                        If blnIsLastEvtDpOutsideDpsEndtime Then 'this handles cases when 1) the last event state is a complete state, or 2) the start of the last end state is past the current time... the 2nd case should probably just be ignored, but it is important to include total times for the end/start states where the start of the end state exceeds the dtmnow that is used to limit
                            dicTimes(dpCurrEvtDp.Category.Number).Init(dtmDpsStartTime, dtmDpsEndTime, Me.Style)
                        Else
                            dicTimes(dpCurrEvtDp.EvDataRecord.Value.ValueId).Init(dtmDpsStartTime, dpCurrEvtDp.StateEnd, Me.Style)
                            dtmDpsStartTime = dpCurrEvtDp.StateEnd
                        End If
                        dpLastDp = dpCurrEvtDp
                    End If
                    ' Only slots with a positive displayed duration become points, and they are
                    ' added in category order. A Session category carries the event record only
                    ' for the StateEnd series. All other session series get Nothing.
                    For Each c As Cht7DayDataCategory In dps.Categories
                        Dim intCategoryNumber As Integer = c.Number
                        If dicTimes(intCategoryNumber).DisplayedDuration.TotalSeconds > 0 _
                        Then
                            Dim dpEventLogger As ChtDataPoints = Nothing
                            Select Case c.CategoryType
                                Case Cht7DayDataCategory.ECategoryType.Session
                                    Select Case c.SessionSeriesCategoryId
                                        Case MEvDataPoints.ESeriesCategory.Active 'this should never happen for an MEvAlarm
                                        Case MEvDataPoints.ESeriesCategory.IdleTime 'this should never happen for an MEvAlarm
                                        Case MEvDataPoints.ESeriesCategory.NoData 'this should never happen for an MEvAlarm
                                        Case MEvDataPoints.ESeriesCategory.StandbyTime 'this should never happen for an MEvAlarm
                                        Case MEvDataPoints.ESeriesCategory.StateEnd
                                            dpEventLogger = ToBaseDataPoints(dpCurrEvtDp)
                                    End Select
                                Case Else
                                    dpEventLogger = ToBaseDataPoints(dpCurrEvtDp)
                            End Select
                            Dim dpDps As ChtByDaysDataPoint = dpsByDay.Add(dtmUpdateTime, dicTimes(intCategoryNumber).DisplayedStartTime, _
                                                                          dicTimes(intCategoryNumber).EndTime, dicTimes(intCategoryNumber).DisplayedDuration, _
                                                                          c, EMEvUtilizationRoleId.Production, _
                                                                          dpEventLogger, False, _
                                                                          MEvSessionDataPoints.GetInShiftStatusResult.InShift)
                        End If
                    Next
                    ' This flag is never reset between days. After the first charted event, every
                    ' later gap is added as a separate missing point.
                    blnAddBaseChartDataPoint = True
                End If
                ' The event is put back at the front of the buffer so the next day starts with it.
                ' This day stops here.
                If blnIsLastEvtDpOutsideDpsEndtime Then 'a special case where dpsLastDp has not terminated to the right in this dps... just abandon the dpsLastDp point since it will never be placed
                    If 0 < points.Count Then
                        'this point is the first point dpsNextDp = points(0) in the next overall day
                        points.Insert(0, dpCurrEvtDp)
                    Else
                        points.Add(dpCurrEvtDp)
                    End If
                    Exit While 'this should only be the next iteration, but this should simplify
                Else 'this is the normal case
                    'prepare for next iteration
                    lngDpsIndex += 1
                End If
            End While
            Dim blnAddTimesToCurrentDps As Boolean = False
            ' Fills the day's remaining range with the missing category in two cases. One is a day
            ' that processed no events but still has time left. The other is when events were
            ' charted and the buffer is now empty.
            If dpLastDp Is Nothing AndAlso dtmDpsStartTime < dtmDpsEndTime Then
                '  must evaluate time in case only data to add is beyond range of log file
                'case when incomplete and last state not reached
                blnAddTimesToCurrentDps = True
            ElseIf blnAddBaseChartDataPoint AndAlso points.Count = 0 Then
                blnAddTimesToCurrentDps = True
            End If
            If blnAddTimesToCurrentDps Then 'the normal condition where the prior point was complete
                Dim tms As Cht7DayDataCategory.Times
                tms.Init(dtmDpsStartTime, dtmDpsEndTime, Me.Style)
                Dim dpEventLogged As ChtDataPoints = Nothing 'must be nothing (null) for missing data poimt
                dpsByDay.Add(dtmUpdateTime, tms.DisplayedStartTime, _
                                                              tms.EndTime, tms.DisplayedDuration, _
                                                              dps.Categories.StandardMissingValue, _
                                                              EMEvUtilizationRoleId.Production, dpEventLogged, _
                                                              False, _
                                                              MEvSessionDataPoints.GetInShiftStatusResult.InShift)
            End If
        Next

        'then pad with nulls
        Dim intMaxPointCount As Integer
        ' Every day is padded with empty points up to the longest day's count, so series line up
        ' across days. Example: counts 3, 5 and 2 all become 5.
        For Each dp As ChtByDaysDataPoints In dps.DataPointsSet
            Dim intPtsCount As Integer = dp.Points.Count
            If intMaxPointCount < intPtsCount Then
                intMaxPointCount = intPtsCount
            End If
        Next
        For Each dp As ChtByDaysDataPoints In dps.DataPointsSet
            Dim cht7DayDp As Cht7DayDataPoints = TryCast(dp, Cht7DayDataPoints)
            While cht7DayDp.Points.Count < intMaxPointCount
                cht7DayDp.AddEmpty()
            End While
        Next
        Return dps
    End Function
    ''' <summary>
    ''' Nothing gives an empty collection rather than Nothing.
    ''' </summary>
    Private Function ToBaseDataPoints(ByVal dp As MEvStateDataPoint) As ChtDataPoints
        Dim dps As ChtDataPoints = New ChtDataPoints
        If dp IsNot Nothing Then
            dps.Add(dp)
        End If
        Return dps
    End Function
    Private Function ToBaseDataPoints(ByVal dps As List(Of MEvStateDataPoint)) As ChtDataPoints
        Dim dpsNew As ChtDataPoints = New ChtDataPoints
        For Each dp As MEvStateDataPoint In dps
            dpsNew.Add(dp)
        Next
        Return dpsNew
    End Function
    ''' <summary>
    ''' Drops points whose categorized form is Nothing or is not a state point.
    ''' </summary>
    Private Function ToCategorizedList() As List(Of MEvStateDataPoint)
        Dim list As List(Of MEvStateDataPoint) = New List(Of MEvStateDataPoint)
        Dim dpNew As MEvStateDataPoint
        For Each dp As MEvStateDataPoint In Me.Items
            dpNew = TryCast(dp.ToCategorized(Me.Categories), MEvStateDataPoint)
            If dpNew IsNot Nothing Then
                list.Add(dpNew)
            End If
        Next
        Return list
    End Function
#End Region
End Class
