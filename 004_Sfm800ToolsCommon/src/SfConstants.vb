''' <summary>
''' Declares the report-filter enumerations whose integer values SfConfiguration stores and casts
''' back, along with matching default constants. It also maps the day-of-week enumeration onto the
''' Visual Basic FirstDayOfWeek enumeration.
''' </summary>
Public Class SfConstants
    ''' <summary>
    ''' Values run from Sunday = 0 to Saturday = 6; these numbers are what the configuration table
    ''' holds, and SfConfiguration.ReportFilterLastDayOfWeek handles exactly these seven.
    ''' </summary>
    Public Enum EReportFilterDayOfWeekId
        Sunday
        Monday
        Tuesday
        Wednesday
        Thursday
        Friday
        Saturday
    End Enum

    Public Enum EReportFilterFiscalYearStyleId
        StartWithNamedMonthFirstDayOfMonth
        StartWithNamedMonthFirstWeekContaining4Days
        StartWithNamedMonthFirstFullWeek
        EndWithNamedMonthLastWeekDay
        EndWithNamedMonthNearestWeekDay
        ' The 52/53-week names of the same styles.
        _5253_week_year = StartWithNamedMonthFirstFullWeek
        _5053_week_year = StartWithNamedMonthFirstWeekContaining4Days
        _5253_week_year_Jan_in_4th_quarter = EndWithNamedMonthLastWeekDay
        _5253_week_year_Jan_in_4th_quarter_52_week_nearest = EndWithNamedMonthNearestWeekDay
    End Enum

    Public Enum EReportFilterFiscalYearPeriodId
        JanuaryToDecember
        FebruaryToJanuary
        MarchToFebruary
        AprilToMarch
        MayToApril
        JuneToMay
        JulyToJune
        AugustToJuly
        SeptemberToAugust
        OctoberToSeptember
        NovemberToOctober
        DecemberToNovember
    End Enum

    ''' <summary>
    ''' Only the three ML_ members define values (0 to 2); the starts_ aliases add names for
    ''' existing values, not new settings.
    ''' </summary>
    Public Enum EReportFilterFiscalQuarterMonthLengthsId
        ML_4_4_5
        ML_4_5_4
        ML_5_4_4
        starts_4_5_4_weeks = ML_4_5_4
        starts_5_4_4_weeks = ML_5_4_4
    End Enum

    Public Enum EReportFilterLongFiscal4thQuarterMonthLengthsId
        ML_4_5_5
        ML_5_4_5
        ML_5_5_4
        starts_4_4_6_5_weeks = ML_5_4_5
        starts_4_5_5_4_weeks = ML_5_5_4
    End Enum

    ''' <summary>
    ''' These equal the defaults SfConfiguration registers for the same settings, but they are
    ''' separate declarations, so changing one does not change the other.
    ''' </summary>
    Public Const ReportFilterFirstDayOfWeekDefault As EReportFilterDayOfWeekId = EReportFilterDayOfWeekId.Sunday
    Public Const ReportFilterFiscalYearStyleDefault As EReportFilterFiscalYearStyleId = EReportFilterFiscalYearStyleId.StartWithNamedMonthFirstDayOfMonth
    Public Const ReportFilterFiscalYearPeriodDefault As EReportFilterFiscalYearPeriodId = EReportFilterFiscalYearPeriodId.JanuaryToDecember
    Public Const ReportFilterFiscalQuarterMonthLengthsDefault As EReportFilterFiscalQuarterMonthLengthsId = EReportFilterFiscalQuarterMonthLengthsId.ML_4_4_5
    Public Const ReportFilterLongFiscal4thQuarterMonthLengthsDefault As EReportFilterLongFiscal4thQuarterMonthLengthsId = EReportFilterLongFiscal4thQuarterMonthLengthsId.ML_4_5_5

    ''' <summary>
    ''' Maps member by member rather than casting, because Microsoft.VisualBasic.FirstDayOfWeek has
    ''' System = 0 and Sunday = 1, one above this enum. For example, Monday (1 here) must become
    ''' FirstDayOfWeek.Monday (2). An out-of-range value maps to System, meaning the system's
    ''' setting.
    ''' </summary>
    Public Shared Function ReportFilterDayOfWeekIdToFirstDayOfWeek(ByVal enmRFDOW As EReportFilterDayOfWeekId) As FirstDayOfWeek
        Select Case enmRFDOW
            Case SfConstants.EReportFilterDayOfWeekId.Sunday
                Return FirstDayOfWeek.Sunday
            Case SfConstants.EReportFilterDayOfWeekId.Monday
                Return FirstDayOfWeek.Monday
            Case SfConstants.EReportFilterDayOfWeekId.Tuesday
                Return FirstDayOfWeek.Tuesday
            Case SfConstants.EReportFilterDayOfWeekId.Wednesday
                Return FirstDayOfWeek.Wednesday
            Case SfConstants.EReportFilterDayOfWeekId.Thursday
                Return FirstDayOfWeek.Thursday
            Case SfConstants.EReportFilterDayOfWeekId.Friday
                Return FirstDayOfWeek.Friday
            Case SfConstants.EReportFilterDayOfWeekId.Saturday
                Return FirstDayOfWeek.Saturday
            Case Else
                Return FirstDayOfWeek.System
        End Select
    End Function

End Class
