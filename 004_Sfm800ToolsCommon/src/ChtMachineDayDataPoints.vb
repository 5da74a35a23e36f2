' One chart bar for a single machine over a day, built from the first points object of a seven-day
' set, which supplies its data class, window and shift. When that points object is present, Points
' reads through to its list and AddEmpty writes into it. The bar label is built lazily on the
' first read of BarIdentifier, either as a data-item label or as a machine label. That same step
' sets the visibility and exception/normal flags, and OnListChanged makes it run again. Summary
' times are also computed lazily and cached.
Imports System.Collections.ObjectModel
Imports Sfm800ToolsCommon.Cht7DayDataPoints
Imports Sfm800ToolsCommon.Cht7DayDataPointsSet

Public Class ChtMachineDayDataPoints
  Inherits ChtByDaysDataPoints
  Private _dataItem As MEvDataItem = Nothing
#Region " DataItem "
  Public Property DataItem() As MEvDataItem
    Get
      Return _dataItem
    End Get
    Private Set(ByVal value As MEvDataItem)
      _dataItem = value
    End Set
  End Property
#End Region
#Region " DataPointsSet "
  Private _dataPointsSet As Cht7DayDataPointsSet = Nothing
  Public Property DataPointsSet() As Cht7DayDataPointsSet
    Get
      Return _dataPointsSet
    End Get
    Private Set(ByVal value As Cht7DayDataPointsSet)
      _dataPointsSet = value
    End Set
  End Property
#End Region
#Region " DataPoints "
  Private _dataPoints As Cht7DayDataPoints = Nothing
  Public Property DataPoints() As Cht7DayDataPoints
    Get
      Return _dataPoints
    End Get
    Private Set(ByVal value As Cht7DayDataPoints)
      _dataPoints = value
    End Set
  End Property
  ''' <summary>
  ''' Prefers the seven-day points' list when one is available; otherwise falls back to the base
  ''' list that Append fills.
  ''' </summary>
  Public Overrides ReadOnly Property Points As ReadOnlyCollection(Of ChtByDaysDataPoint)
    Get
      If DataPoints IsNot Nothing AndAlso DataPoints.Points IsNot Nothing Then _
        Return DataPoints.Points
      Return MyBase.Points
    End Get
  End Property
#End Region
#Region " MachineTool "
  Private _machineTool As MachineTool = Nothing
  Public Property MachineTool() As MachineTool
    Get
      Return _machineTool
    End Get
    Private Set(ByVal value As MachineTool)
      _machineTool = value
    End Set
  End Property
#End Region
#Region " Constructor "
  Private Sub New( _
    ByVal parent As ChtByDaysDataPointsSet, _
    ByVal enmDataClass As ChtByDaysDataPoint.EDataClass, _
    ByVal intOffset As Integer, _
    ByVal dtmBegin As Date, _
    ByVal dtmEnd As Date, _
    ByVal oShift As MEvShift, _
    ByVal oMachineTool As MachineTool, _
    ByVal o7DDPS As Cht7DayDataPointsSet, _
    ByVal o7DDP As Cht7DayDataPoints, _
    ByVal oDataItem As MEvDataItem, _
    ByVal enmBarIdentifierTypeId As EBarIdentifierTypeId, _
    ByVal enmReportTypeId As EReportTypeId _
  )
    MyBase.New(parent, enmDataClass, intOffset, dtmBegin, dtmEnd, oShift)
    MachineTool = oMachineTool
    DataPointsSet = o7DDPS
    DataPoints = o7DDP
    DataItem = oDataItem
    BarIdentifierTypeId = enmBarIdentifierTypeId
    ReportTypeId = enmReportTypeId
  End Sub
  Public Shared Function Create( _
    ByVal oMachineTool As MachineTool, _
    ByVal o7DDPS As Cht7DayDataPointsSet, _
    ByVal intOffset As Integer, _
    ByVal oDataItem As MEvDataItem, _
    ByVal barIdentifierTypeId As EBarIdentifierTypeId, _
    ByVal reportTypeId As EReportTypeId _
  ) As ChtMachineDayDataPoints
    ' Returns Nothing when the machine or the set is missing, the set is empty, or its first
    ' element is not a Cht7DayDataPoints.
    If oMachineTool Is Nothing OrElse o7DDPS Is Nothing OrElse _
       o7DDPS.DataPointsSet.Count = 0 _
    Then
      Return Nothing
    End If
    Dim o7DDP As Cht7DayDataPoints = _
        TryCast(o7DDPS.DataPointsSet.First, Cht7DayDataPoints)
    If o7DDP Is Nothing Then Return Nothing
    ' Data class, window and shift come from the first seven-day points object, and the seven-day
    ' set itself becomes Parent, not the set that CreateAndAdd adds this bar to; only the offset
    ' comes from the caller.
    Return New ChtMachineDayDataPoints( _
      o7DDPS, _
      o7DDP.DataClass, _
      intOffset, _
      o7DDP.BeginTime, _
      o7DDP.EndTime, _
      o7DDP.Shift, _
      oMachineTool, o7DDPS, o7DDP, oDataItem, barIdentifierTypeId, reportTypeId _
    )
  End Function
#End Region
  Public Enum EBarIdentifierTypeId As Integer
    Machine
    DataItem
  End Enum
  Public Enum EReportTypeId As Integer
    Chart
    Print
  End Enum
#Region " BarIdentifier "
  ''' <summary>
  ''' Builds the label on the first read or after OnListChanged; any type other than DataItem yields
  ''' the machine label.
  ''' </summary>
  Public Overrides ReadOnly Property BarIdentifier() As Object
    Get
      If Not IsInitializedBarIdentifier Then InitializeBarIdentifier()
      Select Case BarIdentifierTypeId
        Case EBarIdentifierTypeId.DataItem
          Return BarIdentifierDataItem
      End Select
      Return BarIdentifierMachineTool
    End Get
  End Property
#Region " BarIdentifierDataItem "
  Private Property IsInitializedBarIdentifier() As Boolean
    Get
      Return _IsInitializedBarIdentifier
    End Get
    Set(ByVal Value As Boolean)
      _IsInitializedBarIdentifier = Value
    End Set
  End Property
  Private _IsInitializedBarIdentifier As Boolean = False
  ''' <summary>
  ''' IsBarVisible, HasExceptionPoints and HasNormalPoints are set only during this initialization,
  ''' so they stay False until BarIdentifier or SetName has been read.
  ''' </summary>
  Private Sub InitializeBarIdentifier()
    Select Case BarIdentifierTypeId
      Case EBarIdentifierTypeId.DataItem
        IsInitializedBarIdentifier = InitializeBarIdentifierDataItem()
      Case Else
        IsInitializedBarIdentifier = InitializeBarIdentifierMachineTool()
    End Select
  End Sub
  Private Function InitializeBarIdentifierDataItem() As Boolean
    Dim sumTimeRunChangeoverException As TimeSpan = TimeSpan.Zero
    Dim sumTimeOutsideScheduledDowntime As TimeSpan = TimeSpan.Zero
    Dim blnHasException As Boolean = False
    Dim blnHasNotException As Boolean = False
    Dim hasRunChangeoverScheduledDowntimePoints As Boolean = False
    ' Every point must have a Category, since its SessionSeriesCategoryId is read unconditionally.
    For Each current As ChtByDaysDataPoint In Points
      Select Case current.Category.SessionSeriesCategoryId
        ' Only run points add to the run total, make the bar visible and decide between exception
        ' and normal through IsException.
        Case _
            MEvDataPoints.ESeriesCategory.Run, _
            MEvDataPoints.ESeriesCategory.ExceptionRun
          If current.Category.IsException Then
            blnHasException = True
          Else
            blnHasNotException = True
          End If
          sumTimeRunChangeoverException = sumTimeRunChangeoverException.Add(current.ActualDuration)
          hasRunChangeoverScheduledDowntimePoints = True
      End Select
      ' Every point except scheduled downtime adds to the denominator, run points included; for
      ' example 2 h of run points, 1 h of other points and 1 h of scheduled downtime give 2 h over
      ' 3 h.
      Select Case current.Category.SessionSeriesCategoryId
        Case MEvDataPoints.ESeriesCategory.ScheduledDowntime, MEvDataPoints.ESeriesCategory.ExceptionScheduledDowntime
        Case Else
          sumTimeOutsideScheduledDowntime = sumTimeOutsideScheduledDowntime.Add(current.ActualDuration)
      End Select
    Next
    ' Drops the fraction of a second and then rounds half up: 01:02:03.600 becomes 01:02:04, and
    ' 01:02:03.400 becomes 01:02:03.
    Dim scheduledTime As TimeSpan = New TimeSpan( _
      sumTimeRunChangeoverException.Days, _
      sumTimeRunChangeoverException.Hours, _
      sumTimeRunChangeoverException.Minutes, _
      sumTimeRunChangeoverException.Seconds _
    )
    If sumTimeRunChangeoverException.Milliseconds >= 500 Then _
      scheduledTime = scheduledTime.Add(TimeSpan.FromSeconds(1))
    MyIsBarVisible = hasRunChangeoverScheduledDowntimePoints
    MyHasExceptionPoints = blnHasException
    MyHasNormalPoints = blnHasNotException
    Dim sb As New System.Text.StringBuilder
    sb.AppendLine(DataItem.ItemName)
    ' The second line is the rounded run time and its share; for example 2 h over 3 h prints
    ' "02:00:00 (66.667%)".
    sb.AppendFormat( _
      "{0} ({1})", _
      scheduledTime.ToString(), _
      (sumTimeRunChangeoverException.TotalSeconds / sumTimeOutsideScheduledDowntime.TotalSeconds).ToString("0.0##%") _
    )
    BarIdentifierDataItem = sb.ToString
    Return True
  End Function
#End Region
#Region " BarIsVisible "
#Region " MyIsBarVisible "
  Public Property MyIsBarVisible() As Boolean
    Get
      Return _blnIsBarVisible
    End Get
    Private Set(ByVal Value As Boolean)
      _blnIsBarVisible = Value
    End Set
  End Property
  Private _blnIsBarVisible As Boolean = False
#End Region
#End Region
#Region " CategoryTimes "
  Public Function GetSummaryText() As ChtMachineDaySummaryText
    Return SummaryTimes.GetSummaryText
  End Function
  ''' <summary>
  ''' Built on the first read from this bar's machine, window and shift, then cached; assigning
  ''' Nothing makes the next read build it again.
  ''' </summary>
  Public Property SummaryTimes() As ChtMachineDaySummaryTimes
    Get
      If _summaryTimes Is Nothing Then
        SummaryTimes = ChtMachineDaySummaryTimes.Create( _
          MachineTool, _
          Me, _
          BeginTime, _
          EndTime, _
          Shift)
      End If
      Return _summaryTimes
    End Get
    Set(ByVal Value As ChtMachineDaySummaryTimes)
      _summaryTimes = Value
    End Set
  End Property
  Private _summaryTimes As ChtMachineDaySummaryTimes = Nothing
#End Region
#Region " BarIdentifierMachineTool "
#Region " ReportTypeId "
  Private Property ReportTypeId() As EReportTypeId
    Get
      Return m_ReportTypeId
    End Get
    Set(ByVal Value As EReportTypeId)
      m_ReportTypeId = Value
    End Set
  End Property
  Private m_ReportTypeId As EReportTypeId = EReportTypeId.Chart
#End Region
  ''' <summary>
  ''' Reading SummaryTimes here builds the summary if it has not been built yet; Print reports add
  ''' no name line.
  ''' </summary>
  Private Function InitializeBarIdentifierMachineTool() As Boolean
    Dim sb As New System.Text.StringBuilder()
    Dim machineName As String = MachineTool.Name
    Select Case ReportTypeId
      Case EReportTypeId.Chart
        ' An EquipmentEffectiveness of 0.8532 prints as the machine name followed by "(OEE:
        ' 85.32%)".
        sb.AppendLine(machineName & " (OEE: " & SummaryTimes.EquipmentEffectiveness.ToString("00.00%") & ")")
      Case Else
    End Select
    ' The user line is added only when Parameters.IsUpdateable is True and a user is logged in.
    If Parameters.IsUpdateable Then
      Dim oUser As SfUser = MachineTool.GetLoggedInUser
      If oUser IsNot Nothing Then _
        sb.AppendLine(String.Format("User: {0}", oUser.UserName))
    End If
    BarIdentifierMachineTool = sb.ToString()
    ' Machine bars are always visible and claim both exception and normal points, whatever the
    ' points hold.
    MyIsBarVisible = True
    MyHasExceptionPoints = True
    MyHasNormalPoints = True
    Return True
  End Function
#End Region
#Region " BarIdentifierTypeId "
  Public Property BarIdentifierTypeId() As EBarIdentifierTypeId
    Get
      Return _barIdentifierTypeId
    End Get
    Private Set(ByVal Value As EBarIdentifierTypeId)
      _barIdentifierTypeId = Value
    End Set
  End Property
  ''' <summary>
  ''' With no initializer, the default is the first member, Machine, though the constructor always
  ''' assigns a value.
  ''' </summary>
  Private _barIdentifierTypeId As EBarIdentifierTypeId
#End Region
#Region " BarIdentifierDataItem "
  Private Property BarIdentifierDataItem() As String
    Get
      Return _BarIdentifierDataItem
    End Get
    Set(ByVal Value As String)
      _BarIdentifierDataItem = Value
    End Set
  End Property
  Private _BarIdentifierDataItem As String = ""
#End Region
#Region " BarIdentifierMachineTool "
  Private Property BarIdentifierMachineTool() As String
    Get
      Return _BarIdentifierMachineTool
    End Get
    Set(ByVal Value As String)
      _BarIdentifierMachineTool = Value
    End Set
  End Property
  Private _BarIdentifierMachineTool As String = ""
#End Region
#End Region
#Region " AddEmpty "
  ''' <summary>
  ''' Returns Nothing when Empty yields nothing; otherwise the point goes into the seven-day points
  ''' when present, or else into this bar's own list through Append.
  ''' </summary>
  Public Function AddEmpty() As ChtByDaysDataPoint
    Dim p As ChtByDaysDataPoint = ChtByDaysDataPoint.Empty(DataClass)
    If p IsNot Nothing Then
      If DataPoints IsNot Nothing Then
        DataPoints.Append(p)
      Else
        Append(p)
      End If
      Return p
    Else
      Return Nothing
    End If
  End Function
#End Region
#Region " HasExceptionPoints "
#Region " MyHasExceptionPoints "
  Public Property MyHasExceptionPoints() As Boolean
    Get
      Return _blnHasExceptionPoints
    End Get
    Private Set(ByVal Value As Boolean)
      _blnHasExceptionPoints = Value
    End Set
  End Property
  Private _blnHasExceptionPoints As Boolean = False
#End Region
#End Region
#Region " HasNormalPoints "
#Region " MyHasNormalPoints "
  Public Property MyHasNormalPoints() As Boolean
    Get
      Return _blnHasNormalPoints
    End Get
    Private Set(ByVal Value As Boolean)
      _blnHasNormalPoints = Value
    End Set
  End Property
  Private _blnHasNormalPoints As Boolean = False
#End Region
#End Region
  ''' <summary>
  ''' Clears the flag so that the next BarIdentifier read rebuilds the label and the visibility
  ''' flags.
  ''' </summary>
  Protected Overrides Sub OnListChanged()
    IsInitializedBarIdentifier = False
  End Sub
  Public Overrides ReadOnly Property HasExceptionPoints() As Boolean
    Get
      Return MyHasExceptionPoints
    End Get
  End Property
  Public Overrides ReadOnly Property HasNormalPoints() As Boolean
    Get
      Return MyHasNormalPoints
    End Get
  End Property
  Public Overrides ReadOnly Property IsBarVisible() As Boolean
    Get
      Return MyIsBarVisible
    End Get
  End Property
  ''' <summary>
  ''' Reading SetName triggers the lazy label build as a side effect.
  ''' </summary>
  Public Overrides ReadOnly Property SetName As String
    Get
      Return BarIdentifier.ToString
    End Get
  End Property
  Public Overrides ReadOnly Property AssociatedMachineTool As MachineTool
    Get
      Return MachineTool
    End Get
  End Property
  Public Overrides ReadOnly Property HasAssociatedMachineTool As Boolean
    Get
      Return MachineTool IsNot Nothing
    End Get
  End Property

End Class
