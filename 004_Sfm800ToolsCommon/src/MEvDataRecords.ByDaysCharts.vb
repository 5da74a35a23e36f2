Imports System.Collections.ObjectModel
Imports System.Drawing
Imports System.Text
Imports System.Windows.Forms
Imports System.Windows.Forms.DataVisualization.Charting
Imports Sfm800DbStructure.OeeDataDbStructure
Imports Sfm800DbStructure.MEvDbStructure

Partial Public Class MEvDataRecords

    Public Function BuildByDaysChartRun(
            ByVal uf As UserFeedback,
            ByVal cps As ChartParameters,
            ByVal oC As Chart,
            ByVal enmSelectedChartType As SeriesChartType,
            ByVal dbydLastFocus As ChtByDaysDataPoint,
            ByVal enmTypeId As ChtByDaysDataPointsSet.EChtByDaysDataPointsSetTypeId,
            ByVal dtmUpdateTime As Date,
            ByVal rtbSummary As System.Windows.Forms.RichTextBox,
            ByVal oShift As MEvShift) As DataVisualization.Charting.DataPoint
        Dim dbydNewFocus As System.Windows.Forms.DataVisualization.Charting.DataPoint = Nothing

        Dim dbydSet As ChtByDaysDataPointsSet = BuildByDaysDataPointsSet(
            uf, cps, enmTypeId, dtmUpdateTime, oShift, Nothing)

        ' Nothing covers several cases: no data, a missing item or machine (already reported to
        ' the user), cancellation, and an unhandled chart type.
        If (dbydSet Is Nothing) Then
            uf.UpdateIssue("no data to display", Color.Red)
            Return Nothing
        Else
            uf.UpdateIssue("data available to display", Color.Yellow)
        End If

        Dim oCA = oC.ChartAreas(0)
        ' Series and legends are rebuilt on every call, while the first chart area is reused. The
        ' chart must already have at least one chart area.
        oC.Series.Clear()
        oC.Legends.Clear()

        With oCA.AxisX.ScrollBar
            .Size = 10
            .ButtonStyle = DataVisualization.Charting.ScrollBarButtonStyles.All
            .IsPositionedInside = True
        End With

        With oCA.AxisX
            .LabelAutoFitStyle = (DataVisualization.Charting.LabelAutoFitStyles.IncreaseFont _
                          Or DataVisualization.Charting.LabelAutoFitStyles.DecreaseFont _
                          Or DataVisualization.Charting.LabelAutoFitStyles.StaggeredLabels _
                          Or DataVisualization.Charting.LabelAutoFitStyles.WordWrap)
            .Interval = 1
            .IsLabelAutoFit = True
        End With

        With oCA.AxisY
            .LabelStyle.Format = "HH:mm:ss"
            .ScaleView.Zoomable = True
            .ScrollBar.IsPositionedInside = False
            .IntervalType = DataVisualization.Charting.DateTimeIntervalType.Hours
            ' Zooming cannot go below a 10-minute span on the time axis.
            .ScaleView.MinSize = 10
            .ScaleView.MinSizeType = DataVisualization.Charting.DateTimeIntervalType.Minutes
            .ScaleView.SmallScrollSize = 1
            .ScaleView.SmallScrollSizeType = DataVisualization.Charting.DateTimeIntervalType.Minutes
            ' A time-only Date becomes a fraction of one day on this axis, so 23:59:59 is about
            ' 0.99999. A maximum of 1.05 leaves about 72 minutes of headroom above a full day.
            .Maximum = 1.05
        End With

        With oCA.CursorY
            .AutoScroll = True
            .IsUserEnabled = True
            .IsUserSelectionEnabled = True
            .IntervalType = DataVisualization.Charting.DateTimeIntervalType.Minutes
            ' Debug.Print produces output only in debug builds.
            Debug.Print("CursorY.Interval = " & CStr(.Interval))
        End With

        For Each oCat In dbydSet.Categories
            Select Case oCat.SessionSeriesCategoryId
                Case MEvDataPoints.ESeriesCategory.Active
                    ' Only the Active category of the one-machine chart types is hidden when
                    ' empty. Every other category always keeps its legend entry.
                    Select Case enmTypeId
                        Case ChtByDaysDataPointsSet.EChtByDaysDataPointsSetTypeId.By7DaysOneMachine, _
                                 ChtByDaysDataPointsSet.EChtByDaysDataPointsSetTypeId.By1DaySummaryOneMachine, _
                                 ChtByDaysDataPointsSet.EChtByDaysDataPointsSetTypeId.By1DayDetailsOneMachine
                            'by1DayDetails: machine is inactive for some bars
                            oCat.HideWhenHasNoPoints = True
                            ' Exit Select leaves only the inner Select Case.
                            Exit Select
                        Case Else
                            oCat.HideWhenHasNoPoints = False
                    End Select
                Case Else
                    oCat.HideWhenHasNoPoints = False
            End Select
        Next
        Dim machSelectOne As MachineTool = Nothing
        Dim mssSummary As ChtMachineDaySummaryText = Nothing

        For Each oDp In dbydSet.DataPointsSet
            ' This restarts at 0 for every bar. Each visible point is then added to the series
            ' with the same index, so the first point of every bar shares series "0", the second
            ' shares series "1", and so on.
            Dim intSeriesPtIndex As Integer = 0
            Dim oDpColl = oDp.Points

            'find the id (machine or event data item) we will 
            'use to label the bars in the daily chart
            Dim oBarLabel As Object = oDp.BarIdentifier

            'if the set represents multiple machines on the chart
            'then set the machine tool/day summary collection
            '    to the parent machine's. 
            'if this function sets the current machine tool then 
            'summary is created for detail by 1 day of one machine
            '   which will display summary details in a 
            '   textbox below the chart
            Select Case enmTypeId
                Case ChtByDaysDataPointsSet.EChtByDaysDataPointsSetTypeId.By1DaySummaryOneMachine, _
                     ChtByDaysDataPointsSet.EChtByDaysDataPointsSetTypeId.By1DayDetailsOneMachine
                    Dim cbyd As ChtMachineDayDataPoints = TryCast(oDp, ChtMachineDayDataPoints)
                    If (cbyd Is Nothing) Then
                        'this should not happen
                    Else
                        ' Only bars identified by machine set the machine and the summary. With
                        ' several such bars, the last one wins. mssSummary stays Nothing for the
                        ' other chart types and is passed on to SaveDaySummaryText as Nothing.
                        If (cbyd.BarIdentifierTypeId = ChtMachineDayDataPoints.EBarIdentifierTypeId.Machine) Then
                            machSelectOne = cbyd.MachineTool
                            mssSummary = cbyd.GetSummaryText()
                            Select Case enmTypeId
                                Case ChtByDaysDataPointsSet.EChtByDaysDataPointsSetTypeId.By1DayDetailsOneMachine
                                    'for the side bar with the production summary for one day of one machine
                                    rtbSummary.Text = mssSummary.SB.ToString
                            End Select

                        End If
                    End If
                Case Else
                    'ok
            End Select

            ' Hidden bars add no chart points, and no tooltip, legend flag or focus is recorded
            ' for them.
            If (oDp.IsBarVisible) Then
                For Each oPt In oDpColl
                    'this collects the ChtByDaysDataPoint.DataPointText for each
                    'day (for information display purposes but is not currently
                    'displayed on the chart)
                    oPt.SaveDaySummaryText(mssSummary)

                    'create the appropriate series if it does not exist
                    While (oC.Series.Count <= intSeriesPtIndex)
                        'create a series for the index
                        Dim oS As Series = oC.Series.Add(intSeriesPtIndex.ToString)
                        If (oS Is Nothing) Then
                            'skip it
                        Else
                            oS.ChartType = enmSelectedChartType
                            oS.YValueType = ChartValueType.Time
                            oS.IsVisibleInLegend = False
                        End If
                    End While

                    'when one bar of the chart is clicked, several points are selected.
                    'to identify the bar, each point is given its starting date in the Tag property (a Date).
                    'the beginning of the day is 00:00:00. But using 00:00:00 AM as the starting date/time the the end of the day at 00:00:00 AM for the end of the day does not allow the y axis scroll bars to go from the bottom to the top of the cart. There a one second jump from the top of the pre-evious day to the bottom of the next day as the scroll moves up (or down) from one day to the next. As a result, 23:59:59 is used as the "beginning" of the day.
                    Dim intNewPoint As Integer
                    ' TimeSpan.Hours excludes whole days, so only the time-of-day part of the
                    ' duration is plotted. For example, 1 day 02:15:00 plots as 02:15:00, and
                    ' exactly 24:00:00 plots as 00:00:00, which the next check turns into
                    ' 23:59:59. Milliseconds are dropped.
                    Dim dtmNewPointX As Date = TimeSerial(
                            oPt.DisplayedDuration.Hours,
                            oPt.DisplayedDuration.Minutes,
                            oPt.DisplayedDuration.Seconds)
                    If (dtmNewPointX = TimeSerial(0, 0, 0)) Then
                        dtmNewPointX = TimeSerial(23, 59, 59)
                    End If

                    'Display chart points with the y coordinate as the length of the production period.
                    'Without seconds, this results in all values being the same, i.e., no bar. Therefore, 
                    '    production periods with the same day will be displayed as shorter bars.
                    Dim oSeries As Series = oC.Series(intSeriesPtIndex)
                    ' The bar identifier is the X value, so every point of one bar shares the same
                    ' X across all the series.
                    intNewPoint = oSeries.Points.AddXY(oDp.BarIdentifier, dtmNewPointX)
                    Dim dbydNewPoint As DataPoint = oSeries.Points(intNewPoint)

                    ' Tag holds the category point rather than a Date. A selected chart point can
                    ' then be mapped back to its underlying data.
                    dbydNewPoint.Tag = oPt
                    ' An axis label is set only for string identifiers. Other identifier types use
                    ' the chart's default X labelling.
                    If (TypeOf oDp.BarIdentifier Is String) Then
                        dbydNewPoint.AxisLabel = oDp.BarIdentifier.ToString
                    End If

                    'link the chart data point to the category data point
                    oPt.ChartingDataPoint = dbydNewPoint

                    'show the first category of data in the bar
                    dbydNewPoint.Color = oPt.Category.DisplayColor
                    dbydNewPoint.BackHatchStyle = oPt.Category.HatchStyle

                    'make note that data exists for this category
                    Dim oC7c = dbydSet.Categories.FindMatch(oPt.Category)
                    If Not (oC7c Is Nothing) Then
                        ' HasPoints is read when the legend is built below. A category hidden when
                        ' empty gets a legend entry only if at least one point was added here.
                        oC7c.HasPoints = True
                    End If

                    'create the tooltip that displays the underlying data
                    Dim sb As New StringBuilder

                    ' The tooltip shows ActualDuration, while the bar height uses
                    ' DisplayedDuration, so the two can differ. The text looks like "01:30:00 [Cat
                    ' = A, B+]", where "+" marks a consolidated base point.
                    sb.Append(TimeSerial(oPt.ActualDuration.Hours, oPt.ActualDuration.Minutes, oPt.ActualDuration.Seconds).ToString("HH:mm:ss") & _
                              " [" & oPt.Category.Name & " = ")

                    Dim cntPoints As Integer = 0
                    For Each oBDP In oPt.BaseDataPoints.Points
                        If (cntPoints > 0) Then
                            sb.Append(", ")
                        End If

                        sb.Append(oBDP.Category.Name)
                        If (oBDP.IsConsolidated) Then
                            sb.Append("+")
                        End If

                        cntPoints += 1
                    Next
                    sb.Append("]")
                    dbydNewPoint.ToolTip = sb.ToString

                    'increment the point counter
                    intSeriesPtIndex += 1

                    'check if this data point was in focus before reinitialization
                    If (oPt.Equals(dbydLastFocus)) Then
                        'mark this data point as in focus
                        dbydNewFocus = dbydNewPoint
                    End If

                    'evaluate next point in the current blob
                Next
            End If

            'process the next blob for a machine
        Next

        Select Case enmTypeId
            ' The 7-day summary is built after the loop from the whole set, using machSelectOne.
            ' That value is set only by the one-day chart types, so it is Nothing here.
            Case ChtByDaysDataPointsSet.EChtByDaysDataPointsSetTypeId.By7DaysOneMachine
                'recompute the 24 hour production summary
                mssSummary = dbydSet.GetSummaryText(machSelectOne)
                rtbSummary.Text = mssSummary.SB.ToString
        End Select

        'add the legend
        Dim oL As Legend = oC.Legends.Add("Categories")
        For Each oCat In dbydSet.Categories
            ' A category appears in the legend unless it is flagged to hide when empty and it
            ' received no points in this run.
            If (oCat.HideWhenHasNoPoints = False) Or _
                    (oCat.HasPoints = True) Then
                'add the legend item for this series
                Dim cs = oL.CustomItems.Add(oCat.DisplayColor, oCat.Name)
                Dim lgi As LegendItem = oL.CustomItems(cs)
                lgi.BackHatchStyle = oCat.HatchStyle
            End If
        Next

        uf.UpdateStatus("done")

        Return dbydNewFocus
    End Function

    ''' <summary>
    ''' The preprocess types share the machine preprocess builders; the OEE and performance data
    ''' of an evaluation run take the machines from cps. An unlisted type returns Nothing, which
    ''' the caller reports as no data.
    ''' </summary>
    Private Function BuildByDaysDataPointsSet(
            ByVal uf As UserFeedback,
            ByVal cps As ChartParameters,
            ByVal enmTypeId As ChtByDaysDataPointsSet.EChtByDaysDataPointsSetTypeId,
            ByVal dtmUpdateTime As Date,
            ByVal oShift As MEvShift,
            ByVal oInterval As OEEDataPerformanceDataInterval) As ChtByDaysDataPointsSet
        Select Case enmTypeId
            Case ChtByDaysDataPointsSet.EChtByDaysDataPointsSetTypeId.By7DaysOneMachine
                Return Build7DayDataPointsSet(uf, cps, dtmUpdateTime, oShift, oInterval)

            Case ChtByDaysDataPointsSet.EChtByDaysDataPointsSetTypeId.By1DaySummaryOneMachine
                Return BuildMachineDaySummaryDataPointsSet(uf, cps, dtmUpdateTime, oShift, oInterval)

            Case ChtByDaysDataPointsSet.EChtByDaysDataPointsSetTypeId.By1DayDetailsOneMachine
                Return BuildMachineDayDetailsDataPointsSet(uf, cps, dtmUpdateTime, oShift, oInterval)

            Case ChtByDaysDataPointsSet.EChtByDaysDataPointsSetTypeId.PreprocessOEEData, _
                 ChtByDaysDataPointsSet.EChtByDaysDataPointsSetTypeId.PreprocessPerformanceData
                Return BuildMachinePreprocessOEEData(uf, cps, dtmUpdateTime, oShift, oInterval)
            Case ChtByDaysDataPointsSet.EChtByDaysDataPointsSetTypeId.PreprocessGeneral, _
                 ChtByDaysDataPointsSet.EChtByDaysDataPointsSetTypeId.PreprocessOEEReport, _
                 ChtByDaysDataPointsSet.EChtByDaysDataPointsSetTypeId.PreprocessPerformanceReport
                Return BuildMachinePreprocess(uf, cps, dtmUpdateTime, oShift, oInterval)

            Case Else

        End Select

        Return Nothing

    End Function

    ''' <summary>
    ''' If no machine is selected, every machine tool is used. The Preprocess style skips the point
    ''' padding done in the summary builder, and the Print report type is passed on.
    ''' </summary>
    Private Function BuildMachinePreprocess(
            ByVal uf As UserFeedback,
            ByVal cps As ChartParameters,
            ByVal dtmUpdateTime As Date,
            ByVal oShift As MEvShift,
            ByVal oInterval As OEEDataPerformanceDataInterval) As ChtMachineDayDataPointsSet
        Dim sb As New StringBuilder
        Dim MachineTools As List(Of MachineTool)
        MachineTools = MyData.MachineTools.GetSelection(
            Parameters.Filter.MachineSelection.ToList())
        If Not (MachineTools Is Nothing) AndAlso _
                (MachineTools.Count > 0) Then
            'ok

        Else
            'get all machine tools
            MachineTools = MyData.MachineTools.GetAll
        End If

        If (MachineTools Is Nothing) OrElse _
                (MachineTools.Count = 0) Then
            sb.AppendLine("You did not specify any machine tool connection. Displaying this chart requires specifying at least one machine tool connection.")
            uf.Message(sb.ToString, "Cannot Display Chart")
            uf.UpdateStatus("Missing machine tool connection specification")
            Return Nothing
        End If
        Return BuildMachineDaySummaryDataPointsSet(
            uf, cps, MachineTools, dtmUpdateTime, MEvDataPoints.StyleId.Preprocess, oShift, ChtMachineDayDataPoints.EReportTypeId.Print, oInterval)
    End Function
    ''' <summary>
    ''' The machine selection is read from cps.Filter, not from Parameters.Filter. The fallback to
    ''' all machines matches BuildMachinePreprocess.
    ''' </summary>
    Private Function BuildMachinePreprocessOEEData(
          ByVal uf As UserFeedback,
          ByVal cps As ChartParameters,
          ByVal dtmUpdateTime As Date,
          ByVal oShift As MEvShift,
          ByVal oInterval As OEEDataPerformanceDataInterval) As ChtMachineDayDataPointsSet
        Dim sb As New StringBuilder
        Dim MachineTools As List(Of MachineTool)
        MachineTools = MyData.MachineTools.GetSelection(
            cps.Filter.MachineSelection.ToList())
        If Not (MachineTools Is Nothing) AndAlso _
                (MachineTools.Count > 0) Then
            'ok

        Else
            'get all machine tools
            MachineTools = MyData.MachineTools.GetAll
        End If

        If (MachineTools Is Nothing) OrElse _
                (MachineTools.Count = 0) Then
            sb.AppendLine("You did not specify any machine tool connection. Displaying this chart requires specifying at least one machine tool connection.")
            uf.Message(sb.ToString, "Cannot Display Chart")
            uf.UpdateStatus("Missing machine tool connection specification")
            Return Nothing
        End If
        Return BuildMachineDaySummaryDataPointsSet(
            uf, cps, MachineTools, dtmUpdateTime, MEvDataPoints.StyleId.Preprocess, oShift, ChtMachineDayDataPoints.EReportTypeId.Print, oInterval)
    End Function

    ''' <summary>
    ''' Unlike the preprocess builders, this one does not fall back to all machines. An empty
    ''' selection stops the chart with a message.
    ''' </summary>
    Private Function BuildMachineDaySummaryDataPointsSet(
            ByVal uf As UserFeedback,
            ByVal cps As ChartParameters,
            ByVal dtmUpdateTime As Date,
            ByVal oShift As MEvShift,
            ByVal oInterval As OEEDataPerformanceDataInterval) As ChtMachineDayDataPointsSet
        Dim sb As New StringBuilder
        Dim MachineTools As List(Of MachineTool)
        MachineTools = MyData.MachineTools.GetSelection(
            Parameters.Filter.MachineSelection.ToList())
        If (MachineTools Is Nothing) OrElse _
                (MachineTools.Count = 0) Then
            sb.AppendLine("You did not specify any machine tool connection. Displaying this chart requires specifying at least one machine tool connection.")
            uf.Message(sb.ToString, "Cannot Display Chart")
            uf.UpdateStatus("Missing machine tool connection specification")
            Return Nothing
        End If
        Return BuildMachineDaySummaryDataPointsSet(
            uf, cps, MachineTools, dtmUpdateTime, MEvDataPoints.StyleId.OneDay, oShift, ChtMachineDayDataPoints.EReportTypeId.Chart, oInterval)
    End Function

    ''' <summary>
    ''' Each selected machine becomes one machine bar. Machines with no data are skipped. The first
    ''' 7-day set that is not Nothing seeds the combined set through Create.
    ''' </summary>
    Private Function BuildMachineDaySummaryDataPointsSet(
            ByVal uf As UserFeedback,
            ByVal cps As ChartParameters,
            ByVal machineSelection As List(Of MachineTool),
            ByVal dtmUpdateTime As Date,
            ByVal enmStyleId As MEvDataPoints.StyleId,
            ByVal oShift As MEvShift,
            ByVal reportTypeId As ChtMachineDayDataPoints.EReportTypeId,
            ByVal oInterval As OEEDataPerformanceDataInterval) As ChtMachineDayDataPointsSet
        Dim sb As New StringBuilder
        Dim edi As MEvDataItem = Parameters.Filter.GetEventDataItemObject()
        Dim eventDataItemList As List(Of MEvDataItem) = Parameters.GetEventDataItemList()
        Dim dbydSetTotal As ChtMachineDayDataPointsSet = Nothing
        Dim dbydSet7Day As Cht7DayDataPointsSet
        Dim counter As Integer
        Dim machineCount As Integer
        'The event data item specified for the chart
        If (edi Is Nothing) Then
            sb.AppendLine("The Machine Event Data Item that you specified when you requested this chart is not defined in the ShopFloorManagerFactory database.")
            sb.AppendLine()
            sb.AppendFormat("Data Item id = {0}", Parameters.Filter.EventDataItemObjectKey.ToString)
            uf.Message(sb.ToString, "Cannot Display Chart")
            uf.UpdateStatus("Missing Machine Event Data Item")
            Return Nothing
        End If

        uf.StatusId = UserFeedback.EStatus.ProcessData

        machineCount = machineSelection.Count
        counter = 0

        ' One status signal goes out before the loop, then one per machine in AfterElapsedTime
        ' mode.
        Parameters.UpdateSignal(InvokerSignalFile.EAutoProcessSignalStatusId.ExecutingDBQuery, "Retrieving data per machine", InvokerSignalFile.EUpdateMode.Always2, InvokerSignalFile.EPrefixTypeId.Update)

        For Each mt As MachineTool In machineSelection
            counter += 1
            Parameters.UpdateSignal(InvokerSignalFile.EAutoProcessSignalStatusId.ExecutingDBQuery, String.Format("machine {0} of {1}: {2}", counter, machineCount, mt.Name), InvokerSignalFile.EUpdateMode.AfterElapsedTime, InvokerSignalFile.EPrefixTypeId.Use)
            uf.UpdateMachineCount(mt, counter, machineCount)

            ' Cancellation is checked before each machine, so a partial set of the machines done
            ' so far can be returned.
            If (uf.IsFinished) Then
                Return dbydSetTotal
            Else
                'continue processing
            End If

            dbydSet7Day = Me.Build7DayDataPointsSet(
                    uf, cps, dtmUpdateTime, eventDataItemList, edi, mt, enmStyleId, oShift, oInterval)
            If (dbydSet7Day Is Nothing) Then
                'nothing to show for this machine, continue
            Else
                If (dbydSetTotal Is Nothing) Then
                    dbydSetTotal = ChtMachineDayDataPointsSet.Create(dbydSet7Day)
                End If
                dbydSetTotal.CreateAndAdd(mt, dbydSet7Day, Nothing, ChtMachineDayDataPoints.EBarIdentifierTypeId.Machine, reportTypeId)
            End If
        Next mt

        uf.UpdateFlush()

        ' Nothing is returned when no machine produced data.
        If (dbydSetTotal Is Nothing) Then
            Return Nothing
        End If

        Select Case enmStyleId
            ' Preprocess sets are returned without padding.
            Case MEvDataPoints.StyleId.Preprocess

            Case Else

                'find the highest index in the 7 day set
                Dim intMaxPtsPerSet As Integer = 0
                For Each oS In dbydSetTotal.DataPointsSet
                    Dim cntPts As Integer = oS.Points.Count
                    If (intMaxPtsPerSet < cntPts) Then
                        intMaxPtsPerSet = cntPts
                    End If
                Next

                'make each series have the same number of points, padding with a zero-time (00:00:00) otherwise
                For Each dbyd In dbydSetTotal.DataPointsSet
                    If (dbyd Is Nothing) Then
                        'no data for this point
                    Else
                        'not sure how a point can be added without any data exixting in an hour
                        'but a work around was required
                        Dim cd As ChtMachineDayDataPoints = TryCast(dbyd, ChtMachineDayDataPoints)
                        If (cd Is Nothing) Then
                            'not sure how this could happen
                            'but a work around was required
                        Else
                            ' Bars are padded to the longest bar's point count. For example, bars
                            ' with 3, 5 and 2 points all end up with 5. The render loop puts the
                            ' n-th point of every bar into series n, so equal counts keep each
                            ' series one point per bar.
                            While cd.Points.Count < intMaxPtsPerSet
                                cd.AddEmpty()
                            End While
                        End If
                    End If
                Next
        End Select

        Return dbydSetTotal
    End Function

    Private Function BuildMachineDayDetailsDataPointsSet(
        ByVal uf As UserFeedback,
        ByVal cps As ChartParameters,
        ByVal dtmUpdateTime As Date,
        ByVal oShift As MEvShift,
        ByVal oInterval As OEEDataPerformanceDataInterval) As ChtMachineDayDataPointsSet
        Dim sb As New StringBuilder
        Dim MachineTools As List(Of MachineTool)
        MachineTools = MyData.MachineTools.GetSelection(
            Parameters.Filter.MachineSelection.ToList())
        If (MachineTools Is Nothing) OrElse _
                (MachineTools.Count = 0) Then
            sb.AppendLine("You did not specify any machine tool connection. Displaying this chart requires specifying at least one machine tool connection.")
            uf.Message(sb.ToString, "Cannot Display Chart")
            uf.UpdateStatus("Missing machine tool connection specification")
            Return Nothing
        End If
        ' Only the first selected machine is charted, even if more are selected.
        Dim machFilter As MachineTool = MachineTools.First
        Return BuildMachineDayDetailsDataPointsSet(
            uf, cps, machFilter, dtmUpdateTime, oShift, oInterval)
    End Function

    Private Function BuildMachineDayDetailsDataPointsSet(
            ByVal uf As UserFeedback,
            ByVal cps As ChartParameters,
            ByVal machine As MachineTool,
            ByVal dtmUpdateTime As Date,
            ByVal oShift As MEvShift,
            ByVal oInterval As OEEDataPerformanceDataInterval) As ChtMachineDayDataPointsSet
        Dim sb As New StringBuilder
        Dim edi As MEvDataItem = Parameters.Filter.GetEventDataItemObject()
        Dim eventDataItemList As List(Of MEvDataItem) = Parameters.GetEventDataItemList()
        Dim dbydSetTotal As ChtMachineDayDataPointsSet = Nothing
        Dim dbydSet7Day As Cht7DayDataPointsSet

        'The event data item specified for the chart
        If (edi Is Nothing) Then
            sb.AppendLine("The Machine Event Data Item that you specified when you requested this chart is not defined in the ShopFloorManagerFactory database.")
            sb.AppendLine()
            sb.AppendFormat("Data Item id = {0}", Parameters.Filter.EventDataItemObjectKey.ToString)
            uf.Message(sb.ToString, "Cannot Display Chart")
            uf.UpdateStatus("Missing Machine Event Data Item")
            Return Nothing
        End If

        'create a data point set for the sum of the 7 day period
        dbydSet7Day = Me.Build7DayDataPointsSet(
                    uf, cps, dtmUpdateTime, eventDataItemList, edi, machine, MEvDataPoints.StyleId.OneDay, oShift, oInterval)
        ' Cancellation is checked only after the first 7-day set is built. dbydSetTotal is still
        ' Nothing at this point.
        If (uf.IsFinished) Then
            Return dbydSetTotal
        Else
            'continue processing
        End If
        If (dbydSet7Day Is Nothing) Then
            'nothing to show for this machine
        Else
            If (dbydSetTotal Is Nothing) Then
                dbydSetTotal = ChtMachineDayDataPointsSet.Create(dbydSet7Day)
            End If
            dbydSetTotal.CreateAndAdd(machine, dbydSet7Day, Nothing, ChtMachineDayDataPoints.EBarIdentifierTypeId.Machine, ChtMachineDayDataPoints.EReportTypeId.Chart)

            If (eventDataItemList Is Nothing) Then
                'do not do this
            Else
                ' Each data item adds its own bar next to the machine bar. Passing a one-item list
                ' always takes the primary-only session path, and no performance interval is
                ' passed here.
                For Each edi7Day As MEvDataItem In eventDataItemList
                    Dim diList As New List(Of MEvDataItem)
                    diList.Add(edi7Day)
                    dbydSet7Day = Me.Build7DayDataPointsSet(
                        uf, cps, dtmUpdateTime, diList, edi7Day, machine, MEvDataPoints.StyleId.OneDay, oShift, Nothing)
                    dbydSetTotal.CreateAndAdd(machine, dbydSet7Day, edi7Day, ChtMachineDayDataPoints.EBarIdentifierTypeId.DataItem, ChtMachineDayDataPoints.EReportTypeId.Chart)
                Next
            End If
        End If

        If (dbydSetTotal Is Nothing) Then
            Return Nothing
        End If

        'find the highest index in the 7 day set
        Dim intMaxPtsPerSet As Integer = 0
        For Each oS As ChtByDaysDataPoints In dbydSetTotal.DataPointsSet
            Dim cntPts As Integer = oS.Points.Count
            If (intMaxPtsPerSet < cntPts) Then
                intMaxPtsPerSet = cntPts
            End If
        Next

        'make each series have the same number of points, padding with a zero-time (00:00:00) otherwise
        For Each dbyd In dbydSetTotal.DataPointsSet
            If (dbyd Is Nothing) Then
                'no data for this point
            Else
                'not sure how a point can be added without any data exixting in an hour
                'but a work around was required
                Dim cd As ChtMachineDayDataPoints = TryCast(dbyd, ChtMachineDayDataPoints)
                If (cd Is Nothing) Then
                    'not sure how this could happen
                    'but a work around was required
                Else
                    While cd.Points.Count < intMaxPtsPerSet
                        cd.AddEmpty()
                    End While
                End If
            End If
        Next


        Return dbydSetTotal
    End Function

    ''' <summary>
    ''' This overload serves the seven-day, one-machine chart. The data item and machine both come
    ''' from Parameters.Filter, and both must resolve before any data is built.
    ''' </summary>
    Private Function Build7DayDataPointsSet(
            ByVal uf As UserFeedback,
            ByVal cps As ChartParameters,
            ByVal dtmUpdateTime As Date,
            ByVal oShift As MEvShift,
            ByVal oInterval As OEEDataPerformanceDataInterval) As Cht7DayDataPointsSet
        Dim edi As MEvDataItem = Parameters.Filter.GetEventDataItemObject()
        Dim ediList As List(Of MEvDataItem) = Parameters.GetEventDataItemList()
        Dim sb As New StringBuilder
        Dim mt As MachineTool = Nothing

        'The event data item specified for the chart
        If (edi Is Nothing) Then
            'the edi specified by the user request is not defined in the ShopFloorManagerFactory database
            sb.AppendLine("The Machine Event Data Item that you specified when you requested this chart is not defined in the ShopFloorManagerFactory database.")
            sb.AppendLine()
            sb.AppendFormat("Data Item id = {0}", Parameters.Filter.EventDataItemObjectKey.ToString)
            uf.Message(sb.ToString, "Cannot Display Chart")
            uf.UpdateStatus("Missing Machine Event Data Item")
            Return Nothing
        Else
            'ok
        End If

        'The Machine tool connection specified for the chart
        Dim MachineSel As System.Collections.ObjectModel.ReadOnlyCollection( _
                Of ChartFilter.MachineSelectionEntry) = Parameters.Filter.MachineSelection
        ' Only the first machine selection entry is used, and any further entries are ignored.
        If (MachineSel.Count = 0) Then
            'for this chart at this time, just one machine at a time is possible
            sb.AppendLine("You did not specify a machine tool connection. Displaying this chart requires specifying a machine tool connection.")
            uf.Message(sb.ToString, "Cannot Display Chart")
            uf.UpdateStatus("Missing machine tool connection specification")
            Return Nothing
        Else
            mt = MyData.MachineTools.ItemByKey(MachineSel.Item(0).Key)
            If mt Is Nothing Then
                'the machine tool connection specified by the user request is no longer defined in the ShopFloorManagerFactory database (this case should not happen)
                sb.AppendLine("The Machine Tool Connection that you specified when you requested this chart is not defined in the ShopFloorManagerFactory database.")
                sb.AppendLine()
                sb.AppendFormat("Machine Tool Connection id = {0}", MachineSel.Item(0).ToString)
                uf.Message(sb.ToString, "Cannot Display Chart")
                uf.UpdateStatus("Specified machine tool connection does not exist")
                Return Nothing
            Else
                'ok
            End If
        End If
        ' Only mt is needed from here on.
        MachineSel = Nothing

        Return Me.Build7DayDataPointsSet(
            uf, cps, dtmUpdateTime, ediList, edi, mt, MEvDataPoints.StyleId.SevenDay, oShift, oInterval)
    End Function

    Private Function Build7DayDataPointsSet(
            ByVal uf As UserFeedback,
            ByVal cps As ChartParameters,
            ByVal dtmUpdateTime As Date,
            ByVal diList As List(Of MEvDataItem),
            ByVal oEDI As MEvDataItem,
            ByVal machFilter As MachineTool,
            ByVal enmStyleId As MEvDataPoints.StyleId,
            ByVal oShift As MEvShift,
            ByVal oInterval As OEEDataPerformanceDataInterval) As Cht7DayDataPointsSet
        ' The value type of the primary item picks the builder. The state path does not use uf,
        ' cps, diList or oInterval.
        Select Case oEDI.Properties.ValueTypeId
            Case MEvConstants.EMEvValueTypeId.Session
                'build the data points set for session data
                Return Me.Build7DaySessionDataPointsSet(
                    uf, cps, dtmUpdateTime, diList, machFilter, enmStyleId, oShift, oInterval)

            Case MEvConstants.EMEvValueTypeId.State
                'build the data points set for state data
                Return Me.Build7DayStateDataPointsSet(
                    dtmUpdateTime, oEDI, machFilter, enmStyleId, oShift)

            ' Momentary items return Nothing, so the callers treat them as having no data.
            Case Else
                'there is not yet a way to chart momentary events
                'an event data item momentary representation of some number of items. It implicity adds 0 time during the interval. So displaying a the "sum" of these events in some way would be a misrepresentation. The number of events should be displayed (possibly on the vertical scroll) but not there sum of a the "time" value and any "string value entered by the user (this function uses the maximum length of the string).
                Return Nothing
        End Select
    End Function

    Private Function Build7DaySessionDataPointsSet(
            ByVal uf As UserFeedback,
            ByVal cps As ChartParameters,
            ByVal dtmUpdateTime As Date,
            ByVal diList As List(Of MEvDataItem),
            ByVal mt As MachineTool,
            ByVal styleId As MEvDataPoints.StyleId,
            ByVal oShift As MEvShift,
            ByVal oInterval As OEEDataPerformanceDataInterval) As Cht7DayDataPointsSet
        ' More than one item takes the primary-and-secondary path. For zero or one item,
        ' FirstOrDefault passes the single item, or Nothing for an empty list.
        If (diList.Count > 1) Then
            Return Me.Build7DaySessionDataPointsSetPrimaryAndSecondary(uf, cps, dtmUpdateTime, diList, mt, styleId, oShift, oInterval)
        Else
            Return Me.Build7DaySessionDataPointsSetPrimaryOnly(uf, cps, dtmUpdateTime, diList.FirstOrDefault, mt, styleId, oShift, oInterval)
        End If
    End Function

    Private Function Build7DaySessionDataPointsSetPrimaryOnly(
            ByVal uf As UserFeedback,
            ByVal cps As ChartParameters,
            ByVal dtmUpdateTime As Date,
            ByVal edi As MEvDataItem,
            ByVal mt As MachineTool,
            ByVal styleId As MEvDataPoints.StyleId,
            ByVal oShift As MEvShift,
            ByVal oInterval As OEEDataPerformanceDataInterval) As Cht7DayDataPointsSet
        Dim mevDp As MEvSessionDataPoints =
            Me.Build7DaySessionGetDataPointsPrimaryOnly(uf, edi, mt, styleId, dtmUpdateTime, oShift, Nothing, oInterval)
        ' Cancellation is checked before the Nothing check, so a cancelled run returns Nothing
        ' even if points were built.
        If (uf.IsFinished) Then
            Return Nothing
        Else
            If (mevDp Is Nothing) Then
                Return Nothing
            End If
        End If
        Dim oDpSet As Cht7DayDataPointsSet = mevDp.Make7DayDataPointsSet(
            uf, cps, dtmUpdateTime, styleId)
        ' Cancellation during the conversion also discards the set that was built.
        If (uf.IsFinished) Then
            Return Nothing
        Else
            Return oDpSet
        End If
    End Function


End Class
