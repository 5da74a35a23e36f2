' Turns machine event history into per-machine utilization results for charts, in two variants.
' The combined variant builds a seven-day data points set for each machine from the configured
' event data items. The single variant queries the History database through OleDb and walks
' session records shift by shift, adding up idle seconds, cycle seconds and a cycle count. Both
' variants refresh MyData.MachineTools, pick the machines from the chart filter's selection or
' take all of them, and return the results sorted by display name. Each result's XValue is set to
' its position in that order.
Imports System.Data.OleDb
Imports System.Text
Imports Sfm800DbStructure.Connectors.ADOConnector
Imports Sfm800DbStructure.Connectors.SystemConnector
Imports Sfm800DbStructure
Imports Sfm800DbStructure.DbConfiguration

Partial Public Class MEvDataRecords

#Region "Class Members"

	Private _myStructureOEE As OEETableStructure = Nothing
	Private _myStructureOEEDataMachEv As OEEMachEvTableStructure = Nothing
	Private _myStructurePerformance As PerformanceTableStructure = Nothing
	Private _myStructurePerformanceDataMachEv As PerformanceMachEvTableStructure = Nothing

#End Region

#Region "Private Functions"

	''' <summary>
	''' Before any data is built, this checks that event data items are configured and that every
	''' selected machine key resolves. If either check fails it tells the user and returns Nothing.
	''' A missing filter or an empty machine table gives an empty list instead, so callers must
	''' handle both outcomes. The validation reads the selection from modUtility.Parameters.Filter,
	''' while the records below are built from oFilter.
	''' </summary>
	Friend Function GetMachineUtilizationDataCombined(ByVal uf As UserFeedback, ByVal cps As ChartParameters, _
	 ByVal oFilter As ChartFilter, _
	 ByVal dtmUpdateTime As DateTime, _
	 ByVal oShift As MEvShift, _
	 ByVal oInterval As OEEDataPerformanceDataInterval) As List(Of MachineUtilizationCombined)

		Dim lstDataItem As List(Of MEvDataItem) = modUtility.Parameters.GetEventDataItemList
		If lstDataItem Is Nothing OrElse lstDataItem.Count = 0 Then
			Dim strMsg As New StringBuilder
			strMsg.AppendLine("You have not specified a set of Data Items to present.")
			strMsg.AppendLine()
			uf.Message(strMsg.ToString, "Cannot Display Chart")
			uf.UpdateStatus("Missing Machine Event Data Item")

			Return Nothing
		End If

		Dim dtr As MachineToolBase
		Dim mt As MachineTool
		Dim sscs As ChartFilter.MachineSelectionEntry
		' The first selected key that has no machine tool stops the whole chart.
		For Each sscs In modUtility.Parameters.Filter.MachineSelection
			mt = MyData.MachineTools.ItemByKey(sscs.Key)
			If mt Is Nothing Then
				Dim strMsg As New StringBuilder
				strMsg.AppendLine("A Machine Tool Connection that you specified when you requested this chart is not defined in the ShopFloorManagerFactory database.")
				strMsg.AppendLine()
				strMsg.AppendFormat("Machine Tool Connection id = {0}", sscs.Key.ToString)
				uf.Message(strMsg.ToString, "Cannot Display Chart")
				uf.UpdateStatus("Specified machine tool connection does not exist")

				Return Nothing
			End If
		Next

		' Results are keyed by display name, so the final list comes out in name order. For
		' example, Mill (id 3), Lathe and then a second Mill (id 7) get the keys "Mill", "Lathe"
		' and "Mill 7", with positions Lathe 0, Mill 1 and Mill 7 2.
		Dim oML As New SortedList(Of String, MachineUtilizationCombined)
		Dim mur As MachineUtilizationCombined
		If oFilter Is Nothing Then
			Return New List(Of MachineUtilizationCombined)
		End If
		' An enabled selection that has at least one entry limits the chart to those machines.
		' Otherwise every machine tool is charted.
		If (oFilter.EnabledMachineSelection AndAlso 0 < oFilter.MachineSelection.Count) Then
			'--- get record set corresponding to the machine tool
			'--- choices from the chart filters
			MyData.MachineTools.Refresh()
			For Each sscs In oFilter.MachineSelection
				mur = GetMachineUtilizationRecordCombined(uf, cps, MyData.MachineTools.ItemByKey(sscs.Key), _
				 lstDataItem, oFilter, _
				 dtmUpdateTime, oShift, oInterval)
				' A machine whose builder returns Nothing is left out of the chart and takes no
				' position.
				If Not mur Is Nothing Then
					' SortedList.Add throws on a duplicate key, so a repeated name is extended
					' with the machine tool id.
					oML.Add(mur.MachineTool.Name & If(oML.ContainsKey(mur.MachineTool.Name), " " & mur.MachineTool.Id.ToString, ""), mur)
				End If
			Next
		Else
			'--- get records for all machine tools (no selection),
			'--- or if Knowledge Base is OFF, for a specific
			'--- machine tool (since kb can filter by door)
			MyData.MachineTools.Refresh()
			If MyData.MachineTools.Count = 0 Then
				Return New List(Of MachineUtilizationCombined)
			End If

			For Each dtr In MyData.MachineTools
				mt = dtr
				mur = GetMachineUtilizationRecordCombined(uf, cps, mt, lstDataItem, oFilter, dtmUpdateTime, oShift, _
				 oInterval)
				If Not mur Is Nothing Then
					oML.Add(mur.MachineTool.Name & If(oML.ContainsKey(mur.MachineTool.Name), " " & mur.MachineTool.Id.ToString, ""), mur)
				End If
			Next
		End If
		Dim iML As Integer
		Dim oList As New List(Of MachineUtilizationCombined)
		Dim kvp As KeyValuePair(Of String, MachineUtilizationCombined)
		' XValue is the index in name order, so the chart's x positions run 0, 1, 2 and so on with
		' no gaps.
		For iML = 0 To (oML.Count - 1)
			kvp = oML.ElementAt(iML)
			mur = kvp.Value
			mur.XValue = iML
			oList.Add(mur)
		Next
		Return oList

	End Function

	''' <summary>
	''' Works like the combined variant but needs no user feedback or data item list, and it calls
	''' GetMachineUtilizationRecord for each machine. For a duplicate name, the key is extended with
	''' the selection key here and with the machine id in the all-machines branch.
	''' </summary>
	Friend Function GetMachineUtilizationDataSingle(ByVal oFilter As ChartFilter, ByVal dtmUpdateTime As DateTime) As List(Of MachineUtilization)

		Dim dtr As MachineToolBase
		Dim mt As MachineTool
		Dim mur As MachineUtilization

		Dim oML As New SortedList(Of String, MachineUtilization)
		Dim kvp As KeyValuePair(Of String, MachineUtilization)
		If oFilter Is Nothing Then
			Return New List(Of MachineUtilization)
		End If
		If (oFilter.EnabledMachineSelection AndAlso 0 < oFilter.MachineSelection.Count) Then
			'--- get record set corresponding to the machine tool
			'--- choices from the chart filters
			MyData.MachineTools.Refresh()
			For Each sscs As ChartFilter.MachineSelectionEntry In oFilter.MachineSelection
				mur = GetMachineUtilizationRecord(MyData.MachineTools.ItemByKey(sscs.Key), oFilter, dtmUpdateTime)
				If Not mur Is Nothing Then
					oML.Add(mur.MachineName & If(oML.ContainsKey(mur.MachineName), " " & sscs.Key, ""), mur)
				End If
			Next
		Else
			'--- get records for all machine tools (no selection),
			'--- or if Knowledge Base is OFF, for a specific
			'--- machine tool (since kb can filter by door)
			MyData.MachineTools.Refresh()
			If MyData.MachineTools.Count = 0 Then
				Return New List(Of MachineUtilization)
			End If

			For Each dtr In MyData.MachineTools
				mt = dtr
				mur = GetMachineUtilizationRecord(mt, oFilter, dtmUpdateTime)
				If Not mur Is Nothing Then
					oML.Add(mur.MachineName & If(oML.ContainsKey(mur.MachineName), " " & mt.Id.ToString, ""), mur)
				End If
			Next
		End If
		Dim iML As Integer
		Dim oList As New List(Of MachineUtilization)
		For iML = 0 To (oML.Count - 1)
			kvp = oML.ElementAt(iML)
			mur = kvp.Value
			mur.XValue = iML
			oList.Add(mur)
		Next
		Return oList

	End Function

	''' <summary>
	''' Create is called even when no data points set could be built. The Debug.Print dump of
	''' series, sets and points only produces output in debug builds.
	''' </summary>
	Private Function GetMachineUtilizationRecordCombined(ByVal uf As UserFeedback, ByVal cps As ChartParameters, ByVal oMachineTool As MachineTool, ByVal diList As List(Of MEvDataItem), ByVal oFilter As ChartFilter, ByVal dtmUpdateTime As DateTime, ByVal oShift As MEvShift, ByVal oInterval As OEEDataPerformanceDataInterval) As MachineUtilizationCombined

		Dim dps As Cht7DayDataPointsSet = Build7DayDataPointsSetUtilizationCombined(uf, cps, oMachineTool, diList, oFilter, dtmUpdateTime, oShift, oInterval)
		Dim oMU As MachineUtilizationCombined = MachineUtilizationCombined.Create(oMachineTool, dps)

		Debug.Print("-----")
		Debug.Print(oMachineTool.Name)
		If Not dps Is Nothing Then
			Debug.Print(String.Format("DPS series count: {0}", dps.NumberOfSeries))
			Debug.Print(String.Format("DPS set count: {0}", dps.DataPointsSet.Count))
			Dim iSet As Integer = 0
			For Each s As ChtByDaysDataPoints In dps.DataPointsSet
				Dim s1 As Cht7DayDataPoints = TryCast(s, Cht7DayDataPoints)
				iSet += 1
				Debug.Print(String.Format("set {0} = {1}: from {2} to {3}, count = {4}", _
				 iSet, s1.ToString, s1.BeginTime, s1.EndTime, s1.Points.Count))
				Dim iPoint As Integer = 0
				For Each p As ChtByDaysDataPoint In s1.Points
					iPoint += 1
					Debug.Print(String.Format("point {0}: {1} from {2} to {3}, length {4}", _
					 iPoint, p.Category.Name, p.DisplayedStartTime, p.EndTime, p.DisplayedDuration))
				Next
			Next
		End If
		Return oMU

	End Function

	''' <summary>
	''' The first data item decides how the data is built. OpStateChange builds a state set from
	''' that one item alone. SessionData builds a session set from the whole list. Any other value
	''' type, or an empty list, returns Nothing.
	''' </summary>
	Private Function Build7DayDataPointsSetUtilizationCombined(ByVal uf As UserFeedback, ByVal cps As ChartParameters, ByVal oMachineTool As MachineTool, ByVal diList As List(Of MEvDataItem), ByVal oFilter As ChartFilter, ByVal dtmUpdateTime As DateTime, ByVal oShift As MEvShift, ByVal oInterval As OEEDataPerformanceDataInterval) As Cht7DayDataPointsSet

		If diList.Count = 0 Then
			Return Nothing
		End If

		Dim enmStyleId As MEvDataPoints.StyleId = MEvDataPoints.StyleId.Utilization

		'--- If we got more than 1 Data Item, this must be a Version 8 database.
		'---	In these the data is different, different treatment
		'---	The first data item is processed alone
		Dim di As MEvDataItem = diList.FirstOrDefault

		Select Case di.Properties.ValueTypeId
			Case MEvConstants.EMEvValueTypeId.OpStateChange
				Return Build7DayStateDataPointsSet(dtmUpdateTime, di, oMachineTool, enmStyleId, oShift)

			Case MEvConstants.EMEvValueTypeId.SessionData
				Return Build7DaySessionDataPointsSet(uf, cps, dtmUpdateTime, diList, oMachineTool, enmStyleId, oShift, oInterval)

			Case Else
				Return Nothing

		End Select
	End Function

	''' <summary>
	''' The data item comes from the filter when event data item filtering is enabled; otherwise it
	''' is the configured machine event monitor status item. The query matches SessionClose records
	''' for this machine and item, plus the optional start and end clauses. The shift window runs
	''' from the filter start, or from the earliest matching record's idle start, to the filter end
	''' or dtmUpdateTime. The accumulated seconds and count become the returned MachineUtilization.
	''' </summary>
	Private Function GetMachineUtilizationRecord(ByRef oMachineTool As MachineTool, _
	 ByVal oFilter As ChartFilter, _
	 ByVal dtmUpdateTime As DateTime) As MachineUtilization

		'--- adapted from online utilization chart builder
		'-----------------------------------------------------------

		Dim bHasStartFilter As Boolean
		Dim dtmStartFilterDateTime As DateTime
		Dim bHasEndFilter As Boolean
		Dim dtmReportsEndDateTime As DateTime

		Dim intIdleTime As Integer
		Dim intCycleTime As Integer
		Dim intCycleCount As Integer

		Dim oMU As New MachineUtilization

		Dim oShift As MEvDataRecords.Shift

		Dim di As MEvDataItem
		Dim strQuery As String
		Dim strDateTimeQualifier As String = ""
		Dim strEndDateTimeQualifier As String = ""
		Dim strQueryDateTimeFields As String = ""
		Dim strQueryRecordFields As String = ""
		Dim strOrderBy As String = ""

		'--- check if we have overriding event data item from defaults
		MyData.MachineEventHandler.DataItems.Refresh()
		di = Nothing
		If oFilter.EnabledEventDataItem Then
			di = oFilter.GetEventDataItemObject
		End If
		If di Is Nothing Then
			di = TryCast(modUtility.MyData.MachineEventHandler.DataItems.ItemByDataItemNumber(modUtility.MyData.Configuration.MachineEventMonitorStatusDataItemId), MEvDataItem)
		End If

		If (oMachineTool Is Nothing Or oFilter Is Nothing) Then
			Return Nothing
		End If

		oMU.MachineName = oMachineTool.Name

		'--- define start and end times
		bHasStartFilter = oFilter.StartDateTime.Exists
		If bHasStartFilter Then
			strDateTimeQualifier = " AND " + oFilter.StartDateTime.GetQueryClauseStartTime(MEvStartEndDateTime.EStartClauseTypeId.AfterDateTimeStamp)
			dtmStartFilterDateTime = oFilter.StartDateTime.DateTimeStamp
		End If
		bHasEndFilter = oFilter.EndDateTime.Exists
		If bHasEndFilter Then
			strEndDateTimeQualifier = " AND " + oFilter.EndDateTime.GetQueryClauseEndTime(MEvStartEndDateTime.EEndClauseTypeId.BeforeIdleTimeStartTime)
			dtmReportsEndDateTime = oFilter.EndDateTime.DateTimeStamp
		End If

		strQueryDateTimeFields = "SELECT *  FROM " + Common.SQLDelimit(TableName)
		strQueryRecordFields = " WHERE " & _
		 Common.SQLDelimit(MEvDataRecord.EFieldId.ConnectionId.ToString) & _
		 " = " & oMachineTool.Id & " AND " & _
		 Common.SQLDelimit(MEvDataRecord.EFieldId.DataItemNumber.ToString) & _
		 " = " & di.Properties.DataItemNumber & " AND " & _
		 Common.SQLDelimit(MEvDataRecord.EFieldId.ValueRoleId.ToString) & _
		 " = " & MEvConstants.EMEvValueRoleId.SessionClose & _
		 strDateTimeQualifier & strEndDateTimeQualifier

		' Records are read in Id order. The accumulation depends on this order, because each
		' record's idle period begins at the previous record's timestamp.
		strOrderBy = " ORDER BY " + Common.SQLDelimit(MEvDataRecord.EFieldId.Id.ToString)

		Dim oLastRecord As MEvDataRecord = Nothing

		'--- get start and end time for shift and shift
		Dim dtmShiftStart As DateTime = Now
		Dim dtmShiftEnd As DateTime = Now
		' With no start filter, the window start is taken from the first matching record. If no
		' row matches, it stays at Now.
		If bHasStartFilter Then
			dtmShiftStart = dtmStartFilterDateTime
		Else

			' first get the first record for this tool that matches the selections
			' this is used to establish the start datetime for the first shift.
			strQuery = _
			 "SELECT TOP 1 *  FROM " + Common.SQLDelimit(TableName) + _
			 strQueryRecordFields + strOrderBy
			Dim oCnn As OleDbConnection = New OleDbConnection(Common.DbConfig.ConnectionString(EDbType.History))
			Dim cmd As OleDbCommand
			Using oCnn
				oCnn.Open()
				cmd = oCnn.CreateCommand
				cmd.CommandText = strQuery
				Debug.Print(cmd.CommandText)
				Using dr As OleDbDataReader = cmd.ExecuteReader
					Dim i As Integer = 0
					While (dr.Read())
						i += 1
						Dim rec As MEvDataRecord = MEvDataRecord.ReadFromDataRecord(dr, di, i)
						If Not rec Is Nothing Then
							dtmShiftStart = rec.IdleTime.StartTime
						End If
					End While
				End Using
			End Using

		End If

		If bHasEndFilter Then
			dtmShiftEnd = dtmReportsEndDateTime
		Else
			dtmShiftEnd = dtmUpdateTime
		End If

		' If Shift.Create returns Nothing, or the first shift does not start before the report
		' end, no history is read. The totals stay at zero, and the fallback below applies.
		oShift = MEvDataRecords.Shift.Create(oFilter, dtmShiftStart, dtmShiftEnd)
		Dim bHasShiftWindow As Boolean = (Not oShift Is Nothing AndAlso oShift.ShiftStart < oShift.ReportEnd)
		If bHasShiftWindow Then
			Dim oCnn As OleDbConnection = New OleDbConnection(Common.DbConfig.ConnectionString(EDbType.History))
			Using oCnn
				oCnn.Open()

				strQuery = strQueryDateTimeFields + strQueryRecordFields + strOrderBy

				' The first pass accumulates all matching SessionClose records. lastRecord ends up
				' as the last record that added cycle time.
				GetMachineUtilizationRecordProcessQuery(di, oCnn, strQuery, oShift, intIdleTime, intCycleTime, intCycleCount, oLastRecord)

				' If no close record counted, the newest SessionStart or SessionClose record is
				' fetched, sorted by Id descending. A SessionStart record goes through the Case
				' Else branch, so a session still in progress adds cycle time up to Now.
				If oLastRecord Is Nothing Then
					'--- hmm. Must have a current session still in progress.
					'---	Find last record not including the session in progress
					strQuery = _
					 "SELECT TOP 1 *  FROM " & Common.SQLDelimit(TableName) & _
					 " WHERE " & _
					 Common.SQLDelimit(MEvDataRecord.EFieldId.ConnectionId.ToString) & _
					 " = " & oMachineTool.Id & " AND " & _
					 Common.SQLDelimit(MEvDataRecord.EFieldId.DataItemNumber.ToString) & _
					 " = " & di.Properties.DataItemNumber & " AND (" & _
					 Common.SQLDelimit(MEvDataRecord.EFieldId.ValueRoleId.ToString) & _
					 " = " & MEvConstants.EMEvValueRoleId.SessionStart & " OR" & _
					 Common.SQLDelimit(MEvDataRecord.EFieldId.ValueRoleId.ToString) & _
					 " = " & MEvConstants.EMEvValueRoleId.SessionClose & ")"
					If bHasEndFilter Then
						strQuery += " AND " + oFilter.EndDateTime.GetQueryClauseEndTime(MEvStartEndDateTime.EEndClauseTypeId.BeforeIdleTimeStartTime)
					End If
					strQuery += " ORDER BY " + Common.SQLDelimit(MEvDataRecord.EFieldId.Id.ToString) + " DESC"

					Debug.Print(strQuery)
					GetMachineUtilizationRecordProcessQuery(di, oCnn, strQuery, oShift, intIdleTime, intCycleTime, intCycleCount, oLastRecord)
				Else
					' Otherwise, this fetches the SessionStart record whose EndSerialNumber
					' matches the last counted record's SerialNumber. It runs through the same
					' accumulation, and the totals carry over.
					strQuery = _
					 "SELECT *  FROM " & Common.SQLDelimit(TableName) & _
					 " WHERE " & _
					 Common.SQLDelimit(MEvDataRecord.EFieldId.ConnectionId.ToString) & _
					 " = " & oMachineTool.Id & " AND " & _
					 Common.SQLDelimit(MEvDataRecord.EFieldId.DataItemNumber.ToString) & _
					 " = " & di.Properties.DataItemNumber & " AND " & _
					 Common.SQLDelimit(MEvDataRecord.EFieldId.ValueRoleId.ToString) & _
					 " = " & MEvConstants.EMEvValueRoleId.SessionStart & " AND " & _
					 Common.SQLDelimit(MEvDataRecord.EFieldId.EndSerialNumber.ToString) & _
					 " = " & Common.SQLQuote(oLastRecord.SerialNumber)
					GetMachineUtilizationRecordProcessQuery(di, oCnn, strQuery, oShift, intIdleTime, intCycleTime, intCycleCount, oLastRecord)
				End If
			End Using
		End If
		' When nothing was accumulated, the whole report span counts as idle. The span ends at the
		' filter end or Now, and starts at the filter start or one day earlier. With no filters
		' this gives 86400 idle seconds and a cycle count of 0.
		If intCycleTime = 0 And intIdleTime = 0 Then

			' we may not have any data for shifts spanning possibly beyond the last few days
			' usually because machine is turned off

			Dim dtmReportEnd As DateTime
			If bHasEndFilter Then
				dtmReportEnd = dtmReportsEndDateTime
			Else
				dtmReportEnd = Now
			End If
			Dim dtmReportStart As DateTime
			If bHasStartFilter Then
				dtmReportStart = dtmStartFilterDateTime
			Else
				dtmReportStart = dtmReportEnd.Subtract(TimeSpan.FromDays(1))
			End If

			Dim oSpan As TimeSpan = dtmReportEnd.Subtract(dtmReportStart)
			intIdleTime = CInt(oSpan.TotalSeconds)

		End If

		oMU.CycleCount = intCycleCount
		' The TimeSpan constructor normalizes large second counts, so 5400 becomes 1 hour 30
		' minutes.
		oMU.CycleTime = New TimeSpan(0, 0, intCycleTime)
		oMU.IdleTime = New TimeSpan(0, 0, intIdleTime)

		Return oMU

	End Function

	''' <summary>
	''' Adds to the ByRef totals, which carry across successive calls. For each record, the idle
	''' window runs from the previous record's timestamp, or ReportStart, to the session start. For
	''' a close record, the cycle window runs from ElapsedTime.StartTime to the record's timestamp.
	''' Both windows are clipped to the current shift and the report bounds, and whole seconds are
	''' added. A record that runs past the shift end is processed again in the following shifts.
	''' </summary>
	Private Sub GetMachineUtilizationRecordProcessQuery(ByVal di As MEvDataItem, ByVal oCnn As OleDbConnection, _
	 ByVal strQuery As String, ByVal oShift As Shift, ByRef intIdleTime As Integer, ByRef intCycleTime As Integer, ByRef intCycleCount As Integer, ByRef lastRecord As MEvDataRecord)

		If di Is Nothing Then Return
		If oCnn Is Nothing Then Return
		If oShift Is Nothing Then Return
		If strQuery.Trim.Length = 0 Then Return

		Debug.Print(strQuery)
		Dim cmd As OleDbCommand = oCnn.CreateCommand
		cmd.CommandText = strQuery
		Dim bShiftInLoopValid As Boolean
		' An empty shift window returns before the query runs, leaving the totals unchanged.
		bShiftInLoopValid = (oShift.ShiftStart < oShift.ReportEnd)
		If Not bShiftInLoopValid Then Return

		Using dr As OleDbDataReader = cmd.ExecuteReader
			Dim iRecordCount As Integer = 0
			While (dr.Read())
				iRecordCount += 1
				Dim rec As MEvDataRecord = MEvDataRecord.ReadFromDataRecord(dr, di, iRecordCount)
				Dim bGoodRecord As Boolean = False

				' A record stamped at or before the current shift start adds nothing, and it does
				' not become lastRecord.
				While oShift.ShiftStart < rec.DateTimeStamp

					'---	to calculate Idle Time
					'---		reset shift start time to  start of data point from prior record
					'---	to calculate Cycle Time
					'---		reset shift end time to end of session for this record
					'---		(the Elapsed Time stamp in the recorded result)

					'---	prime work variables

					Dim dtmLastRecordTime As DateTime
					If lastRecord Is Nothing Then
						dtmLastRecordTime = oShift.ReportStart
					Else
						dtmLastRecordTime = lastRecord.DateTimeStamp
					End If
					Dim dtmIdleTimeStart As DateTime = dtmLastRecordTime

					Dim dtmCycleEndTime As DateTime
					Dim dtmCycleStartTime As DateTime
					Dim dtmIdleTimeEnd As DateTime

					Select Case rec.Value.RoleId
						' For example, take a prior record at 08:00 and a close record with
						' ElapsedTime.StartTime 08:30 and timestamp 09:15, inside a 06:00 to 14:00
						' shift. Idle adds 1800 seconds, cycle adds 2700 seconds, and the count
						' goes up by 1.
						Case MEvConstants.EMEvValueRoleId.SessionClose
							'--- Note. If session started and this is a SessionClose record type
							'---	for that session, then it means we have a completed session
							'---	for this record. ElapsedTime on this record matches recording
							'---	of the State Change to SessionStart timestamp. This state change
							'---	ended the idle period that started with DateTimeStamp on prior record.
							dtmIdleTimeEnd = rec.ElapsedTime.StartTime
							dtmCycleStartTime = rec.ElapsedTime.StartTime
							dtmCycleEndTime = rec.DateTimeStamp

						Case Else
							'--- Note. If session started in this record, this machine event
							'---	is just to record the state change to SessionStart.
							'---	If sessions and some other ValueRole, some unknown condition
							'---	here.
							dtmIdleTimeEnd = rec.DateTimeStamp
							dtmCycleStartTime = rec.DateTimeStamp
							dtmCycleEndTime = Now
					End Select

					'---	Now go through the loop over one or more shifts
					While oShift.ShiftEnd < dtmLastRecordTime
						bShiftInLoopValid = oShift.GetNextShift
						If Not bShiftInLoopValid Then
							Exit While
						End If
					End While
					If bShiftInLoopValid Then
						' A shift that starts at or after this record's timestamp can hold none of
						' the record, so the record is finished.
						If oShift.ShiftStart >= rec.DateTimeStamp Then
							Exit While
						End If
						' The idle start moves to the shift start when it lies before the shift,
						' or when the record has no EndSerialNumber and no idle time has been
						' counted yet.
						Dim bShiftStartOrIdleTimeGood As Boolean = dtmIdleTimeStart >= oShift.ShiftStart AndAlso _
						 Not (rec.EndSerialNumber.Length = 0 And intIdleTime = 0)

						'---	Idle time must be within current shift

						If Not bShiftStartOrIdleTimeGood Then
							dtmIdleTimeStart = oShift.ShiftStart
						End If

						'---	Cycle-time times must be within current shift
						If dtmCycleStartTime < oShift.ShiftStart Then
							dtmCycleStartTime = oShift.ShiftStart
						End If


						'--- now restrict if dates exceed report time span
						'-----------------------------------------
						If dtmIdleTimeStart < oShift.ReportStart Then
							dtmIdleTimeStart = oShift.ReportStart
						End If
						If dtmCycleStartTime < oShift.ReportStart Then
							dtmCycleStartTime = oShift.ReportStart
						End If
						If dtmIdleTimeEnd > oShift.ShiftEnd Then
							dtmIdleTimeEnd = oShift.ShiftEnd
						End If
						If dtmCycleEndTime > oShift.ShiftEnd Then
							dtmCycleEndTime = oShift.ShiftEnd
						End If
						If dtmIdleTimeEnd > oShift.ReportEnd Then
							dtmIdleTimeEnd = oShift.ReportEnd
						End If
						If dtmCycleEndTime > oShift.ReportEnd Then
							dtmCycleEndTime = oShift.ReportEnd
						End If

						'--- calculate durations, accumulate for final result
						'----------------------------------------------------
						Dim oSpan As TimeSpan
						' Only positive spans are added. CInt rounds fractional seconds to a whole
						' number.
						If dtmIdleTimeStart < dtmIdleTimeEnd Then
							oSpan = dtmIdleTimeEnd.Subtract(dtmIdleTimeStart)
							Dim iIdleTime As Integer = CInt(oSpan.TotalSeconds)
							intIdleTime += iIdleTime
						End If
						If dtmCycleStartTime < dtmCycleEndTime Then
							oSpan = dtmCycleEndTime.Subtract(dtmCycleStartTime)
							Dim iCycleTime As Integer = CInt(oSpan.TotalSeconds)
							intCycleTime += iCycleTime
							' A record that runs across several shifts still counts as one cycle,
							' because the count is taken once per record, after the shift loop.
							bGoodRecord = True
							lastRecord = rec
						End If

						' Suppose shifts run 06:00 to 14:00 and 14:00 to 22:00, and a close record
						' spans 13:00 to 15:00. The first shift gets 3600 cycle seconds. The loop
						' then moves to the next shift, where the start is clamped to 14:00,
						' adding another 3600. The total is 7200 seconds with a count of 1.
						If oShift.ShiftEnd < rec.DateTimeStamp Then
							bShiftInLoopValid = oShift.GetNextShift
							If Not bShiftInLoopValid Then
								Exit While
							End If
						Else
							Exit While
						End If
					Else
						Exit While
					End If
				End While
				'--- end of Loop over shifts 
				'----------------------------------

				If bGoodRecord Then
					intCycleCount += 1
				End If
				If Not bShiftInLoopValid Then Exit While
			End While

		End Using

	End Sub

#End Region

#Region "Private Classes and Enumerations"

	''' <summary>
	''' Gives the display label for a summary chart type. An unrecognized value is shown by its
	''' number, so a value of 5 becomes "Undefined Type 5".
	''' </summary>
	Private Function BuildSummaryChartTypeName(ByVal enmBuildSummaryChartType As BuildSummaryChartType) _
	 As String

		Dim strName As String = ""
		Select Case enmBuildSummaryChartType

			Case BuildSummaryChartType.Primary
				strName = "Primary Only"

			Case BuildSummaryChartType.Primary_plus_Secondary
				strName = "Primary Plus Secondary"

			Case Else
				strName = "Undefined Type " + enmBuildSummaryChartType.ToString("d")

		End Select


		Return strName

	End Function

#End Region

End Class
