' Builds the status rows used to export machine status, and turns one machine's OEE figures into
' queries for the StatusMachine table. MEvStatusRows fills its list once, with a standard row for
' each EStandardRowId value followed by one row per machine event data item, and indexes both
' kinds in dictionaries. Each MEvStatusRow decides through SupportsColumn which status columns it
' renders. SaveOEEData wraps the row's export columns, a MachineTool and its day-based point sets
' in a private MachineStatusPayload, then builds exists, insert and update queries keyed by
' machine id and program name. The payload turns each visible column into name/value entries,
' fetching summary times per time frame and caching them.
Imports System.Collections.ObjectModel
Imports Sfm800DbStructure

''' <summary>
''' Holds rows in creation order in _List and also by key, so the same MEvStatusRow object is
''' reachable through Items and through GetStandardRow or GetMachineEventRow.
''' </summary>
Public Class MEvStatusRows
    '
    'Stores rows by the DataItemTypeId enumerated value for easier access.
    '
    Private _List As New List(Of MEvStatusRow)
    '
    'One row for each Standard Row and one for each relevant DataItemId.
    'StandardRows are nothing but an emulation of a DataItem with negative numbers for id(s)
    'etc.
    Private _StandardRows As New Dictionary(Of MEvStatusRow.EStandardRowId, MEvStatusRow)
    ''' <summary>
    ''' Keyed by MEvDataItem.ItemId; a second data item with an ItemId already present makes
    ''' Dictionary.Add throw during Refresh.
    ''' </summary>
    Private _MachineEventRows As New Dictionary(Of Integer, MEvStatusRow)
    '
    'True if the elements have been initialized from 0. 
    Private IsRefreshed As Boolean = False
    ''' <summary>
    ''' Rows are not built here; Refresh, called directly or through GetStandardRow, fills the
    ''' collections.
    ''' </summary>
    Public Sub New()

    End Sub
    '
    'Strongly typed read-only access to the underlying collection of columns
    '
    Public ReadOnly Property Items() As ReadOnlyCollection(Of MEvStatusRow)
        Get
            ' Returns a read-only wrapper over the live list, so it reflects rows added by a later
            ' Refresh and is empty before the first one.
            Return _List.AsReadOnly
        End Get
    End Property
    ''' <summary>
    ''' Clears and rebuilds all three collections together so they stay in step; standard rows go in
    ''' first, which places them ahead of every machine event row.
    ''' </summary>
    Public Sub Refresh()
        If IsRefreshed Then Exit Sub
        _List.Clear()
        _StandardRows.Clear()
        _MachineEventRows.Clear()
        '
        'Add Standard Rows
        '
        For Each id As MEvStatusRow.EStandardRowId In MEvStatusRow.StandardRowIds
            ' Each row's Id is its index in _List: the standard rows MostRecentEvent and OEE get 0
            ' and 1, and the first machine event row gets 2.
            Dim oRow = MEvStatusRow.CreateStandardRow(_List.Count, Me, id)
            ' CreateStandardRow returns Nothing only for an undefined enum value, which this
            ' enumeration does not produce; the check keeps _List and the dictionary consistent.
            If Not oRow Is Nothing Then
                _List.Add(oRow)
                _StandardRows.Add(id, oRow)
            End If
        Next
        '
        'Add a row for each machine event.
        '
        Dim oDIs As MEvDataItems = modUtility.MyData.MachineEventHandler.DataItems
        ' The shared data items are refreshed before they are read, so the rows follow their
        ' current contents.
        oDIs.Refresh()
        For Each oDI As MEvDataItem In oDIs
            ' A Nothing data item yields no row and leaves no gap in the ids, since each id comes
            ' from the current list count.
            Dim oRow = MEvStatusRow.CreateMachineEvent(_List.Count, Me, oDI)
            If Not oRow Is Nothing Then
                _List.Add(oRow)
                ' If this Add throws for a duplicate ItemId, the row is already in _List and
                ' IsRefreshed stays False, so the next Refresh clears everything and starts again.
                _MachineEventRows.Add(oDI.ItemId, oRow)
            End If
        Next
        IsRefreshed = True
    End Sub
    Public Function GetStandardRow(ByVal standardRowId As MEvStatusRow.EStandardRowId) As MEvStatusRow
        ' Builds the rows on first use, so a standard row can be requested straight after
        ' construction.
        Refresh()
        Dim oRow As MEvStatusRow = Nothing
        ' Returns Nothing for an id not present in the dictionary.
        If _StandardRows.TryGetValue(standardRowId, oRow) Then
            Return oRow
        Else
            Return Nothing
        End If
    End Function
    Public Function GetMachineEventRow(ByVal oDI As MEvDataItem) As MEvStatusRow
        ' A Nothing data item gives Nothing rather than an exception.
        If oDI Is Nothing Then Return Nothing
        Return GetMachineEventRow(oDI.ItemId)
    End Function
    ''' <summary>
    ''' Unlike GetStandardRow, this overload does not call Refresh, so it returns Nothing until the
    ''' rows have been built by an earlier call.
    ''' </summary>
    Public Function GetMachineEventRow(ByVal itemId As Integer) As MEvStatusRow
        Dim oRow As MEvStatusRow = Nothing
        If _MachineEventRows.TryGetValue(itemId, oRow) Then
            Return oRow
        Else
            Return Nothing
        End If
    End Function
End Class '  MEvStatusRows
''' <summary>
''' A row is either a standard row, identified by StandardRowId with DataItem Nothing, or a machine
''' event row that carries its MEvDataItem and has StandardRowId set to MostRecentEvent. Rows are
''' made only through the shared Create functions, and every property has a private setter.
''' </summary>
Public Class MEvStatusRow
    ''' <summary>
    ''' Names of the StatusMachine table columns; the declared order is the column order of the
    ''' insert and update built in SaveOEEDataMakeQueryStrings.
    ''' </summary>
    Private Enum EStatusMachineColumnId
        MachineId
        Machine
        Program
        Payload
        LastUpdated
    End Enum
    ''' <summary>
    ''' The enum name is written as the Program column value and is part of the key the update
    ''' matches on, so renaming baserecord changes which stored row is found.
    ''' </summary>
    Public Enum EOEEPayloadType
        baserecord
    End Enum
    ''' <summary>
    ''' Decides how SupportsColumn treats a row: standard rows by their own StandardRowId, machine
    ''' event rows as MostRecentEvent.
    ''' </summary>
    Public Enum ERowTypeId
        Standard = 0
        MachineEventDataItem = 1
    End Enum
    ''' <summary>
    ''' The declared order fixes the order and the ids of the standard rows built by
    ''' MEvStatusRows.Refresh.
    ''' </summary>
    Public Enum EStandardRowId
        MostRecentEvent = 0
        OEE = 1
    End Enum

    ''' <summary>
    ''' Collects name/value entries describing one machine for the Payload column: the machine name,
    ''' its cost rates and, for each time frame, OEE, OOE, TEEP and parts/time figures taken from
    ''' the chart point sets.
    ''' </summary>
    Private Class MachineStatusPayload
        Inherits StatusPayload

        ''' <summary>
        ''' The enum names become the entry names, and GetValues returns them in declared order.
        ''' </summary>
        Private Enum EMachineCostRate
            MachCost
            Labor
            Overhead
            Markup
        End Enum
        ''' <summary>
        ''' Each name, after the time-frame prefix, is an entry name, and the declared order is the
        ''' order in which the entries are added.
        ''' </summary>
        Private Enum EPartsTimeEntry
            Performance
            OperatingMinutes
            NominalProductionMinutes
            PlannedBreaksMinutes
            UnplannedBreaksMinutes
            TimeInShiftMinutes
            TimeNotScheduled
            InterruptCount
            Quality
            BadParts
            GoodParts
            Start
            [End]
            Elapsed
            TotalHours
        End Enum
        ''' <summary>
        ''' Today2 adds no prefix to entry names while the other names are used as the prefix;
        ''' TimeFrameToTimespan maps each value to an export timespan.
        ''' </summary>
        Private Enum ETimeFrame
            Today2
            Yesterday
            Week
            Month
        End Enum
        ''' <summary>
        ''' The first three select effectiveness and availability values; PartsTime selects the
        ''' counts, minutes and times for the frame.
        ''' </summary>
        Private Enum ETimeSection
            OEE
            OOE
            TEEP
            PartsTime
        End Enum
        ''' <summary>
        ''' OEE is the main value and gets no name suffix; Availability adds its own name as the
        ''' suffix.
        ''' </summary>
        Private Enum ETimeSpanEntry
            OEE
            Availability
        End Enum
        Private _PayloadType As EOEEPayloadType = EOEEPayloadType.baserecord
        Private _StatusColumns As ReadOnlyCollection(Of MEvStatusColumn) = Nothing
        Private _MachineTool As MachineTool = Nothing
        ''' <summary>
        ''' Point sets keyed by export timespan and read in GetPointsSet; if this is Nothing,
        ''' GetPointsSet yields no set.
        ''' </summary>
        Private _PointsSets As ChtByDaysDataPointsSets = Nothing

        Public Property PayloadType As EOEEPayloadType
            Get
                Return _PayloadType
            End Get
            Private Set(ByVal value As EOEEPayloadType)
                _PayloadType = value
            End Set
        End Property
        Public Property StatusColumns() As ReadOnlyCollection(Of MEvStatusColumn)
            Get
                Return _StatusColumns
            End Get
            Private Set(ByVal value As ReadOnlyCollection(Of MEvStatusColumn))
                _StatusColumns = value
            End Set
        End Property

        Public Property MachineTool As MachineTool
            Get
                Return _MachineTool
            End Get
            Private Set(ByVal value As MachineTool)
                _MachineTool = value
            End Set
        End Property
        Public Property PointsSets As ChtByDaysDataPointsSets
            Get
                Return _PointsSets
            End Get
            Private Set(ByVal value As ChtByDaysDataPointsSets)
                _PointsSets = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the payload type name, which SaveOEEDataMakeQueryStrings writes as the Program
        ''' column and uses in the WHERE clause.
        ''' </summary>
        Public Overrides ReadOnly Property ProgramName As String
            Get
                Return PayloadType.ToString
            End Get
        End Property

        ''' <summary>
        ''' Private, so instances come only from CreateOEEPayload; every value is set once here
        ''' through a private setter.
        ''' </summary>
        Private Sub New(ByVal updateTime As Date, ByVal machineTool As MachineTool, _
                        ByVal oPointsSets As ChtByDaysDataPointsSets, _
                        ByVal payloadType As EOEEPayloadType, _
                        ByVal cols As ReadOnlyCollection(Of MEvStatusColumn))
            ' The base class keeps the update time and exposes it as UpdateTime, which becomes the
            ' LastUpdated column.
            MyBase.New(updateTime)
            Me.MachineTool = machineTool
            PointsSets = oPointsSets
            Me.PayloadType = payloadType
            StatusColumns = cols
            '
        End Sub

        '
        'Static Creator for a machine status payload
        '
        Public Shared Function CreateOEEPayload(ByVal updateTime As Date, _
                                                ByVal machineTool As MachineTool, _
                                                ByVal oPointsSets As ChtByDaysDataPointsSets, _
                                                ByVal payloadType As EOEEPayloadType, _
                                                ByVal cols As ReadOnlyCollection(Of MEvStatusColumn)) As MachineStatusPayload
            '
            Return New MachineStatusPayload(updateTime, machineTool, oPointsSets, payloadType, cols)
        End Function
        '
        Friend Overrides Sub GeneratePayloadEntries()
            '
            'Use StatusColumns to determine which entries to add.
            'StatusColumns is filtered to include only those columns
            'that pertain to the specific Status Row type.  So for EOEE, it
            'includes all columns that pertain to OEE.
            '
            For Each oColumn In StatusColumns
                ' Hidden columns add nothing, and neither do column ids with no case below; the
                ' entries follow the order of StatusColumns.
                If Not oColumn.IsHidden Then
                    Select Case oColumn.Id
                        Case MEvStatusColumn.EColumnId.Machine
                            ' The machine name goes through StatusPayload.Quote, unlike the
                            ' numeric entries.
                            Me.AddEntry(oColumn.Id.ToString, StatusPayload.Quote(MachineTool.Name))
                        Case MEvStatusColumn.EColumnId.Export_MachineCostRates
                            GeneratePayloadEntriesMachineCostRates()
                        Case MEvStatusColumn.EColumnId.Export_OEE_Today2
                            GeneratePayloadEntriesForTimespan(ETimeSection.OEE, ETimeFrame.Today2)
                        Case MEvStatusColumn.EColumnId.Export_OOE_Today2
                            GeneratePayloadEntriesForTimespan(ETimeSection.OOE, ETimeFrame.Today2)
                        Case MEvStatusColumn.EColumnId.Export_TEEP_Today2
                            GeneratePayloadEntriesForTimespan(ETimeSection.TEEP, ETimeFrame.Today2)
                        Case MEvStatusColumn.EColumnId.Export_PartsTime_Today2
                            GeneratePayloadEntriesForTimespan(ETimeSection.PartsTime, ETimeFrame.Today2)
                        Case MEvStatusColumn.EColumnId.Export_OEE_Yesterday
                            GeneratePayloadEntriesForTimespan(ETimeSection.OEE, ETimeFrame.Yesterday)
                        Case MEvStatusColumn.EColumnId.Export_OOE_Yesterday
                            GeneratePayloadEntriesForTimespan(ETimeSection.OOE, ETimeFrame.Yesterday)
                        Case MEvStatusColumn.EColumnId.Export_TEEP_Yesterday
                            GeneratePayloadEntriesForTimespan(ETimeSection.TEEP, ETimeFrame.Yesterday)
                        Case MEvStatusColumn.EColumnId.Export_PartsTime_Yesterday
                            GeneratePayloadEntriesForTimespan(ETimeSection.PartsTime, ETimeFrame.Yesterday)
                        Case MEvStatusColumn.EColumnId.Export_OEE_Week
                            GeneratePayloadEntriesForTimespan(ETimeSection.OEE, ETimeFrame.Week)
                        Case MEvStatusColumn.EColumnId.Export_OOE_Week
                            GeneratePayloadEntriesForTimespan(ETimeSection.OOE, ETimeFrame.Week)
                        Case MEvStatusColumn.EColumnId.Export_TEEP_Week
                            GeneratePayloadEntriesForTimespan(ETimeSection.TEEP, ETimeFrame.Week)
                        Case MEvStatusColumn.EColumnId.Export_PartsTime_Week
                            GeneratePayloadEntriesForTimespan(ETimeSection.PartsTime, ETimeFrame.Week)
                        Case MEvStatusColumn.EColumnId.Export_OEE_Month
                            GeneratePayloadEntriesForTimespan(ETimeSection.OEE, ETimeFrame.Month)
                        Case MEvStatusColumn.EColumnId.Export_OOE_Month
                            GeneratePayloadEntriesForTimespan(ETimeSection.OOE, ETimeFrame.Month)
                        Case MEvStatusColumn.EColumnId.Export_TEEP_Month
                            GeneratePayloadEntriesForTimespan(ETimeSection.TEEP, ETimeFrame.Month)
                        Case MEvStatusColumn.EColumnId.Export_PartsTime_Month
                            GeneratePayloadEntriesForTimespan(ETimeSection.PartsTime, ETimeFrame.Month)

                    End Select
                End If
            Next
        End Sub
        ''' <summary>
        ''' Adds MachCost, Labor, Overhead and Markup in that order, each as the default ToString
        ''' text of the matching MachineTool value.
        ''' </summary>
        Private Sub GeneratePayloadEntriesMachineCostRates()
            '
            'Name/Value entries for cost details.
            '
            For Each cr As EMachineCostRate In [Enum].GetValues(GetType(EMachineCostRate))
                Dim entryName As String = cr.ToString
                Dim EntryValue As String = ""
                Select Case cr
                    Case EMachineCostRate.MachCost
                        EntryValue = MachineTool.MachineCost.ToString
                    Case EMachineCostRate.Labor
                        EntryValue = MachineTool.LaborCost.ToString
                    Case EMachineCostRate.Overhead
                        EntryValue = MachineTool.Overhead.ToString
                    Case EMachineCostRate.Markup
                        EntryValue = MachineTool.MarkupMultiplier.ToString
                End Select
                ' An entry with empty text is left out.
                If EntryValue.Length > 0 Then Me.AddEntry(entryName, EntryValue)
            Next
        End Sub
        ''' <summary>
        ''' Summary times per time frame, filled on first request so that several sections of one
        ''' frame share a single computation; for example, Export_OEE_Week and Export_PartsTime_Week
        ''' both read the Week entry.
        ''' </summary>
        Private _SummaryTimes As New Dictionary(Of ETimeFrame, ChtMachineDaySummaryTimes)
        Private Function GetSummaryTimes(ByVal timeFrame As ETimeFrame) As ChtMachineDaySummaryTimes
            If Not _SummaryTimes.ContainsKey(timeFrame) Then
                Dim dps As ChtByDaysDataPointsSet
                dps = GetPointsSet(timeFrame)
                ' A missing point set is not cached, so a later request for the same frame looks
                ' it up again.
                If dps Is Nothing Then Return Nothing
                Dim st As ChtMachineDaySummaryTimes = dps.GetSummaryTimes(MachineTool)
                ' Whatever the point set returns is cached, Nothing included, and is then returned
                ' for that frame without another lookup.
                _SummaryTimes.Add(timeFrame, st)
            End If
            '
            If _SummaryTimes.ContainsKey(timeFrame) Then
                Return _SummaryTimes(timeFrame)
            Else
                Return Nothing
            End If
        End Function
        ''' <summary>
        ''' Does nothing for a time frame without summary times, so the payload simply lacks those
        ''' entries.
        ''' </summary>
        Private Sub GeneratePayloadEntriesForTimespan(ByVal section As ETimeSection, ByVal timeFrame As ETimeFrame)
            '
            Dim st As ChtMachineDaySummaryTimes = GetSummaryTimes(timeFrame)
            If st Is Nothing Then Exit Sub
            '
            Select Case section
                Case ETimeSection.OEE, ETimeSection.OOE, ETimeSection.TEEP
                    GeneratePayloadEntriesForTimespanOEE(section, timeFrame, st)
                Case ETimeSection.PartsTime
                    GeneratePayloadEntriesForTimespanPartsTime(timeFrame, st)
            End Select
        End Sub
        '
        Private Sub GeneratePayloadEntriesForTimespanOEE(ByVal section As ETimeSection, ByVal timeFrame As ETimeFrame, ByVal st As ChtMachineDaySummaryTimes)
            '
            Dim prefixSection As String = section.ToString
            ' Entry name is section, then time prefix, then suffix: section OEE with Week gives
            ' OEEWeek and OEEWeekAvailability, while Today2 gives OEE and OEEAvailability.
            Dim prefixTime As String = TimeFrameToPrefix(timeFrame)
            '
            'Build the entries for the HeaderText. Suffix is empty for the main signature
            'entry, and uses the ETimeSpanEntry name for the individual elements.
            'Parse the actual value for the parent/child pair
            For Each tsEntry As ETimeSpanEntry In [Enum].GetValues(GetType(ETimeSpanEntry))
                Dim suffix As String = ""
                Select Case tsEntry
                    Case ETimeSpanEntry.OEE
                    Case Else
                        suffix = tsEntry.ToString
                End Select
                '
                Dim entryName As String = prefixSection & prefixTime & suffix
                Dim entryValue As String = GeneratePayloadEntriesForTimespanOEEValue(section, tsEntry, st)
                ' Empty values are skipped, as in the other entry generators.
                If entryValue.Length > 0 Then Me.AddEntry(entryName, entryValue)
            Next
        End Sub
        ''' <summary>
        ''' Today2 maps to an empty prefix so its entries carry the bare names; Yesterday, Week and
        ''' Month use their own names as the prefix.
        ''' </summary>
        Private Function TimeFrameToPrefix(ByVal timeFrame As ETimeFrame) As String
            Dim prefixTime As String
            Select Case timeFrame
                Case ETimeFrame.Today2
                    prefixTime = ""
                Case Else
                    prefixTime = timeFrame.ToString
            End Select
            Return prefixTime
        End Function
        ''' <summary>
        ''' Picks the effectiveness or availability figure for the section and renders it as a whole
        ''' percentage: 0.857 becomes 85.7 and then "86".
        ''' </summary>
        Private Function GeneratePayloadEntriesForTimespanOEEValue(ByVal section As ETimeSection, ByVal tsEntry As ETimeSpanEntry, ByVal st As ChtMachineDaySummaryTimes) As String
            '
            Dim value As Double = 0
            Select Case tsEntry
                Case ETimeSpanEntry.OEE
                    Select Case section
                        Case ETimeSection.OEE
                            value = st.EquipmentEffectiveness
                        Case ETimeSection.OOE
                            value = st.OperationsEffectiveness
                        Case ETimeSection.TEEP
                            value = st.Teep
                    End Select
                    ' For a section outside the three listed, value stays 0 and the result is "0".
                    value = value * 100
                    Return value.ToString("0")

                Case ETimeSpanEntry.Availability
                    Select Case section
                        Case ETimeSection.OEE
                            value = st.EquipmentAvailability
                        Case ETimeSection.OOE
                            value = st.OperationsAvailability
                        Case ETimeSection.TEEP
                            value = st.TeepAvailability
                    End Select
                    value = value * 100
                    Return value.ToString("0")
                Case Else
                    ' Reached only for an entry not listed above; the caller then skips the empty
                    ' text.
                    Return ""
            End Select
        End Function
        ''' <summary>
        ''' Adds one entry per EPartsTimeEntry value, named with the time prefix and the enum name,
        ''' for example WeekGoodParts, or just GoodParts for Today2.
        ''' </summary>
        Private Sub GeneratePayloadEntriesForTimespanPartsTime(ByVal timeFrame As ETimeFrame, ByVal st As ChtMachineDaySummaryTimes)
            Dim prefixTime As String = TimeFrameToPrefix(timeFrame)
            ' Shared across iterations; each case that reads it assigns it first.
            Dim value As Double = 0
            'Build the entries for the HeaderText. The entry name is the time prefix
            'followed by the EPartsTimeEntry name for the individual elements.
            'Parse the actual value for the parent/child pair
            For Each oPEntry As EPartsTimeEntry In [Enum].GetValues(GetType(EPartsTimeEntry))
                Dim suffix As String = oPEntry.ToString
                '
                Dim entryName As String = prefixTime & suffix
                Dim entryValue As String = ""
                Select Case oPEntry
                    Case EPartsTimeEntry.Performance
                        ' Performance and Quality are ratios scaled to whole percentages; the
                        ' minute values are rounded to whole numbers by the format "0".
                        value = st.Performance * 100
                        entryValue = value.ToString("0")
                    Case EPartsTimeEntry.OperatingMinutes
                        value = st.OperatingMinutes
                        entryValue = value.ToString("0")
                    Case EPartsTimeEntry.NominalProductionMinutes
                        value = st.NominalProductionMinutes
                        entryValue = value.ToString("0")
                    Case EPartsTimeEntry.PlannedBreaksMinutes
                        value = st.PlannedBreaksMinutes
                        entryValue = value.ToString("0")
                    Case EPartsTimeEntry.UnplannedBreaksMinutes
                        value = st.UnplannedBreaksMinutes
                        entryValue = value.ToString("0")
                    Case EPartsTimeEntry.TimeInShiftMinutes
                        value = st.TimeInShiftMinutes
                        entryValue = value.ToString("0")
                    Case EPartsTimeEntry.TimeNotScheduled
                        value = st.TimeNotScheduledMinutes
                        entryValue = value.ToString("0")
                    Case EPartsTimeEntry.InterruptCount
                        ' The count comes from the summary's indexer, keyed by the interrupted
                        ' production role.
                        Dim count As Integer = st(MEvDataItemProperties.NormalizedUtilizationRoleId.InterruptedProduction)
                        entryValue = count.ToString
                    Case EPartsTimeEntry.Quality
                        value = st.Quality * 100
                        entryValue = value.ToString("0")
                    Case EPartsTimeEntry.BadParts
                        Dim qty As Integer = st.BadParts
                        entryValue = qty.ToString
                    Case EPartsTimeEntry.GoodParts
                        Dim qty As Integer = st.GoodParts
                        entryValue = qty.ToString
                    Case EPartsTimeEntry.Start
                        Dim dte As DateTime = st.BeginTime
                        ' Start and End are quoted and use the default DateTime text, which
                        ' depends on the current culture.
                        entryValue = StatusPayload.Quote(dte.ToString)
                    Case EPartsTimeEntry.End
                        Dim dte As DateTime = st.EndTime
                        entryValue = StatusPayload.Quote(dte.ToString)
                    Case EPartsTimeEntry.Elapsed
                        Dim ts As TimeSpan = st.TotalAvailableTime
                        ' Elapsed is the TimeSpan text, so 7 h 20 min gives 07:20:00, while
                        ' TotalHours gives the same span as a rounded number: 7.33 becomes "7".
                        entryValue = StatusPayload.Quote(ts.ToString)
                    Case EPartsTimeEntry.TotalHours
                        Dim ts As TimeSpan = st.TotalAvailableTime
                        value = ts.TotalHours
                        entryValue = value.ToString("0")
                End Select
                If entryValue.Length > 0 Then Me.AddEntry(entryName, entryValue)
            Next
        End Sub
        ''' <summary>
        ''' Any exception, including an unmapped time frame from TimeFrameToTimespan or a Nothing
        ''' PointsSets, yields Nothing, as does a timespan absent from the point sets.
        ''' </summary>
        Private Function GetPointsSet(ByVal timeFrame As ETimeFrame) As ChtByDaysDataPointsSet
            Try
                Dim ts As ChartParameters.EExportStatusTimespan = TimeFrameToTimespan(timeFrame)
                If PointsSets.ContainsKey(ts) Then
                    Return PointsSets(ts)
                End If
            Catch ex As Exception
                Return Nothing
            End Try
            Return Nothing
        End Function
        ''' <summary>
        ''' Month reads the LastMonth set and Week the SevenDaysEndingToday set; an ETimeFrame
        ''' without a case throws, which GetPointsSet catches.
        ''' </summary>
        Private Function TimeFrameToTimespan(ByVal timeFrame As ETimeFrame) As ChartParameters.EExportStatusTimespan
            Select Case timeFrame
                Case ETimeFrame.Today2
                    Return ChartParameters.EExportStatusTimespan.Today2
                Case ETimeFrame.Yesterday
                    Return ChartParameters.EExportStatusTimespan.Yesterday
                Case ETimeFrame.Month
                    Return ChartParameters.EExportStatusTimespan.LastMonth
                Case ETimeFrame.Week
                    Return ChartParameters.EExportStatusTimespan.SevenDaysEndingToday
                Case Else
                    Throw New ArgumentOutOfRangeException("timeFrame")
            End Select
        End Function
    End Class

    ''' <summary>
    ''' When MEvStatusRows.Refresh makes the row, this is its position in the parent's list.
    ''' </summary>
    Private _id As Integer = 0
    Private _Parent As MEvStatusRows = Nothing
    Private _typeId As ERowTypeId = ERowTypeId.Standard
    Private _DataItem As MEvDataItem = Nothing
    ''' <summary>
    ''' Only a default; both creators pass an explicit value.
    ''' </summary>
    Private _StandardRowId As EStandardRowId = EStandardRowId.OEE

    '
    Public Shared Function CreateStandardRow(ByVal id As Integer, ByVal parent As MEvStatusRows, ByVal standardRowId As EStandardRowId) As MEvStatusRow
        ' An undefined value, such as an integer cast to the enum, gives Nothing instead of a row.
        If [Enum].IsDefined(GetType(EStandardRowId), standardRowId) Then
            Return New MEvStatusRow(id, parent, ERowTypeId.Standard, Nothing, standardRowId)
        Else
            Return Nothing
        End If
    End Function
    '
    Public Shared Function CreateMachineEvent(ByVal id As Integer, ByVal parent As MEvStatusRows, ByVal oDI As MEvDataItem) As MEvStatusRow
        If Not oDI Is Nothing Then
            ' Machine event rows are stored with MostRecentEvent as their StandardRowId.
            Return New MEvStatusRow(id, parent, ERowTypeId.MachineEventDataItem, oDI, EStandardRowId.MostRecentEvent)
        Else
            Return Nothing
        End If
    End Function
    '
    Public Shared ReadOnly Property StandardRowIds() As ReadOnlyCollection(Of EStandardRowId)
        Get
            ' A new list is built on each access, in the order Enum.GetValues returns, which sorts
            ' by value: MostRecentEvent, then OEE.
            Dim values As New List(Of EStandardRowId)
            For Each rowId As EStandardRowId In [Enum].GetValues(GetType(MEvStatusRow.EStandardRowId))
                values.Add(rowId)
            Next
            Return values.AsReadOnly
        End Get
    End Property
    '
    Private Sub New()

    End Sub
    ''' <summary>
    ''' Sets every property through its private setter; used only by the two shared creators.
    ''' </summary>
    Private Sub New(ByVal id As Integer, ByVal parent As MEvStatusRows, ByVal typeId As ERowTypeId, ByVal oDI As MEvDataItem, ByVal standardRowId As EStandardRowId)
        Me.Id = id
        Me.Parent = parent
        Me.TypeId = typeId
        Me.DataItem = oDI
        Me.StandardRowId = standardRowId
    End Sub
    '
    'Saves the OEE status of one machine (table StatusMachine): the row of this
    'machine and payload type is updated, or inserted when there is none.
    '
    Public Function SaveOEEData(ByVal uf As UserFeedback, ByVal updateTime As Date, ByVal machineTool As MachineTool, ByVal oPointsSets As ChtByDaysDataPointsSets) As Boolean
        ' Any exception while building or saving is reported through uf and turned into False; a
        ' Nothing query array also gives False.
        Try
            Dim queries As String() = SaveOEEDataQueries(updateTime, machineTool, oPointsSets)
            If queries Is Nothing Then Return False
            ' Passed in a fixed order: exists query, insert query, update query.
            Return StatusPayload.SaveRow(queries(0), queries(1), queries(2))
        Catch ex As Exception
            uf.Message(Sfm800DbStructure.Common.FormatMessage(ex))
            Return False
        End Try
    End Function
    '
    'The exists, insert and update queries for the OEE status of one machine;
    'Nothing when they cannot be made.
    '
    Friend Function SaveOEEDataQueries(ByVal updateTime As Date, ByVal machineTool As MachineTool, ByVal oPointsSets As ChtByDaysDataPointsSets) As String()
        ' The payload receives this row's export columns, so only the columns this row supports
        ' shape its entries; the payload type is always baserecord.
        Dim payload As MachineStatusPayload = MachineStatusPayload.CreateOEEPayload(updateTime, machineTool, oPointsSets, EOEEPayloadType.baserecord, Columns)
        Dim queryExists As String = ""
        Dim queryInsert As String = ""
        Dim queryUpdate As String = ""
        ' The three strings are filled through ByRef parameters and returned in exists, insert,
        ' update order, which SaveOEEData relies on.
        If Not SaveOEEDataMakeQueryStrings(payload, queryExists, queryInsert, queryUpdate) Then Return Nothing
        Return New String() {queryExists, queryInsert, queryUpdate}
    End Function
    '
    'Generates a query string for verification of whether this record exists.
    'Generates the query for insertion of a new record and for update of an 
    'existing record.  
    'Hard-Coded for OEE.
    '
    'This process: 
    '   Builds the columns list for the insert
    '   Builds the values list for the insert
    '   Builds the name/value pairs for the update
    '
    Private Function SaveOEEDataMakeQueryStrings(ByVal payload As MachineStatusPayload, _
                                                 ByRef queryExists As String, _
                                                 ByRef queryInsert As String, _
                                                 ByRef queryUpdate As String) As Boolean
        '
        'Describes whether a previous name/value has been added
        Dim hasEntry As Boolean = False
        ' The three builders grow in step: column names, the values in the same order, and
        ' column=value pairs for the update.
        Dim entriesColumns As New System.Text.StringBuilder
        Dim entriesValues As New System.Text.StringBuilder
        Dim entriesUpdate As New System.Text.StringBuilder
        '
        Dim columnName As String
        Dim valueName As String
        '
        For Each oVRecID As EStatusMachineColumnId In [Enum].GetValues(GetType(EStatusMachineColumnId))
            ' Each column name is the enum name passed through SQLDelimit, so renaming an
            ' EStatusMachineColumnId member renames the column used.
            columnName = Sfm800DbStructure.Common.SQLDelimit(oVRecID.ToString)
            valueName = ""
            Select Case oVRecID
                Case EStatusMachineColumnId.LastUpdated
                    ' Text values go through SQLQuote and the time through SQLDateTime, while
                    ' MachineId is written as a bare number.
                    valueName = Sfm800DbStructure.Common.SQLDateTime(payload.UpdateTime)
                Case EStatusMachineColumnId.Machine
                    valueName = Sfm800DbStructure.Common.SQLQuote(payload.MachineTool.Name)
                Case EStatusMachineColumnId.MachineId
                    valueName = payload.MachineTool.Id.ToString
                Case EStatusMachineColumnId.Payload
                    ' The whole payload text, from payload.ToString, is stored as one quoted
                    ' value.
                    valueName = Sfm800DbStructure.Common.SQLQuote(payload.ToString)
                Case EStatusMachineColumnId.Program
                    valueName = Sfm800DbStructure.Common.SQLQuote(payload.ProgramName)
            End Select
            '
            'Separate from the previous name/value pair
            If hasEntry Then
                entriesColumns.Append(", ")
                entriesValues.Append(", ")
                entriesUpdate.Append(", ")
            Else
                hasEntry = True
            End If
            '
            'Build the query strings
            entriesColumns.Append(columnName)
            entriesValues.Append(valueName)
            entriesUpdate.AppendFormat("{0}={1}", columnName, valueName)
        Next
        '
        'Set the Update Criteria
        'MachineId-Program
        Dim qryCriteria As String
        '
        qryCriteria = "WHERE {0} = {1} AND {2} = {3}"
        ' The key is machine id and program: for machine 7 this reads WHERE MachineId = 7 AND
        ' Program = the quoted "baserecord", with the column names delimited by SQLDelimit.
        qryCriteria = String.Format(qryCriteria, _
                    Sfm800DbStructure.Common.SQLDelimit(EStatusMachineColumnId.MachineId.ToString), payload.MachineTool.Id, _
                    Sfm800DbStructure.Common.SQLDelimit(EStatusMachineColumnId.Program.ToString), Sfm800DbStructure.Common.SQLQuote(payload.ProgramName)
                    )
        '
        Dim tbl = Sfm800DbStructure.Common.SQLDelimit("StatusMachine")
        queryExists = String.Format("SELECT * FROM {0} {1}", tbl, qryCriteria)
        queryInsert = String.Format("INSERT INTO {0} ({1}) VALUES ({2})", tbl, entriesColumns.ToString, entriesValues.ToString)
        ' The update also sets MachineId and Program to the same values the WHERE clause matches,
        ' so the key of the row does not change.
        queryUpdate = String.Format("UPDATE {0} SET {1} {2}", tbl, entriesUpdate.ToString, qryCriteria)
        '
        Debug.Print("Query Exists: " & queryExists)
        Debug.Print("Query Insert: " & queryInsert)
        Debug.Print("Query Update: " & queryUpdate)
        '
        Return (queryExists.Length > 0) And (queryInsert.Length > 0) And (queryUpdate.Length > 0)
    End Function
    '
    'Describes whether this row renders the specific StatusColumn
    Public Function SupportsColumn(ByVal columnId As MEvStatusColumn.EColumnId) As Boolean
        ' An undefined column id is supported by no row.
        If [Enum].IsDefined(GetType(MEvStatusColumn.EColumnId), columnId) Then
            Return SupportsColumn(columnId, TypeId, StandardRowId)
        Else
            Return False
        End If
    End Function
    Private Function SupportsColumn(ByVal columnId As MEvStatusColumn.EColumnId, ByVal typeId As ERowTypeId, ByVal standardRowId As EStandardRowId) As Boolean
        ' Machine event rows are judged as if they were the MostRecentEvent standard row.
        Select Case typeId
            Case ERowTypeId.Standard
                Return SupportsColumn(columnId, standardRowId)
            Case ERowTypeId.MachineEventDataItem
                Return SupportsColumn(columnId, EStandardRowId.MostRecentEvent)
            Case Else
                Return False
        End Select
    End Function
    ''' <summary>
    ''' Machine is rendered by every row; the Export_ columns only by the OEE row; ChtUrl only by
    ''' rows with a data item, which means machine event rows; any other column only by the
    ''' MostRecentEvent row and the machine event rows.
    ''' </summary>
    Private Function SupportsColumn(ByVal columnId As MEvStatusColumn.EColumnId, ByVal standardRowId As EStandardRowId) As Boolean
        Select Case columnId
            Case MEvStatusColumn.EColumnId.Machine
                Return True
            Case MEvStatusColumn.EColumnId.Export_MachineCostRates, _
                MEvStatusColumn.EColumnId.Export_OEE_Month, _
                MEvStatusColumn.EColumnId.Export_OOE_Month, _
                MEvStatusColumn.EColumnId.Export_TEEP_Month, _
                MEvStatusColumn.EColumnId.Export_PartsTime_Month, _
                MEvStatusColumn.EColumnId.Export_OEE_Week, _
                MEvStatusColumn.EColumnId.Export_OOE_Week, _
                MEvStatusColumn.EColumnId.Export_TEEP_Week, _
                MEvStatusColumn.EColumnId.Export_PartsTime_Week, _
                MEvStatusColumn.EColumnId.Export_OEE_Yesterday, _
                MEvStatusColumn.EColumnId.Export_OOE_Yesterday, _
                MEvStatusColumn.EColumnId.Export_TEEP_Yesterday, _
                MEvStatusColumn.EColumnId.Export_PartsTime_Yesterday, _
                MEvStatusColumn.EColumnId.Export_OEE_Today2, _
                MEvStatusColumn.EColumnId.Export_OOE_Today2, _
                MEvStatusColumn.EColumnId.Export_TEEP_Today2, _
                MEvStatusColumn.EColumnId.Export_PartsTime_Today2
                Return standardRowId = EStandardRowId.OEE
            Case MEvStatusColumn.EColumnId.ChtUrl
                ' The standardRowId argument plays no part here; only DataItem decides.
                Return Not DataItem Is Nothing
            Case Else
                Return standardRowId = EStandardRowId.MostRecentEvent
        End Select
    End Function
    '
    Public Property Id As Integer
        Get
            Return _id
        End Get
        Private Set(ByVal value As Integer)
            _id = value
        End Set
    End Property
    '
    Public Property Parent As MEvStatusRows
        Get
            Return _Parent
        End Get
        Private Set(ByVal value As MEvStatusRows)
            _Parent = value
        End Set
    End Property
    '
    Public Property TypeId As ERowTypeId
        Get
            Return _typeId
        End Get
        Private Set(ByVal value As ERowTypeId)
            _typeId = value
        End Set
    End Property
    '
    Public Property DataItem As MEvDataItem
        Get
            Return _DataItem
        End Get
        Private Set(ByVal value As MEvDataItem)
            _DataItem = value
        End Set
    End Property
    '
    Public Property StandardRowId As EStandardRowId
        Get
            Return _StandardRowId
        End Get
        Private Set(ByVal value As EStandardRowId)
            _StandardRowId = value
        End Set
    End Property
    '
    Private m_ExportColumns As MEvStatusColumns = Nothing
    '
    Private ReadOnly Property ExportColumns() As MEvStatusColumns
        Get
            ' Created once per row, on first use, and bound to this row.
            If m_ExportColumns Is Nothing Then
                m_ExportColumns = MEvStatusColumns.Create(Me)
            End If
            Return m_ExportColumns
        End Get
    End Property
    Private ReadOnly Property Columns() As ReadOnlyCollection(Of MEvStatusColumn)
        Get
            ' Refreshed on every read before being wrapped read-only, so each save sees the
            ' current column set.
            ExportColumns.Refresh()
            Return ExportColumns.AsReadOnly
        End Get
    End Property
End Class
'
'Used to populate MEvDataValueCollections
Public MustInherit Class MEvValueCollection
    Inherits List(Of MEvDataValue)

    '
    Public MustOverride ReadOnly Property DataValueDefaultValue() As MEvDataValue
    ''' <summary>
    ''' Derived collections supply the default value and the lookup by label, while the base List
    ''' holds the values themselves.
    ''' </summary>
    Public MustOverride Function DataValueItemByLabel(ByVal strLabel As String) As MEvDataValue
    ''' <summary>
    ''' Derived collections define how their values are reloaded.
    ''' </summary>
    Public MustOverride Sub Refresh()
    '
End Class
