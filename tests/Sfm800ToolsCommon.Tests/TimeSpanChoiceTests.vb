' The date range a chart filter takes from its time-span choice (ChartFilter.RefreshTimeSpan), and
' the choice each export timespan maps to.
Public Class TimeSpanChoiceTests

    ' Wednesday; weeks start on Sunday (the configuration default).
    Private Shared ReadOnly Now As New DateTime(2025, 3, 12, 10, 0, 0)

    ' The settings are read from the primary database, which OleDb cannot reach here, so every
    ' setting is given its default as if the database held it.
    ' A start of day, when given, replaces the default of midnight.
    Private Shared Sub UseDefaultConfiguration(Optional startOfDay As Object = Nothing)
        Dim cfg As SfConfiguration = Utility.MyData.Configuration
        ' The field definitions are non-public, so they are reached by name through reflection,
        ' and renaming the field or the enum breaks this helper at run time.
        Dim fi = GetType(SfConfiguration).GetField("m_afdsFieldDefs", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim defs = DirectCast(fi.GetValue(cfg), Array)
        ' The enum value of the start-of-day property is used as its index in the definitions
        ' array.
        Dim startOfDayId = CInt([Enum].Parse(GetType(SfConfiguration).GetNestedType("EPropertyId", BindingFlags.NonPublic), "ReportFilterStartOfDayTime"))
        For i = 0 To defs.Length - 1
            ' Each definition is a value type, so it is boxed here, changed through reflection on
            ' the box and written back with SetValue; without the write-back the array keeps the
            ' old copy.
            Dim d = DirectCast(defs.GetValue(i), ValueType)
            Dim t = d.GetType()
            t.GetField("Value").SetValue(d, If(i = startOfDayId AndAlso startOfDay IsNot Nothing, startOfDay, t.GetField("DefaultValue").GetValue(d)))
            ' Setup is True so that each definition counts as loaded.
            t.GetField("Setup").SetValue(d, True)
            defs.SetValue(d, i)
        Next
    End Sub

    ''' <summary>
    ''' Builds a filter with the given choice and stored dates of 2 and 5 January 2024, then
    ''' refreshes it at the fixed Wednesday; only choices that copy the stored dates use them.
    ''' </summary>
    Private Shared Function Refreshed(choice As String) As ChartFilter
        UseDefaultConfiguration()
        Dim f = ChartFilter.FromXmlElement("",
            <Report3Filter>
                <TimeSpan>
                    <Choice><%= choice %></Choice>
                    <StartOfDayTimeStyle>Standard</StartOfDayTimeStyle>
                    <YearQuarterMonthStyle>Calendar</YearQuarterMonthStyle>
                    <StartDate Enabled="true">2024-01-02</StartDate>
                    <EndDate Enabled="true">2024-01-05</EndDate>
                </TimeSpan>
            </Report3Filter>)
        f.RefreshTimeSpan(Now, Now)
        Return f
    End Function

    ''' <summary>
    ''' For Wednesday 12 March 2025 with Sunday weeks, LastWeek is Sunday 2 to Saturday 8 March, and
    ''' Last4Weeks goes back three more weeks to 9 February; a Nothing end means the range stays
    ''' open.
    ''' </summary>
    <Theory>
    <InlineData("Today", "2025-03-12", Nothing)>
    <InlineData("Yesterday", "2025-03-11", "2025-03-11")>
    <InlineData("LastFull7DaysIncludingToday", "2025-03-06", Nothing)>
    <InlineData("Previous7Days", "2025-03-05", "2025-03-11")>
    <InlineData("LastWeek", "2025-03-02", "2025-03-08")>
    <InlineData("Last4Weeks", "2025-02-09", "2025-03-08")>
    <InlineData("MonthCalendarPreviousMonth", "2025-02-01", "2025-02-28")>
    <InlineData("ThisQuarter", "2025-01-01", Nothing)>
    <InlineData("LastYear", "2024-01-01", "2024-12-31")>
    Public Sub RelativeChoiceSetsTheFilterRange(choice As String, startDate As String, endDate As String)
        Dim f = Refreshed(choice)
        Assert.True(f.EnabledTimeSpanStartDate)
        Assert.Equal(Date.Parse(startDate), f.TimeSpanStartDate)
        ' An open end shows as a disabled end date, so its value is compared only when an end is
        ' expected.
        Assert.Equal(endDate IsNot Nothing, f.EnabledTimeSpanEndDate)
        If endDate IsNot Nothing Then Assert.Equal(Date.Parse(endDate), f.TimeSpanEndDate)
    End Sub

    ' The report day starts at the last tick of the calendar day, so the real clock is always
    ' before it; the period starts must follow the given time alone.
    <Theory>
    <InlineData("Today", "2025-03-12")>
    <InlineData("ThisWeek", "2025-03-09")>
    Public Sub ReportStartOfDayPeriodsHoldTheGivenTime(choice As String, startDate As String)
        ' One tick short of a full day, the latest time of day there is.
        Dim lastTick = New TimeSpan(TimeSpan.TicksPerDay - 1)
        ' Date.MinValue plus that tick carries only the time of day, which becomes the report
        ' start of day.
        UseDefaultConfiguration(Date.MinValue.Add(lastTick))
        Dim f = ChartFilter.FromXmlElement("",
            <Report3Filter>
                <TimeSpan>
                    <Choice><%= choice %></Choice>
                    <StartOfDayTimeStyle>ReportStartOfDay</StartOfDayTimeStyle>
                    <YearQuarterMonthStyle>Calendar</YearQuarterMonthStyle>
                </TimeSpan>
            </Report3Filter>)
        ' The given time is exactly the report day start on 12 March, so Today starts on the 12th
        ' and ThisWeek starts on Sunday the 9th.
        Dim at = New Date(2025, 3, 12).Add(lastTick)
        f.RefreshTimeSpan(at, at)
        Assert.Equal(Date.Parse(startDate), f.TimeSpanStartDate)
    End Sub

    <Fact>
    Public Sub CustomChoiceCopiesTheStoredDatesAndAllSetsNone()
        ' WholeTimeSpan copies the stored 2 and 5 January dates unchanged, while All disables both
        ' ends.
        Dim custom = Refreshed("WholeTimeSpan")
        Assert.Equal(New Date(2024, 1, 2), custom.TimeSpanStartDate)
        Assert.Equal(New Date(2024, 1, 5), custom.TimeSpanEndDate)

        Dim all = Refreshed("All")
        Assert.False(all.EnabledTimeSpanStartDate)
        Assert.False(all.EnabledTimeSpanEndDate)
    End Sub

    ''' <summary>
    ''' The export and choice names can differ, for example SevenDaysEndingToday maps to
    ''' Last7DaysEndingToday.
    ''' </summary>
    <Theory>
    <InlineData(ChartParameters.EExportStatusTimespan.Today2, ChartFilterTimeSpan.ETimeSpanChoice.Today2)>
    <InlineData(ChartParameters.EExportStatusTimespan.Yesterday, ChartFilterTimeSpan.ETimeSpanChoice.Yesterday)>
    <InlineData(ChartParameters.EExportStatusTimespan.SevenDaysEndingToday, ChartFilterTimeSpan.ETimeSpanChoice.Last7DaysEndingToday)>
    <InlineData(ChartParameters.EExportStatusTimespan.LastMonth, ChartFilterTimeSpan.ETimeSpanChoice.LastMonth)>
    Public Sub EveryExportTimespanHasAChoice(est As ChartParameters.EExportStatusTimespan, expected As ChartFilterTimeSpan.ETimeSpanChoice)
        Dim ts As ChartFilterTimeSpan = Nothing
        ' The Try call reports success and fills ts, which was Nothing before, and the mapped
        ' choice is then read from it.
        Assert.True(ChartFilterTimeSpan.TryMakeExportEventStatus(est, ts))
        Assert.Equal(expected, ts.TimeSpanChoice)
    End Sub

End Class
