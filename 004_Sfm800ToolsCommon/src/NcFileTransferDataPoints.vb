' Holds the file-transfer data points for one chart and turns them into a Cht7DayDataPointsSet of
' time cells. Create fixes the date range and publishes it to Parameters, and the constructor
' builds the category set from the chart type and the document filter. Make7DayDataPointsSet then
' walks the points in list order and groups them into transfers through
' Cht7DayDataPointFileTransfersSet. It lays each transfer across the cells as timed segments, with
' NotTransferring filling the gaps. Parameters.Filter and Parameters.ChartType are read during
' construction, so they must be set before Create is called.
Imports Sfm800DbStructure

Public Class NcFileTransferDataPoints
    Inherits List(Of NcFileTransferDataPoint)

    ''' <summary>
    ''' Length of the displayed range in days. The start is pulled back by one less than this, so
    ''' the seven-day window ends on the update day.
    ''' </summary>
    Private Const m_lngcNumberOfDays As Integer = 7

    ''' <summary>
    ''' Both constructors build Categories at once, so they depend on Parameters.Filter and
    ''' Parameters.ChartType already being set.
    ''' </summary>
    Private Sub New()
        MakeCategories()
    End Sub

    ''' <summary>
    ''' The field initializer has already set SevenDay before this body runs; the given style
    ''' replaces it.
    ''' </summary>
    Private Sub New(ByVal styleId As MEvDataPoints.StyleId)
        Style = styleId
        MakeCategories()
    End Sub


    Private _style As MEvDataPoints.StyleId = MEvDataPoints.StyleId.SevenDay

    Public Property Style As MEvDataPoints.StyleId
        Get
            Return _style
        End Get
        Private Set(ByVal value As MEvDataPoints.StyleId)
            _style = value
        End Set
    End Property

    ''' <summary>
    ''' Worked example: with no filter start date and an update at day D 14:30, the first candidate
    ''' start is D 14:30 and the second is D-6 at midnight. The earlier one wins, giving StartDate
    ''' D-6 00:00 and EndDate D+1 00:00. A filter start of D-10 would win instead, giving D-10 to
    ''' D-3.
    ''' </summary>
    Public Shared Function Create(ByVal styleId As MEvDataPoints.StyleId, dtmUpdateTime As DateTime) As NcFileTransferDataPoints
        Dim oFileTransferDataPoints As New NcFileTransferDataPoints(styleId)
        Dim dtmStartTime As Date
        Dim dtmTempStartTime As Date
        Dim enmDisplayMode As ChartFilter.EDisplayMode
        Dim dtmCurrent As Date

        If Parameters.Filter.EnabledTimeSpanStartDate Then
            dtmStartTime = Parameters.Filter.TimeSpanStartDate
        Else
            dtmStartTime = dtmUpdateTime
        End If

        ' Midnight of the update day minus six days, so the seventh day of the range is the update
        ' day itself.
        dtmTempStartTime = DateAdd("d", -1 * (m_lngcNumberOfDays - 1), dtmUpdateTime.Date)

        ' Keeps the earlier of the two starts, so a filter start inside or after the seven-day
        ' window is ignored.
        If dtmTempStartTime < dtmStartTime Then
            dtmStartTime = dtmTempStartTime
        End If

        oFileTransferDataPoints.StartDate = dtmStartTime
        oFileTransferDataPoints.EndDate = DateAdd("d", m_lngcNumberOfDays, dtmStartTime)

        ' The effective range is published before the one-day override below, so Parameters keeps
        ' the full seven-day range even when the set itself covers a single day.
        Parameters.EffectiveStartDate = oFileTransferDataPoints.StartDate
        Parameters.EffectiveEndDate = oFileTransferDataPoints.EndDate
        Parameters.EffectiveDateCalculationTime = dtmUpdateTime

        enmDisplayMode = Parameters.Filter.DisplayMode

        ' In the one-day mode, the set covers midnight to midnight of SpecialDisplayDate, whatever
        ' the filter start.
        If enmDisplayMode = ChartFilter.EDisplayMode.Special_1Day Then
            oFileTransferDataPoints.StartDate = _
                        Parameters.Filter.SpecialDisplayDate.Date
            dtmCurrent = oFileTransferDataPoints.StartDate
            oFileTransferDataPoints.EndDate = dtmCurrent.AddDays(1)
        End If

        Return oFileTransferDataPoints
    End Function


    Private _Categories As Cht7DayDataCategories = Nothing

    Public Property Categories As Cht7DayDataCategories
        Get
            Return _Categories
        End Get
        Private Set(ByVal value As Cht7DayDataCategories)
            _Categories = value
        End Set
    End Property

    ''' <summary>
    ''' Builds the category list in enum order. If Parameters.Filter is Nothing it returns early and
    ''' Categories stays Nothing.
    ''' </summary>
    Private Sub MakeCategories()
        Dim oCategories As New Cht7DayDataCategories( _
                Cht7DayDataCategory.EDisplayNoDataRule.EmptySpace _
                )
        Dim oChartFilter As ChartFilter
        Dim blnEnabled As Boolean

        oChartFilter = Parameters.Filter

        If oChartFilter Is Nothing Then Exit Sub

        ' With a document filter on, the This series are named as the selection and the Other
        ' series can be added; without it, only This series appear.
        blnEnabled = oChartFilter.EnabledDocument

        For Each enmSeriesCategory As NcFileTransferDataPoint.ESeriesCategory In _
                [Enum].GetValues(GetType(NcFileTransferDataPoint.ESeriesCategory))
            Dim blnAddCategory As Boolean
            Dim enmAssociatedDataRule As Cht7DayDataCategory.EShowAssociatedDataRule
            Dim sName As String
            Dim enmStandardMissingValueRule As Cht7DayDataCategory.EStandardMissingValueRule

            blnAddCategory = False
            enmStandardMissingValueRule = Cht7DayDataCategory.EStandardMissingValueRule.NotStandardValue
            enmAssociatedDataRule = Cht7DayDataCategory.EShowAssociatedDataRule.DoesNotShow
            ' Download series are added only for CellTotal and NcWorkTotal charts, and Upload
            ' series only for MachineTotal and NcWorkTotal. NotTransferring is always added. The
            ' Update and Administration values match no case and are never added.
            Select Case enmSeriesCategory

            Case NcFileTransferDataPoint.ESeriesCategory.NotTransferring
                blnAddCategory = True
                ' Marked as the standard value; Make7DayDataPointsSet reads it back as
                ' StandardMissingValue to fill idle time.
                enmStandardMissingValueRule = Cht7DayDataCategory.EStandardMissingValueRule.IsStandardValue

            Case _
                    NcFileTransferDataPoint.ESeriesCategory.DownloadThisMemory, _
                    NcFileTransferDataPoint.ESeriesCategory.DownloadThisDripfeed, _
                    NcFileTransferDataPoint.ESeriesCategory.StartDownloadThisMemory, _
                    NcFileTransferDataPoint.ESeriesCategory.StartDownloadThisDripfeed

                Select Case Parameters.ChartType
                Case ChartParameters.EChartType.CellTotal, _
                     ChartParameters.EChartType.NcWorkTotal
                    blnAddCategory = True
                    enmAssociatedDataRule = Cht7DayDataCategory.EShowAssociatedDataRule.Shows
                End Select

            Case _
                    NcFileTransferDataPoint.ESeriesCategory.DownloadOtherMemory, _
                    NcFileTransferDataPoint.ESeriesCategory.DownloadOtherDripfeed, _
                    NcFileTransferDataPoint.ESeriesCategory.StartDownloadOtherMemory, _
                    NcFileTransferDataPoint.ESeriesCategory.StartDownloadOtherDripfeed

                Select Case Parameters.ChartType
                Case ChartParameters.EChartType.CellTotal, _
                     ChartParameters.EChartType.NcWorkTotal
                    ' Other series need the document filter, because ActionIdToCategory yields
                    ' them only when that filter is on.
                    blnAddCategory = blnEnabled
                    enmAssociatedDataRule = Cht7DayDataCategory.EShowAssociatedDataRule.Shows
                End Select

            Case _
                    NcFileTransferDataPoint.ESeriesCategory.UploadThis, _
                    NcFileTransferDataPoint.ESeriesCategory.StartUploadThis

                Select Case Parameters.ChartType
                Case ChartParameters.EChartType.MachineTotal, _
                     ChartParameters.EChartType.NcWorkTotal
                    blnAddCategory = True
                    enmAssociatedDataRule = Cht7DayDataCategory.EShowAssociatedDataRule.Shows
                End Select

            Case _
                    NcFileTransferDataPoint.ESeriesCategory.UploadOther, _
                    NcFileTransferDataPoint.ESeriesCategory.StartUploadOther

                Select Case Parameters.ChartType
                Case ChartParameters.EChartType.MachineTotal, _
                     ChartParameters.EChartType.NcWorkTotal
                    blnAddCategory = blnEnabled
                    enmAssociatedDataRule = Cht7DayDataCategory.EShowAssociatedDataRule.Shows
                End Select
            End Select

            If blnAddCategory Then
                ' The enum value goes in with the name; NcFileTransferDataPoint.GetCategory later
                ' finds categories by comparing Number with these ESeriesCategory values.
                sName = CategoryName(enmSeriesCategory, blnEnabled)
                oCategories.AddCategoryOther( _
                            enmSeriesCategory, sName, _
                            enmStandardMissingValueRule, enmAssociatedDataRule)
            End If

        Next

        Me.Categories = oCategories

    End Sub


    ''' <summary>
    ''' Builds the cells and fills them, consuming one point per pass in list order. Each point
    ''' joins its transfer group, and a group is drawn only once the next started group, a point
    ''' without a group, or the end of the data shows where it stops.
    ''' </summary>
    Public Function Make7DayDataPointsSet(dtmUpdateTime As DateTime) As _
                Cht7DayDataPointsSet

        Dim oDataPointsSet As Cht7DayDataPointsSet = Cht7DayDataPointsSet.Create( _
                    ChtByDaysDataPoint.EDataClass.FileTransfer, Nothing, StartDate, EndDate, _
                    MEvShift.CreateNoShift(), Categories, Style)
        Dim oFileTransfers As Cht7DayDataPointFileTransfersSet = Cht7DayDataPointFileTransfersSet.Create()
        Dim oDataPoints As List(Of NcFileTransferDataPoint)
        Dim dtmLastCheckTime As DateTime
        Dim lngCounter As Long = 0
        Dim ortTimes() As Cht7DayDataCategory.Times
        Dim oFilter As ChartFilter
        Dim dtmEnd As DateTime
        Dim dtmStart As DateTime
        Dim dtmLastHistoricalEnd As DateTime
        Dim ortTimeDiff As TimeSpan
        Dim timeHistoricalStart As DateTime
        Dim dtmDisplayedStart As DateTime
        Dim oCategory As Cht7DayDataCategory
        Dim odpointsConsolidatedPoints As ChtDataPoints
        Dim odp As ChtByDaysDataPoint
        Dim dataPoints As ChtDataPoints
        Dim dp As ChtByDaysDataPoint
        Dim blnSomethingAdded As Boolean
        Dim ortTimeCurrent As Cht7DayDataCategory.Times
        Dim filetransferDataPoint As NcFileTransferDataPoint
        Dim filetransfers As Cht7DayDataPointFileTransfers
        Dim oPreviousFileTransfers As Cht7DayDataPointFileTransfers
        Dim oHistoricalFileTransfers As Cht7DayDataPointFileTransfers
        Dim dataPointsForOneCell As ChtByDaysDataPoints

        Dim oHtCurrent As Cht7DayDataPoints
        Dim lngNumPoints As Integer

        Try
            oFilter = Parameters.Filter
            ' Without a filter, the function leaves with its default result, Nothing, even though
            ' the set above was already created.
            If oFilter Is Nothing Then Exit Function

            ' A working copy: points are removed as they are consumed and may be put back, while
            ' this list itself is left unchanged.
            oDataPoints = New List(Of NcFileTransferDataPoint)
            oDataPoints.AddRange(Me)

            ' Get the time
            dtmLastCheckTime = Now()

            ' oHistoricalFileTransfers is the group waiting to be drawn. It survives across cells,
            ' so a transfer running past the end of one cell continues in the next.
            oPreviousFileTransfers = Nothing
            oHistoricalFileTransfers = Nothing

            ' Iterate through each cell in the data set
            For Each dataPointsForOneCell In oDataPointsSet.DataPointsSet
                Try
                    oHtCurrent = TryCast(dataPointsForOneCell, Cht7DayDataPoints)
                    ' Each cell covers BeginTime to EndTime, and dtmStart advances through it as
                    ' segments are drawn.
                    dtmStart = oHtCurrent.BeginTime
                    dtmEnd = oHtCurrent.EndTime

                    ' Do not overrun the current time.
                    If (dtmLastCheckTime < dtmEnd) Then _
                        dtmEnd = dtmLastCheckTime


                    Dim oHistoricalPartiallyReported As Boolean

                    oHistoricalPartiallyReported = False

                    ' Runs while the cell has time left and there is either a point to take or a
                    ' pending group to draw. The pass with no points left only flushes the pending
                    ' group.
                    Do While ((dtmStart < dtmEnd) And _
                                ((oDataPoints.Count > 0) Or _
                                ((oDataPoints.Count = 0) And _
                                 (oHistoricalFileTransfers IsNot Nothing))))

                        ' Sets the array just once for each time period
                        ReDim ortTimes(oDataPointsSet.Categories.HighestNumber)

                        ' ortTimes has just been rebuilt for this pass, indexed by category Number
                        ' up to HighestNumber, so only times set in this pass are drawn.
                        filetransferDataPoint = Nothing
                        filetransfers = Nothing

                        If oDataPoints.Count > 0 Then
                            ' Get the first file transfer
                            filetransferDataPoint = oDataPoints.First
                            oDataPoints.Remove(filetransferDataPoint)

                            ' Get all the file transfers
                            filetransfers = oFileTransfers.GetFileTransfers( _
                                                filetransferDataPoint, _
                                                oDataPointsSet.Categories)

                            If filetransfers Is Nothing Then
                                Debug.Print("What happened?")
                            Else
                                ' The point is added to the group it belongs to, so the group
                                ' holds it among its data points.
                                filetransfers.Add(filetransferDataPoint)

                            End If
                        Else
                            Debug.Print("Final pass")
                        End If


                        ' The pending group is drawn only when its end is known: on the last pass,
                        ' when a point yields no group, or when the point belongs to a different
                        ' group that has started. A point of the same group, or of a group not yet
                        ' started, is only absorbed, and the loop takes the next point.
                        If filetransfers Is Nothing _
                                OrElse (filetransfers.HasStarted And (oHistoricalFileTransfers Is filetransfers) = False) Then
                            If oHistoricalFileTransfers IsNot Nothing Then
                                ' A group whose EndTime is before its StartTime has not ended. It
                                ' is then taken to run until the next group starts, or until now
                                ' on the last pass.
                                dtmLastHistoricalEnd = oHistoricalFileTransfers.EndTime

                                ' If the historical file transfer has not ended,
                                ' it ends where the next one starts.
                                If dtmLastHistoricalEnd < oHistoricalFileTransfers.StartTime Then
                                    If filetransfers Is Nothing Then
                                        dtmLastHistoricalEnd = dtmLastCheckTime
                                    Else
                                        dtmLastHistoricalEnd = _
                                             filetransfers.StartTime
                                    End If
                                End If

                                ' The group ended at or before the current start, so nothing of it
                                ' falls in the rest of this cell.
                                If dtmStart >= dtmLastHistoricalEnd Then
                                    oHistoricalFileTransfers.CompletedReporting = True

                                Else
                                    ' The group starts after this cell ends. Nothing is drawn
                                    ' here, and the partial flag makes the loop hand the point
                                    ' back and move on to the next cell.
                                    If dtmEnd <= oHistoricalFileTransfers.StartTime Then
                                        oHistoricalPartiallyReported = True
                                    Else
                                        timeHistoricalStart = oHistoricalFileTransfers.StartTime
                                        dtmDisplayedStart = timeHistoricalStart

                                        ' Show short transfers with the minimum displayed elapsed time
                                        ortTimeDiff = dtmLastHistoricalEnd.Subtract(timeHistoricalStart)
                                        ' Example: a transfer from 10:00 to 10:05 lasts 5 minutes,
                                        ' under the 15-minute minimum, so its bar is drawn from
                                        ' 09:50 to 10:05, but never earlier than the current start
                                        ' in the cell.
                                        If ortTimeDiff < PreferredMinimumDisplayedElapsedTime Then
                                            dtmDisplayedStart = dtmLastHistoricalEnd.Add(-PreferredMinimumDisplayedElapsedTime)
                                            If dtmDisplayedStart < dtmStart Then dtmDisplayedStart = dtmStart
                                        End If

                                        ' Idle time before the displayed start goes to the
                                        ' standard NotTransferring category, and the start moves
                                        ' up to the bar.
                                        If dtmStart < dtmDisplayedStart Then
                                            ortTimes(oDataPointsSet.Categories.StandardMissingValue.Number).Init( _
                                                dtmStart, dtmDisplayedStart, Style)
                                            dtmStart = dtmDisplayedStart
                                        End If

                                        ' If the group runs past the cell end, only the part up to
                                        ' the cell end is drawn and the group stays pending for
                                        ' the next cell. Otherwise the whole rest is drawn and the
                                        ' start moves to the group's end. The group's own start
                                        ' goes along as the actual start, so a carried-over bar
                                        ' still knows when the transfer began.
                                        oHistoricalPartiallyReported = dtmEnd < dtmLastHistoricalEnd
                                        If oHistoricalPartiallyReported Then
                                            ortTimes(oHistoricalFileTransfers.Category.Number).Init( _
                                                dtmStart, dtmEnd, Style, timeHistoricalStart)
                                        Else
                                            ortTimes(oHistoricalFileTransfers.Category.Number).Init( _
                                                dtmStart, dtmLastHistoricalEnd, Style, timeHistoricalStart)
                                            dtmStart = dtmLastHistoricalEnd
                                            oHistoricalFileTransfers.CompletedReporting = True
                                        End If
                                    End If


                                    ' Adds one segment for each category that received a positive
                                    ' displayed duration in this pass; transferring categories
                                    ' (Number above NotTransferring) carry the group's underlying
                                    ' points.
                                    For Each oCategory In oDataPointsSet.Categories
                                        ' If the display time is not greater than 0
                                        ' then just don't display anything.
                                        If ortTimes(oCategory.Number).DisplayedDuration.TotalSeconds > 0 Then

                                            ' Initialize the consolidated points.
                                            odpointsConsolidatedPoints = Nothing
                                            If oCategory.Number > NcFileTransferDataPoint.ESeriesCategory.NotTransferring Then odpointsConsolidatedPoints = ToBaseDataPoints(oHistoricalFileTransfers)

                                            odp = oHtCurrent.Add( _
                                                        dtmUpdateTime, _
                                                        ortTimes(oCategory.Number).DisplayedStartTime, _
                                                        ortTimes(oCategory.Number).EndTime, _
                                                        ortTimes(oCategory.Number).DisplayedDuration, _
                                                        oCategory, _
                                                        MEvConstants.EMEvUtilizationRoleId.Production, _
                                                        ortTimes(oCategory.Number).ActualStartTime, _
                                                        ortTimes(oCategory.Number).ActualDuration, _
                                                        odpointsConsolidatedPoints, _
                                                        MEvSessionDataPoints.GetInShiftStatusResult.InShift _
                                                    )
                                        End If
                                    Next

                                    blnSomethingAdded = True

                                    ' The point taken in this pass goes back to the front, so the
                                    ' next cell starts with it, and the loop ends for this cell.
                                    If oHistoricalPartiallyReported Then
                                        ' Put the file transfer back so that the next cell picks it up.
                                        If oDataPoints.Count > 0 Then
                                            oDataPoints.Insert(0, filetransferDataPoint)
                                        Else
                                            oDataPoints.Add(filetransferDataPoint)
                                        End If
                                        Exit Do
                                    End If

                                    lngCounter += 1

                                End If
                            End If

                            ' The group just taken becomes the pending one. On the last pass it is
                            ' Nothing, which lets the loop end.
                            If Not oHistoricalPartiallyReported Then
                                ' Get the next file transfer.
                                oPreviousFileTransfers = oHistoricalFileTransfers

                                oHistoricalFileTransfers = filetransfers
                            End If
                        End If

                    Loop


                    ' Whatever remains of the cell after the last segment is filled with
                    ' NotTransferring, and a closing segment is also added when the points ran out
                    ' after something was drawn.
                    If (dtmStart < dtmEnd) OrElse _
                        (blnSomethingAdded AndAlso (oDataPoints.Count = 0)) Then

                        ortTimeCurrent.Init(dtmStart, dtmEnd, Style)

                        dataPoints = Nothing

                        dp = oHtCurrent.Add( _
                                    dtmUpdateTime, _
                                    ortTimeCurrent.DisplayedStartTime, _
                                    ortTimeCurrent.EndTime, _
                                    ortTimeCurrent.DisplayedDuration, _
                                    oDataPointsSet.Categories.StandardMissingValue, _
                                    MEvConstants.EMEvUtilizationRoleId.Production, _
                                    ortTimeCurrent.ActualStartTime, _
                                    ortTimeCurrent.ActualDuration, _
                                    dataPoints, _
                                    MEvSessionDataPoints.GetInShiftStatusResult.InShift _
                                )
                    End If

                Catch exCell As Exception
                    ' An error in any cell is wrapped and rethrown, which ends the whole build.
                    Throw New ApplicationException("Error in for loop", exCell)
                End Try
            Next

            Dim highestCount As Integer = 0
            Dim datapoints7DayXX As Cht7DayDataPoints

            ' Every cell is padded with empty points up to the largest point count of any cell, so
            ' all cells end with the same number of points.
            For Each newpoints As ChtByDaysDataPoints In oDataPointsSet.DataPointsSet
                lngNumPoints = newpoints.Points.Count
                If highestCount < lngNumPoints Then highestCount = lngNumPoints
            Next

            For Each points As ChtByDaysDataPoints In oDataPointsSet.DataPointsSet
                datapoints7DayXX = TryCast(points, Cht7DayDataPoints)

                Do Until datapoints7DayXX.Points.Count >= highestCount
                    datapoints7DayXX.AddEmpty()
                Loop
            Next

        Catch ex As Exception
            ' Errors are shown to the user, and the set is still returned with whatever cells were
            ' filled so far.
            MsgBox(ex.ToString)
        End Try


        Return oDataPointsSet
    End Function

    ''' <summary>
    ''' Unwraps each entry of a group into its base data point; a Nothing group gives an empty
    ''' collection.
    ''' </summary>
    Private Function ToBaseDataPoints(ByVal dpfts As Cht7DayDataPointFileTransfers) _
            As ChtDataPoints
        Dim oDataPoints As New ChtDataPoints
        Dim ftdp As Cht7DayDataPointFileTransfer

        If dpfts IsNot Nothing Then
            For Each ftdp In dpfts.DataPoints
                oDataPoints.Add(ftdp.DataPoint)
            Next
        End If

        Return oDataPoints
    End Function

    ''' <summary>
    ''' Re-creates each point under its category from Categories, leaving out points whose result is
    ''' Nothing or not a file-transfer point.
    ''' </summary>
    Private Function ToCategorizedList() As List(Of NcFileTransferDataPoint)

        Dim dpFtCategorizedList As New List(Of NcFileTransferDataPoint)
        Dim dpFt As NcFileTransferDataPoint
        Dim dpFtCategorized As NcFileTransferDataPoint

        For Each dpFt In Me

            dpFtCategorized = TryCast(dpFt.ToCategorized(Categories), NcFileTransferDataPoint)
            If dpFtCategorized IsNot Nothing Then dpFtCategorizedList.Add(dpFtCategorized)

        Next

        Return dpFtCategorizedList
    End Function

    Private m_dtmStartDate As DateTime

    Public Property StartDate As DateTime
        Get
            Return m_dtmStartDate
        End Get
        Private Set(ByVal value As DateTime)
            m_dtmStartDate = value
        End Set
    End Property

    Private m_dtmEndDate As DateTime

    Public Property EndDate As DateTime
        Get
            Return m_dtmEndDate
        End Get
        Private Set(ByVal value As DateTime)
            m_dtmEndDate = value
        End Set
    End Property

    ''' <summary>
    ''' With blnSelection set, the This series are named as the selection. The Other series have
    ''' fixed names, and values with no case here get a generic name built from their number.
    ''' </summary>
    Private Shared Function CategoryName(ByVal enmSlot As NcFileTransferDataPoint.ESeriesCategory, _
                                         ByVal blnSelection As Boolean) As String
        Select Case enmSlot

        Case NcFileTransferDataPoint.ESeriesCategory.NotTransferring
            Return "Not Transferring"

        Case NcFileTransferDataPoint.ESeriesCategory.DownloadThisMemory
            If blnSelection Then
                Return "Download Selection"
            Else
                Return "Download"
            End If

        Case NcFileTransferDataPoint.ESeriesCategory.DownloadThisDripfeed
            If blnSelection Then
                Return "Dripfeed Selection"
            Else
                Return "Dripfeed"
            End If

        Case NcFileTransferDataPoint.ESeriesCategory.DownloadOtherMemory
            Return "Download Other"

        Case NcFileTransferDataPoint.ESeriesCategory.DownloadOtherDripfeed
            Return "Dripfeed Other"

        Case NcFileTransferDataPoint.ESeriesCategory.UploadThis
            If blnSelection Then
                Return "Upload Selection"
            Else
                Return "Upload"
            End If

        Case NcFileTransferDataPoint.ESeriesCategory.UploadOther
            Return "Upload Other"

        Case NcFileTransferDataPoint.ESeriesCategory.StartDownloadOtherDripfeed
            Return "Start Dripfeed Other"

        Case NcFileTransferDataPoint.ESeriesCategory.StartDownloadOtherMemory
            Return "Start Download Other"

        Case NcFileTransferDataPoint.ESeriesCategory.StartDownloadThisDripfeed
            If blnSelection Then
                Return "Start Dripfeed Selection"
            Else
                Return "Start Dripfeed"
            End If

        Case NcFileTransferDataPoint.ESeriesCategory.StartDownloadThisMemory
            If blnSelection Then
                Return "Start Download Selection"
            Else
                Return "Start Download"
            End If

        Case NcFileTransferDataPoint.ESeriesCategory.StartUploadOther
            Return "Start Upload Other"

        Case NcFileTransferDataPoint.ESeriesCategory.StartUploadThis
            If blnSelection Then
                Return "Start Upload Selection"
            Else
                Return "Start Upload"
            End If

        Case Else
            Return "Category " & CInt(enmSlot)
        End Select
    End Function


    ''' <summary>
    ''' Shortest bar drawn for a transfer, in minutes; shorter transfers are widened backwards from
    ''' their end.
    ''' </summary>
    Private Const MinimumDisplayedElapsedTimeInMinutes As Double = 15

    Private PreferredMinimumDisplayedElapsedTime As TimeSpan = TimeSpan.FromMinutes(MinimumDisplayedElapsedTimeInMinutes)

End Class
