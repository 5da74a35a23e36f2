''' <summary>
''' Holds the inputs of one chart request. After Evaluate runs, it also says whether the chart can
''' be updated from a point (Incremental) or must be rebuilt (Complete). Every setter is private, so
''' the inputs stay fixed for the life of the object.
''' </summary>
Public Class OEEDataPerformanceDataInterval

#Region "New instance methods"
  ''' <summary>
  ''' Prevents building an instance without inputs, so Create is the only way to get one.
  ''' </summary>
  Private Sub New()
  End Sub

  Private Sub New(ByVal drs As MEvDataRecords, ByVal ufEvaluate As UserFeedback, ByVal ufOEEData As UserFeedback, ByVal ufPerformance As UserFeedback, ByVal cps As ChartParameters, ByVal dtmUpdateTime As Date, ByVal oShift As MEvShift)
    DataRecords = drs
    FeedbackEvaluate = ufEvaluate
    FeedbackOEEData = ufOEEData
    FeedbackPerformance = ufPerformance
    Parameters = cps
    UpdateTime = dtmUpdateTime
    Shift = oShift
  End Sub

  ''' <summary>
  ''' drs, ufOEEData, ufPerformance and cps must not be Nothing. Each missing one throws
  ''' ArgumentNullException with the parameter name, before any object is built.
  ''' </summary>
  Public Shared Function Create(ByVal drs As MEvDataRecords, ByVal ufEvaluate As UserFeedback, ByVal ufOEEData As UserFeedback, ByVal ufPerformance As UserFeedback, ByVal cps As ChartParameters, ByVal dtmUpdateTime As Date, ByVal oShift As MEvShift) As OEEDataPerformanceDataInterval
    If drs Is Nothing Then Throw New ArgumentNullException("drs")
    If ufOEEData Is Nothing Then Throw New ArgumentNullException("ufOEEData")
    If ufPerformance Is Nothing Then Throw New ArgumentNullException("ufPerformance")
    If cps Is Nothing Then Throw New ArgumentNullException("cps")
    Return New OEEDataPerformanceDataInterval(drs, ufEvaluate, ufOEEData, ufPerformance, cps, dtmUpdateTime, oShift)
  End Function
#End Region

#Region "New instance properties"

  Public Property DataRecords As MEvDataRecords
    Get
      Return _dataRecords
    End Get
    Private Set(value As MEvDataRecords)
      _dataRecords = value
    End Set
  End Property
  Private _dataRecords As MEvDataRecords = Nothing


  Public Property FeedbackEvaluate As UserFeedback
    Get
      Return _feedbackEvaluate
    End Get
    Private Set(value As UserFeedback)
      _feedbackEvaluate = value
    End Set
  End Property
  Private _feedbackEvaluate As UserFeedback = Nothing

  Public Property FeedbackOEEData As UserFeedback
    Get
      Return _feedbackOEEData
    End Get
    Private Set(value As UserFeedback)
      _feedbackOEEData = value
    End Set
  End Property
  Private _feedbackOEEData As UserFeedback = Nothing

  Public Property FeedbackPerformance As UserFeedback
    Get
      Return _feedbackPerformance
    End Get
    Private Set(value As UserFeedback)
      _feedbackPerformance = value
    End Set
  End Property
  Private _feedbackPerformance As UserFeedback = Nothing

  Public Property Parameters As ChartParameters
    Get
      Return _parameters
    End Get
    Private Set(value As ChartParameters)
      _parameters = value
    End Set
  End Property
  Private _parameters As ChartParameters = Nothing

  Public Property UpdateTime As Date
    Get
      Return _updateTime
    End Get
    Private Set(value As Date)
      _updateTime = value
    End Set
  End Property
  Private _updateTime As Date = Nothing

  Public Property Shift As MEvShift
    Get
      Return _shift
    End Get
    Private Set(value As MEvShift)
      _shift = value
    End Set
  End Property
  Private _shift As MEvShift = Nothing


#End Region

#Region "Interval properties are created/updated by evaluating the request"
  ''' <summary>
  ''' Contains the information that indicates that the request represents an incremental
  ''' update to an existing chart, or represents a completely new request.
  ''' </summary>
  Public Enum EIntervalTypeId
    Complete
    Incremental
  End Enum

  Public Property IntervalTypeId As EIntervalTypeId
    Get
      Return _intervalTypeId
    End Get
    Private Set(value As EIntervalTypeId)
      _intervalTypeId = value
    End Set
  End Property
  ''' <summary>
  ''' Until Evaluate sets it, an instance asks for a full rebuild.
  ''' </summary>
  Private _intervalTypeId As EIntervalTypeId = EIntervalTypeId.Complete

  Public Property IntervalStart As MEvStartEndDateTime
    Get
      Return _intervalStartDateTime
    End Get
    Private Set(value As MEvStartEndDateTime)
      _intervalStartDateTime = value
    End Set
  End Property
  ''' <summary>
  ''' Keeps the none value unless Evaluate finds an affected record. A Complete result never assigns
  ''' it.
  ''' </summary>
  Private _intervalStartDateTime As MEvStartEndDateTime = MEvStartEndDateTime.CreateNone()


  Public Property FirstAffectedRecord() As OEEDataRecord
    Get
      Return _FirstAffectedRecord
    End Get
    Private Set(value As OEEDataRecord)
      _FirstAffectedRecord = value
    End Set
  End Property
  Private _FirstAffectedRecord As OEEDataRecord = Nothing


#End Region

#Region "Interval incremental update methods"

  ''' <summary>
  ''' Finds the first OEE data record affected by the data of the selected
  ''' machine tools and sets the interval type and interval start accordingly.
  ''' </summary>
  ''' <remarks>
  ''' This function was pulled from the method CtlFlexibleStylePageContentChartOEEData.Evaluate,
  ''' with all of the evaluation of the chart interval removed.
  ''' </remarks>
  Public Function Evaluate() As Boolean
    '' Retrieve the set of OEE data records from the database and calculate the
    '' value of interest for each record.
    FirstAffectedRecord = GetFirstAffectedOEEDataRecord_BuildMachinePreprocessOEEData(FeedbackEvaluate)
    ' Nothing covers several cases: no machine tools, an undefined event data item, no stored
    ' records, or no raw data. All of them lead to a full rebuild, and Evaluate still returns
    ' True. Problems reach the user only through the feedback object.
    If FirstAffectedRecord Is Nothing Then
      IntervalTypeId = EIntervalTypeId.Complete
    Else
      IntervalTypeId = EIntervalTypeId.Incremental
      ' The incremental update starts at the Start of the affected record, so stored data before
      ' that point is kept.
      IntervalStart = MEvStartEndDateTime.CreateDateTime(MEvStartEndDateTime.ETypeId.Start, FirstAffectedRecord.Start)
    End If
    '' Successful evaluation of the data.
    Return True
  End Function

  ''' <summary>
  ''' Resolves the machine tool list, then hands it on. When no machine tool can be found, it tells
  ''' the user and returns Nothing.
  ''' </summary>
  Private Function GetFirstAffectedOEEDataRecord_BuildMachinePreprocessOEEData(ByVal uf As UserFeedback) As OEEDataRecord
    Dim OEEMessages As New System.Text.StringBuilder
    Dim Machines As List(Of MachineTool)

    ' Obtain the list of machine tools of interest.
    Machines = MyData.MachineTools.GetSelection(Parameters.Filter.MachineSelection.ToList)
    ' An empty or missing selection means every defined machine tool is used.
    If (Machines Is Nothing) OrElse (Machines.Count = 0) Then
      Machines = MyData.MachineTools.GetAll()
    End If
    ' This is still empty only when no machine tool is defined at all.
    If (Machines Is Nothing) OrElse (Machines.Count = 0) Then
      OEEMessages.AppendLine("You did not specify any machine tool connection. Displaying this chart requires specifying at least one machine tool connection.")
      uf.Message(OEEMessages.ToString(), "Cannot Display Chart")
      uf.UpdateStatus("Missing machine tool connection specification")
      Return Nothing
    End If

    ' b0. Process sessions "Begin Preprocessing", which indicate an even more limited
    ' subset of data is contained in a 7-day file.
    Return GetFirstAffectedOEEDataRecord_BuildMachineDaySummaryDataPointsSet(uf, Machines, MEvDataPoints.StyleId.Preprocess, ChtMachineDayDataPoints.EReportTypeId.Print)
  End Function

  ''' <summary>
  ''' Builds a list of all of the machine tools specified either by the producer
  ''' of the chart, or by all of the defined machine tools if the producer did
  ''' not specify any machines.
  ''' </summary>
  ''' <param name="uf">Feedback mechanism to provide status and error information.</param>
  ''' <param name="machineSelection">Defines all of the machine tools that are of interest to this chart.</param>
  ''' <param name="enmStyleId">The style of data (OEE or Preprocess for preprocessing)
  ''' to retrieve.</param>
  ''' <param name="reportTypeId">When building the machine/day structure, this parameter indicates
  ''' if all datapoints are needed (screen display) or if only certain datapoints are needed
  ''' (print chart)</param>
  ''' <remarks>
  ''' This function was pulled from the method CtlFlexibleStylePageContentChartOEEData.Evaluate,
  ''' with all of the evaluation of the chart interval removed.
  ''' </remarks>
  Private Function GetFirstAffectedOEEDataRecord_BuildMachineDaySummaryDataPointsSet(ByVal uf As UserFeedback, ByVal machineSelection As List(Of MachineTool), ByVal enmStyleId As MEvDataPoints.StyleId, ByVal reportTypeId As ChtMachineDayDataPoints.EReportTypeId) As OEEDataRecord
    Dim OEEMessages As New System.Text.StringBuilder
    Dim FoundFirstOEEDataRecord As OEEDataRecord = Nothing
    Dim oEDI As MEvDataItem

    ' b1. For each machine tool, process the corresponding data session files.
    Parameters.UpdateSignal(InvokerSignalFile.EAutoProcessSignalStatusId.ExecutingDBQuery, "Get first affected data record", InvokerSignalFile.EUpdateMode.Always2, InvokerSignalFile.EPrefixTypeId.Use)
    Dim diList As List(Of MEvDataItem)
    oEDI = Parameters.Filter.GetEventDataItemObject()
    diList = Parameters.GetEventDataItemList()
    ' This is checked before any machine is processed, so a missing event data item stops the
    ' search with one message rather than one per machine.
    If oEDI Is Nothing Then
      ' Missing Machine Event data item.
      OEEMessages.AppendLine("The Machine Event Data Item that you specified when you requested this chart is not defined in the ShopFloorManagerFactory database.")
      OEEMessages.AppendLine()
      OEEMessages.AppendFormat("Data Item id = {0}", Parameters.Filter.EventDataItemObjectKey.ToString())
      uf.Message(OEEMessages.ToString, "Cannot Display Chart")
      uf.UpdateStatus("Missing Machine Event Data Item")
      Return Nothing
    End If
    ' The status switches to data processing only after both the machine list and the data item
    ' are confirmed.
    uf.StatusId = UserFeedback.EStatus.ProcessData
    Dim intMachineCount As Integer = machineSelection.Count
    Dim intMachineIndex As Integer = 0
    For Each M As MachineTool In machineSelection
      ' The counter is 1-based, so progress reads "machine 1 of 3".
      intMachineIndex += 1
      Parameters.UpdateSignal(InvokerSignalFile.EAutoProcessSignalStatusId.ExecutingDBQuery, String.Format("Get first affected data record: evaluate machine {0} of {1}, {2}", intMachineIndex, intMachineCount, M.Name), InvokerSignalFile.EUpdateMode.AfterElapsedTime, InvokerSignalFile.EPrefixTypeId.Use)
      uf.UpdateMachineCount(M, intMachineIndex, intMachineCount)
      Dim MachineFirstOEEDataRecord As OEEDataRecord = GetFirstAffectedOEEDataRecord_Build7DayDataPointsSet(uf, diList, oEDI, M, enmStyleId)
      ' A machine tool without an affected record needs the full rebuild; otherwise keep the
      ' earliest affected record found across all machine tools.
      If MachineFirstOEEDataRecord Is Nothing Then
        FoundFirstOEEDataRecord = Nothing
        Exit For
      End If
      If FoundFirstOEEDataRecord Is Nothing OrElse MachineFirstOEEDataRecord.Start < FoundFirstOEEDataRecord.Start Then
        FoundFirstOEEDataRecord = MachineFirstOEEDataRecord
      End If
    Next M
    uf.UpdateFlush()
    '' Successful read and processing of data records.
    Return FoundFirstOEEDataRecord
  End Function

  Private Function GetFirstAffectedOEEDataRecord_Build7DayDataPointsSet(uf As UserFeedback, diList As List(Of MEvDataItem), oEDI As MEvDataItem, machFilter As MachineTool, enmStyleId As MEvDataPoints.StyleId) As OEEDataRecord
    Return GetFirstAffectedOEEDataRecord_Build7DaySessionDataPointsSet(uf, diList, machFilter, enmStyleId)
  End Function

  ''' <summary>
  ''' Retrieve all of the session data and session data item defaults for the specified machine tool.
  ''' </summary>
  Private Function GetFirstAffectedOEEDataRecord_Build7DaySessionDataPointsSet(uf As UserFeedback, diList As List(Of MEvDataItem), mt As MachineTool, styleId As MEvDataPoints.StyleId) As OEEDataRecord
    '' Get all of the primary data for this machine, Execute, Production, Preprocess.
    Dim oSDPs As MEvSessionDataPoints = Build7DaySessionDataPointsSetPrimaryAndSecondary(uf, diList, mt, styleId)
    Return GetFirstAffectedOEEDataRecord(oSDPs, uf, mt)
  End Function

  Private Function Build7DaySessionDataPointsSetPrimaryAndSecondary(uf As UserFeedback, diList As List(Of MEvDataItem), mt As MachineTool, styleId As MEvDataPoints.StyleId) As MEvSessionDataPoints
    '' Add information from the Execute, and Production data items to the data structure, and the sub-date
    '' breakdown represented by executed, and production.
    Return Build7DaySessionGetDataPointsPrimaryAndSecondary(uf, diList, mt, styleId)
  End Function

  ''' <summary>
  ''' The order of checks matters. A machine with no stored OEE records returns Nothing even when
  ''' raw data exist, since nothing stored can be updated. The two are compared only when both
  ''' exist.
  ''' </summary>
  Private Function GetFirstAffectedOEEDataRecord(oSDPs As MEvSessionDataPoints, uf As UserFeedback, mt As MachineTool) As OEEDataRecord
    '' Check to see if there are any selected data records before preprocessing, skip with message
    '' if there is no data in time span.
    If Not DataRecords.HasOEEDataRecords(uf, mt) Then
      Return Nothing
    End If
    '' Check to see if any raw data points were found before preprocessing, 
    '' skip if there is no data in time span.
    If oSDPs Is Nothing Then
      Return Nothing
    End If


    Return DataRecords.GetFirstAffectedOEEDataRecord(Me, oSDPs, uf, mt)
  End Function

  ''' <summary>
  ''' Production data items must be merged first. The production range below is computed once, from
  ''' whatever has been merged when the first non-production item is reached.
  ''' </summary>
  Private Function Build7DaySessionGetDataPointsPrimaryAndSecondary(ByVal uf As UserFeedback, ByVal diList As List(Of MEvDataItem), ByVal mt As MachineTool, styleId As MEvDataPoints.StyleId) As MEvSessionDataPoints
    '' Order the data items so that the production data items are processed first.
    Dim diListOrderedToSortProductionDataFirst As New List(Of MEvDataItem)
    ' Two passes over the list keep the original order within each group.
    For Each evalDataItem In diList
      If evalDataItem.Properties.UtilizationRoleId = MEvConstants.EMEvUtilizationRoleId.Production Then
        diListOrderedToSortProductionDataFirst.Add(evalDataItem)
      End If
    Next
    For Each evalDataItem In diList
      If evalDataItem.Properties.UtilizationRoleId <> MEvConstants.EMEvUtilizationRoleId.Production Then
        diListOrderedToSortProductionDataFirst.Add(evalDataItem)
      End If
    Next

    '' The aggregation of weekly data point values.
    Dim oSDPs As MEvSessionDataPoints = Nothing
    Dim oSDPDailys As MEvSessionDataPoints
    Dim intMachineDiCount As Integer = diListOrderedToSortProductionDataFirst.Count
    Dim intMachineDiItem As Integer = 0
    ' Stays Nothing while production items are read, so those items are fetched without a range.
    Dim prodRange As MEvDataRecords.ProductionDateTimeRange = Nothing
    Parameters.UpdateSignal(InvokerSignalFile.EAutoProcessSignalStatusId.ExecutingDBQuery, String.Format("retrieving data for machine {0}", mt.Name), InvokerSignalFile.EUpdateMode.Always2, InvokerSignalFile.EPrefixTypeId.Use)
    For Each oEDI In diListOrderedToSortProductionDataFirst
      intMachineDiItem += 1
      Parameters.UpdateSignal(InvokerSignalFile.EAutoProcessSignalStatusId.ExecutingDBQuery, String.Format("retrieving data for machine {0}, data item {1} of {2} ({3})", mt.Name, intMachineDiItem, intMachineDiCount, oEDI.BaseDataItemName), InvokerSignalFile.EUpdateMode.AfterElapsedTime, InvokerSignalFile.EPrefixTypeId.Use)

      uf.UpdateDataItemCount(oEDI, intMachineDiItem, intMachineDiCount)
      ' When the feedback reports finished, the work stops and returns what has been merged so
      ' far, which may be Nothing.
      If uf.IsFinished Then
        Return oSDPs
      End If

      '' To speed up processing, re-use the Cycle Time range for all subsequent data
      '' items associated with this machine.  The Cycle Time range was selected before
      '' the associated data items.
      If prodRange Is Nothing AndAlso oEDI.Properties.UtilizationRoleId <> MEvConstants.EMEvUtilizationRoleId.Production Then
        ' Computed once per machine and reused for every later item. If the first item is
        ' non-production, the range is computed from Nothing. If every item is production, it is
        ' never computed.
        prodRange = DataRecords.GetProductionDateTimeRange(oSDPs, Nothing)
      End If

      oSDPDailys = DataRecords.Build7DaySessionGetDataPointsPrimaryOnlyEvaluateInterval(Me, uf, oEDI, mt, styleId, prodRange)
      ' The result just fetched is dropped here; only the earlier merge is returned.
      If uf.IsFinished Then
        Return oSDPs
      End If

      '' Aggregate the found data item values over the one week interval.
      If oSDPs Is Nothing Then
        ' The first result becomes the aggregate unchanged. Later results are merged in using the
        ' update time and shift.
        oSDPs = oSDPDailys
      Else
        oSDPs = oSDPs.Merge(uf, oSDPDailys, UpdateTime, Shift)
        If uf.IsFinished Then
          Return oSDPs
        End If
      End If
    Next oEDI
    uf.UpdateFlush()
    ' Nothing when diList is empty.
    Return oSDPs
  End Function

#End Region

End Class ' OEEDataPerformanceDataInterval
