''' <summary>
''' Sums a machine's part counts and its categorized elapsed time over a begin–end window, taken
''' from a set of ChtByDaysDataPoints, and derives availability, performance, quality and the TEEP,
''' OOE and OEE products from them. Instances come from the shared Create overloads, which replace a
''' missing shift with a no-shift object. Nothing is computed until Teep, OperationsEffectiveness,
''' EquipmentEffectiveness or GetSummaryText is read; that read runs Calculate once. Calculate
''' zeroes the per-type time dictionary, walks every point to add segment times and in-shift
''' unreported production data, then fills the seconds, minutes, ratio and product properties in
''' that order. The other result properties do not trigger Calculate, so read them only after one of
''' those triggers. GetSummaryText formats the finished figures as text.
''' </summary>
Public Class ChtMachineDaySummaryTimes

#Region " Properties "
    Private _machineTool As MachineTool = Nothing
    Public Property MachineTool() As MachineTool
        Get
            Return (Me._machineTool)
        End Get
        Private Set(ByVal value As MachineTool)
            Me._machineTool = value
        End Set
    End Property

    ''' <summary>
    ''' Holds a private copy of the point collections passed to the constructor, so later changes to
    ''' the caller's list do not change what Calculate walks.
    ''' </summary>
    Private MyList As New List(Of ChtByDaysDataPoints)
    ''' <summary>
    ''' Clears first, so the list holds exactly the given collections; a Nothing or empty argument
    ''' leaves it empty rather than failing.
    ''' </summary>
    Private Sub SavePointsSet(ByVal pointSet As System.Collections.ObjectModel.ReadOnlyCollection(Of ChtByDaysDataPoints))
        MyList.Clear()
        If Not pointSet Is Nothing AndAlso pointSet.Count > 0 Then Me.MyList.AddRange(pointSet)
    End Sub
    ''' <summary>
    ''' Returns a new read-only wrapper over the private list on each read, so callers can enumerate
    ''' the collections but cannot add or remove any.
    ''' </summary>
    Public ReadOnly Property PointsSet() As System.Collections.ObjectModel.ReadOnlyCollection(Of Sfm800ToolsCommon.ChtByDaysDataPoints)
        Get
            Return (Me.MyList.AsReadOnly())
        End Get
    End Property

    ''' <summary>
    ''' Default indexed property; it asks only the Parent of the first collection for its session
    ''' count, and gives 0 when no collections are held, without touching Parent.
    ''' </summary>
    Default Public ReadOnly Property PointCountByUtilizationRole(ByVal nurid As MEvDataItemProperties.NormalizedUtilizationRoleId) As Integer
        Get
            If Me.PointsSet.Count = 0 Then Return 0
            Return Me.PointsSet.First.Parent.SessionCount(nurid)
        End Get
    End Property
    ''' <summary>
    ''' Defaults to Date.MinValue; with a disabled shift, Calculate uses EndTime minus BeginTime as
    ''' the whole available and shift time.
    ''' </summary>
    Private _BeginTime As Date = Date.MinValue
    Public Property BeginTime() As Date
        Get
            Return Me._BeginTime
        End Get
        Private Set(ByVal value As Date)
            Me._BeginTime = value
        End Set
    End Property
    Private _EndTime As Date = Date.MinValue
    Public Property EndTime() As Date
        Get
            Return (Me._EndTime)
        End Get
        Private Set(ByVal value As Date)
            Me._EndTime = value
        End Set
    End Property
    ''' <summary>
    ''' Starts as a no-shift object, which Create also substitutes for Nothing, so Calculate can
    ''' read Shift.Enabled without a null check.
    ''' </summary>
    Private _Shift As MEvShift = MEvShift.CreateNoShift()
    Public Property Shift() As MEvShift
        Get
            Return (Me._Shift)
        End Get
        Private Set(ByVal value As MEvShift)
            Me._Shift = value
        End Set
    End Property
    ''' <summary>
    ''' TotalParts, BadParts and NominalProductionTimeInSeconds are running sums that Calculate adds
    ''' to and Initialize does not reset; the once-only flag is what keeps them from being counted
    ''' twice.
    ''' </summary>
    Private _totalParts As Integer = 0
    Public Property TotalParts() As Integer
        Get
            Return Me._totalParts
        End Get
        Private Set(ByVal value As Integer)
            Me._totalParts = value
        End Set
    End Property
    Private _badParts As Integer = 0
    Public Property BadParts() As Integer
        Get
            Return Me._badParts
        End Get
        Private Set(ByVal value As Integer)
            Me._badParts = value
        End Set
    End Property
    ''' <summary>
    ''' Set only by Calculate as TotalParts minus BadParts.
    ''' </summary>
    Private _goodParts As Integer = 0
    Public Property GoodParts() As Integer
        Get
            Return Me._goodParts
        End Get
        Private Set(ByVal value As Integer)
            Me._goodParts = value
        End Set
    End Property
    ''' <summary>
    ''' Fraction of good parts; it stays 0 when no parts were counted, because Calculate skips the
    ''' division then.
    ''' </summary>
    Private _quality As Double = 0
    Public Property Quality() As Double
        Get
            Return Me._quality
        End Get
        Private Set(ByVal value As Double)
            Me._quality = value
        End Set
    End Property
    Private _nominalProductionTimeInSeconds As Integer = 0
    Public Property NominalProductionTimeInSeconds() As Integer
        Get
            Return Me._nominalProductionTimeInSeconds
        End Get
        Private Set(ByVal value As Integer)
            Me._nominalProductionTimeInSeconds = value
        End Set
    End Property
    ''' <summary>
    ''' Whole wall-clock window when the shift is disabled; otherwise the summed AvailableTime
    ''' bucket. This is the denominator for OverCapacity and TeepAvailability.
    ''' </summary>
    Private _totalAvailableTime As TimeSpan = TimeSpan.Zero
    Public Property TotalAvailableTime() As TimeSpan
        Get
            Return Me._totalAvailableTime
        End Get
        Private Set(ByVal value As TimeSpan)
            Me._totalAvailableTime = value
        End Set
    End Property
    ''' <summary>
    ''' Window length when the shift is disabled, else the summed InShift bucket; the ratios below
    ''' use TimeInShiftSeconds rather than this value.
    ''' </summary>
    Private _totalShiftTime As TimeSpan = TimeSpan.Zero
    Public Property TotalShiftTime() As TimeSpan
        Get
            Return Me._totalShiftTime
        End Get
        Private Set(ByVal value As TimeSpan)
            Me._totalShiftTime = value
        End Set
    End Property

    ''' <summary>
    ''' Each seconds/minutes pair comes from one elapsed-time bucket. The minutes use Math.Round
    ''' with its default to-even midpoint rule, so 150 s (2.5 min) becomes 2, while 210 s (3.5 min)
    ''' becomes 4.
    ''' </summary>
    Private _actualProductionSeconds As Double = 0
    Public Property ActualProductionSeconds() As Double
        Get
            Return Me._actualProductionSeconds
        End Get
        Private Set(ByVal value As Double)
            Me._actualProductionSeconds = value
        End Set
    End Property
    Private _ActualProductionMinutes As Double = 0
    Public Property ActualProductionMinutes() As Double
        Get
            Return Me._ActualProductionMinutes
        End Get
        Private Set(ByVal value As Double)
            Me._ActualProductionMinutes = value
        End Set
    End Property

    Private _plannedBreaksSeconds As Double = 0
    Public Property PlannedBreaksSeconds() As Double
        Get
            Return Me._plannedBreaksSeconds
        End Get
        Private Set(ByVal value As Double)
            Me._plannedBreaksSeconds = value
        End Set
    End Property
    Private _PlannedBreaksMinutes As Double = 0
    Public Property PlannedBreaksMinutes() As Double
        Get
            Return Me._PlannedBreaksMinutes
        End Get
        Private Set(ByVal value As Double)
            Me._PlannedBreaksMinutes = value
        End Set
    End Property

    Private _unplannedBreaksSeconds As Double = 0
    Public Property UnplannedBreaksSeconds() As Double
        Get
            Return Me._unplannedBreaksSeconds
        End Get
        Private Set(ByVal value As Double)
            Me._unplannedBreaksSeconds = value
        End Set
    End Property
    Private _UnplannedBreaksMinutes As Double = 0
    Public Property UnplannedBreaksMinutes() As Double
        Get
            Return Me._UnplannedBreaksMinutes
        End Get
        Private Set(ByVal value As Double)
            Me._UnplannedBreaksMinutes = value
        End Set
    End Property

    Private _timeInShiftSeconds As Double = 0
    Public Property TimeInShiftSeconds() As Double
        Get
            Return Me._timeInShiftSeconds
        End Get
        Private Set(ByVal value As Double)
            Me._timeInShiftSeconds = value
        End Set
    End Property
    Private _TimeInShiftMinutes As Double = 0
    Public Property TimeInShiftMinutes() As Double
        Get
            Return Me._TimeInShiftMinutes
        End Get
        Private Set(ByVal value As Double)
            Me._TimeInShiftMinutes = value
        End Set
    End Property

    Private _timeOutOfShiftSeconds As Double = 0
    Public Property TimeOutOfShiftSeconds() As Double
        Get
            Return Me._timeOutOfShiftSeconds
        End Get
        Private Set(ByVal value As Double)
            Me._timeOutOfShiftSeconds = value
        End Set
    End Property
    Private _TimeOutOfShiftMinutes As Double = 0
    Public Property TimeOutOfShiftMinutes() As Double
        Get
            Return Me._TimeOutOfShiftMinutes
        End Get
        Private Set(ByVal value As Double)
            Me._TimeOutOfShiftMinutes = value
        End Set
    End Property

    Private _timeNotScheduledSeconds As Double = 0
    Public Property TimeNotScheduledSeconds() As Double
        Get
            Return Me._timeNotScheduledSeconds
        End Get
        Private Set(ByVal value As Double)
            Me._timeNotScheduledSeconds = value
        End Set
    End Property
    Private _TimeNotScheduledMinutes As Double = 0
    Public Property TimeNotScheduledMinutes() As Double
        Get
            Return Me._TimeNotScheduledMinutes
        End Get
        Private Set(ByVal value As Double)
            Me._TimeNotScheduledMinutes = value
        End Set
    End Property

    Private _UnplannedInterruptCount As Integer = 0
    Public Property UnplannedInterruptCount() As Integer
        Get
            Return Me._UnplannedInterruptCount
        End Get
        Private Set(ByVal value As Integer)
            Me._UnplannedInterruptCount = value
        End Set
    End Property

    Private _idleTimeSeconds As Double = 0
    Public Property IdleTimeSeconds() As Double
        Get
            Return Me._idleTimeSeconds
        End Get
        Private Set(ByVal value As Double)
            Me._idleTimeSeconds = value
        End Set
    End Property
    Private _IdleTimeMinutes As Double = 0
    Public Property IdleTimeMinutes() As Double
        Get
            Return Me._IdleTimeMinutes
        End Get
        Private Set(ByVal value As Double)
            Me._IdleTimeMinutes = value
        End Set
    End Property

    Private _informationTimeSeconds As Double = 0
    Public Property InformationTimeSeconds() As Double
        Get
            Return Me._informationTimeSeconds
        End Get
        Private Set(ByVal value As Double)
            Me._informationTimeSeconds = value
        End Set
    End Property
    Private _InformationTimeMinutes As Double = 0
    Public Property InformationTimeMinutes() As Double
        Get
            Return Me._InformationTimeMinutes
        End Get
        Private Set(ByVal value As Double)
            Me._InformationTimeMinutes = value
        End Set
    End Property

    ''' <summary>
    ''' Not-scheduled time as a fraction of TotalAvailableTime. For example, 3600 s not scheduled
    ''' over a 28800 s window gives 0.125; it stays 0 for an empty window.
    ''' </summary>
    Private _overCapacity As Double = 0
    Public Property OverCapacity() As Double
        Get
            Return Me._overCapacity
        End Get
        Private Set(ByVal value As Double)
            Me._overCapacity = value
        End Set
    End Property

    ''' <summary>
    ''' Sum of planned break, unplanned break, idle/no-data and information seconds, with TimeSpan
    ''' and rounded-minute views derived from it.
    ''' </summary>
    Private _breaksAndInterruptionsSeconds As Double = 0
    Public Property BreaksAndInterruptionsSeconds() As Double
        Get
            Return Me._breaksAndInterruptionsSeconds
        End Get
        Private Set(ByVal value As Double)
            Me._breaksAndInterruptionsSeconds = value
        End Set
    End Property
    Private _breaksAndInterruptionsTimeSpan As TimeSpan = TimeSpan.Zero
    Public Property BreaksAndInterruptionsTimeSpan() As TimeSpan
        Get
            Return Me._breaksAndInterruptionsTimeSpan
        End Get
        Private Set(ByVal value As TimeSpan)
            Me._breaksAndInterruptionsTimeSpan = value
        End Set
    End Property
    Private _breaksAndInterruptionsMinutes As Double = 0
    Public Property BreaksAndInterruptionsMinutes() As Double
        Get
            Return Me._breaksAndInterruptionsMinutes
        End Get
        Private Set(ByVal value As Double)
            Me._breaksAndInterruptionsMinutes = value
        End Set
    End Property

    ''' <summary>
    ''' In-shift seconds minus breaks and interruptions; it is the numerator of all three
    ''' availability ratios.
    ''' </summary>
    Private _operatingSeconds As Double = 0
    Public Property OperatingSeconds() As Double
        Get
            Return Me._operatingSeconds
        End Get
        Private Set(ByVal value As Double)
            Me._operatingSeconds = value
        End Set
    End Property
    Private _operatingTimeSpan As TimeSpan = TimeSpan.Zero
    Public Property OperatingTimeSpan() As TimeSpan
        Get
            Return Me._operatingTimeSpan
        End Get
        Private Set(ByVal value As TimeSpan)
            Me._operatingTimeSpan = value
        End Set
    End Property
    Private _operatingMinutes As Double = 0
    Public Property OperatingMinutes() As Double
        Get
            Return Me._operatingMinutes
        End Get
        Private Set(ByVal value As Double)
            Me._operatingMinutes = value
        End Set
    End Property

    ''' <summary>
    ''' TimeSpan and rounded-minute views of the summed integer NominalProductionTimeInSeconds.
    ''' </summary>
    Private _nominalProductionTimeSpan As TimeSpan = TimeSpan.Zero
    Public Property NominalProductionTimeSpan() As TimeSpan
        Get
            Return Me._nominalProductionTimeSpan
        End Get
        Private Set(ByVal value As TimeSpan)
            Me._nominalProductionTimeSpan = value
        End Set
    End Property
    Private _nominalProductionMinutes As Double = 0
    Public Property NominalProductionMinutes() As Double
        Get
            Return Me._nominalProductionMinutes
        End Get
        Private Set(ByVal value As Double)
            Me._nominalProductionMinutes = value
        End Set
    End Property

    ''' <summary>
    ''' Ratio of rounded nominal minutes to rounded operating minutes, so both sides are whole
    ''' minutes. For example, 5400 s nominal (90) over 6000 s operating (100) gives 0.9.
    ''' </summary>
    Private _performance As Double = 0
    Public Property Performance() As Double
        Get
            Return Me._performance
        End Get
        Private Set(ByVal value As Double)
            Me._performance = value
        End Set
    End Property

    ''' <summary>
    ''' TeepAvailability divides operating time by total available time, OperationsAvailability by
    ''' in-shift time, and EquipmentAvailability by in-shift time less planned breaks; each stays 0
    ''' when its denominator is not positive.
    ''' </summary>
    Private _teepAvailability As Double = 0
    Public Property TeepAvailability() As Double
        Get
            Return Me._teepAvailability
        End Get
        Private Set(ByVal value As Double)
            Me._teepAvailability = value
        End Set
    End Property
    Private _operationsAvailability As Double = 0
    Public Property OperationsAvailability() As Double
        Get
            Return Me._operationsAvailability
        End Get
        Private Set(ByVal value As Double)
            Me._operationsAvailability = value
        End Set
    End Property
    Private _equipmentAvailability As Double = 0
    Public Property EquipmentAvailability() As Double
        Get
            Return Me._equipmentAvailability
        End Get
        Private Set(ByVal value As Double)
            Me._equipmentAvailability = value
        End Set
    End Property

    ''' <summary>
    ''' The three effectiveness getters are the lazy triggers: the first read runs Calculate, and
    ''' later reads return the stored product.
    ''' </summary>
    Private _teep As Double = 0
    Public Property Teep() As Double
        Get
            If Not Me.IsCalculated Then Me.Calculate()
            Return Me._teep
        End Get
        Private Set(ByVal value As Double)
            Me._teep = value
        End Set
    End Property
    Private _operationsEffectiveness As Double = 0
    Public Property OperationsEffectiveness() As Double
        Get
            If Not Me.IsCalculated Then Me.Calculate()
            Return Me._operationsEffectiveness
        End Get
        Private Set(ByVal value As Double)
            Me._operationsEffectiveness = value
        End Set
    End Property
    Private _equipmentEffectiveness As Double = 0
    Public Property EquipmentEffectiveness() As Double
        Get
            If Not Me.IsCalculated Then Me.Calculate()
            Return Me._equipmentEffectiveness
        End Get
        Private Set(ByVal value As Double)
            Me._equipmentEffectiveness = value
        End Set
    End Property

    ''' <summary>
    ''' Set at the very start of Calculate, so a trigger reached again returns stored values instead
    ''' of re-adding the part and nominal-time sums.
    ''' </summary>
    Private IsCalculated As Boolean = False

    ''' <summary>
    ''' Bucket keys for summed elapsed time. InShift and AvailableTime are filled by Calculate from
    ''' the other segment types, and every declared value is zeroed, reported and printed in the
    ''' declared order.
    ''' </summary>
    Public Enum ESummaryElapsedTimeType
        InShift = 0
        OutOfShift = 1
        AvailableTime = 2
        NotScheduledForWork = 3
        Production = 4
        PlannedBreak = 5
        UnplannedBreak = 6
        Information = 7
        IdleOrNoData = 8
    End Enum
    ''' <summary>
    ''' One TimeSpan per enum value, zeroed by Initialize at the start of Calculate; a key that is
    ''' absent reads as zero.
    ''' </summary>
    Private _SummaryElapsedTime As Dictionary(Of ESummaryElapsedTimeType, TimeSpan) = New Dictionary(Of ESummaryElapsedTimeType, TimeSpan)
    Public Property SummaryElapsedTime(ByVal t As ESummaryElapsedTimeType) As TimeSpan
        Get
            ' Undefined enum values and missing keys both read as TimeSpan.Zero, so Calculate can
            ' add to any bucket without checking it first.
            If [Enum].IsDefined(GetType(ESummaryElapsedTimeType), t) Then
                Dim mts As TimeSpan = TimeSpan.Zero
                If Me._SummaryElapsedTime.TryGetValue(t, mts) Then Return mts
            End If
            Return TimeSpan.Zero
        End Get
        Private Set(ByVal value As TimeSpan)
            ' Remove then Add replaces an existing entry; an undefined value is never stored, so
            ' it keeps reading as zero.
            If Me._SummaryElapsedTime.ContainsKey(t) Then Me._SummaryElapsedTime.Remove(t)
            If [Enum].IsDefined(GetType(ESummaryElapsedTimeType), t) Then Me._SummaryElapsedTime.Add(t, value)
        End Set
    End Property
#End Region ' Proerties

#Region " Methods "

    ''' <summary>
    ''' Parameterless and private, so no instance can be created without machine, points, window and
    ''' shift.
    ''' </summary>
    Private Sub New()
        MyBase.New()
        Me.IsCalculated = False
    End Sub
    ''' <summary>
    ''' Stores the inputs only; no figures are computed here. The shift is taken as given, so a
    ''' caller of this constructor must not pass Nothing, because Calculate reads Shift.Enabled.
    ''' </summary>
    Protected Sub New(ByVal machineTool As MachineTool,
                      ByVal pointsSet As System.Collections.ObjectModel.ReadOnlyCollection(Of ChtByDaysDataPoints),
                      ByVal beginTime As Date, ByVal endTime As Date, ByVal shift As MEvShift)
        MyBase.New()
        Me.IsCalculated = False
        Me.MachineTool = machineTool
        Me.SavePointsSet(pointsSet)
        Me.BeginTime = beginTime
        Me.EndTime = endTime
        Me.Shift = shift
    End Sub
    ''' <summary>
    ''' Replaces a Nothing shift with a no-shift object before constructing, which makes Calculate
    ''' use the plain begin–end window.
    ''' </summary>
    Public Shared Function Create(
        ByVal machineTool As MachineTool,
        ByVal pointsSet As System.Collections.ObjectModel.ReadOnlyCollection(Of ChtByDaysDataPoints),
        ByVal beginTime As Date, ByVal endTime As Date, ByVal shift As MEvShift) As ChtMachineDaySummaryTimes
        If shift Is Nothing Then shift = MEvShift.CreateNoShift()
        Return New ChtMachineDaySummaryTimes(machineTool, pointsSet, beginTime, endTime, shift)
    End Function
    ''' <summary>
    ''' Wraps a single point collection in a one-element list so it follows the same path as the
    ''' collection overload.
    ''' </summary>
    Public Shared Function Create(
        ByVal machineTool As MachineTool,
        ByVal points As ChtByDaysDataPoints,
        ByVal beginTime As Date, ByVal endTime As Date, ByVal shift As MEvShift) As ChtMachineDaySummaryTimes
        Dim lst As List(Of ChtByDaysDataPoints) = New List(Of ChtByDaysDataPoints)
        lst.Add(points)
        If shift Is Nothing Then shift = MEvShift.CreateNoShift()
        Return New ChtMachineDaySummaryTimes(machineTool, lst.AsReadOnly(), beginTime, endTime, shift)
    End Function

    ''' <summary>
    ''' Runs once per instance and fills every result property from the stored points and window;
    ''' all ratios depend on the bucket sums computed in its first half.
    ''' </summary>
    Private Sub Calculate()
        ' The flag is set before any work, so a re-entrant trigger cannot start a second pass and
        ' double the running part and nominal-time sums.
        Me.IsCalculated = True
        Me.Initialize()
        ' Fallback label so the status message can still be written when no machine was given.
        Dim machineName As String = "not available"
        If Not Me.MachineTool Is Nothing Then machineName = Me.MachineTool.Name
        ' Posts a processing status naming the machine and window before the long walk over the
        ' points begins.
        Parameters.UpdateSignal(InvokerSignalFile.EAutoProcessSignalStatusId.Processing,
            String.Format("machine {0}: calculating OEE statistics, {1} to {2}", machineName, Me.BeginTime, Me.EndTime), InvokerSignalFile.EUpdateMode.Always2, InvokerSignalFile.EPrefixTypeId.Clear)
        For Each points As ChtByDaysDataPoints In Me.PointsSet
            Dim nbrPoints As Integer = 0
            ' nbrPoints numbers the points only for the debug output below.
            For Each point As ChtByDaysDataPoint In points.Points
                nbrPoints += 1
                Dim isPrinted As Boolean = False
                ' Unreported production data is counted only for points inside the shift, while
                ' the elapsed-time segments further down are summed for every point.
                If point.inShiftStatus = MEvSessionDataPoints.GetInShiftStatusResult.InShift Then
                    Dim nbrBasePoints As Integer = 0
                    For Each bPoint As ChtDataPoint In point.BaseDataPoints.Points
                        ' Base points that are not session data points give Nothing from TryCast
                        ' and are skipped.
                        Dim evbPoint As MEvSessionDataPoint = TryCast(bPoint, MEvSessionDataPoint)
                        If Not evbPoint Is Nothing Then
                            If evbPoint.HasUnreportedProductionData Then
                                nbrBasePoints += 1
                                Dim unrData As OEEUnreportedProductionData = evbPoint.GetUnreportedProductionData

                                ' Adds this base point's part counts and nominal production
                                ' seconds to the running sums.
                                Me.TotalParts += unrData.TotalParts
                                Me.BadParts += unrData.BadParts
                                Me.NominalProductionTimeInSeconds += unrData.NominalProductionTimeInSeconds
                                ' Writes the point header once, before its first base point with
                                ' production data; Debug.Print output appears only in builds that
                                ' define DEBUG.
                                If Not isPrinted Then
                                    isPrinted = True
                                    Debug.Print("Point " & nbrPoints)
                                End If
                                Debug.Print("" & vbTab & "Base Point " & nbrBasePoints)
                                Debug.Print("" & vbTab & vbTab & "Start: " & evbPoint.SessionStart)
                                Debug.Print("" & vbTab & vbTab & "  End: " & evbPoint.SessionStart)
                                Dim ts As TimeSpan = TimeSpan.FromSeconds(unrData.NominalProductionTimeInSeconds)
                                Debug.Print("" & vbTab & vbTab & "Nominal: " & ts.ToString)
                                ts = TimeSpan.FromSeconds(evbPoint.ActualProductionSecondsReported)
                                Debug.Print("" & vbTab & vbTab & "Actual Reported: " & ts.ToString)
                                ts = TimeSpan.FromSeconds(evbPoint.ActualProductionSecondsTotal)
                                Debug.Print("" & vbTab & vbTab & "Actual Total: " & ts.ToString)
                            End If
                        End If
                    Next
                End If

                ' Each segment adds its elapsed time to its own bucket and, depending on its type,
                ' to the InShift and AvailableTime totals.
                For Each se As ChtMachineDataSummaryTimeSegment In point.GetSummaryElaspedTimeSegments.Items
                    Dim sType As ESummaryElapsedTimeType = se.TypeId
                    Me.SummaryElapsedTime(sType) = Me.SummaryElapsedTime(sType).Add(se.ElapsedTime)
                    ' Everything except not-scheduled and out-of-shift time counts as in-shift
                    ' time. For example, a 30-minute Production segment adds 30 minutes to
                    ' Production, InShift and AvailableTime.
                    Select Case sType
                        Case ESummaryElapsedTimeType.NotScheduledForWork, ESummaryElapsedTimeType.OutOfShift

                        Case Else
                            Me.SummaryElapsedTime(ESummaryElapsedTimeType.InShift) = Me.SummaryElapsedTime(ESummaryElapsedTimeType.InShift).Add(se.ElapsedTime)
                    End Select

                    ' Only out-of-shift time is left out of available time. A 10-minute
                    ' NotScheduledForWork segment adds 10 minutes to its own bucket and to
                    ' AvailableTime, while a 20-minute OutOfShift segment adds only to OutOfShift.
                    Select Case sType
                        Case ESummaryElapsedTimeType.OutOfShift

                        Case Else
                            Me.SummaryElapsedTime(ESummaryElapsedTimeType.AvailableTime) = Me.SummaryElapsedTime(ESummaryElapsedTimeType.AvailableTime).Add(se.ElapsedTime)
                    End Select
                Next se
            Next point
        Next points

        ' The window length is the default for both totals; for example, 06:00 to 14:00 gives 8
        ' hours. An enabled shift replaces them with the summed bucket totals.
        Me.TotalAvailableTime = Me.EndTime.Subtract(Me.BeginTime)
        Me.TotalShiftTime = Me.TotalAvailableTime
        If Me.Shift.Enabled Then
            Me.TotalShiftTime = Me.SummaryElapsedTime(ESummaryElapsedTimeType.InShift)
            Me.TotalAvailableTime = Me.SummaryElapsedTime(ESummaryElapsedTimeType.AvailableTime)
        End If

        ' Copies each bucket into its seconds and rounded-minutes properties; AvailableTime falls
        ' to the empty Else because it is already held in TotalAvailableTime.
        For Each type As ESummaryElapsedTimeType In [Enum].GetValues(GetType(ESummaryElapsedTimeType))
            Dim el As TimeSpan = Me.SummaryElapsedTime(type)
            Select Case type
                Case ESummaryElapsedTimeType.Production
                    Me.ActualProductionSeconds = el.TotalSeconds
                    Me.ActualProductionMinutes = Math.Round(el.TotalMinutes)
                Case ESummaryElapsedTimeType.PlannedBreak
                    Me.PlannedBreaksSeconds = el.TotalSeconds
                    Me.PlannedBreaksMinutes = Math.Round(el.TotalMinutes)
                Case ESummaryElapsedTimeType.UnplannedBreak
                    Me.UnplannedBreaksSeconds = el.TotalSeconds
                    Me.UnplannedBreaksMinutes = Math.Round(el.TotalMinutes)
                Case ESummaryElapsedTimeType.InShift
                    Me.TimeInShiftSeconds = el.TotalSeconds
                    Me.TimeInShiftMinutes = Math.Round(el.TotalMinutes)
                Case ESummaryElapsedTimeType.NotScheduledForWork
                    Me.TimeNotScheduledSeconds = el.TotalSeconds
                    Me.TimeNotScheduledMinutes = Math.Round(el.TotalMinutes)
                Case ESummaryElapsedTimeType.OutOfShift
                    Me.TimeOutOfShiftSeconds = el.TotalSeconds
                    Me.TimeOutOfShiftMinutes = Math.Round(el.TotalMinutes)
                Case ESummaryElapsedTimeType.IdleOrNoData
                    Me.IdleTimeSeconds = el.TotalSeconds
                    Me.IdleTimeMinutes = Math.Round(el.TotalMinutes)
                Case ESummaryElapsedTimeType.Information
                    Me.InformationTimeSeconds = el.TotalSeconds
                    Me.InformationTimeMinutes = Math.Round(el.TotalMinutes)
                Case Else

            End Select
        Next

        ' Guard keeps OverCapacity at 0 instead of dividing by a zero or negative window.
        If Me.TotalAvailableTime.TotalSeconds > 0 Then
            Me.OverCapacity = Me.TimeNotScheduledSeconds / Me.TotalAvailableTime.TotalSeconds
        End If
        Me.BreaksAndInterruptionsSeconds = Me.PlannedBreaksSeconds + Me.UnplannedBreaksSeconds + Me.IdleTimeSeconds + Me.InformationTimeSeconds
        Me.BreaksAndInterruptionsTimeSpan = TimeSpan.FromSeconds(Me.BreaksAndInterruptionsSeconds)
        Me.BreaksAndInterruptionsMinutes = Math.Round(Me.BreaksAndInterruptionsTimeSpan.TotalMinutes)

        ' Example: 28800 s in shift with 1800 planned, 1200 unplanned and 600 idle seconds gives
        ' 3600 s of breaks and 25200 s of operating time.
        Me.OperatingSeconds = Me.TimeInShiftSeconds - Me.BreaksAndInterruptionsSeconds
        Me.OperatingTimeSpan = TimeSpan.FromSeconds(Me.OperatingSeconds)
        Me.OperatingMinutes = Math.Round(Me.OperatingTimeSpan.TotalMinutes)

        Me.NominalProductionTimeSpan = TimeSpan.FromSeconds(Me.NominalProductionTimeInSeconds)
        Me.NominalProductionMinutes = Math.Round(Me.NominalProductionTimeSpan.TotalMinutes)

        ' Performance is set only when some production time was recorded and operating time rounds
        ' to at least one minute; otherwise it stays 0, which zeroes all three products.
        If Me.ActualProductionSeconds > 0 And Me.OperatingMinutes > 0 Then
            Me.Performance = Me.NominalProductionMinutes / Me.OperatingMinutes
        End If

        Me.GoodParts = Me.TotalParts - Me.BadParts
        ' Quality stays 0 when no parts were counted; the CDbl conversions make the division
        ' fractional.
        If Me.TotalParts > 0 Then
            Me.Quality = CDbl(Me.GoodParts) / CDbl(Me.TotalParts)
        End If

        If Me.TotalAvailableTime.TotalSeconds > 0 Then
            ' With the figures above and an 8-hour window, TeepAvailability is 25200 / 28800 =
            ' 0.875.
            Me.TeepAvailability = Me.OperatingSeconds / Me.TotalAvailableTime.TotalSeconds
        End If

        If Me.TimeInShiftSeconds > 0 Then
            ' With the same figures, OperationsAvailability is 25200 / 28800 = 0.875.
            Me.OperationsAvailability = Me.OperatingSeconds / Me.TimeInShiftSeconds
        End If

        ' Planned breaks are removed from the base, so with the same figures EquipmentAvailability
        ' is 25200 / 27000, about 0.933.
        If Me.TimeInShiftSeconds - Me.PlannedBreaksSeconds > 0 Then
            Me.EquipmentAvailability = Me.OperatingSeconds / (Me.TimeInShiftSeconds - Me.PlannedBreaksSeconds)
        End If

        ' Each product multiplies its availability by Quality and Performance; for example, 0.875
        ' × 0.98 × 0.9 = 0.77175. Any zero factor gives 0.
        Me.Teep = Me.TeepAvailability * Me.Quality * Me.Performance
        Me.OperationsEffectiveness = Me.OperationsAvailability * Me.Quality * Me.Performance
        Me.EquipmentEffectiveness = Me.EquipmentAvailability * Me.Quality * Me.Performance
    End Sub

    ''' <summary>
    ''' Runs Calculate on first use, then builds one line per bucket in enum order followed by the
    ''' derived totals and percentages.
    ''' </summary>
    Public Function GetSummaryText() As ChtMachineDaySummaryText
        If Not Me.IsCalculated Then Me.Calculate()
        Dim rv As New ChtMachineDaySummaryText
        ' The machine line is written only when a machine was given.
        If Not Me.MachineTool Is Nothing Then rv.SB.AppendLine(String.Format("Machine: {0}", Me.MachineTool.Name))
        For Each type As ESummaryElapsedTimeType In [Enum].GetValues(GetType(ESummaryElapsedTimeType))
            Dim el As TimeSpan = Me.SummaryElapsedTime(type)
            ' Each bucket line shows its share of TotalAvailableTime, which depends on whether the
            ' shift is enabled.
            rv.SB.AppendLine(Me.MakeSummaryLine(type, el, Me.TotalAvailableTime))
        Next

        ' The over-capacity line is left out when the window is empty, matching the guard in
        ' Calculate.
        If Me.TotalAvailableTime.TotalSeconds > 0 Then
            rv.SB.AppendLine(String.Format("Percent over capacity: {0}", Me.OverCapacity.ToString("0.00%")))
        End If
        rv.SB.AppendLine(String.Format("Breaks & Interruptions: {0} ({1} minutes)", Me.BreaksAndInterruptionsTimeSpan, Me.BreaksAndInterruptionsMinutes))
        rv.SB.AppendLine(String.Format("Operating time: {0} ({1} minutes)", Me.OperatingTimeSpan, Me.OperatingMinutes))
        rv.SB.AppendLine(String.Format("Nominal production time: {0} ({1} minutes)", Me.NominalProductionTimeSpan, Me.NominalProductionMinutes))
        rv.SB.AppendLine(String.Format("" & vbTab & "Performance: {0}", Me.Performance.ToString("0.00%")))
        rv.SB.AppendLine(String.Format("Total Parts: {0}", Me.TotalParts))
        rv.SB.AppendLine(String.Format("Bad Parts: {0}", Me.BadParts))
        rv.SB.AppendLine(String.Format("Good Parts: {0}", Me.GoodParts))
        rv.SB.AppendLine(String.Format("" & vbTab & "Quality: {0}", Me.Quality.ToString("0.00%")))
        rv.SB.AppendLine(String.Format("Total Effective Equipment Availability: {0}", Me.TeepAvailability.ToString("0.00%")))
        rv.SB.AppendLine(String.Format("" & vbTab & "TEEP: {0}", Me.Teep.ToString("0.00%")))
        rv.SB.AppendLine(String.Format("Overall Operations Availability: {0}", Me.OperationsAvailability.ToString("0.00%")))
        rv.SB.AppendLine(String.Format("" & vbTab & "OOE: {0}", Me.OperationsEffectiveness.ToString("0.00%")))
        rv.SB.AppendLine(String.Format("Overall Equipoment Availability: {0}", Me.EquipmentAvailability.ToString("0.00%")))
        ' The final line is appended without a trailing line break.
        rv.SB.AppendFormat(String.Format("" & vbTab & "OEE: {0}", Me.EquipmentEffectiveness.ToString("0.00%")))
        Return rv
    End Function

    ''' <summary>
    ''' Writes a zero entry for every declared type, so each bucket starts at zero and is present in
    ''' the dictionary; the part and nominal-time sums are not touched here.
    ''' </summary>
    Private Sub Initialize()
        For Each type As ESummaryElapsedTimeType In [Enum].GetValues(GetType(ESummaryElapsedTimeType))
            Me.SummaryElapsedTime(type) = TimeSpan.Zero
        Next
    End Sub
    ''' <summary>
    ''' Readable label for a bucket type; types without their own case, such as Production or
    ''' AvailableTime, use the enum member name, and undefined values are prefixed with "Undefined
    ''' type".
    ''' </summary>
    Public Shared Function GetSummaryElapsedTimeTypeName(ByVal t As ESummaryElapsedTimeType) As String
        If [Enum].IsDefined(GetType(ESummaryElapsedTimeType), t) Then
            Select Case t
                Case ESummaryElapsedTimeType.IdleOrNoData : Return "Idle/No Data"
                Case ESummaryElapsedTimeType.PlannedBreak : Return "Planned Break"
                Case ESummaryElapsedTimeType.UnplannedBreak : Return "Unplanned Break"
                Case ESummaryElapsedTimeType.InShift : Return "Time in Shift"
                Case ESummaryElapsedTimeType.OutOfShift : Return "Time out of Shift"
                Case ESummaryElapsedTimeType.NotScheduledForWork : Return "Not scheduled for work"
                Case Else : Return t.ToString
            End Select
        Else
            Return "Undefined type " & t.ToString
        End If
    End Function
    Private Function MakeSummaryLine(ByVal t As ESummaryElapsedTimeType, ByVal e As TimeSpan, ByVal totalTime As TimeSpan) As String
        ' Drops milliseconds and ticks to get whole seconds, rounding half up on the milliseconds;
        ' for example, 1:02:03.500 becomes 1:02:04, and 1:02:03.499 stays 1:02:03.
        Dim sec As TimeSpan = New TimeSpan(e.Days, e.Hours, e.Minutes, e.Seconds)
        If e.Milliseconds >= 500 Then
            sec = sec.Add(TimeSpan.FromSeconds(1))
        End If
        Select Case t
            ' The shift-level types are shown without a percentage.
            Case ESummaryElapsedTimeType.InShift, ESummaryElapsedTimeType.OutOfShift, ESummaryElapsedTimeType.NotScheduledForWork
                Return String.Format("{0}: {1}",
                                     ChtMachineDaySummaryTimes.GetSummaryElapsedTimeTypeName(t),
                                     sec.ToString)
            Case Else
                ' Other types add their share of totalTime with up to three decimals, using the
                ' unrounded span; for example, 2 hours of production in an 8-hour total shows
                ' "25%". A non-positive total shows "0%".
                Return String.Format("{0}: {1} ({2})",
                                     ChtMachineDaySummaryTimes.GetSummaryElapsedTimeTypeName(t),
                                     sec.ToString,
                                     If(totalTime.TotalSeconds > 0, e.TotalSeconds / totalTime.TotalSeconds, 0.0).ToString("0.###%"))
        End Select
    End Function

#End Region ' Methods

End Class
