' Turns a relative time-span choice, such as yesterday, last week or last quarter, into a start
' and an optional end, measured from a given moment. Each call first rebuilds module-level state:
' today's and this week's start, the year starts, and tables of month and quarter starts for last
' year and this year. These tables come either from calendar months beginning at a configured
' first month, or from week-based fiscal years whose months are counted in weeks. Boundaries can
' be shifted to a configured start-of-day time, and every span is read from the freshly rebuilt
' shared state.
Option Strict On
Option Explicit On

Imports System
Imports Sfm800DbStructure


Module modTimeSpanRelativeLimit
    ''' <summary>
    ''' Shared by all calls and rewritten by UpdateTimeSpans at the start of each
    ''' GetTimeSpanRelativeLimit call before any is read.
    ''' </summary>
    Private m_dtmToday As Date
    Private m_dtmThisWeek As Date
    Private m_dtmLastYearStart As Date
    Private m_dtmThisYearStart As Date
    Private m_dtmThisMonthStart As Date
    Private m_dtmLastMonthEnd As Date
    Private m_dtmLastMonthStart As Date
    Private m_dtmLast3MonthsEnd As Date
    Private m_dtmLast3MonthsStart As Date
    Private m_dtmLast12MonthsEnd As Date
    Private m_dtmLast12MonthsStart As Date
    Private m_dtmThisQuarterStart As Date
    Private m_dtmLastQuarterEnd As Date
    Private m_dtmLastQuarterStart As Date

    ''' <summary>
    ''' End of this fiscal year, i.e. next year's start; only the fiscal-month update sets it, for
    ''' the long-year test.
    ''' </summary>
    Private m_dtmThisYearEnd As Date

    Private Const m_intcMonthsPerYear As Integer = 12
    ''' <summary>
    ''' 24 month starts: entries 0-11 are last year's months and 12-23 this year's, so a current
    ''' month at entry 12 or later can look back 12 months.
    ''' </summary>
    Private Const m_intcMonthsArrayUBound As Integer = 23
    Private Const m_intcQuartersPerYear As Integer = 4
    ''' <summary>
    ''' 8 quarter starts: entries 0-3 for last year and 4-7 for this year.
    ''' </summary>
    Private Const m_intcQuartersArrayUBound As Integer = 7
    Private Const m_intcMonthsPerQuarter As Integer = 3
    ''' <summary>
    ''' A 52-week fiscal year is four 13-week quarters, and month offsets add whole quarters of this
    ''' length.
    ''' </summary>
    Private Const m_intcWeeksPerFiscalQuarter As Integer = 13

    Private m_adtmMonths(m_intcMonthsArrayUBound) As Date
    Private m_adtmQuarters(m_intcQuartersArrayUBound) As Date

    ''' <summary>
    ''' Returns False for an unhandled choice, leaving every ByRef output untouched. Otherwise it
    ''' sets rdtmStart and rblnEnd, and assigns rdtmEnd only when rblnEnd is True; the open-ended
    ''' choices (Today, Last7Days, ThisWeek, ThisYear, ThisMonth, ThisQuarter) leave rdtmEnd as
    ''' passed in. An end value marks the last included day: it is one day before the following
    ''' span's start and carries the same start-of-day time.
    ''' </summary>
    Public Function GetTimeSpanRelativeLimit(ByVal dtmNow As Date, _
                                          ByVal enmChoice As ChartFilterTimeSpan.ETimeSpanChoice, _
                                          ByVal enmStartOfDayTimeStyle As ChartFilterTimeSpan.EReportFilterStartOfDayTimeStyleId, _
                                          ByVal enmYearQuarterMonthStyle As ChartFilterTimeSpan.EReportFilterYearQuarterMonthStyleId, _
                                          ByRef rdtmStart As Date, _
                                          ByRef rblnEnd As Boolean, _
                                          ByRef rdtmEnd As Date _
                                          ) As Boolean
        Dim blnEnd As Boolean

        ' Must run first, because every case below reads the module fields it rebuilds from dtmNow
        ' and the two styles.
        Call UpdateTimeSpans(dtmNow, enmStartOfDayTimeStyle, enmYearQuarterMonthStyle)

        Select Case enmChoice
            Case ChartFilterTimeSpan.ETimeSpanChoice.Today
                rdtmStart = m_dtmToday
            Case ChartFilterTimeSpan.ETimeSpanChoice.Yesterday
                ' Start and end are equal because the end names the last included day, so a
                ' one-day span has equal bounds.
                rdtmStart = DateAdd(DateInterval.Day, -1, m_dtmToday)
                rdtmEnd = DateAdd(DateInterval.Day, -1, m_dtmToday)
                blnEnd = True
            Case ChartFilterTimeSpan.ETimeSpanChoice.Last7Days
                ' Six days back plus today makes seven days; e.g. a today on the 10th gives a
                ' start on the 4th.
                rdtmStart = DateAdd(DateInterval.Day, -6, m_dtmToday)
            Case ChartFilterTimeSpan.ETimeSpanChoice.Previous7Days
                ' Seven whole days ending yesterday, so today is excluded.
                rdtmStart = DateAdd(DateInterval.Day, -7, m_dtmToday)
                rdtmEnd = DateAdd(DateInterval.Day, -1, m_dtmToday)
                blnEnd = True
            Case ChartFilterTimeSpan.ETimeSpanChoice.ThisWeek
                rdtmStart = m_dtmThisWeek
            Case ChartFilterTimeSpan.ETimeSpanChoice.LastWeek
                ' Starts one week before this week's start; the end is the day before this week
                ' began.
                rdtmStart = DateAdd(DateInterval.WeekOfYear, -1, m_dtmThisWeek)
                rdtmEnd = DateAdd(DateInterval.Day, -1, m_dtmThisWeek)
                blnEnd = True
            Case ChartFilterTimeSpan.ETimeSpanChoice.Last4Weeks
                rdtmStart = DateAdd(DateInterval.WeekOfYear, -4, m_dtmThisWeek)
                rdtmEnd = DateAdd(DateInterval.Day, -1, m_dtmThisWeek)
                blnEnd = True
            Case ChartFilterTimeSpan.ETimeSpanChoice.Last13Weeks
                rdtmStart = DateAdd(DateInterval.WeekOfYear, -13, m_dtmThisWeek)
                rdtmEnd = DateAdd(DateInterval.Day, -1, m_dtmThisWeek)
                blnEnd = True
            Case ChartFilterTimeSpan.ETimeSpanChoice.Last52Weeks
                ' If last fiscal year ran more than 366 days (a 53-week year of 371 days), the
                ' span reaches back 53 weeks; calendar-month years of 365 or 366 days always give
                ' 52.
                If IsLongYear(m_dtmLastYearStart, m_dtmThisYearStart) Then
                    rdtmStart = DateAdd(DateInterval.WeekOfYear, -53, m_dtmThisWeek)
                Else
                    rdtmStart = DateAdd(DateInterval.WeekOfYear, -52, m_dtmThisWeek)
                End If
                rdtmEnd = DateAdd(DateInterval.Day, -1, m_dtmThisWeek)
                blnEnd = True
            Case ChartFilterTimeSpan.ETimeSpanChoice.ThisYear
                rdtmStart = m_dtmThisYearStart
            Case ChartFilterTimeSpan.ETimeSpanChoice.LastYear
                rdtmStart = m_dtmLastYearStart
                ' Last year's last day is the day before this year's start.
                rdtmEnd = DateAdd(DateInterval.Day, -1, m_dtmThisYearStart)
                blnEnd = True
            Case ChartFilterTimeSpan.ETimeSpanChoice.ThisMonth
                rdtmStart = m_dtmThisMonthStart
            Case ChartFilterTimeSpan.ETimeSpanChoice.LastMonth
                rdtmStart = m_dtmLastMonthStart
                rdtmEnd = m_dtmLastMonthEnd
                blnEnd = True
            Case ChartFilterTimeSpan.ETimeSpanChoice.Last3Months
                rdtmStart = m_dtmLast3MonthsStart
                rdtmEnd = m_dtmLast3MonthsEnd
                blnEnd = True
            Case ChartFilterTimeSpan.ETimeSpanChoice.Last12Months
                rdtmStart = m_dtmLast12MonthsStart
                rdtmEnd = m_dtmLast12MonthsEnd
                blnEnd = True
            Case ChartFilterTimeSpan.ETimeSpanChoice.ThisQuarter
                rdtmStart = m_dtmThisQuarterStart
            Case ChartFilterTimeSpan.ETimeSpanChoice.LastQuarter
                rdtmStart = m_dtmLastQuarterStart
                rdtmEnd = m_dtmLastQuarterEnd
                blnEnd = True
            Case Else
                Return False
        End Select

        ' Reached only by handled choices; the open-ended cases leave blnEnd at its default False.
        rblnEnd = blnEnd

        Return True
    End Function

    ''' <summary>
    ''' True when the gap exceeds 366 days: a 53-week year of 371 days passes, while a 364-day
    ''' 52-week year and 365- or 366-day calendar years do not.
    ''' </summary>
    Private Function IsLongYear(ByVal dtmStart As Date, _
                                ByVal dtmEnd As Date _
                                ) As Boolean
        Return (DateDiff(DateInterval.Day, dtmStart, dtmEnd) > 366)
    End Function

    ''' <summary>
    ''' Gives how many weeks after its quarter's start a month begins in a 13-week quarter. The
    ''' first month gives 0, the second gives the first month's length, and the third gives the
    ''' first two lengths summed; any setting other than the two named gives 4 and 8.
    ''' </summary>
    Private Function MonthInQuarterToFiscalQuarterMonthFirstWeekOffset(ByVal intMonthInQuarter As Integer, _
                                                                       ByVal enmQML As SfConstants.EReportFilterFiscalQuarterMonthLengthsId _
                                                                       ) As Integer
        Select Case intMonthInQuarter
            Case 1
                Select Case enmQML
                    Case SfConstants.EReportFilterFiscalQuarterMonthLengthsId.starts_4_5_4_weeks
                        Return 4
                    Case SfConstants.EReportFilterFiscalQuarterMonthLengthsId.starts_5_4_4_weeks
                        Return 5
                    Case Else
                        Return 4
                End Select
            Case 2
                Select Case enmQML
                    Case SfConstants.EReportFilterFiscalQuarterMonthLengthsId.starts_4_5_4_weeks
                        Return 9
                    Case SfConstants.EReportFilterFiscalQuarterMonthLengthsId.starts_5_4_4_weeks
                        Return 9
                    Case Else
                        Return 8
                End Select
            Case Else   ' case 0
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' The same lookup for the fourth quarter of a long year. Its extra week shifts later months:
    ''' the two named settings give 5 for the second month and 9 or 10 for the third, and any other
    ''' setting gives 4 and 9.
    ''' </summary>
    Private Function MonthInQuarterToLongFiscal4thQuarterMonthFirstWeekOffset(ByVal intMonthInQuarter As Integer, _
                                                                             ByVal enmL4QML As SfConstants.EReportFilterLongFiscal4thQuarterMonthLengthsId _
                                                                             ) As Integer
        Select Case intMonthInQuarter
            Case 1
                Select Case enmL4QML
                    Case SfConstants.EReportFilterLongFiscal4thQuarterMonthLengthsId.starts_4_4_6_5_weeks, SfConstants.EReportFilterLongFiscal4thQuarterMonthLengthsId.starts_4_5_5_4_weeks
                        Return 5
                    Case Else
                        Return 4
                End Select
            Case 2
                Select Case enmL4QML
                    Case SfConstants.EReportFilterLongFiscal4thQuarterMonthLengthsId.starts_4_4_6_5_weeks
                        Return 9
                    Case SfConstants.EReportFilterLongFiscal4thQuarterMonthLengthsId.starts_4_5_5_4_weeks
                        Return 10
                    Case Else
                        Return 9
                End Select
            Case Else   ' case 0
                Return 0
        End Select
    End Function

    Private Function MonthOffsetToFiscalMonthFirstWeekOffset(ByVal intOffsetMonth As Integer, _
                                                             ByVal blnIsLongYear As Boolean, _
                                                             ByVal enmQML As SfConstants.EReportFilterFiscalQuarterMonthLengthsId, _
                                                             ByVal enmL4QML As SfConstants.EReportFilterLongFiscal4thQuarterMonthLengthsId _
                                                             ) As Integer
        ' Offsets outside 0-11 fall back to week 0 instead of failing.
        Select Case intOffsetMonth
            Case 0 To 11
            Case Else
                Return 0
        End Select

        ' E.g. offset 7 gives quarter 2, with month 1 within it.
        Dim intQuarter As Integer = intOffsetMonth \ m_intcMonthsPerQuarter
        Dim intMonthInQuarter As Integer = intOffsetMonth Mod m_intcMonthsPerQuarter
        Dim blnThisLong4th As Boolean
        Dim intResult As Integer

        ' Only the fourth quarter (quarter 3) of a long year uses the long-quarter table; earlier
        ' quarters keep their 13-week lengths.
        If intQuarter < 3 Then
            blnThisLong4th = False
        Else
            blnThisLong4th = blnIsLongYear
        End If

        If blnThisLong4th Then
            intResult = MonthInQuarterToLongFiscal4thQuarterMonthFirstWeekOffset(intMonthInQuarter, enmL4QML)
        Else
            intResult = MonthInQuarterToFiscalQuarterMonthFirstWeekOffset(intMonthInQuarter, enmQML)
        End If
        ' Adds 13 weeks per whole quarter. Offset 7 with the 4-5-4 setting gives 2*13+4 = 30
        ' weeks, and offset 10 in a long year with the 4-5-5-4 setting gives 3*13+5 = 44.
        Return ((intQuarter * m_intcWeeksPerFiscalQuarter) + intResult)
    End Function

    ''' <summary>
    ''' Maps day 1 of the configured first month to the start of the fiscal year that month anchors,
    ''' by the configured fiscal year style; an unknown style returns the date unchanged.
    ''' </summary>
    Private Function ReferenceDateToYearStart(ByVal dtmReference As Date) As Date
        Select Case MyData.Configuration.ReportFilterFiscalYearStyle
            Case SfConstants.EReportFilterFiscalYearStyleId._5253_week_year_Jan_in_4th_quarter
                Return ReferenceDateToYearStartEndWithNamedMonthLastWeekday(dtmReference)
            Case SfConstants.EReportFilterFiscalYearStyleId._5253_week_year_Jan_in_4th_quarter_52_week_nearest
                Return ReferenceDateToYearStartEndWithNamedMonthNearestWeekDay(dtmReference)
            Case SfConstants.EReportFilterFiscalYearStyleId._5253_week_year
                Return ReferenceDateToYearStartStartWithNamedMonthFirstFullWeek(dtmReference)
            Case SfConstants.EReportFilterFiscalYearStyleId._5053_week_year
                Return ReferenceDateToYearStartStartWithNamedMonthFirstWeekContaining4Days(dtmReference)
            Case Else
                Return dtmReference     ' This should not happen.
        End Select
    End Function

    ''' <summary>
    ''' The year starts the day after the last configured end-of-week day that falls on or before
    ''' the day before the reference date.
    ''' </summary>
    Private Function ReferenceDateToYearStartEndWithNamedMonthLastWeekday(ByVal dtmReferenceFirst As Date) As Date
        Dim dtmStart As Date
        Dim dtmPrevious As Date
        Dim dtmPreviousStart As Date
        Dim enmWeekLastDay As SfConstants.EReportFilterDayOfWeekId
        Dim enmFirstDayOfWeek As FirstDayOfWeek
        Dim intLastDayWeekday As Integer

        enmWeekLastDay = MyData.Configuration.ReportFilterLastDayOfWeek
        enmFirstDayOfWeek = SfConstants.ReportFilterDayOfWeekIdToFirstDayOfWeek(enmWeekLastDay)

        dtmPrevious = DateAdd(DateInterval.Day, -1, dtmReferenceFirst)
        ' Weekday counts from the day the configured last weekday maps to, so it is 1 when
        ' dtmPrevious falls on that day, and k means k-1 days past it.
        intLastDayWeekday = Weekday(dtmPrevious, enmFirstDayOfWeek)
        ' Steps back to that end-of-week day. E.g. with Saturday as the last day and the eve a
        ' Wednesday, Weekday is 5, so the step is 4 days back to Saturday and the year starts the
        ' next Sunday.
        dtmPreviousStart = DateAdd(DateInterval.Day, 1 - intLastDayWeekday, dtmPrevious)
        dtmStart = DateAdd(DateInterval.Day, 1, dtmPreviousStart)
        Return dtmStart
    End Function

    ''' <summary>
    ''' Like the last-weekday rule, but picks the end-of-week day nearest the reference's eve, which
    ''' may lie after it.
    ''' </summary>
    Private Function ReferenceDateToYearStartEndWithNamedMonthNearestWeekDay(ByVal dtmReferenceFirst As Date) As Date
        Dim dtmStart As Date
        Dim dtmPrevious As Date
        Dim dtmPreviousStart As Date
        Dim enmWeekLastDay As SfConstants.EReportFilterDayOfWeekId
        Dim enmFirstDayOfWeek As FirstDayOfWeek
        Dim intLastDayWeekday As Integer

        enmWeekLastDay = MyData.Configuration.ReportFilterLastDayOfWeek
        enmFirstDayOfWeek = SfConstants.ReportFilterDayOfWeekIdToFirstDayOfWeek(enmWeekLastDay)

        dtmPrevious = DateAdd(DateInterval.Day, -1, dtmReferenceFirst)
        intLastDayWeekday = Weekday(dtmPrevious, enmFirstDayOfWeek)
        ' Weekday 5 to 7 means the previous end-of-week day is 4 or more days back, so the next
        ' one, 8 - Weekday days ahead, is nearer; e.g. Weekday 5 moves 3 days forward instead of 4
        ' back.
        If intLastDayWeekday > 4 Then
            dtmPreviousStart = DateAdd(DateInterval.Day, 8 - intLastDayWeekday, dtmPrevious)
        Else
            dtmPreviousStart = DateAdd(DateInterval.Day, 1 - intLastDayWeekday, dtmPrevious)
        End If
        dtmStart = DateAdd(DateInterval.Day, 1, dtmPreviousStart)
        Return dtmStart
    End Function

    ''' <summary>
    ''' The year starts on the first full week inside the reference month: the reference day itself
    ''' if it is the configured first day of the week, otherwise the next such day.
    ''' </summary>
    Private Function ReferenceDateToYearStartStartWithNamedMonthFirstFullWeek(ByVal dtmReference As Date) As Date
        Dim dtmStart As Date
        Dim enmFirstDayOfWeek As FirstDayOfWeek
        Dim enmWeekFirstDay As SfConstants.EReportFilterDayOfWeekId
        Dim intFirstDayWeekday As Integer

        enmWeekFirstDay = MyData.Configuration.ReportFilterFirstDayOfWeek
        enmFirstDayOfWeek = SfConstants.ReportFilterDayOfWeekIdToFirstDayOfWeek(enmWeekFirstDay)

        intFirstDayWeekday = Weekday(dtmReference, enmFirstDayOfWeek)
        If intFirstDayWeekday > 1 Then
            ' E.g. a reference on a Thursday with Sunday as week start gives Weekday 5, so 3 days
            ' are added to reach Sunday.
            dtmStart = DateAdd(DateInterval.Day, 8 - intFirstDayWeekday, dtmReference)
        Else
            dtmStart = dtmReference
        End If
        Return dtmStart
    End Function

    ''' <summary>
    ''' The year starts on the week that has at least four of its days in the reference month, and
    ''' that week may begin in the previous month.
    ''' </summary>
    Private Function ReferenceDateToYearStartStartWithNamedMonthFirstWeekContaining4Days(ByVal dtmReference As Date) As Date
        Dim dtmStart As Date
        Dim enmFirstDayOfWeek As FirstDayOfWeek
        Dim enmWeekFirstDay As SfConstants.EReportFilterDayOfWeekId
        Dim intFirstDayWeekday As Integer

        enmWeekFirstDay = MyData.Configuration.ReportFilterFirstDayOfWeek
        enmFirstDayOfWeek = SfConstants.ReportFilterDayOfWeekIdToFirstDayOfWeek(enmWeekFirstDay)

        intFirstDayWeekday = Weekday(dtmReference, enmFirstDayOfWeek)
        ' Weekday 1-4 leaves 7 to 4 of that week's days in the month, so the start moves back to
        ' the week's first day; 5-7 leaves 3 or fewer, so the start moves on to the next week.
        If intFirstDayWeekday <= 4 Then
            dtmStart = DateAdd(DateInterval.Day, 1 - Weekday(dtmReference, enmFirstDayOfWeek), dtmReference)
        Else
            dtmStart = DateAdd(DateInterval.Day, 8 - Weekday(dtmReference, enmFirstDayOfWeek), dtmReference)
        End If
        Return dtmStart
    End Function

    ''' <summary>
    ''' Adds the configured start-of-day time only for the ReportStartOfDay style; any other style
    ''' returns the value as given. Callers pass midnight values, so e.g. a 06:00 setting turns a
    ''' date at midnight into 06:00 on that day.
    ''' </summary>
    Private Function StartOfDayTime(ByVal dtmValue As Date, _
                                  ByVal enmStartOfDayTimeStyle As ChartFilterTimeSpan.EReportFilterStartOfDayTimeStyleId _
                                  ) As Date
        Dim dtmTime As Date

        Select Case enmStartOfDayTimeStyle
            Case ChartFilterTimeSpan.EReportFilterStartOfDayTimeStyleId.ReportStartOfDay
                ' Continue
            Case Else
                Return dtmValue
        End Select

        dtmTime = MyData.Configuration.ReportFilterStartOfDayTime

        ' Only the time of day from the configured value is used. Its date part is ignored.
        ' Each caller steps a boundary back itself when it lies after the time it was given.
        dtmValue = dtmValue + dtmTime.TimeOfDay

        Return dtmValue
    End Function

    Private Sub UpdateTimeSpans(ByVal dtmNow As Date, _
                                ByVal enmStartOfDayTimeStyle As ChartFilterTimeSpan.EReportFilterStartOfDayTimeStyleId, _
                                ByVal enmYearQuarterMonthStyle As ChartFilterTimeSpan.EReportFilterYearQuarterMonthStyleId _
                                )
        Dim enmFirstDayOfWeek As FirstDayOfWeek
        Dim enmWeekFirstDay As SfConstants.EReportFilterDayOfWeekId
        Dim intMonth As Integer
        Dim intFoundMonth As Integer
        Dim blnIsThisMonthAfterThisMonthStartFound As Boolean
        Dim intQuarter As Integer
        Dim intFoundQuarter As Integer
        Dim blnIsThisQuarterAfterThisQuarterStartFound As Boolean
        Dim intThisQuarter As Integer
        Dim intThisMonth As Integer

        ' Today starts at midnight plus the start-of-day time. E.g. with a 06:00 start and dtmNow
        ' at 03:00, today's 06:00 is still ahead, so today becomes yesterday at 06:00.
        m_dtmToday = dtmNow.Date
        m_dtmToday = StartOfDayTime(m_dtmToday, enmStartOfDayTimeStyle)
        If m_dtmToday > dtmNow Then
            m_dtmToday = DateAdd(DateInterval.Day, -1, m_dtmToday)
        End If

        enmWeekFirstDay = MyData.Configuration.ReportFilterFirstDayOfWeek
        enmFirstDayOfWeek = SfConstants.ReportFilterDayOfWeekIdToFirstDayOfWeek(enmWeekFirstDay)
        m_dtmThisWeek = dtmNow.Date
        ' Weekday counts from the configured first day of the week, so subtracting Weekday - 1
        ' days lands on the latest week start on or before today.
        m_dtmThisWeek = DateAdd(
                    DateInterval.Day, 1 - Weekday(m_dtmThisWeek, enmFirstDayOfWeek), m_dtmThisWeek)
        m_dtmThisWeek = StartOfDayTime(m_dtmThisWeek, enmStartOfDayTimeStyle)
        ' This happens only on the week's first day before the start-of-day time; the week then
        ' began seven days earlier.
        If m_dtmThisWeek > dtmNow Then
            m_dtmThisWeek = DateAdd(DateInterval.Day, -7, m_dtmThisWeek)
        End If

        ' The four week-based fiscal styles build week-counted months. Any other fiscal style uses
        ' calendar months starting at the configured period + 1, and a non-fiscal style uses
        ' calendar months from January.
        Select Case enmYearQuarterMonthStyle
            Case ChartFilterTimeSpan.EReportFilterYearQuarterMonthStyleId.Fiscal
                Select Case MyData.Configuration.ReportFilterFiscalYearStyle
                    Case SfConstants.EReportFilterFiscalYearStyleId._5253_week_year, _
                                SfConstants.EReportFilterFiscalYearStyleId._5253_week_year_Jan_in_4th_quarter, _
                                SfConstants.EReportFilterFiscalYearStyleId._5253_week_year_Jan_in_4th_quarter_52_week_nearest, _
                                SfConstants.EReportFilterFiscalYearStyleId._5053_week_year
                        UpdateTimeSpansFiscalYearFiscalMonths(dtmNow, enmStartOfDayTimeStyle)
                    Case Else
                        UpdateTimeSpansFiscalYearCalendarMonths(dtmNow, enmStartOfDayTimeStyle, MyData.Configuration.ReportFilterFiscalYearPeriod + 1)
                End Select
            Case Else
                UpdateTimeSpansFiscalYearCalendarMonths(dtmNow, enmStartOfDayTimeStyle, 1)
        End Select

        blnIsThisMonthAfterThisMonthStartFound = False
        ' Finds the first month start later than dtmNow; the month before it is the current one.
        For intMonth = LBound(m_adtmMonths) To UBound(m_adtmMonths)
            If dtmNow < m_adtmMonths(intMonth) Then
                blnIsThisMonthAfterThisMonthStartFound = True
                intFoundMonth = intMonth
                Exit For
            Else
                ' continue
            End If
        Next
        ' Entry 12 is this year's start, which is not after dtmNow, so a match lies at 13 or later
        ' and intThisMonth stays at 12 or more, keeping the 12-month look-back in range. No match
        ' means dtmNow is in the last month, entry 23.
        If blnIsThisMonthAfterThisMonthStartFound Then
            intThisMonth = intFoundMonth - 1
        Else
            intThisMonth = m_intcMonthsArrayUBound
        End If
        m_dtmThisMonthStart = m_adtmMonths(intThisMonth)
        m_dtmLastMonthStart = m_adtmMonths(intThisMonth - 1)
        ' The end carries the start-of-day time on the day before, matching the end convention of
        ' GetTimeSpanRelativeLimit.
        m_dtmLastMonthEnd = m_dtmThisMonthStart.AddDays(-1.0)

        ' Covers three whole months before the current one; e.g. with the current month at entry
        ' 15, the span runs from entry 12 to the day before entry 15.
        m_dtmLast3MonthsStart = m_adtmMonths(intThisMonth - m_intcMonthsPerQuarter)
        m_dtmLast3MonthsEnd = m_dtmLastMonthEnd

        ' Covers twelve whole months before the current one; e.g. entry 3 through the day before
        ' entry 15.
        m_dtmLast12MonthsStart = m_adtmMonths(intThisMonth - m_intcMonthsPerYear)
        m_dtmLast12MonthsEnd = m_dtmLastMonthEnd

        blnIsThisQuarterAfterThisQuarterStartFound = False
        ' Searches quarter starts the same way. Entry 4 is this year's start, so intThisQuarter is
        ' at least 4 and the previous-quarter index stays in range.
        For intQuarter = LBound(m_adtmQuarters) To UBound(m_adtmQuarters)
            If dtmNow < m_adtmQuarters(intQuarter) Then
                blnIsThisQuarterAfterThisQuarterStartFound = True
                intFoundQuarter = intQuarter
                Exit For
            Else
                ' continue
            End If
        Next
        If blnIsThisQuarterAfterThisQuarterStartFound Then
            intThisQuarter = intFoundQuarter - 1
        Else
            intThisQuarter = m_intcQuartersArrayUBound
        End If
        m_dtmThisQuarterStart = m_adtmQuarters(intThisQuarter)
        m_dtmLastQuarterStart = m_adtmQuarters(intThisQuarter - 1)
        m_dtmLastQuarterEnd = m_dtmThisQuarterStart.AddDays(-1.0)

    End Sub

    ''' <summary>
    ''' Fills the year starts and both tables from calendar months, with the year starting on day 1
    ''' of intFirstMonth (1 = January).
    ''' </summary>
    Private Sub UpdateTimeSpansFiscalYearCalendarMonths(ByVal dtmNow As Date, _
                                                        ByVal enmStartOfDayTimeStyle As ChartFilterTimeSpan.EReportFilterStartOfDayTimeStyleId, _
                                                        ByVal intFirstMonth As Integer _
                                                        )
        Dim dtmMonth As Date
        Dim dtmLastYearFoundMonth As Date
        Dim intMonth As Integer
        Dim intYear As Integer
        Dim intQuarter As Integer

        intYear = dtmNow.Year
        dtmMonth = DateSerial(intYear, intFirstMonth, 1)
        m_dtmThisYearStart = StartOfDayTime(dtmMonth, enmStartOfDayTimeStyle)
        ' If this year's start is still ahead, dtmNow belongs to the year that began one year
        ' earlier; e.g. a first month of 7 with dtmNow in March uses July of the previous calendar
        ' year.
        If m_dtmThisYearStart > dtmNow Then
            intYear -= 1
            dtmMonth = DateSerial(intYear, intFirstMonth, 1)
            m_dtmThisYearStart = StartOfDayTime(dtmMonth, enmStartOfDayTimeStyle)
        End If

        ' dtmMonth is now the midnight first day of this year, and last year begins 12 months
        ' before it.
        dtmLastYearFoundMonth = DateAdd(DateInterval.Month, -m_intcMonthsPerYear, dtmMonth)
        m_dtmLastYearStart = StartOfDayTime(dtmLastYearFoundMonth, enmStartOfDayTimeStyle)

        ' Entries 0-11 get last year's months and 12-23 this year's, each on day 1 plus the
        ' start-of-day time.
        For intMonth = 0 To m_intcMonthsPerYear - 1
            m_adtmMonths(intMonth) = StartOfDayTime(
                    DateAdd(DateInterval.Month, intMonth, dtmLastYearFoundMonth), enmStartOfDayTimeStyle)
            m_adtmMonths(m_intcMonthsPerYear + intMonth) = StartOfDayTime(
                    DateAdd(DateInterval.Month, intMonth, dtmMonth), enmStartOfDayTimeStyle)
        Next

        ' Quarters start every third month from each year's start.
        For intQuarter = 0 To m_intcQuartersPerYear - 1
            m_adtmQuarters(intQuarter) = StartOfDayTime(
                    DateAdd(DateInterval.Month, intQuarter * m_intcMonthsPerQuarter, dtmLastYearFoundMonth), enmStartOfDayTimeStyle)
            m_adtmQuarters(m_intcQuartersPerYear + intQuarter) = StartOfDayTime(
                    DateAdd(DateInterval.Month, intQuarter * m_intcMonthsPerQuarter, dtmMonth), enmStartOfDayTimeStyle)
        Next
    End Sub

    ''' <summary>
    ''' Fills the year starts and both tables for a week-based fiscal year. Year starts come from
    ''' ReferenceDateToYearStart, and months are whole-week offsets from each year's start.
    ''' </summary>
    Private Sub UpdateTimeSpansFiscalYearFiscalMonths(ByVal dtmNow As Date, _
                                                      ByVal enmStartOfDayTimeStyle As ChartFilterTimeSpan.EReportFilterStartOfDayTimeStyleId _
                                                      )
        Dim intYear As Integer
        Dim dtmLastYearStartReference As Date
        Dim dtmLastYearStartSearchReference As Date
        Dim dtmThisYearStartReference As Date
        Dim dtmThisYearStartSearchReference As Date
        Dim dtmThisYearStartSearchStart As Date
        Dim dtmSecondNextYearStartSearchStart As Date
        Dim dtmNextYearStartReference As Date
        Dim intFirstMonth As Integer
        Dim enmQML As SfConstants.EReportFilterFiscalQuarterMonthLengthsId
        Dim enmL4QML As SfConstants.EReportFilterLongFiscal4thQuarterMonthLengthsId
        Dim blnLastYearIsLongYear As Boolean
        Dim blnThisYearIsLongYear As Boolean
        Dim intMonth As Integer
        Dim intQuarter As Integer
        Dim intOffset As Integer

        intYear = DateAndTime.Year(dtmNow)
        intFirstMonth = MyData.Configuration.ReportFilterFiscalYearPeriod + 1
        ' The search reference is day 1 of the configured first month (period + 1) in dtmNow's
        ' calendar year.
        dtmThisYearStartSearchReference = DateSerial(intYear, intFirstMonth, 1)
        dtmThisYearStartReference = ReferenceDateToYearStart(dtmThisYearStartSearchReference)
        dtmThisYearStartSearchStart = StartOfDayTime(dtmThisYearStartReference, enmStartOfDayTimeStyle)
        ' If that year start is still ahead, it becomes this year's end and the start is found one
        ' calendar year earlier; otherwise the end is found one calendar year later. Either way
        ' m_dtmThisYearEnd is set for the long-year test.
        If dtmThisYearStartSearchStart > dtmNow Then
            intYear -= 1
            m_dtmThisYearEnd = dtmThisYearStartSearchStart
            dtmThisYearStartSearchReference = DateSerial(intYear, intFirstMonth, 1)
            dtmThisYearStartReference = ReferenceDateToYearStart(dtmThisYearStartSearchReference)
            m_dtmThisYearStart = StartOfDayTime(dtmThisYearStartReference, enmStartOfDayTimeStyle)
        Else
            m_dtmThisYearStart = dtmThisYearStartSearchStart
            dtmSecondNextYearStartSearchStart = DateSerial(intYear + 1, intFirstMonth, 1)
            dtmNextYearStartReference = ReferenceDateToYearStart(dtmSecondNextYearStartSearchStart)
            m_dtmThisYearEnd = StartOfDayTime(dtmNextYearStartReference, enmStartOfDayTimeStyle)
        End If

        dtmLastYearStartSearchReference = DateSerial(intYear - 1, intFirstMonth, 1)
        dtmLastYearStartReference = ReferenceDateToYearStart(dtmLastYearStartSearchReference)
        m_dtmLastYearStart = StartOfDayTime(dtmLastYearStartReference, enmStartOfDayTimeStyle)

        enmQML = MyData.Configuration.ReportFilterFiscalQuarterMonthLengths
        enmL4QML = MyData.Configuration.ReportFilterLongFiscal4thQuarterMonthLengths
        ' A year is long when the gap from its start to the next start tops 366 days, and each
        ' year's own flag picks the fourth-quarter table for its months.
        blnLastYearIsLongYear = IsLongYear(m_dtmLastYearStart, m_dtmThisYearStart)
        blnThisYearIsLongYear = IsLongYear(m_dtmThisYearStart, m_dtmThisYearEnd)

        For intMonth = 0 To m_intcMonthsPerYear - 1
            ' Offsets go onto the reference start before the start-of-day time is applied, so each
            ' entry lies a whole number of seven-day weeks after the year start.
            intOffset = MonthOffsetToFiscalMonthFirstWeekOffset(intMonth, blnLastYearIsLongYear, enmQML, enmL4QML)
            m_adtmMonths(intMonth) = StartOfDayTime(
                                DateAdd(DateInterval.WeekOfYear, intOffset, dtmLastYearStartReference), enmStartOfDayTimeStyle)
            intOffset = MonthOffsetToFiscalMonthFirstWeekOffset(intMonth, blnThisYearIsLongYear, enmQML, enmL4QML)
            m_adtmMonths(m_intcMonthsPerYear + intMonth) = StartOfDayTime(
                    DateAdd(DateInterval.WeekOfYear, intOffset, dtmThisYearStartReference), enmStartOfDayTimeStyle)
        Next

        For intQuarter = 0 To m_intcQuartersPerYear - 1
            ' Quarter starts are copied from month entries 0, 3, 6 and 9 of each year, so they
            ' always match the month table.
            m_adtmQuarters(intQuarter) = m_adtmMonths(intQuarter * m_intcMonthsPerQuarter)
            m_adtmQuarters(m_intcQuartersPerYear + intQuarter) = m_adtmMonths(m_intcMonthsPerYear + (intQuarter * m_intcMonthsPerQuarter))
        Next

    End Sub

End Module
