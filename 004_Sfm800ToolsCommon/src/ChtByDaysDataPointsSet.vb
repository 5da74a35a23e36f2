''' <summary>
''' Abstract container for the bars of one by-days chart: DataPointsSet holds the
''' ChtByDaysDataPoints objects, and the set carries the categories, style, time window and shift
''' they share. GetSummaryTimes hands a read-only view of all bars, with the set's window and shift,
''' to ChtMachineDaySummaryTimes.Create, and GetSummaryText formats that result. Subclasses report a
''' session count per utilization role.
''' </summary>
Public MustInherit Class ChtByDaysDataPointsSet
  Public MustOverride ReadOnly Property SessionCount(ByVal nurid As MEvDataItemProperties.NormalizedUtilizationRoleId) As Integer
#Region " Property Categories "
  Private _categories As Cht7DayDataCategories = Nothing
  Public Property Categories() As Cht7DayDataCategories
    Get
      Return _categories
    End Get
    Private Set(ByVal Value As Cht7DayDataCategories)
      _categories = Value
    End Set
  End Property
#End Region
#Region " Property Style "
  Private _style As MEvDataPoints.StyleId = MEvDataPoints.StyleId.SevenDay
  Public Property Style() As MEvDataPoints.StyleId
    Get
      Return _style
    End Get
    Private Set(ByVal Value As MEvDataPoints.StyleId)
      _style = Value
    End Set
  End Property
#End Region
  ''' <summary>
  ''' Private, so subclasses must supply categories, style, window and shift through the protected
  ''' constructor.
  ''' </summary>
  Private Sub New()
  End Sub
  ''' <summary>
  ''' Public mutable list that subclasses and callers add bars to directly; its order is the order
  ''' handed to the summary.
  ''' </summary>
  Public DataPointsSet As New List(Of ChtByDaysDataPoints)
  Protected Sub New( _
    ByVal oCategories As Cht7DayDataCategories, _
    ByVal styleId As MEvDataPoints.StyleId, _
    ByVal dtmBegin As DateTime, _
    ByVal dtmEnd As DateTime, _
    ByVal oShift As MEvShift _
  )
    Categories = oCategories
    Style = styleId
    BeginTime = dtmBegin
    EndTime = dtmEnd
    Shift = oShift
  End Sub
  Public Enum EChtByDaysDataPointsSetTypeId As Integer
    ''' <summary>Seven days of one machine</summary>
    By7DaysOneMachine = 0
    ''' <summary>One day of n machines summary only</summary>
    By1DaySummaryNMachines = 1
    ''' <summary>One day of one machine with details</summary>
    By1DayDetailsOneMachine = 2
    PreprocessGeneral = 3
    ''' <summary>
    ''' Used to calculate average uptime percentage and
    ''' average utilization percentage
    ''' </summary>
    PreprocessOEEData = 4
    ''' <summary>
    ''' Used to calculate average uptime percentage and
    ''' average utilization percentage
    ''' </summary>
    PreprocessOEEReport = 5
    ''' <summary>
    ''' Used to calculate averages for performance
    ''' </summary>
    PreprocessPerformanceData = 6
    ''' <summary>
    ''' Used to calculate averages for performance
    ''' </summary>
    PreprocessPerformanceReport = 7
    ''' <summary>
    ''' Alias with the same value as By1DaySummaryNMachines, so the two compare equal and cannot be
    ''' told apart at run time.
    ''' </summary>
    By1DaySummaryOneMachine = By1DaySummaryNMachines
  End Enum

#Region " Property BeginTime "
  ''' <summary>
  ''' Nothing on a DateTime gives its default value, DateTime.MinValue, until the constructor
  ''' assigns the real begin.
  ''' </summary>
  Private _BeginTime As DateTime = Nothing
  Public Property BeginTime() As DateTime
    Get
      Return _BeginTime
    End Get
    Private Set(ByVal Value As DateTime)
      _BeginTime = Value
    End Set
  End Property
#End Region
#Region " Property EndTime "
  Private _EndTime As DateTime = Nothing
  Public Property EndTime() As DateTime
    Get
      Return _EndTime
    End Get
    Private Set(ByVal Value As DateTime)
      _EndTime = Value
    End Set
  End Property
#End Region
#Region " Property Shift "
  Private _Shift As MEvShift = MEvShift.CreateNoShift
  Public Property Shift() As MEvShift
    Get
      Return _Shift
    End Get
    Private Set(ByVal Value As MEvShift)
      ' Unlike the per-bar Shift, a Nothing value is stored as is here.
      _Shift = Value
    End Set
  End Property
#End Region
  ''' <summary>
  ''' Builds a fresh summary on every call; nothing is cached between calls.
  ''' </summary>
  Public Function GetSummaryTimes(ByVal machineTool As MachineTool) As ChtMachineDaySummaryTimes
    Return ChtMachineDaySummaryTimes.Create( _
        machineTool, (DataPointsSet.AsReadOnly()), _
        BeginTime, EndTime, Shift _
      )
  End Function
  Public Function GetSummaryText(machineTool As MachineTool) As ChtMachineDaySummaryText
    Return GetSummaryTimes(machineTool).GetSummaryText
  End Function
End Class
''' <summary>
''' Keyed by export time span, holding one by-days set per span.
''' </summary>
Public Class ChtByDaysDataPointsSets
  Inherits Dictionary(Of ChartParameters.EExportStatusTimespan, ChtByDaysDataPointsSet)
End Class
