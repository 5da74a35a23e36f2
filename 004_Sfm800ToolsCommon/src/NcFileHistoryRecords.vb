' Reads file-transfer history rows for one machine tool from the NC database table and turns them
' into a chart of transfer durations grouped by day, or by hour in the one-day mode.
' Build7DayChartFileTransfer is the public entry: it gets a Cht7DayDataPointsSet from
' BuildFileTranfersDataPointsSet, then sets up the axes and fills the series and a category
' legend. The set builder reads the shared chart filter in modUtility.Parameters.Filter, picks the
' seven-day or one-day loader, and may move the filter into the one-day mode when a day holds too
' many points. Both loaders turn rows into points through FetchDataPoint, and the StartDate and
' EndDate of the NcFileTransferDataPoints they create bound the SQL time window.
Imports Sfm800DbStructure

Public Class NcFileHistoryRecords

	''' <summary>
	''' Fills the chart with one point per transfer and returns the chart point whose Tag is the
	''' point equal to dbydLastFocus, so the caller can restore the selection; it returns Nothing
	''' when no set could be built or no point matches. The chart is rebuilt from scratch on every
	''' call, and the item passed as itemIssue receives the loader's status text.
	''' </summary>
	Public Function Build7DayChartFileTransfer( _
			ByVal uf As UserFeedback, _
			ByVal enmContent As EFileTransferReportTypes, _
			ByVal itemStatus As ToolStripItem, _
			ByVal itemIssue As ToolStripItem, _
			ByVal oC As Global.System.Windows.Forms.DataVisualization.Charting.Chart, _
			ByVal enmSelectedChartType As Global.System.Windows.Forms.DataVisualization.Charting.SeriesChartType, _
			ByVal dbydLastFocus As ChtByDaysDataPoint, _
			ByVal dtmUpdateTime As Date _
			) As Global.System.Windows.Forms.DataVisualization.Charting.DataPoint

		' Starts at Date.MinValue; it only throttles the debug output below and takes no part in
		' the chart.
		Dim dtmOuterIterTime As Date

		' Count of span series created so far. It is kept across all days, so each series is
		' created only once and shared by every day.
		Dim intNdx As Integer
		Dim oLegend As System.Windows.Forms.DataVisualization.Charting.Legend
		Dim oCatPictSet As Cht7DayDataPointsSet
		Dim oArea As System.Windows.Forms.DataVisualization.Charting.ChartArea

		' Stays Nothing unless a point equal to dbydLastFocus is met during the fill.
		Dim oBestDaDpMatch As System.Windows.Forms.DataVisualization.Charting.DataPoint = Nothing

		' Status and error messages from loading go to the item passed as itemIssue; a Nothing
		' result covers a missing machine, an empty or unknown report type and a cancelled
		' too-much-data prompt.
		oCatPictSet = Me.BuildFileTranfersDataPointsSet(enmContent, itemIssue, MEvDataPoints.StyleId.SevenDay, dtmUpdateTime)
		If (oCatPictSet Is Nothing) Then
			uf.UpdateIssue("no data to display", System.Drawing.Color.Red)
			Return Nothing
		End If
		uf.UpdateIssue("data available to display", System.Drawing.Color.Yellow)

		' Only the first chart area is configured and used.
		oArea = oC.ChartAreas(0)

		' Clearing both collections first keeps series and the legend from an earlier call from
		' mixing with the new data.
		oC.Series.Clear()
		oC.Legends.Clear()

		With oArea.AxisX.ScrollBar
			.Size = 10
			.ButtonStyle = DataVisualization.Charting.ScrollBarButtonStyles.All
			.IsPositionedInside = True
		End With

		' In the one-day mode the X axis is labelled by the hour with a short time format, and the
		' major grid falls on every hour.
		If (modUtility.Parameters.Filter.DisplayMode = ChartFilter.EDisplayMode.Special_1Day) Then
			With oArea.AxisX
				With .MajorGrid
					.IntervalType = DataVisualization.Charting.DateTimeIntervalType.Hours
					.Interval = 1
				End With
				.LabelAutoFitStyle = DataVisualization.Charting.LabelAutoFitStyles.IncreaseFont Or _
										DataVisualization.Charting.LabelAutoFitStyles.DecreaseFont Or _
										DataVisualization.Charting.LabelAutoFitStyles.StaggeredLabels Or _
										DataVisualization.Charting.LabelAutoFitStyles.WordWrap
				.LabelStyle.Format = "t"
				.IntervalAutoMode = DataVisualization.Charting.IntervalAutoMode.FixedCount
				.IntervalType = DataVisualization.Charting.DateTimeIntervalType.Hours
				.Interval = 2
			End With
		End If

		' Y values are durations held as times of day, so they are shown as HH:mm:ss. The view can
		' be zoomed down to two minutes and scrolls one minute per step.
		With oArea.AxisY
			.LabelStyle.Format = "HH:mm:ss"
			.ScaleView.Zoomable = True
			.ScrollBar.IsPositionedInside = False
			If (modUtility.Parameters.Filter.DisplayMode = ChartFilter.EDisplayMode.Special_1Day) Then
				.IntervalType = DataVisualization.Charting.DateTimeIntervalType.Minutes
			Else
				.IntervalType = DataVisualization.Charting.DateTimeIntervalType.Hours
			End If
			.ScaleView.MinSize = 2
			.ScaleView.MinSizeType = DataVisualization.Charting.DateTimeIntervalType.Minutes
			.ScaleView.SmallScrollSize = 1
			.ScaleView.SmallScrollSizeType = DataVisualization.Charting.DateTimeIntervalType.Minutes
			If (modUtility.Parameters.Filter.DisplayMode = ChartFilter.EDisplayMode.Special_1Day) Then
				' The limit is an OLE Automation date on 1899-12-30, the base date that ToOADate
				' counts from, so it acts as a plain duration: one hour and three minutes in the
				' one-day mode.
				.Maximum = New Date(1899, 12, 30, 1, 3, 0).ToOADate()
			Else
				' One day after the base date plus one hour and twelve minutes, so the seven-day
				' scale runs to twenty-five hours and twelve minutes.
				.Maximum = New Date(1899, 12, 31, 1, 12, 0).ToOADate()
			End If
		End With

		With oArea.CursorY
			.AutoScroll = True
			.IsUserEnabled = True
			.IsUserSelectionEnabled = True
			.IntervalType = DataVisualization.Charting.DateTimeIntervalType.Minutes
			Debug.Print("CursorY.Interval = " & .Interval)
		End With

		intNdx = 0
		' Each entry of DataPointsSet is one day, or one hour in the one-day mode, and every one
		' of its points is placed at the same X value, that entry's BeginTime.
		For Each oDaysPoints As ChtByDaysDataPoints In oCatPictSet.DataPointsSet
			' TryCast gives Nothing for an entry of another type; the loop uses the result at
			' once.
			Dim roSet As Cht7DayDataPoints = TryCast(oDaysPoints, Cht7DayDataPoints)
			Dim intPointNdx As Integer
			intPointNdx = 0
			Dim intIterNdx As Integer = 0
			Debug.Print("Series = " & roSet.BeginTime & " to " & roSet.EndTime)
			For Each oDp As ChtByDaysDataPoint In roSet.Points
				Dim oSeries As System.Windows.Forms.DataVisualization.Charting.Series
				Dim strSpanName As String
				Dim strPointText As String
				Dim intDx As Integer
				Dim oChtDp As System.Windows.Forms.DataVisualization.Charting.DataPoint
				Dim dtmDuration As Date

				intIterNdx += 1
				strSpanName = ""
				strPointText = ""
				Dim dtmCurrTime As Date = Date.Now
				' Prints only when the clock value has changed since the last print, which keeps
				' the debug output to about one line per clock tick.
				If (Not (dtmCurrTime.Equals(dtmOuterIterTime))) Then
					Debug.Print("Completed " & intIterNdx & " iterations")
					dtmOuterIterTime = dtmCurrTime
				End If
				' The k-th point of each day goes into series "spank". Example: the first day has
				' 3 points, so span0 to span2 are made; a later day with 5 points adds span3 and
				' span4 when its fourth and fifth points are reached.
				While (intNdx <= intPointNdx)
					Dim oSetSeries As System.Windows.Forms.DataVisualization.Charting.Series

					strSpanName = SpanName(intNdx)
					oSetSeries = oC.Series.Add(strSpanName)
					' The index only advances when the series was actually created.
					If (Not (oSetSeries Is Nothing)) Then
						intNdx += 1
						oSetSeries.ChartType = enmSelectedChartType
						oSetSeries.YValueType = DataVisualization.Charting.ChartValueType.Time
						' Series stay out of the legend; the legend is built from categories
						' further down.
						oSetSeries.IsVisibleInLegend = False
					End If
				End While
				strSpanName = SpanName(intPointNdx)

				' Only the hours, minutes and seconds of each TimeSpan are used, so any whole days
				' in a duration are dropped. The displayed duration sets the bar height, while the
				' actual duration appears only in the tooltip.
				dtmDuration = TimeSerial(oDp.DisplayedDuration.Hours, oDp.DisplayedDuration.Minutes, oDp.DisplayedDuration.Seconds)
				Dim dtmDurationEnd As Date = TimeSerial(oDp.ActualDuration.Hours, oDp.ActualDuration.Minutes, oDp.ActualDuration.Seconds)
				strPointText = dtmDurationEnd.ToString("HH:mm:ss") & " [" & oDp.Category.Name & "]"
				oSeries = oC.Series(strSpanName)
				' X is the day's start time, Y is the duration value; AddXY returns the index used
				' to reach the new chart point.
				intDx = oSeries.Points.AddXY(roSet.BeginTime, dtmDuration)
				oChtDp = oSeries.Points(intDx)
				' The chart point and the data point are linked in both directions, so a click on
				' the chart can be traced back to its record and the record can later find its
				' chart point.
				oChtDp.Tag = oDp
				oDp.ChartingDataPoint = oChtDp
				oChtDp.Color = oDp.Category.DisplayColor
				oChtDp.BackHatchStyle = oDp.Category.HatchStyle
				oChtDp.ToolTip = strPointText

				' Equals decides the match, so which chart point is returned depends on how
				' ChtByDaysDataPoint compares.
				If (oDp.Equals(dbydLastFocus)) Then
					oBestDaDpMatch = oChtDp
				End If

				intPointNdx += 1
			Next
		Next

		' A single legend lists one custom item per category, with the same color and hatch the
		' points use, so the legend does not depend on how many span series exist.
		oLegend = oC.Legends.Add("Categories")

		For Each itemCat As Cht7DayDataCategory In oCatPictSet.Categories
			Dim intCatNdx As Integer
			Dim oCatItm As System.Windows.Forms.DataVisualization.Charting.LegendItem
			intCatNdx = oLegend.CustomItems.Add(itemCat.DisplayColor, itemCat.Name)
			oCatItm = oLegend.CustomItems(intCatNdx)
			oCatItm.BackHatchStyle = itemCat.HatchStyle

		Next
		uf.UpdateStatus("done")
		Return oBestDaDpMatch
	End Function

	''' <summary>
	''' Chooses and loads the data set for the first selected machine tool. The seven-day branch
	''' runs first and may change the filter to the one-day mode; the one-day check below reads
	''' DisplayMode again, so such a change carries on into the one-day branch within the same call.
	''' </summary>
	Private Function BuildFileTranfersDataPointsSet( _
			ByVal enmContent As EFileTransferReportTypes, _
			ByVal itemStatus As ToolStripItem, _
			ByVal styleId As MEvDataPoints.StyleId, _
			ByVal dtmUpdateTime As Date _
			) As Cht7DayDataPointsSet

		Dim oSbMsg As New System.Text.StringBuilder
		Dim oMachineTool As MachineTool = Nothing

		' The machine list is reloaded before the lookup, so a connection added since the last
		' load can be found.
		MyData.MachineTools.Refresh()

		' At least one machine tool selection is required; only the first one is used below.
		If (modUtility.Parameters.Filter.MachineSelection.Count = 0) Then
			oSbMsg.AppendLine("You did not specify a machine tool connection. Displaying this chart requires specifying a machine tool connection.")
			MsgBox(oSbMsg.ToString(), MsgBoxStyle.OkOnly, "Cannot Display Chart")
			itemStatus.Text = "Missing machine tool connection specification"
			Return Nothing
		End If

		oMachineTool = MyData.MachineTools.ItemByKey( _
			modUtility.Parameters.Filter.MachineSelection(0).Key)
		If (oMachineTool Is Nothing) Then
			oSbMsg.AppendLine("The Machine Tool Connection that you specified when you requested this chart is not defined in the ShopFloorManagerFactory database.")
			oSbMsg.AppendLine()
			oSbMsg.AppendFormat("Machine Tool Connection id = {0}", modUtility.Parameters.Filter.MachineSelection(0).ToString())
			MsgBox(oSbMsg.ToString(), MsgBoxStyle.OkOnly, "Cannot Display Chart")
			itemStatus.Text = "Specified machine tool connection does not exist"
			Return Nothing
		End If

		If (modUtility.Parameters.Filter.DisplayMode = ChartFilter.EDisplayMode.Normal_7Day) Then
			Dim oFileTransferDps As NcFileTransferDataPoints
			Dim blnForce1Day As Boolean

			' Loads rows for the seven-day window, including the whole transfer in progress at the
			' window start.
			oFileTransferDps = BuildFileTransfersGetDataPoints(enmContent, oMachineTool, itemStatus, styleId, dtmUpdateTime, modUtility.Parameters.Filter.GetShift)

			blnForce1Day = False

			If (oFileTransferDps Is Nothing) Then Return Nothing

			' Groups the loaded points into days; a Nothing result sends the request to the
			' one-day mode instead.
			Dim oWkDps As Cht7DayDataPointsSet = oFileTransferDps.Make7DayDataPointsSet(dtmUpdateTime)

			If (oWkDps Is Nothing) Then
				blnForce1Day = True
			Else
				For Each oPointSet As ChtByDaysDataPoints In oWkDps.DataPointsSet
					' A day with more than 400 points triggers the prompt. Only the first such day
					' is reported, because of the Exit For below.
					If (oPointSet.Points.Count > 400) Then

						oSbMsg = New System.Text.StringBuilder
						oSbMsg.AppendFormat("The time span {0} to {1} contains as many as {2} data points in a single day.", _
							oFileTransferDps.StartDate.ToString("f"), _
							oFileTransferDps.EndDate.ToString("f"), _
							 oPointSet.Points.Count)
						oSbMsg.AppendLine()
						oSbMsg.AppendLine()
						oSbMsg.AppendFormat("This quantity of data is too large to display and update quickly in a 7-day chart.")
						oSbMsg.AppendLine()
						oSbMsg.AppendLine()
						oSbMsg.AppendFormat("Do you want to try displaying the data for {0} separated by hour?", oFileTransferDps.StartDate.ToString("D"))

						Select Case MsgBox(oSbMsg.ToString(), _
								MsgBoxStyle.OkCancel Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, _
								"Too Much Data")
							' Cancel abandons the chart; OK asks for the hourly display of the
							' window's start date.
							Case MsgBoxResult.Cancel
								Return Nothing

							Case MsgBoxResult.Ok
								blnForce1Day = True
						End Select
						Exit For
					End If
				Next
			End If

			If (blnForce1Day) Then
				' Moves the shared filter to the one-day view of the start date; the change stays
				' in the filter after this call returns.
				modUtility.Parameters.Filter.UseSpecial1Day(oFileTransferDps.StartDate)
			Else
				Return oWkDps
			End If
		End If

		If (modUtility.Parameters.Filter.DisplayMode = ChartFilter.EDisplayMode.Special_1Day) Then
			Dim oFileTransferDps As NcFileTransferDataPoints
			oFileTransferDps = BuildFileTransferGetDataPointSpecial(enmContent, oMachineTool, itemStatus, dtmUpdateTime, modUtility.Parameters.Filter.GetShift)
			If (Not (oFileTransferDps Is Nothing)) Then
				Dim oWkDps As Cht7DayDataPointsSet = oFileTransferDps.Make7DayDataPointsSet(dtmUpdateTime)
				If (Not (oWkDps Is Nothing)) Then
					For Each oPointSet As ChtByDaysDataPoints In oWkDps.DataPointsSet
						' The same 400-point limit is applied per hour, but here OK keeps the set
						' unchanged and only Cancel stops the display.
						If (oPointSet.Points.Count > 400) Then

							oSbMsg = New System.Text.StringBuilder
							oSbMsg.AppendFormat("The date {0} contains as many as {1} data points in a single hour.", _
								oFileTransferDps.StartDate.ToString("D"), _
									oPointSet.Points.Count)
							oSbMsg.AppendLine()
							oSbMsg.AppendLine()
							oSbMsg.AppendFormat("This quantity of data is too large to display and update quickly in a 1-day 24-hour chart. The initial display, and each update to the display as a result of zooming, unzooming, scrolling, selecting a data point, or switching to or from 3D mode, could take several second to many minutes. ")
							oSbMsg.AppendFormat("You may find it easier to use one of the printed reports 'Download History' reports.")
							oSbMsg.AppendLine()
							oSbMsg.AppendLine()
							oSbMsg.AppendFormat("Do you still want to try to display this chart?")

							Select Case MsgBox(oSbMsg.ToString(), _
									MsgBoxStyle.OkCancel Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, _
									"Still Too Much Data")
								Case MsgBoxResult.Cancel
									Return Nothing

								Case MsgBoxResult.Ok
							End Select
							Exit For
						End If
					Next
				End If
				' Reached with Nothing too when grouping gave no set.
				Return oWkDps
			End If
		End If
		' Reached when neither mode matched, or when the one-day loader returned Nothing.
		Return Nothing

	End Function

	''' <summary>
	''' Loads the one-day window in a single query, unlike the seven-day loader. It returns Nothing
	''' for a report type other than the three known ones and otherwise a set that may be empty.
	''' </summary>
	Private Function BuildFileTransferGetDataPointSpecial( _
			ByVal enmContent As EFileTransferReportTypes, _
			ByVal mt As MachineTool, _
			ByVal itemStatus As ToolStripItem, _
			ByVal dtmUpdateTime As Date, _
			ByVal oShift As MEvShift _
			) As NcFileTransferDataPoints

		Dim dtmLast As Date

		' The OneDay style sets the StartDate and EndDate used in the query below.
		Dim oFileTransferDps As NcFileTransferDataPoints = _
				NcFileTransferDataPoints.Create(MEvDataPoints.StyleId.OneDay, dtmUpdateTime)

		Dim strSql As String
		Dim strQueryFromAndWhere As String

		Dim dbConn As System.Data.OleDb.OleDbConnection
		'______	Opens the DB connection and retrieve data
		dbConn = New System.Data.OleDb.OleDbConnection(Common.DbConfig.ConnectionString(DbConfiguration.EDbType.NC))

		' The machine id is added into the SQL as a number, with no quotes.
		strQueryFromAndWhere = ("SELECT * FROM " & Common.SQLDelimit(TableName) & _
			" WHERE " & Common.SQLDelimit(NcFileHistoryRecord.EDbFields.MachineId.ToString) & " = " & _
				mt.Id)
		' This mode filters on four action ids only: the two send-side file actions for downloads,
		' the two get-side ones for uploads, and all four for AllTransfers. Joining an enum value
		' to a string in Visual Basic writes its number into the text.
		Select Case enmContent
			Case EFileTransferReportTypes.Download
				strQueryFromAndWhere &= (" AND (" & _
					Common.SQLDelimit(NcFileHistoryRecord.EDbFields.Action.ToString) & " = " & NcFileHistoryRecord.EActionId.NcProgramSend & _
					" OR " & _
					Common.SQLDelimit(NcFileHistoryRecord.EDbFields.Action.ToString) & " = " & NcFileHistoryRecord.EActionId.ReceiveOtherFile & _
					")")
			Case EFileTransferReportTypes.Upload
				strQueryFromAndWhere &= (" AND (" & _
					Common.SQLDelimit(NcFileHistoryRecord.EDbFields.Action.ToString) & " = " & NcFileHistoryRecord.EActionId.NcProgramGet & _
					" OR " & _
					Common.SQLDelimit(NcFileHistoryRecord.EDbFields.Action.ToString) & " = " & NcFileHistoryRecord.EActionId.SendOtherFile & _
					")")
			Case EFileTransferReportTypes.AllTransfers
				strQueryFromAndWhere &= (" AND (" & _
					Common.SQLDelimit(NcFileHistoryRecord.EDbFields.Action.ToString) & " = " & NcFileHistoryRecord.EActionId.NcProgramSend & _
					" OR " & _
					Common.SQLDelimit(NcFileHistoryRecord.EDbFields.Action.ToString) & " = " & NcFileHistoryRecord.EActionId.ReceiveOtherFile & _
					" OR " & _
					Common.SQLDelimit(NcFileHistoryRecord.EDbFields.Action.ToString) & " = " & NcFileHistoryRecord.EActionId.NcProgramGet & _
					" OR " & _
					Common.SQLDelimit(NcFileHistoryRecord.EDbFields.Action.ToString) & " = " & NcFileHistoryRecord.EActionId.SendOtherFile & _
					")")
			Case Else
				Return Nothing
		End Select

		' A row is kept when its stamp falls in the window, when its create time does, or when it
		' was created by the window end and stamped after the window start. Together these keep
		' transfers that overlap the window even when they begin or end outside it.
		strQueryFromAndWhere &= (" AND ((" & _
				Common.SQLDelimit(NcFileHistoryRecord.EDbFields.DateTimeStamp.ToString) & " <= " & Common.SQLDateTime(oFileTransferDps.EndDate) & "" & _
						" AND " & Common.SQLDelimit(NcFileHistoryRecord.EDbFields.DateTimeStamp.ToString) & " >= " & Common.SQLDateTime(oFileTransferDps.StartDate) & ")" & _
					" OR (" & _
				Common.SQLDelimit(NcFileHistoryRecord.EDbFields.FileTransferCreateTime.ToString) & " IS NOT NULL" & _
						" AND " & Common.SQLDelimit(NcFileHistoryRecord.EDbFields.FileTransferCreateTime.ToString) & " <= " & Common.SQLDateTime(oFileTransferDps.EndDate) & "" & _
						" AND " & Common.SQLDelimit(NcFileHistoryRecord.EDbFields.FileTransferCreateTime.ToString) & " >= " & Common.SQLDateTime(oFileTransferDps.StartDate) & ")" & _
					" OR (" & _
				Common.SQLDelimit(NcFileHistoryRecord.EDbFields.FileTransferCreateTime.ToString) & " IS NOT NULL" & _
						" AND " & Common.SQLDelimit(NcFileHistoryRecord.EDbFields.FileTransferCreateTime.ToString) & " <= " & Common.SQLDateTime(oFileTransferDps.EndDate) & "" & _
						" AND " & Common.SQLDelimit(NcFileHistoryRecord.EDbFields.DateTimeStamp.ToString) & " >= " & Common.SQLDateTime(oFileTransferDps.StartDate) & ")" & _
					")")
		' Sorting by stamp hands rows to the data-point set in time order.
		strSql = strQueryFromAndWhere & _
			" ORDER BY " & Common.SQLDelimit(NcFileHistoryRecord.EDbFields.DateTimeStamp.ToString)

		Try

			dbConn.Open()
			'______	Create DB command and related data reader
			With dbConn.CreateCommand
				.CommandText = strSql
				Dim dr As System.Data.OleDb.OleDbDataReader = .ExecuteReader()
				Dim intIterCnt As Integer

				intIterCnt = 0
				While (dr.Read())
					Dim oFileTransferDp As NcFileTransferDataPoint

					intIterCnt += 1
					Dim dtmCurr As Date = Date.Now
					' The status text changes only when the clock value has moved on since the
					' last update, not on every row.
					If (Not (dtmCurr.Equals(dtmLast))) Then
						itemStatus.Text = "Read " & intIterCnt & " items"
						dtmLast = dtmCurr
					End If
					oFileTransferDp = Me.FetchDataPoint(dr, oShift)
					' Rows that FetchDataPoint cannot turn into a point are skipped.
					If (oFileTransferDp IsNot Nothing) Then
						oFileTransferDps.Add(oFileTransferDp)
					End If
				End While
			End With
		Finally
			' The connection is disposed whether the read finished or threw, and any exception
			' still reaches the caller.
			If (dbConn IsNot Nothing) Then
				dbConn.Dispose()
			End If
		End Try

		Return oFileTransferDps
	End Function


	''' <summary>
	''' Loads the seven-day window in three steps on one open connection. First it looks back for
	''' the latest transfer id stamped before the window; next it loads every row of that transfer;
	''' last it loads the window's rows whose serial is higher than any row already loaded, so a
	''' transfer in progress at the window start is shown whole and its rows are not added twice.
	''' </summary>
	Private Function BuildFileTransfersGetDataPoints( _
			ByVal enmContent As EFileTransferReportTypes, _
			ByVal mt As MachineTool, _
			ByVal itemStatus As ToolStripItem, _
			ByVal styleId As MEvDataPoints.StyleId, _
			ByVal dtmUpdateTime As Date, _
			ByVal oShift As MEvShift _
			) As NcFileTransferDataPoints

		' Three separate throttle clocks, one for each read loop, all starting at Date.MinValue.
		Dim dtmLast As Date
		Dim dtmLast2 As Date
		Dim dtmLast3 As Date
		' Shared by all three loops, so the status count keeps rising across the steps.
		Dim intIterCnt As Integer = 0
		Dim oFileTransferDps As NcFileTransferDataPoints = _
				NcFileTransferDataPoints.Create(styleId, dtmUpdateTime)

		Dim dbConn As New System.Data.OleDb.OleDbConnection(Common.DbConfig.ConnectionString(DbConfiguration.EDbType.NC))
		Dim blnHaveFileTransferId As Boolean
		Dim intSerialId As Integer
		Dim strWhereClauseActionIdCondition As String
		Dim strFileTransferId As String

		Try
			dbConn.Open()

			strWhereClauseActionIdCondition = ""
			' An unknown report type returns the empty set, not Nothing, so the caller goes on to
			' build an empty chart.
			If (Not (BuildFileTransferGetDataPointsWhereClauseActionIdCondition(enmContent, strWhereClauseActionIdCondition))) Then
				Return oFileTransferDps
			End If

			strFileTransferId = ""
			blnHaveFileTransferId = False
			intSerialId = 0

			'______	Create DB command and related data reader
			Dim dbcCommand As System.Data.OleDb.OleDbCommand = dbConn.CreateCommand()
			Try
				Dim strQueryFromAndWhere As String
				Dim strSql As String

				' Step one scans at most the ten newest matching rows before the window start,
				' newest first.
				strQueryFromAndWhere = ("SELECT TOP 10 * FROM " & Common.SQLDelimit(TableName) & _
						" WHERE " & Common.SQLDelimit(NcFileHistoryRecord.EDbFields.MachineId.ToString) & " = " & _
						mt.Id)
				strQueryFromAndWhere &= (vbCrLf & strWhereClauseActionIdCondition)
				strQueryFromAndWhere &= (vbCrLf & " AND (" & _
						Common.SQLDelimit(NcFileHistoryRecord.EDbFields.DateTimeStamp.ToString) & " < " & Common.SQLDateTime(oFileTransferDps.StartDate) & ")" & _
						vbCrLf & " ORDER BY " & Common.SQLDelimit(NcFileHistoryRecord.EDbFields.DateTimeStamp.ToString) & " DESC")
				strSql = strQueryFromAndWhere
				dbcCommand.CommandText = strSql

				Dim drPriorDownload As System.Data.OleDb.OleDbDataReader = dbcCommand.ExecuteReader()
				Try
					' Stops at the first row whose transfer id is not empty; if none of the ten
					' has one, the second step is skipped.
					While ((Not blnHaveFileTransferId) AndAlso drPriorDownload.Read())
						Dim oFileTransferDp As NcFileTransferDataPoint

						intIterCnt += 1
						Dim dtmCurr As Date = Date.Now
						If (Not (dtmCurr.Equals(dtmLast))) Then
							itemStatus.Text = "Read " & intIterCnt & " items"
							dtmLast = dtmCurr
						End If
						oFileTransferDp = FetchDataPoint(drPriorDownload, oShift)
						If (oFileTransferDp IsNot Nothing) Then
							' These rows only supply the transfer id; none of them is added to the
							' set here.
							strFileTransferId = oFileTransferDp.HistoryRecord.FileTransferId
							blnHaveFileTransferId = (strFileTransferId.Length > 0)
						End If

					End While

				Finally
					If (drPriorDownload IsNot Nothing) Then
						drPriorDownload.Dispose()
					End If
				End Try
			Finally
				If (dbcCommand IsNot Nothing) Then
					dbcCommand.Dispose()
				End If
			End Try

			If (blnHaveFileTransferId) Then
				Dim cmdFtp As System.Data.OleDb.OleDbCommand
				Dim strSql As String
				Dim strQueryFromAndWhere As String

				'______	Create DB command and related data reader
				cmdFtp = dbConn.CreateCommand
				Try
					' Step two loads all rows of that transfer stamped before the window, ordered
					' by serial.
					strQueryFromAndWhere = ("SELECT * FROM " & Common.SQLDelimit(TableName) & _
						" WHERE " & Common.SQLDelimit(NcFileHistoryRecord.EDbFields.MachineId.ToString) & " = " & _
							mt.Id)
					strQueryFromAndWhere &= (vbCrLf & strWhereClauseActionIdCondition)
					strQueryFromAndWhere &= (vbCrLf & " AND (" & _
							Common.SQLDelimit(NcFileHistoryRecord.EDbFields.DateTimeStamp.ToString) & " < " & Common.SQLDateTime(oFileTransferDps.StartDate) & ")" & _
							vbCrLf & " AND (" & _
							Common.SQLDelimit(NcFileHistoryRecord.EDbFields.FileTransferId.ToString) & " = " & Common.SQLQuote(strFileTransferId) & ")" & _
						vbCrLf & " ORDER BY " & Common.SQLDelimit(NcFileHistoryRecord.EDbFields.Serial.ToString))
					strSql = strQueryFromAndWhere

					cmdFtp.CommandText = strSql
					Dim drFileTransfer As System.Data.OleDb.OleDbDataReader = cmdFtp.ExecuteReader()

					Try
						While (drFileTransfer.Read())
							Dim oFileTransferDp As NcFileTransferDataPoint

							intIterCnt += 1
							Dim dtmCurr As Date = Date.Now
							If (Not (dtmCurr.Equals(dtmLast2))) Then
								itemStatus.Text = "Read " & intIterCnt & " items"
								dtmLast2 = dtmCurr
							End If
							oFileTransferDp = Me.FetchDataPoint(drFileTransfer, oShift)
							If (oFileTransferDp IsNot Nothing) Then
								oFileTransferDps.Add(oFileTransferDp)
								' Keeps the highest SerialPosition seen; step three only asks for
								' rows with a higher Serial. Example: rows with serials 100 to 103
								' are loaded here, so step three filters on Serial > 103.
								If (intSerialId < oFileTransferDp.HistoryRecord.SerialPosition) Then
									intSerialId = oFileTransferDp.HistoryRecord.SerialPosition
								End If
							End If
						End While
					Finally
						If (drFileTransfer IsNot Nothing) Then
							drFileTransfer.Dispose()
						End If
					End Try
				Finally
					If (cmdFtp IsNot Nothing) Then
						cmdFtp.Dispose()
					End If
				End Try
			End If

			'______	Create DB command and related data reader
			Dim cmdOther As System.Data.OleDb.OleDbCommand
			cmdOther = dbConn.CreateCommand
			Try
				Dim strSql2 As String
				' Step three runs even when step two was skipped; intSerialId is then 0, so the
				' serial condition becomes Serial > 0.
				Dim strQueryFromAndWhere2 As String = ("SELECT * FROM " & _
						Common.SQLDelimit(TableName) & _
						" WHERE " & Common.SQLDelimit(NcFileHistoryRecord.EDbFields.MachineId.ToString) & " = " & _
							mt.Id)
				strQueryFromAndWhere2 &= (vbCrLf & strWhereClauseActionIdCondition)
				' The same three-way overlap test as the one-day loader, with the serial condition
				' added and rows sorted by stamp and then by serial.
				strQueryFromAndWhere2 &= (vbCrLf & " AND " & _
						Common.SQLDelimit(NcFileHistoryRecord.EDbFields.Serial.ToString) & " > " & CStr(intSerialId) & _
						vbCrLf & " AND ((" & _
						Common.SQLDelimit(NcFileHistoryRecord.EDbFields.DateTimeStamp.ToString) & " <= " & Common.SQLDateTime(oFileTransferDps.EndDate) & "" & _
								vbCrLf & vbTab & vbTab & " AND " & Common.SQLDelimit(NcFileHistoryRecord.EDbFields.DateTimeStamp.ToString) & " >= " & Common.SQLDateTime(oFileTransferDps.StartDate) & ")" & _
							vbCrLf & vbTab & " OR (" & _
						Common.SQLDelimit(NcFileHistoryRecord.EDbFields.FileTransferCreateTime.ToString) & " IS NOT NULL" & _
								vbCrLf & vbTab & vbTab & " AND " & Common.SQLDelimit(NcFileHistoryRecord.EDbFields.FileTransferCreateTime.ToString) & " <= " & Common.SQLDateTime(oFileTransferDps.EndDate) & "" & _
								vbCrLf & vbTab & vbTab & " AND " & Common.SQLDelimit(NcFileHistoryRecord.EDbFields.FileTransferCreateTime.ToString) & " >= " & Common.SQLDateTime(oFileTransferDps.StartDate) & ")" & _
							vbCrLf & vbTab & " OR (" & _
						Common.SQLDelimit(NcFileHistoryRecord.EDbFields.FileTransferCreateTime.ToString) & " IS NOT NULL" & _
								vbCrLf & vbTab & vbTab & " AND " & Common.SQLDelimit(NcFileHistoryRecord.EDbFields.FileTransferCreateTime.ToString) & " <= " & Common.SQLDateTime(oFileTransferDps.EndDate) & "" & _
								vbCrLf & vbTab & vbTab & " AND " & Common.SQLDelimit(NcFileHistoryRecord.EDbFields.DateTimeStamp.ToString) & " >= " & Common.SQLDateTime(oFileTransferDps.StartDate) & ")" & _
							")" & _
						vbCrLf & " ORDER BY " & Common.SQLDelimit(NcFileHistoryRecord.EDbFields.DateTimeStamp.ToString) & _
						", " & Common.SQLDelimit(NcFileHistoryRecord.EDbFields.Serial.ToString))
				strSql2 = strQueryFromAndWhere2

				cmdOther.CommandText = strSql2
				Dim drOther As System.Data.OleDb.OleDbDataReader = cmdOther.ExecuteReader()

				Try
					While (drOther.Read())
						Dim oFileTransferDp As NcFileTransferDataPoint

						intIterCnt += 1
						Dim dtmCurr As Date = Date.Now
						If (Not (dtmCurr.Equals(dtmLast3))) Then
							itemStatus.Text = "Read " & intIterCnt & " items"
							dtmLast3 = dtmCurr
						End If
						oFileTransferDp = Me.FetchDataPoint(drOther, oShift)
						If (oFileTransferDp IsNot Nothing) Then
							oFileTransferDps.Add(oFileTransferDp)
						End If
					End While
				Finally
					If (drOther IsNot Nothing) Then
						drOther.Dispose()
					End If
				End Try
			Finally
				If (cmdOther IsNot Nothing) Then
					cmdOther.Dispose()
				End If
			End Try
		Finally
			If (dbConn IsNot Nothing) Then
				dbConn.Dispose()
			End If
		End Try

		Return oFileTransferDps
	End Function

	''' <summary>
	''' Builds the action-id filter clause and writes it to rstrCondition as " AND (a = x OR a = y
	''' ...)". It returns False and leaves rstrCondition as it was for None or any other value, and
	''' also when no id ends up in the clause.
	''' </summary>
	Private Function BuildFileTransferGetDataPointsWhereClauseActionIdCondition( _
			ByVal enmContent As EFileTransferReportTypes, _
			ByRef rstrCondition As String _
			) As Boolean

		Dim blnFilterDownload As Boolean = False
		Dim blnFilterUpload As Boolean = False

		Dim blnAddedOne As Boolean

		' Only the exact values Download, Upload and AllTransfers are handled; any other flag
		' combination falls to Case Else.
		Select Case enmContent
			Case EFileTransferReportTypes.Download
				blnFilterDownload = True
			Case EFileTransferReportTypes.Upload
				blnFilterUpload = True
			Case EFileTransferReportTypes.AllTransfers
				blnFilterUpload = True
				blnFilterDownload = True
			Case Else
				Return False
		End Select

		Dim strActionCriteria As String = ""

		blnAddedOne = False
		' Every action id is placed in one of three groups. Send-side ids count as downloads,
		' get-side ids count as uploads, and listing and directory ids go with either. Ids not
		' listed are never included. A value with several names is taken once.
		For Each eActionId As NcFileHistoryRecord.EActionId In [Enum].GetValues(GetType(NcFileHistoryRecord.EActionId)).Cast(Of NcFileHistoryRecord.EActionId).Distinct()

			Dim blnIncludeActionId As Boolean = False

			Select Case eActionId
				Case _
					NcFileHistoryRecord.EActionId.ConnectionStarted, _
					NcFileHistoryRecord.EActionId.NcProgramSend, _
					NcFileHistoryRecord.EActionId.LadderSend, _
					NcFileHistoryRecord.EActionId.LineProgramSend, _
					NcFileHistoryRecord.EActionId.ParameterSend, _
					NcFileHistoryRecord.EActionId.ReceiveOtherFile, _
					NcFileHistoryRecord.EActionId.MacroSend, _
					NcFileHistoryRecord.EActionId.LadderActivate, _
					NcFileHistoryRecord.EActionId.DirectoryDelete, _
					NcFileHistoryRecord.EActionId.DirectoryMake, _
					NcFileHistoryRecord.EActionId.FileDelete
					' With AllTransfers both flags are set, so every listed id is included.
					blnIncludeActionId = blnFilterDownload
				Case _
					NcFileHistoryRecord.EActionId.NcProgramGet, _
					NcFileHistoryRecord.EActionId.LadderGet, _
					NcFileHistoryRecord.EActionId.LineProgramGet, _
					NcFileHistoryRecord.EActionId.ParameterGet, _
					NcFileHistoryRecord.EActionId.SendOtherFile, _
					NcFileHistoryRecord.EActionId.MacroGet, _
					NcFileHistoryRecord.EActionId.LogGet

					blnIncludeActionId = blnFilterUpload
				Case _
					NcFileHistoryRecord.EActionId.DirectoryComplete, _
					NcFileHistoryRecord.EActionId.DirectoryList, _
					NcFileHistoryRecord.EActionId.NcProgramList, _
					NcFileHistoryRecord.EActionId.ParameterList, _
					NcFileHistoryRecord.EActionId.SimpleFileList
					blnIncludeActionId = (blnFilterDownload Or blnFilterUpload)
				Case Else
					blnIncludeActionId = False
			End Select

			If (blnIncludeActionId) Then

				' Each term after the first is joined with OR on a new line.
				If (blnAddedOne) Then
					strActionCriteria &= (vbCrLf & _
																									  vbTab & " OR ")
				Else
					blnAddedOne = True
				End If

				' CStr on an enum writes its number into the SQL, not its name.
				strActionCriteria &= (Common.SQLDelimit(NcFileHistoryRecord.EDbFields.Action.ToString) & " = " & CStr(eActionId))

			End If
		Next

		If (strActionCriteria.Length > 0) Then
			' The leading AND lets callers append this straight after a WHERE clause that already
			' has a condition.
			rstrCondition = (" AND (" & strActionCriteria & ")")
			Return True
		Else
			Return False
		End If

	End Function

	''' <summary>
	''' Name of the history table that every query here reads.
	''' </summary>
	Public ReadOnly Property TableName() As String
		Get
			Return "LogDncFiles"
		End Get
	End Property

	''' <summary>
	''' Reads the current row into a history record and wraps it as a point with no category yet,
	''' using oShift. Callers treat a Nothing result as a row to skip.
	''' </summary>
	Private Function FetchDataPoint( _
			ByVal oReader As Data.OleDb.OleDbDataReader, _
			ByVal oShift As MEvShift _
			) As NcFileTransferDataPoint

		Return NcFileTransferDataPoint.CreateUncategorized(NcFileHistoryRecord.ReadFromDataRecord(oReader), oShift)

	End Function

	''' <summary>
	''' Gives the name of the series for the point at this index within a day, for example "span0".
	''' </summary>
	Private Shared Function SpanName(ByVal intIndex As Integer) As String
		Return "span" & intIndex
	End Function
	Private Shared Function InstantName(ByVal intIndex As Integer) As String
		Return "instant" & intIndex
	End Function

	''' <summary>
	''' The flag values let AllTransfers equal Download Or Upload, which is 3.
	''' </summary>
	<Flags()> _
	Public Enum EFileTransferReportTypes As Integer
		None = 0
		Download = 1 << 0
		Upload = 1 << 1
		AllTransfers = Download Or Upload
	End Enum

End Class
