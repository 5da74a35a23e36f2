' Builds the series of a by-days chart. The constructor copies the session data points, chooses
' the number of day segments and series from the filter display mode and the style, and creates
' one Cht7DayDataPoints per series covering its slice of the range. Session counts per normalized
' utilization role are computed on the first SessionCount access and then cached.
Option Explicit On
Option Infer Off

Imports System.Collections.ObjectModel

''' <summary>
'''  7 day data points set
''' </summary>
Public Class Cht7DayDataPointsSet
    Inherits ChtByDaysDataPointsSet

    Private Const m_intcAvailableRows As Integer = 65534
    Private Const m_intcMinutesPerHour As Integer = 60
    Private Const m_intcHoursPerDay As Integer = 24
    ''' <summary>
    ''' 1440 minutes per day, used to compute the segment bounds in the constructor.
    ''' </summary>
    Private Const m_intcMinutesPerDay As Integer = m_intcMinutesPerHour * m_intcHoursPerDay
    Private Const m_intcNumberOfDays As Integer = 7   ' Displayed days
    Private Const m_intcNumberOfMajorUnits As Integer = 8    ' 7 day segments
    Private Const m_intcInvalidRow As Integer = -1
    Private Const m_intcAllocationBlockSize As Integer = 2 ^ 7

    Private m_intNumberOfDaySegments As Integer
    Private m_intNumberOfSeries As Integer
    Private m_enmDataClass As ChtByDaysDataPoint.EDataClass = ChtByDaysDataPoint.EDataClass.MachineEvent

    Private Sub New(ByVal enmDataClass As ChtByDaysDataPoint.EDataClass, ByVal oItems As ReadOnlyCollection(Of MEvSessionDataPoint), ByVal dtmStart As Date, ByVal dtmEnd As Date, ByVal shift As MEvShift, ByVal oCategories As Cht7DayDataCategories, ByVal styleId As MEvDataPoints.StyleId)
        MyBase.New(oCategories, styleId, dtmStart, dtmEnd, shift)
        Dim dtmBegin, dtmFinish As DateTime
        Dim intDay, intOffset, intRowBase As Integer
        Dim enmDisplayMode As ChartFilter.EDisplayMode

        ' The list is refilled from oItems. A Nothing oItems leaves it empty.
        SessionDataPoints.Clear()
        If (Not (oItems Is Nothing)) Then
            SessionDataPoints.AddRange(oItems)
        End If
        DataClass = enmDataClass
        ' The global filter display mode overrides the style. Special_1Day gives 24 segments and
        ' 24 series, and because each offset divides by 24 to day 0, they are the 24 hours of the
        ' first day.
        enmDisplayMode = modUtility.Parameters.Filter.DisplayMode
        If (enmDisplayMode = ChartFilter.EDisplayMode.Special_1Day) Then
            NumberOfDaySegments = Cht7DayDataPointsSet.m_intcHoursPerDay
            NumberOfSeries = Me.NumberOfDaySegments
        Else
            ' A style that matches no case leaves both counts at 0, which sends construction to
            ' the single-series branch below.
            Select Case (styleId)
                Case (MEvDataPoints.StyleId.s1Day)
                    NumberOfDaySegments = 1
                    Me.NumberOfSeries = 1
                Case (MEvDataPoints.StyleId.s7Day)
                    NumberOfDaySegments = 1
                    Me.NumberOfSeries = Cht7DayDataPointsSet.m_intcNumberOfDays * Me.NumberOfDaySegments
                Case (MEvDataPoints.StyleId.s30Day)
                    NumberOfDaySegments = 1
                    Me.NumberOfSeries = 1
                Case (MEvDataPoints.StyleId.s24Hour)
                    NumberOfDaySegments = 1
                    Me.NumberOfSeries = 1
            End Select
        End If
        ' Each offset maps to a day and a segment within that day. Example for s7Day with 1
        ' segment: offset 3 gives day 3 and segment 0, spanning dtmStart plus 3 days to plus 1440
        ' minutes. Example for Special_1Day: offset 13 gives day 0, running from 780 to 840
        ' minutes past dtmStart, which is 13:00 to 14:00.
        If (NumberOfSeries > 1) Then
            For intOffset = SeriesOffsetFirst To SeriesOffsetLast
                intDay = intOffset \ Me.NumberOfDaySegments
                intRowBase = intOffset Mod Me.NumberOfDaySegments
                dtmBegin = DateAdd("n", (Cht7DayDataPointsSet.m_intcMinutesPerDay * intRowBase) \ Me.NumberOfDaySegments, DateAdd("d", intDay, dtmStart))
                dtmFinish = DateAdd("n", (Cht7DayDataPointsSet.m_intcMinutesPerDay * (intRowBase + 1)) \ Me.NumberOfDaySegments, DateAdd("d", intDay, dtmStart))
                Me.DataPointsSet.Add(Cht7DayDataPoints.Create(Me, DataClass, intOffset, dtmBegin, dtmFinish, shift))    ' includes blank series
            Next intOffset
        Else
            ' A single series at offset 0 spans the whole range from dtmStart to dtmEnd.
            Me.DataPointsSet.Add(Cht7DayDataPoints.Create(Me, DataClass, 0, dtmStart, dtmEnd, shift))    ' includes blank series
        End If
    End Sub
    ''' <summary>
    ''' A Nothing oCategories yields Nothing instead of a set.
    ''' </summary>
    Public Shared Function Create(ByVal enmDataClass As ChtByDaysDataPoint.EDataClass, ByVal oItems As ReadOnlyCollection(Of MEvSessionDataPoint), ByVal dtmStart As Date, ByVal dtmEnd As Date, ByVal shift As MEvShift, ByVal oCategories As Cht7DayDataCategories, ByVal styleId As MEvDataPoints.StyleId) As Cht7DayDataPointsSet
        If (oCategories Is Nothing) Then
            Return Nothing
        End If
        Return New Cht7DayDataPointsSet(enmDataClass, oItems, dtmStart, dtmEnd, shift, oCategories, styleId)
    End Function

    ''' <summary>
    ''' Zeroes every role slot, then counts each session that has a data item under its normalized
    ''' role. Sessions without a data item are not counted. The sessions are filled only in the
    ''' constructor, so counting runs once and stays valid.
    ''' </summary>
    Private Sub CountSessions()
        Dim eutypList As Array
        Dim nurid As MEvDataItemProperties.NormalizedUtilizationRoleId
        Dim oItem As MEvDataItem
        Dim session As MEvSessionDataPoint
        Dim eutypFor As MEvDataItemProperties.NormalizedUtilizationRoleId

        If (Not Me.IsCountSessionsComplete) Then
            eutypList = [Enum].GetValues(GetType(MEvDataItemProperties.NormalizedUtilizationRoleId))
            For Each nurid In eutypList
                Me._aCountSessions(nurid) = 0
            Next nurid
            For Each session In Me.SessionDataPoints
                oItem = session.DataItem
                If (Not (oItem Is Nothing)) Then
                    eutypFor = oItem.Properties.NormalizedUtilizationRole
                    Me._aCountSessions(eutypFor) += 1
                End If
            Next session
            Me.IsCountSessionsComplete = True
        End If
    End Sub
    Private ReadOnly SessionDataPoints As New List(Of MEvSessionDataPoint)
    ''' <summary>
    ''' There is one slot per NormalizedUtilizationRoleId value, indexed directly by the role value.
    ''' </summary>
    Private ReadOnly _aCountSessions([Enum].GetValues(GetType(MEvDataItemProperties.NormalizedUtilizationRoleId)).Length) As Integer
    Private IsCountSessionsComplete As Boolean = False
    ''' <summary>
    ''' As the default property, a role can be read as set(nurid).
    ''' </summary>
    Default Public Overrides ReadOnly Property SessionCount(ByVal nurid As MEvDataItemProperties.NormalizedUtilizationRoleId) As Integer
        Get
            Call CountSessions()
            Return Me._aCountSessions(nurid)
        End Get
    End Property

    Public Property NumberOfDaySegments As Integer
        Get
            Return Me.m_intNumberOfDaySegments
        End Get
        Private Set(value As Integer)
            Me.m_intNumberOfDaySegments = value
        End Set
    End Property
    Public Property NumberOfSeries As Integer
        Get
            Return Me.m_intNumberOfSeries
        End Get
        Private Set(value As Integer)
            Me.m_intNumberOfSeries = value
        End Set
    End Property
    Public ReadOnly Property SeriesOffsetFirst As Integer
        Get
            Return 0
        End Get
    End Property
    ''' <summary>
    ''' Equals NumberOfSeries minus 1, so it is -1 when there are no series.
    ''' </summary>
    Public ReadOnly Property SeriesOffsetLast As Integer
        Get
            Return Me.NumberOfSeries - 1
        End Get
    End Property
    Public Property DataClass As ChtByDaysDataPoint.EDataClass
        Get
            Return Me.m_enmDataClass
        End Get
        Private Set(value As ChtByDaysDataPoint.EDataClass)
            Me.m_enmDataClass = value
        End Set
    End Property

End Class ' Cht7DayDataPointsSet
