' Models one bar on a per-day machine chart: a range with displayed and actual start times,
' durations, a category, and the base data points that fall inside it. Instances come from Create,
' which returns Nothing unless a category was supplied, or from Empty, which fills in zero times
' and Cht7DayDataCategory.Empty. Assigning BaseDataPoints also registers the instance in each base
' point's MyByDaysDataPoints, so points and ranges reference each other. The remaining members
' read that state to build display text (ToDpDescription, ToDpValues), split the actual duration
' into summary time segments, and pick one summary elapsed-time type by ranking the utilization
' roles of the base records.
Imports System.Text
Imports System.Collections.ObjectModel

Public Class ChtByDaysDataPoint
    ' 1 per changed status. In general, only events with states different than previous state of same machine are loaded.
    ' NC data settings can also force reporting even on no state change.
    ' Externally-called class. Does a lot of work internally but publishes few methods or externally accessible properties
    ' to public callers -- callers are mostly limited to reading properties.
    ' Has two factory methods; the one called only passes empty values, producing an invalid object. It can be used as a placehold
    ' or to pass a marker value, including both to set an empty entry in the day's list of events or as a value passed to containers
    ' which can use a value even when the actual DataContent is missing.
    ' The other factory method requires values and will only return an object if the resulting BDP is valid.
    Public Enum EDataClass
        ''' <summary>
        ''' Selects the formatting path in ToDpDescription and ToDpValues: MachineEvent treats base
        ''' points as session/event records, while FileTransfer treats them as
        ''' NcFileTransferDataPoint items.
        ''' </summary>
        MachineEvent = 0
        FileTransfer = 1
    End Enum

#Region "Constants, Instance Variables, Creation (Factory), Dispose"
    ''' <summary>
    ''' A Nothing category is what makes an instance invalid; IsValid checks only this field.
    ''' </summary>
    Private m_Category As Cht7DayDataCategory = Nothing
    Private m_tsDuration As TimeSpan ' Actual or estimated duration displayed graphically 
    ''' <summary>
    ''' Starts as an empty collection, so the first assignment through the BaseDataPoints setter
    ''' (from the constructor) detaches from nothing before attaching to the supplied points.
    ''' </summary>
    Private m_BaseDataPoints As New ChtDataPoints ' Base datapoints associated with this range
    Private m_enmDataClass As EDataClass = EDataClass.MachineEvent
    ''' <summary>
    ''' Set from outside after construction; replacing an existing value is allowed and only logged.
    ''' </summary>
    Private m_ChartingDataPoint As DataVisualization.Charting.DataPoint = Nothing ' Associated charting point
    Private m_dtmStartTime As DateTime ' Starting time, possibly adjusted to fake value for display purposes
    Private m_dtmEndTime As DateTime ' End time
    Private m_dtmUpdateTime As DateTime ' Time at which this element is being added or updated
    ''' <summary>
    ''' Built lazily on the first read of ProductionData and then cached. The cache stays consistent
    ''' because BaseDataPoints and UtilizationRoleId have private setters that are used only by the
    ''' constructor.
    ''' </summary>
    Private _productionData As OEEProductionData = Nothing
    Private _utilizationRoleId As MEvConstants.EMEvUtilizationRoleId
    ''' <summary>
    ''' Defaults to MinValue until the constructor assigns it; Equals compares instances by this
    ''' value alone.
    ''' </summary>
    Private _actualStartTime As DateTime = DateTime.MinValue
    Private _actualDuration As TimeSpan = TimeSpan.Zero
    Private _includeInOverrunCount As Boolean = False
    ''' <summary>
    ''' Defaults to OutOfShift, which is also the value Empty passes.
    ''' </summary>
    Private _inShiftStatus As MEvSessionDataPoints.GetInShiftStatusResult = MEvSessionDataPoints.GetInShiftStatusResult.OutOfShift

    Private Sub New() ' Private version to support empty creation when only class is given
    End Sub
    ''' <summary>
    ''' Every value goes through the property setters, not straight into the fields, so assigning
    ''' BaseDataPoints performs the back-link registration with the base points. ActualStartTime is
    ''' already set by the time that setter runs its Contains checks, which matters wherever those
    ''' checks rely on Equals.
    ''' </summary>
    Private Sub New(ByVal enmDataClass As EDataClass, ByVal dtmUpdateTime As DateTime, ByVal dtmStartTime As DateTime, ByVal dtmEndTime As DateTime, ByVal tsDuration As TimeSpan, _
                                 ByVal oCategory As Cht7DayDataCategory, ByVal enmUtilizationRoleId As MEvConstants.EMEvUtilizationRoleId, _
                                 ByVal dtmActualStartTime As DateTime, ByVal tsActualDuration As TimeSpan, ByVal bdps As ChtDataPoints, _
                                 ByVal bIncludeInOverrunCount As Boolean, ByVal inShiftStatus As MEvSessionDataPoints.GetInShiftStatusResult)
        DataClass = enmDataClass
        UpdateTime = dtmUpdateTime
        DisplayedStartTime = dtmStartTime
        EndTime = dtmEndTime
        DisplayedDuration = tsDuration
        Category = oCategory
        UtilizationRoleId = enmUtilizationRoleId
        ActualStartTime = dtmActualStartTime
        ActualDuration = tsActualDuration
        BaseDataPoints = bdps
        IncludeInOverrunCount = bIncludeInOverrunCount
        Me.inShiftStatus = inShiftStatus
    End Sub
    ''' <summary>
    ''' Returns Nothing when oCategory is Nothing, because IsValid tests only the category. Times,
    ''' durations and the point collection are not checked, so callers must test for Nothing rather
    ''' than inspect those values.
    ''' </summary>
    Public Shared Function Create(ByVal enmDataClass As EDataClass, ByVal dtmUpdateTime As DateTime, ByVal dtmStartTime As DateTime, ByVal dtmEndTime As DateTime, ByVal tsDuration As TimeSpan, _
                                 ByVal oCategory As Cht7DayDataCategory, ByVal enmUtilizationRoleId As MEvConstants.EMEvUtilizationRoleId, _
                                 ByVal actualStartTime As DateTime, ByVal actualDuration As TimeSpan, ByVal bdps As ChtDataPoints, _
                                 ByVal includeInOverrunCount As Boolean, ByVal inShiftStatus As MEvSessionDataPoints.GetInShiftStatusResult) As ChtByDaysDataPoint
        Dim item As New ChtByDaysDataPoint(enmDataClass, dtmUpdateTime, dtmStartTime, dtmEndTime, tsDuration, oCategory, enmUtilizationRoleId, _
                                                   actualStartTime, actualDuration, bdps, includeInOverrunCount, inShiftStatus)
        If item IsNot Nothing AndAlso item.IsValid Then Return item 'Create and return the new item (valid version)
        Return Nothing ' otherwise just return nothing
    End Function
    ''' <summary>
    ''' On first read, creates OEEProductionData from the current base points and utilization role,
    ''' then returns the cached instance on every later read.
    ''' </summary>
    Public ReadOnly Property ProductionData() As OEEProductionData
        Get
            If _productionData Is Nothing Then
                _productionData = OEEProductionData.Create(Me.BaseDataPoints, Me.UtilizationRoleId)
            End If
            Return _productionData
        End Get
    End Property

    Public Property UtilizationRoleId() As MEvConstants.EMEvUtilizationRoleId
        Get
            Return _utilizationRoleId
        End Get
        Private Set(ByVal value As MEvConstants.EMEvUtilizationRoleId)
            _utilizationRoleId = value
        End Set
    End Property

    Public Property ActualStartTime() As DateTime
        Get
            Return _actualStartTime
        End Get
        Private Set(ByVal value As DateTime)
            _actualStartTime = value
        End Set
    End Property

    Public Property ActualDuration() As TimeSpan
        Get
            Return _actualDuration
        End Get
        Private Set(ByVal value As TimeSpan)
            _actualDuration = value
        End Set
    End Property

    ''' <summary>
    ''' Any caller may set this. When a point is already present, the setter prints a debug message
    ''' and then overwrites it anyway.
    ''' </summary>
    Public Property ChartingDataPoint() As DataVisualization.Charting.DataPoint ' Associated charting point
        Get
            Return m_ChartingDataPoint
        End Get
        Set(ByVal value As DataVisualization.Charting.DataPoint)
            If m_ChartingDataPoint IsNot Nothing Then
                Debug.Print("Replacing charting datapoint")
            End If
            m_ChartingDataPoint = value
        End Set
    End Property
    Public Property Category() As Cht7DayDataCategory
        Get
            Return m_Category
        End Get
        Private Set(ByVal value As Cht7DayDataCategory)
            m_Category = value
        End Set
    End Property
    Public Property DisplayedStartTime() As DateTime
        Get
            Return m_dtmStartTime
        End Get
        Private Set(ByVal value As DateTime)
            m_dtmStartTime = value
        End Set
    End Property
    Public Property EndTime() As DateTime
        Get
            Return m_dtmEndTime
        End Get
        Private Set(ByVal value As DateTime)
            m_dtmEndTime = value
        End Set
    End Property
    Public Property DisplayedDuration() As TimeSpan
        Get
            Return m_tsDuration
        End Get
        Private Set(ByVal value As TimeSpan)
            m_tsDuration = value
        End Set
    End Property

    ''' <summary>
    ''' Only the category decides validity; a range with zero duration or no base points still
    ''' counts as valid.
    ''' </summary>
    Public ReadOnly Property IsValid() As Boolean
        Get
            Return Me.Category IsNot Nothing
        End Get
    End Property
    ''' <summary>
    ''' Builds a placeholder with zero times and durations, the IdleGeneric role and no overrun
    ''' counting. Passing Nothing for the points makes the setter substitute an empty collection, so
    ''' HasAssociatedData is False and the text builders produce no record lines. The object skips
    ''' the validity check used by Create.
    ''' </summary>
    Public Shared Function Empty(ByVal enmDataClass As EDataClass) As ChtByDaysDataPoint
        Return New ChtByDaysDataPoint(enmDataClass, TimeSerial(0, 0, 0), TimeSerial(0, 0, 0), TimeSerial(0, 0, 0), TimeSpan.Zero, Cht7DayDataCategory.Empty, _
                                               MEvConstants.EMEvUtilizationRoleId.IdleGeneric, TimeSerial(0, 0, 0), TimeSpan.Zero, _
                                                Nothing, False, MEvSessionDataPoints.GetInShiftStatusResult.OutOfShift)
    End Function
    ' Datapoint information
    Public Property BaseDataPoints() As ChtDataPoints
        Get
            Return m_BaseDataPoints
        End Get
        Private Set(ByVal value As ChtDataPoints)
            ' The setter first removes this instance from every previously attached point and then
            ' adds it to every new point. The Contains checks keep each point's MyByDaysDataPoints
            ' from receiving the same range twice.
            If m_BaseDataPoints IsNot Nothing Then
                ' Remove association with this ByDays datapoint in each current datapoint
                For Each dp As ChtDataPoint In m_BaseDataPoints.Points
                    If dp.MyByDaysDataPoints.Contains(Me) Then
                        dp.MyByDaysDataPoints.Remove(Me)
                    End If
                Next
            End If
            m_BaseDataPoints = value
            ' Nothing is replaced with an empty collection. As a result, the members that loop
            ' over BaseDataPoints.Points never see a null collection.
            If value Is Nothing Then
                m_BaseDataPoints = New ChtDataPoints
            Else
                m_BaseDataPoints = value
            End If
            If m_BaseDataPoints IsNot Nothing Then
                ' Add association with this ByDays datapoint in each new datapoint
                For Each dp As ChtDataPoint In m_BaseDataPoints.Points
                    If Not dp.MyByDaysDataPoints.Contains(Me) Then
                        dp.MyByDaysDataPoints.Add(Me)
                    End If
                Next
            End If
        End Set
    End Property

    Public Property IncludeInOverrunCount() As Boolean
        Get
            Return _includeInOverrunCount
        End Get
        Private Set(ByVal value As Boolean)
            _includeInOverrunCount = value
        End Set
    End Property

    Public Property inShiftStatus() As MEvSessionDataPoints.GetInShiftStatusResult
        Get
            Return _inShiftStatus
        End Get
        Private Set(ByVal value As MEvSessionDataPoints.GetInShiftStatusResult)
            _inShiftStatus = value
        End Set
    End Property

#End Region ' Constants, Instance Variables, Creation (Factory), Dispose 
#Region "Ancillary Utility Methods" ' Public methods in support of report and analysis methods elsewhere
    ''' <summary>
    ''' Builds a multi-line summary of the range. It starts with a header that depends on DataClass,
    ''' then adds start, optional end, and duration lines, followed by record and transfer counts
    ''' that are written only when non-zero.
    ''' </summary>
    Public Function ToDpDescription() As String
        ' Basic information official to display on a datapoint
        Dim cd As New StringBuilder
        Dim dayCategory As Cht7DayDataCategory = Me.Category
        If Me.DataClass = EDataClass.FileTransfer Then
            cd.AppendLine(String.Format("ShopNCFile Transfer: {0}", dayCategory.Name))
            If BaseDataPoints.Points.Count > 0 Then
                ' Only the first base point supplies file name and version; if it is not an
                ' NcFileTransferDataPoint, those two lines are omitted.
                Dim dp As NcFileTransferDataPoint = TryCast(BaseDataPoints.Points.First, NcFileTransferDataPoint)
                If dp IsNot Nothing Then
                    cd.AppendLine(String.Format("ShopNCFile: {0}", dp.HistoryRecord.DncFileName))
                    cd.AppendLine(String.Format("Version: {0}", dp.HistoryRecord.DncFileVersion))
                End If
            End If
        Else
            ' The session data item is named only for session categories whose series is Active;
            ' other machine-event ranges go straight to the Type line.
            If dayCategory.CategoryType = Cht7DayDataCategory.ECategoryType.Session AndAlso _
                      dayCategory.SessionSeriesCategoryId = MEvDataPoints.ESeriesCategory.Active Then
                Dim item As MEvDataItem = dayCategory.SessionDataItem
                If item IsNot Nothing Then
                    cd.AppendFormat("Data Item: {0}", item.ItemName)
                    cd.AppendFormat("{0}Item Type: {1}", vbCrLf, item.Properties.ValueTypeName)
                    cd.AppendLine()
                End If
            End If
            ' The type label comes from GetOverallSummaryElapsedTimeType, which ranks the
            ' utilization roles of every base record.
            cd.AppendFormat("{0}Type: {1}", vbCrLf, ChtMachineDaySummaryTimes.GetSummaryElapsedTimeTypeName(GetOverallSummaryElapsedTimeType()))
        End If
        ' When the displayed start was moved earlier than the real one, the real values are shown.
        ' For example, displayed 08:00 and actual 09:30 prints "Started: 09:30" together with
        ' ActualDuration instead of DisplayedDuration.
        If Me.DisplayedStartTime < Me.ActualStartTime Then
            cd.AppendFormat("{0}Started: {1}", vbCrLf, Me.ActualStartTime)
        Else
            cd.AppendFormat("{0}Started: {1}", vbCrLf, Me.DisplayedStartTime)
        End If
        ' An end is printed only when the range closed before the latest update. For example,
        ' EndTime 10:00 with UpdateTime 10:05 prints "Ended: 10:00", while equal times print no
        ' end line.
        If Me.EndTime < Me.UpdateTime Then
            cd.AppendFormat("{0}Ended: {1}", vbCrLf, Me.EndTime)
        End If
        If Me.DisplayedStartTime < Me.ActualStartTime Then
            cd.AppendFormat("{0}Duration: {1}", vbCrLf, Me.ActualDuration) ' Use actual duration if the displayed start time was adjusted
        Else
            cd.AppendFormat("{0}Duration: {1}", vbCrLf, Me.DisplayedDuration) ' Use displayed duration if not an overrun
        End If

        If Me.BaseDataPoints.Points.Count > 0 Then
            cd.AppendFormat("{0}Data Records: {1}", vbCrLf, Me.BaseDataPoints.Points.Count)
        End If
        If Me.BaseDataPoints.SuccessfulTransfers.Count > 0 Then
            cd.AppendFormat("{0}Successful Transfers: {1}", vbCrLf, Me.BaseDataPoints.SuccessfulTransfers.Count)
        End If
        If Me.BaseDataPoints.FailedTransfers.Count > 0 Then
            cd.AppendFormat("{0}Failed Transfers: {1}", vbCrLf, Me.BaseDataPoints.FailedTransfers.Count)
        End If
        Return cd.ToString
    End Function
    ''' <summary>
    ''' Lists every base point as a numbered record, starting at 1. Records are separated by a line
    ''' break and each one ends with a "-----" line; machine-event records are expanded through
    ''' AppendDpValues.
    ''' </summary>
    Public Function ToDpValues() As String
        ' Returns a string describing the raw data content in this datapoint
        Dim cd As New StringBuilder
        Dim dayCategory As Cht7DayDataCategory = Me.Category
        Dim i As Integer = 0

        For Each bdp As ChtDataPoint In Me.BaseDataPoints.Points
            If i > 0 Then
                cd.Append(vbCrLf)
            End If
            i += 1
            ' One format context is made per base point and shared by the head point and all of
            ' its consolidated children.
            Dim contextOld As ChtDataRecord.FormatContext = bdp.MakeFormatContext
            If Me.DataClass = EDataClass.FileTransfer Then
                Dim filedp As NcFileTransferDataPoint = TryCast(bdp, NcFileTransferDataPoint)
                Dim h As NcFileHistoryRecord = filedp.HistoryRecord
                cd.AppendFormat("Record # {0}: {1}", i, h.ActionName)
                ' Start, end and duration appear only when a separate transfer start was recorded.
                ' For example, a start of 10:00:00 with a stamp of 10:00:45 prints "Duration:
                ' 00:00:45"; otherwise a single Time line is written.
                If h.HasFileTransferStartTime AndAlso h.FileTransferStartTime <> h.DateTimeStamp Then
                    cd.AppendFormat(vbCrLf & "Started: {0}" & vbCrLf & "Ended: {1}" & vbCrLf & "Duration: {2}", h.FileTransferStartTime, h.DateTimeStamp, h.DateTimeStamp.Subtract(h.FileTransferStartTime).ToString)
                Else
                    cd.AppendFormat(vbCrLf & "Time: {0}", h.DateTimeStamp)
                End If

            Else
                Dim bdpCategory As Cht7DayDataCategory = bdp.Category
                If bdp.IsConsolidated Then
                    ' The count includes the head point, so a head with 4 consolidated points
                    ' prints "count = 5". The head and each child are then formatted with the
                    ' head's category and the same context.
                    cd.AppendFormat("Consolidated Record # {0}, count = {1}" & vbCrLf, i, bdp.ConsolidatedPoints.Count + 1)
                    AppendDpValues(cd, bdp, bdpCategory, contextOld)
                    For Each item As ChtDataPoint In bdp.ConsolidatedPoints
                        AppendDpValues(cd, item, bdpCategory, contextOld)
                    Next
                Else
                    cd.AppendFormat("Record # {0}" & vbCrLf, i)
                    AppendDpValues(cd, bdp, bdpCategory, contextOld)
                End If
            End If
            cd.AppendFormat(vbCrLf & "-----", Nothing)
        Next
        Return cd.ToString
    End Function
    ''' <summary>
    ''' Appends one record's text to sb and returns sb's full text; callers in this class ignore the
    ''' return value. Records that are not MEvDataRecord add nothing. Start and end default to Now,
    ''' and bCompleted decides between "(completed)" and "(current status)" and whether an Ended
    ''' line is written.
    ''' </summary>
    Private Function AppendDpValues(ByVal sb As StringBuilder, ByVal bdp As ChtDataPoint, ByVal categoryBaseDP As Cht7DayDataCategory, ByVal context As ChtDataRecord.FormatContext) As String
        Dim drCheck As ChtDataRecord = bdp.DataRecord
        Dim drEv As MEvDataRecord = TryCast(drCheck, MEvDataRecord)
        If drCheck IsNot Nothing Then
            If drEv IsNot Nothing Then
                Dim bCompleted As Boolean = False
                Dim startTime As DateTime = Now
                Dim endTime As DateTime = Now
                ' Only idle session categories can mark a record completed. For example,
                ' ActualStartTime 09:00 with a record stamp of 09:20 counts as completed and runs
                ' from the idle start to the elapsed-time start, or to the stamp if there is no
                ' elapsed time. Otherwise the span runs from the stamp until Now.
                If categoryBaseDP.CategoryType = Cht7DayDataCategory.ECategoryType.Session Then
                    If categoryBaseDP.SessionSeriesCategoryId = MEvDataPoints.ESeriesCategory.Idle Then
                        bCompleted = (Me.ActualStartTime < drEv.DateTimeStamp)
                        If bCompleted Then
                            startTime = drEv.IdleTime.StartTime
                            If drEv.ElapsedTime.Exists Then
                                endTime = drEv.ElapsedTime.StartTime
                            Else
                                endTime = drEv.DateTimeStamp
                            End If
                        Else
                            startTime = drEv.DateTimeStamp
                            endTime = Now
                        End If
                    Else
                        ' For other session series, a SessionClose record gets its real span from
                        ' the elapsed-time start to its stamp, but bCompleted stays False. Every
                        ' other role runs from the stamp to Now.
                        Select Case drEv.Value.RoleId
                            Case MEvConstants.EMEvValueRoleId.SessionClose
                                startTime = drEv.ElapsedTime.StartTime
                                endTime = drEv.DateTimeStamp
                            Case Else
                                startTime = drEv.DateTimeStamp
                                endTime = Now
                        End Select
                    End If
                Else
                    ' Outside session categories, both SessionClose and CycleCount records carry a
                    ' finished span; all other roles are open-ended up to Now.
                    Select Case drEv.Value.RoleId
                        Case MEvConstants.EMEvValueRoleId.SessionClose, MEvConstants.EMEvValueRoleId.CycleCount
                            startTime = drEv.ElapsedTime.StartTime
                            endTime = drEv.DateTimeStamp
                        Case Else
                            startTime = drEv.DateTimeStamp
                            endTime = Now
                    End Select
                End If

                Dim dp As MEvSessionDataPoint = TryCast(bdp, MEvSessionDataPoint)
                Dim consolidatedFirstCount As String = ""
                Dim consolidatedOtherCounts As String = ""
                ' In a consolidated context with a session point, the identifier, valid item data
                ' and any extra data are written first. The following lines are then indented:
                ' with ProcessedCount 3, the category line starts with "3." and a tab, and the
                ' Started/Ended/Duration lines start with a tab.
                If context.TypeId = ChtDataRecord.FormatContext.ContextTypeId.ConsolidatedPoint Then
                    If dp IsNot Nothing Then
                        sb.Append(dp.DataRecord.FormatForDisplay(ChtDataRecord.EFormat.Identifier, context))
                        If dp.EvDataRecord.ItemDataStatusId = MEvConstants.EMEvDataStatusId.Valid Then
                            sb.Append(dp.EvDataRecord.FormatItemData)
                        End If
                        If dp.EvDataRecord.Value.HasExtraData Then sb.Append(dp.EvDataRecord.FormatExtraData)
                        Debug.Print(sb.ToString)
                        consolidatedFirstCount = context.ProcessedCount & "." & vbTab
                        consolidatedOtherCounts = vbTab
                    End If
                End If
                If bCompleted Then
                    sb.Append(vbCrLf & consolidatedFirstCount & categoryBaseDP.ToString & " (completed)")
                Else
                    sb.Append(vbCrLf & consolidatedFirstCount & categoryBaseDP.ToString & " (current status)")
                End If

                ' The data item name is shown only for Active or Paused series.
                If dp IsNot Nothing Then
                    Select Case dp.Category.SessionSeriesCategoryId
                        Case MEvDataPoints.ESeriesCategory.Active, MEvDataPoints.ESeriesCategory.Paused
                            If dp.DataItem IsNot Nothing Then
                                sb.AppendFormat(vbCrLf & "(" & dp.DataItem.ItemName & ")", Nothing)
                                Debug.Print(sb.ToString)
                            End If
                    End Select
                End If

                sb.AppendFormat(vbCrLf & consolidatedOtherCounts & "Started: {0}", startTime)
                If bCompleted Then
                    sb.AppendFormat(vbCrLf & consolidatedOtherCounts & "Ended: {0}", endTime)
                End If
                ' For open-ended records the duration is Now minus start, so the same record
                ' prints a longer value each time the text is rebuilt.
                sb.AppendFormat(vbCrLf & consolidatedOtherCounts & "Duration: {0}", endTime.Subtract(startTime))
                If dp IsNot Nothing Then
                    ' Part counts are printed only when positive.
                    If dp.EvDataRecord.TotalPartsThisCycle > 0 Then
                        sb.Append(vbCrLf & "Total parts: " & dp.EvDataRecord.TotalPartsThisCycle)
                    End If
                    If dp.EvDataRecord.BadPartsThisCycle > 0 Then
                        sb.Append(vbCrLf & "Bad parts: " & dp.EvDataRecord.BadPartsThisCycle)
                    End If
                    ' HasAssociatedData refers to this range's base points, not to dp. A category
                    ' number of 0 selects the most-recent-data format; any other number selects
                    ' the current-data format.
                    If categoryBaseDP.ShowAssociatedDataRule = Cht7DayDataCategory.EShowAssociatedDataRule.Shows AndAlso _
                     HasAssociatedData Then
                        sb.AppendLine()
                        If categoryBaseDP.Number = 0 Then
                            sb.Append(dp.DataRecord.FormatForDisplay(ChtDataRecord.EFormat.MostRecentData, context))
                        Else
                            sb.Append(dp.DataRecord.FormatForDisplay(ChtDataRecord.EFormat.CurrentData, context))
                        End If
                    End If
                End If
            End If
        End If
        Return sb.ToString
    End Function

    Public ReadOnly Property HasAssociatedData() As Boolean
        Get
            If Me.BaseDataPoints Is Nothing Then
                Return False
            Else
                Return (Me.BaseDataPoints.Points.Count > 0)
            End If
        End Get
    End Property
    ''' <summary>
    ''' Objects of any other type are cast to Nothing and compare unequal.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Nothing Then Return False
        Dim p As ChtByDaysDataPoint = TryCast(obj, ChtByDaysDataPoint)
        Return Equals(p)
    End Function

    ''' <summary>
    ''' Only ActualStartTime is compared, so two ranges with different categories or durations but
    ''' the same actual start are equal. Any collection lookup that uses Equals treats them as the
    ''' same item.
    ''' </summary>
    Public Overloads Function Equals(ByVal obj As ChtByDaysDataPoint) As Boolean
        If obj Is Nothing Then Return False
        Return (obj.ActualStartTime = Me.ActualStartTime)
    End Function

    Public Property UpdateTime() As DateTime
        Get
            Return m_dtmUpdateTime
        End Get
        Private Set(ByVal value As DateTime)
            m_dtmUpdateTime = value
        End Set
    End Property

    Public Property DataClass() As EDataClass
        Get
            Return m_enmDataClass
        End Get
        Private Set(ByVal value As EDataClass)
            m_enmDataClass = value
        End Set
    End Property

    ''' <summary>
    ''' Stays Nothing until SaveDaySummaryText is called; GetDaySummaryText dereferences it without
    ''' a check, so callers must test HasDaySummaryText first.
    ''' </summary>
    Private m_DaySummaryText As ChtMachineDaySummaryText = Nothing

    Public Sub SaveDaySummaryText(ByVal daySummaryText As ChtMachineDaySummaryText)
        Me.m_DaySummaryText = daySummaryText
    End Sub

    Public ReadOnly Property HasDaySummaryText() As Boolean
        Get
            Return Not (Me.m_DaySummaryText Is Nothing)
        End Get
    End Property

    Public ReadOnly Property GetDaySummaryText() As String
        Get
            Return Me.m_DaySummaryText.SB.ToString
        End Get
    End Property

    ''' <summary>
    ''' Splits ActualDuration into typed segments. Session time gets the overall type, and gaps
    ''' between sessions get the type computed from the non-consolidated points. Example: a range of
    ''' 08:00 to 10:00 whose head session runs 08:15 to 08:45 and whose one child runs 09:00 to
    ''' 09:30 gives gap 15m, session 30m, gap 15m, session 30m, gap 30m. Any exception is shown in a
    ''' message box and Nothing is returned.
    ''' </summary>
    Public Function GetSummaryElaspedTimeSegments() As ChtMachineDataSummaryTimeSegments
        Try
            Dim results As New ChtMachineDataSummaryTimeSegments
            Dim subPoint As ChtDataPoint = Nothing

            Dim otherPoints As List(Of ChtDataPoint) = Nothing
            Dim rangeFinalType As ChtMachineDaySummaryTimes.ESummaryElapsedTimeType = Me.GetOverallSummaryElapsedTimeType
            ' Without any consolidated base point there are no sessions to separate, so the whole
            ' actual duration goes to the overall type.
            If Not Me.SplitConsolidated(subPoint, otherPoints) Then
                results.Add(rangeFinalType, Me.ActualDuration)
                Return results
            End If
            Dim subType As ChtMachineDaySummaryTimes.ESummaryElapsedTimeType = Me.GetSummaryElapsedTimeType(otherPoints.AsReadOnly)
            Dim sdp As MEvSessionDataPoint = TryCast(subPoint, MEvSessionDataPoint)
            If sdp Is Nothing Then
                results.Add(rangeFinalType, Me.ActualDuration)
                Return results
            End If
            Dim rangeStart As DateTime = Me.ActualStartTime
            Dim rangeEnd As DateTime = rangeStart.Add(Me.ActualDuration)
            Dim subStart As DateTime = sdp.SessionStart
            ' The head point uses HeadSessionEnd, while its children use SessionEnd.
            Dim subEnd As DateTime = sdp.HeadSessionEnd
            If rangeStart < subStart Then ' Category of primary session record does not extend to complete dataset
                results.Add(subType, subStart.Subtract(rangeStart))
                rangeStart = subStart
            End If
            results.Add(rangeFinalType, subEnd.Subtract(subStart))
            rangeStart = subEnd
            For Each item As ChtDataPoint In subPoint.ConsolidatedPoints
                sdp = TryCast(item, MEvSessionDataPoint)
                If sdp IsNot Nothing Then
                    ' Time between the previous session end and this session's start is counted
                    ' under the gap type before the session itself is added.
                    If rangeStart < sdp.SessionStart Then ' event(s) at the beginning constitute time not otherwise accounted for
                        results.Add(subType, sdp.SessionStart.Subtract(rangeStart))
                        rangeStart = sdp.SessionStart
                    End If
                    results.Add(rangeFinalType, sdp.SessionEnd.Subtract(rangeStart))
                    rangeStart = sdp.SessionEnd
                End If

            Next
            ' Whatever remains between the last session end and the range end is counted as gap
            ' time.
            If rangeStart < rangeEnd Then ' time after the last session not otherwise accounted for
                results.Add(subType, rangeEnd.Subtract(rangeStart))
            End If
            Return results
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns True when any base point is consolidated. If several are consolidated, the last one
    ''' wins and the earlier ones are left out of otherPoints. consolidatedPoint is left unchanged
    ''' when none is found.
    ''' </summary>
    Private Function SplitConsolidated(ByRef consolidatedPoint As ChtDataPoint, ByRef otherPoints As List(Of ChtDataPoint)) As Boolean
        Dim result As Boolean = False
        otherPoints = New List(Of ChtDataPoint)
        For Each dp As ChtDataPoint In BaseDataPoints.Points
            If dp.IsConsolidated Then
                consolidatedPoint = dp
                result = True
            Else
                otherPoints.Add(dp)
            End If
        Next
        Return result
    End Function

    Public Function GetOverallSummaryElapsedTimeType() As ChtMachineDaySummaryTimes.ESummaryElapsedTimeType
        Return GetSummaryElapsedTimeType(BaseDataPoints.Points)
    End Function

    ''' <summary>
    ''' An out-of-shift or not-scheduled category short-circuits the result. Otherwise each record's
    ''' role can only raise the result along IdleOrNoData, Information, Production, UnplannedBreak,
    ''' PlannedBreak, NotScheduledForWork, so point order does not matter. For example, Production,
    ''' then PlannedDowntime, then IdleGeneric gives PlannedBreak. No qualifying records leaves
    ''' IdleOrNoData.
    ''' </summary>
    Private Function GetSummaryElapsedTimeType(ByVal points As ReadOnlyCollection(Of ChtDataPoint)) As ChtMachineDaySummaryTimes.ESummaryElapsedTimeType
        ' Set to initially unassigned type
        Dim result As ChtMachineDaySummaryTimes.ESummaryElapsedTimeType = ChtMachineDaySummaryTimes.ESummaryElapsedTimeType.IdleOrNoData

        ' Category must be non-null here, which Create guarantees. The check also makes the gap
        ' type in GetSummaryElaspedTimeSegments equal the overall type for out-of-shift and
        ' not-scheduled ranges.
        Select Case Me.Category.SessionSeriesCategoryId
            Case MEvDataPoints.ESeriesCategory.OutOfShift, MEvDataPoints.ESeriesCategory.OutOfNonFutureShift
                Return ChtMachineDaySummaryTimes.ESummaryElapsedTimeType.OutOfShift
            Case MEvDataPoints.ESeriesCategory.NotScheduledForWork
                Return ChtMachineDaySummaryTimes.ESummaryElapsedTimeType.NotScheduledForWork
            Case Else
                For Each item As ChtDataPoint In points
                    Dim ed As MEvDataRecord = TryCast(item.DataRecord, MEvDataRecord)
                    If ed IsNot Nothing Then
                        Select Case ed.UtilizationRoleId
                            Case MEvConstants.EMEvUtilizationRoleId.IdleGeneric
                                Select Case result
                                    Case ChtMachineDaySummaryTimes.ESummaryElapsedTimeType.IdleOrNoData
                                        result = ChtMachineDaySummaryTimes.ESummaryElapsedTimeType.Information
                                End Select
                            Case MEvConstants.EMEvUtilizationRoleId.InterruptedProduction
                                Select Case result
                                    Case ChtMachineDaySummaryTimes.ESummaryElapsedTimeType.Production, _
                                            ChtMachineDaySummaryTimes.ESummaryElapsedTimeType.IdleOrNoData, _
                                            ChtMachineDaySummaryTimes.ESummaryElapsedTimeType.Information
                                        result = ChtMachineDaySummaryTimes.ESummaryElapsedTimeType.UnplannedBreak
                                End Select
                            Case MEvConstants.EMEvUtilizationRoleId.PlannedDowntime
                                Select Case result
                                    Case ChtMachineDaySummaryTimes.ESummaryElapsedTimeType.Production, _
                                             ChtMachineDaySummaryTimes.ESummaryElapsedTimeType.UnplannedBreak, _
                                             ChtMachineDaySummaryTimes.ESummaryElapsedTimeType.IdleOrNoData, _
                                             ChtMachineDaySummaryTimes.ESummaryElapsedTimeType.Information
                                        result = ChtMachineDaySummaryTimes.ESummaryElapsedTimeType.PlannedBreak
                                End Select
                            Case MEvConstants.EMEvUtilizationRoleId.Production
                                Select Case result
                                    Case ChtMachineDaySummaryTimes.ESummaryElapsedTimeType.IdleOrNoData, _
                                            ChtMachineDaySummaryTimes.ESummaryElapsedTimeType.Information
                                        result = ChtMachineDaySummaryTimes.ESummaryElapsedTimeType.Production
                                End Select
                            Case MEvConstants.EMEvUtilizationRoleId.NotScheduledForWork
                                Select Case result
                                    Case ChtMachineDaySummaryTimes.ESummaryElapsedTimeType.Production, _
                                            ChtMachineDaySummaryTimes.ESummaryElapsedTimeType.PlannedBreak, _
                                            ChtMachineDaySummaryTimes.ESummaryElapsedTimeType.UnplannedBreak, _
                                            ChtMachineDaySummaryTimes.ESummaryElapsedTimeType.IdleOrNoData, _
                                            ChtMachineDaySummaryTimes.ESummaryElapsedTimeType.Information
                                        result = ChtMachineDaySummaryTimes.ESummaryElapsedTimeType.NotScheduledForWork
                                End Select
                        End Select
                    End If
                Next
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Returns the first session point whose user login name is non-blank after trimming;
    ''' loggedInUser is left untouched when False is returned.
    ''' </summary>
    Public Function TryGetLoggedInUser(ByRef loggedInUser As User) As Boolean
        ' Make sure there's a session and it has a logged in user
        For Each item As ChtDataPoint In Me.BaseDataPoints.Points
            Dim dp As MEvSessionDataPoint = TryCast(item, MEvSessionDataPoint)
            If dp IsNot Nothing Then
                Dim userLoginId As Integer = dp.EvDataRecord.UserLoginId
                Dim userLoginName As String = dp.EvDataRecord.UserLoginName.Trim
                If userLoginName.Length > 0 Then
                    loggedInUser = User.Create(userLoginId, userLoginName)
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    Public Function TryGetJobNumber(ByRef jobNumber As String) As Boolean
        ' Make sure there's a session and it has a job number
        For Each item As ChtDataPoint In Me.BaseDataPoints.Points
            Dim dp As MEvSessionDataPoint = TryCast(item, MEvSessionDataPoint)
            If dp IsNot Nothing Then
                ' Each session point overwrites jobNumber with its trimmed value, so a False
                ' result can still leave jobNumber set to an empty string.
                jobNumber = dp.EvDataRecord.JobNumber.Trim
                If jobNumber.Length > 0 Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function

#End Region ' Ancillary Utility Methods 
End Class
