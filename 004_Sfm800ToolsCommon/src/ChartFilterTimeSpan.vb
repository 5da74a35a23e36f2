Option Explicit On
Option Strict On
Option Infer Off
Imports Sfm800DbStructure.CfgcDatabaseDbStructure
Imports System.Xml.Linq
Imports System.Xml

''' <summary>
''' Time span filter for charts and reports. Instances come only from Load, DefaultObject or
''' TryMakeExportEventStatus, and every setter is private, so the object cannot change after it
''' is created.
''' </summary>
Public Class ChartFilterTimeSpan

    ' The following enumeration specifies the way that start of day is defined and interpreted in reports 
    ' as described in the memo titled: "TimeSpan drop-down in reports page #4". 
    ' 
    ' Numerical values should start at zero and the order should be consistent with the order that the
    ' radio buttons appear in the TimeSpanRadioButtonGroupValues field display group planned to appear
    ' on the Report Filters page. 
    Public Enum EReportFilterStartOfDayTimeStyleId
        Standard = 0
        ReportStartOfDay = 1
    End Enum


    ''' <summary>
    ''' Used only as the initial field value. The property getter replaces it with the
    ''' configured preference unless Load set the style.
    ''' </summary>
    Public Const ReportFilterStartOfDayTimeStyleDefault As EReportFilterStartOfDayTimeStyleId = EReportFilterStartOfDayTimeStyleId.Standard

    ' The following enumeration specifies how years, quarters and months are defined and interpreted in reports 
    ' as described in the memo titled: "TimeSpan drop-down in reports page #4". 
    Public Enum EReportFilterYearQuarterMonthStyleId
        Calendar = 0
        Fiscal = 1
    End Enum


    Public Const ReportFilterYearQuarterMonthStyleDefault As EReportFilterYearQuarterMonthStyleId = EReportFilterYearQuarterMonthStyleId.Calendar

    ' The following enumeration specifies the various timespan choices that are planned to appear
    ' in the TimeSpanDropDownChoices field named in Page #4 Configuration and done as a 
    ' combo box on the Report Filters page as described in the memo titled: 
    '  TimeSpan drop-down in reports page #4. 
    '
    ' Numerical values should start at zero and increase in a positive integer manner. 
    ' The order should be consistent with the order of the radio buttons (or combo box
    ' choices) as ordered in the TimeSpanRadioButtonGroupValues field to be displayed on the 
    ' Report Filters page. 
    Public Enum ETimeSpanChoice
        ''' <summary>
        ''' Values are numbered from zero without gaps in display order. The XML may store
        ''' either the name or the number, so do not renumber or rename existing members.
        ''' </summary>
        All = 0
        Custom = 1
        Today2 = 2
        Yesterday = 3
        ThisWeek = 4
        LastWeek = 5
        ThisMonth = 6
        LastMonth = 7
        Last4Weeks = 8
        ThisQuarter = 9
        LastQuarter = 10
        Last3Months = 11
        Last13Weeks = 12
        ThisYear = 13
        LastYear = 14
        Last12Months = 15
        Last52_53Weeks = 16
        Last7DaysEndingToday = 17 ' For "Last 7 days".
        Last7DaysEndingYesterday = 18
        ' Other names of the same choices.
        Today = Today2
        Last7Days = Last7DaysEndingToday
        LastFull7DaysIncludingToday = Last7DaysEndingToday
        Previous7Days = Last7DaysEndingYesterday
        LastFull7DaysExcludingToday = Last7DaysEndingYesterday
        Last52Weeks = Last52_53Weeks
        MonthCalendarCurrentMonth = ThisMonth
        MonthCalendarPreviousMonth = LastMonth
        MonthCalendarCurrentQuarter = ThisQuarter
        MonthCalendarPreviousQuarter = LastQuarter
        MonthCalendarCurrentYear = ThisYear
        MonthCalendarPreviousYear = LastYear
        WholeTimeSpan = Custom
    End Enum


    ''' <summary>
    ''' Default number of minutes used to combine sessions in charts.
    ''' </summary>
    Public Const SfmChartsCombineSessionsTimespanDefault As Long = 15  ' (Minutes) 
    ''' <summary>
    ''' Default chart update interval in minutes.
    ''' </summary>
    Public Const SfmChartsUpdateIntervalDefault As Long = 1  ' (Minutes) 

    ' Used for reading XML files. 
    Private Const m_strcElementTimeSpanChoice As String = "Choice"
    Private Const m_strcElementTimeSpanChooseStartOfDayTimeStyle As String = "StartOfDayTimeStyle"
    Private Const m_strcElementTimeSpanChooseYearQuarterMonthStyle As String = "YearQuarterMonthStyle"
    Private Const m_strcElementTimeSpanCustomStartDate As String = "StartDate"
    Private Const m_strcElementTimeSpanCustomStartTime As String = "StartTime"
    Private Const m_strcElementTimeSpanCustomEndDate As String = "EndDate"
    Private Const m_strcElementTimeSpanCustomEndTime As String = "EndTime"

    ''' <summary>
    ''' Private so that callers go through the shared factory methods.
    ''' </summary>
    Private Sub New() 'Load should call New.
    End Sub


    ''' <summary>
    ''' Returns an object with no values set. The choice then resolves to All, and both styles
    ''' resolve to the configured preferences on first read.
    ''' </summary>
    Public Shared Function DefaultObject() As ChartFilterTimeSpan

        ' Initialize all the properties that should have default values to default values here. 
        '
        Return New ChartFilterTimeSpan
    End Function


    ''' <summary>
    ''' Any element with an unparseable or undefined value makes the whole load return Nothing
    ''' rather than a partly filled object. Elements with other names are skipped. If a name
    ''' appears twice, the later element overwrites the earlier one.
    ''' </summary>
    Public Shared Function Load(ByVal eBase As XElement) As ChartFilterTimeSpan

        Dim outObject As ChartFilterTimeSpan = New ChartFilterTimeSpan
        Dim dtmTestParse As System.DateTime
        Dim blnParseOk As Boolean

        ' Assign the XElement structure to the desired properties of the object. 
        '
        For Each lmnt As XElement In eBase.Elements()
            ' lmnt.Name is an XName, and each string constant converts to a name with no
            ' namespace, so an element in any XML namespace matches no case and is ignored.
            Select Case lmnt.Name
                Case m_strcElementTimeSpanChoice
                    Try
                        ' Enum.Parse accepts a member name, matched case-sensitively, or a
                        ' plain number. Renaming a member therefore breaks XML that stored the
                        ' old name.
                        outObject.TimeSpanChoice = CType([Enum].Parse(GetType(ETimeSpanChoice), lmnt.Value), ETimeSpanChoice)
                        ' A numeric string such as "99" parses without error into a value with
                        ' no member, so this check is what rejects it.
                        If [Enum].IsDefined(GetType(ETimeSpanChoice), outObject.TimeSpanChoice) = False Then Return Nothing
                    Catch ex As Exception
                        Return Nothing
                    End Try
                Case m_strcElementTimeSpanChooseStartOfDayTimeStyle
                    Try
                        outObject.TimeSpanChooseStartOfDayTimeStyle = _
                            CType([Enum].Parse(GetType(EReportFilterStartOfDayTimeStyleId), lmnt.Value), EReportFilterStartOfDayTimeStyleId)
                        If [Enum].IsDefined(GetType(EReportFilterStartOfDayTimeStyleId), _
                            outObject.TimeSpanChooseStartOfDayTimeStyle) = False Then Return Nothing
                    Catch ex As Exception
                        Return Nothing
                    End Try
                Case m_strcElementTimeSpanChooseYearQuarterMonthStyle
                    Try
                        outObject.TimeSpanChooseYearQuarterMonthStyle = _
                            CType([Enum].Parse(GetType(EReportFilterYearQuarterMonthStyleId), lmnt.Value), EReportFilterYearQuarterMonthStyleId)
                        If [Enum].IsDefined(GetType(EReportFilterYearQuarterMonthStyleId), _
                            outObject.TimeSpanChooseYearQuarterMonthStyle) = False Then Return Nothing
                    Catch ex As Exception
                        Return Nothing
                    End Try
                Case m_strcElementTimeSpanCustomStartDate
                    ' When the element is not enabled its text is never parsed, and
                    ' TimeSpanStartDate keeps DateTime.MinValue.
                    outObject.EnabledTimeSpanStartDate = GetAttributeEnabled(lmnt)
                    If outObject.EnabledTimeSpanStartDate = True Then
                        ' TryParse reads the text with the current culture, so a file written
                        ' under one date format may fail to load under another.
                        blnParseOk = System.DateTime.TryParse(lmnt.Value, dtmTestParse)
                        If blnParseOk = True Then
                            outObject.TimeSpanStartDate = dtmTestParse
                        Else
                            Return Nothing
                        End If
                    End If
                Case m_strcElementTimeSpanCustomStartTime
                    outObject.EnabledTimeSpanStartTime = GetAttributeEnabled(lmnt)
                    If outObject.EnabledTimeSpanStartTime = True Then
                        blnParseOk = System.DateTime.TryParse(lmnt.Value, dtmTestParse)
                        If blnParseOk = True Then
                            outObject.TimeSpanStartTime = dtmTestParse
                        Else
                            Return Nothing
                        End If
                    End If
                Case m_strcElementTimeSpanCustomEndDate
                    outObject.EnabledTimeSpanEndDate = GetAttributeEnabled(lmnt)
                    If outObject.EnabledTimeSpanEndDate = True Then
                        blnParseOk = System.DateTime.TryParse(lmnt.Value, dtmTestParse)
                        If blnParseOk = True Then
                            outObject.TimeSpanEndDate = dtmTestParse
                        Else
                            Return Nothing
                        End If
                    End If
                Case m_strcElementTimeSpanCustomEndTime
                    outObject.EnabledTimeSpanEndTime = GetAttributeEnabled(lmnt)
                    If outObject.EnabledTimeSpanEndTime = True Then
                        blnParseOk = System.DateTime.TryParse(lmnt.Value, dtmTestParse)
                        If blnParseOk = True Then
                            outObject.TimeSpanEndTime = dtmTestParse
                        Else
                            Return Nothing
                        End If
                    End If

            End Select
        Next

        ' Note that the StartOfDayTime (e.g. 7 AM) is NOT a date, but an offset, and hence is not set by the above copy. 

        Return outObject
    End Function


    ''' <summary>
    ''' Maps an export timespan onto a time span choice. On an unmapped value it returns False,
    ''' yet cfts still holds a new object whose choice falls back to All or Custom. Callers must
    ''' test the result, not cfts.
    ''' </summary>
    Public Shared Function TryMakeExportEventStatus(ByVal enmEST As ChartParameters.EExportStatusTimespan, _
        ByRef cfts As ChartFilterTimeSpan) As Boolean

        ' Only the choice is set here; dates stay disabled and both styles come from the
        ' configuration when read.
        cfts = New ChartFilterTimeSpan
        Select Case enmEST
            Case ChartParameters.EExportStatusTimespan.Today2
                cfts.TimeSpanChoice = ETimeSpanChoice.Today2
            Case ChartParameters.EExportStatusTimespan.Yesterday
                cfts.TimeSpanChoice = ETimeSpanChoice.Yesterday
            Case ChartParameters.EExportStatusTimespan.SevenDaysEndingToday
                cfts.TimeSpanChoice = ETimeSpanChoice.Last7DaysEndingToday
            Case ChartParameters.EExportStatusTimespan.LastMonth
                cfts.TimeSpanChoice = ETimeSpanChoice.LastMonth
            Case Else
                Return False
        End Select
        Return True
    End Function


    Public Property TimeSpanChoice() As ETimeSpanChoice
        Get

            ' The choice is derived only when no Choice element was read and no setter ran.
            ' Only the start and end date flags count, so enabled times alone still give All.
            ' The result is cached, so later changes to the flags do not change it.
            If IsTimeSpanChoiceInitialized = False Then

                ' Have to calculate from the underlying object. 
                If EnabledTimeSpanStartDate = True Or EnabledTimeSpanEndDate Then
                    m_enmTimeSpanChoice = ETimeSpanChoice.Custom
                Else
                    m_enmTimeSpanChoice = ETimeSpanChoice.All
                End If

                IsTimeSpanChoiceInitialized = True
            End If

            ' Now the object must have already been derived by (a) reading in from XML or
            ' (b) by initialization above. 
            Return m_enmTimeSpanChoice
        End Get
        Private Set(ByVal value As ETimeSpanChoice)
            m_enmTimeSpanChoice = value
            IsTimeSpanChoiceInitialized = True  ' Must do this or else TimeSpanChoice property is recalculated. 
        End Set
    End Property
    Public Function IsDefinedTimeSpanChoice() As Boolean
        ' Uses the getter, so an uninitialized choice is first derived from the date flags.
        Return IsDefinedTimeSpanChoice(TimeSpanChoice)
    End Function
    ''' <summary>
    ''' Enum.IsDefined accepts an ETimeSpanChoice, an Integer or a member name string. An
    ''' argument of another type, such as a Long, throws ArgumentException rather than returning
    ''' False.
    ''' </summary>
    Public Shared Function IsDefinedTimeSpanChoice(ByVal obj As Object) As Boolean
        Return [Enum].IsDefined(GetType(ETimeSpanChoice), obj)
    End Function


    Public Function TimeSpanChoiceName() As String
        Return TimeSpanChoiceName(TimeSpanChoice)
    End Function
    Public Shared Function TimeSpanChoiceName(ByVal enmChoice As ETimeSpanChoice) As String
        ' This function does the reverse mapping. 
        Select Case enmChoice
            Case ETimeSpanChoice.All
                Return "All (not filtered for by time span)"
            Case ETimeSpanChoice.Custom
                Return "Custom"
            Case ETimeSpanChoice.Last12Months
                Return "Last 12 months"
            Case ETimeSpanChoice.Last13Weeks
                Return "Last 13 weeks"
            Case ETimeSpanChoice.Last3Months
                Return "Last 3 months"
            Case ETimeSpanChoice.Last4Weeks
                Return "Last 4 weeks"
            Case ETimeSpanChoice.Last52_53Weeks
                Return "Last 52/53 weeks"
            Case ETimeSpanChoice.Last7DaysEndingToday
                Return "Last 7 days ending today"
            Case ETimeSpanChoice.Last7DaysEndingYesterday
                Return "Last 7 days ending yesterday"
            Case ETimeSpanChoice.LastMonth
                Return "Last month"
            Case ETimeSpanChoice.LastQuarter
                Return "Last quarter"
            Case ETimeSpanChoice.LastWeek
                Return "Last week"
            Case ETimeSpanChoice.LastYear
                Return "Last year"
            Case ETimeSpanChoice.ThisMonth
                Return "This month"
            Case ETimeSpanChoice.ThisQuarter
                Return "This quarter"
            Case ETimeSpanChoice.ThisWeek
                Return "This week"
            Case ETimeSpanChoice.ThisYear
                Return "This year"
            Case ETimeSpanChoice.Today2
                Return "Today"
            Case ETimeSpanChoice.Yesterday
                Return "Yesterday"
            Case Else
                ' CStr of an enum gives its number, so an out-of-range value 19 yields
                ' "Undefined choice 19".
                Return "Undefined choice " & CStr(enmChoice)
        End Select
    End Function
    Private Property IsTimeSpanChoiceInitialized() As Boolean
        Get
            Return m_blnIsTimeSpanChoiceInitialized
        End Get
        Set(ByVal value As Boolean)
            m_blnIsTimeSpanChoiceInitialized = value
        End Set
    End Property
    Private m_enmTimeSpanChoice As ETimeSpanChoice = ETimeSpanChoice.All
    Private m_blnIsTimeSpanChoiceInitialized As Boolean = False


    Public Property TimeSpanChooseStartOfDayTimeStyle() As EReportFilterStartOfDayTimeStyleId
        Get
            ' The configured preference is read on first access, not at construction, and is
            ' then kept for the object's lifetime. Changing the configuration afterwards does
            ' not affect this object.
            If IsTimeSpanChooseStartOfDayTimeStyleInitalized = False Then
                ' Have to read from the configuration object. 
                m_enmTimeSpanChooseStartOfDayTimeStyle = modUtility.MyData.Configuration.ReportFilterPreferredStartOfDayTimeStyle
                IsTimeSpanChooseStartOfDayTimeStyleInitalized = True
            End If

            ' Now the object must have already been derived by (a) reading in from XML or
            ' (b) by initialization above. 
            Return m_enmTimeSpanChooseStartOfDayTimeStyle
        End Get
        Private Set(ByVal value As EReportFilterStartOfDayTimeStyleId)
            m_enmTimeSpanChooseStartOfDayTimeStyle = value
            IsTimeSpanChooseStartOfDayTimeStyleInitalized = True  ' Must do this or else this property is read from the configuration. 
        End Set
    End Property
    Private Property IsTimeSpanChooseStartOfDayTimeStyleInitalized() As Boolean
        Get
            Return m_blnIsTimeSpanChooseStartOfDayTimeStyleInitalized
        End Get
        Set(ByVal value As Boolean)
            m_blnIsTimeSpanChooseStartOfDayTimeStyleInitalized = value
        End Set
    End Property
    Private m_enmTimeSpanChooseStartOfDayTimeStyle As EReportFilterStartOfDayTimeStyleId = ReportFilterStartOfDayTimeStyleDefault
    Private m_blnIsTimeSpanChooseStartOfDayTimeStyleInitalized As Boolean = False

    Public Property TimeSpanChooseYearQuarterMonthStyle() As EReportFilterYearQuarterMonthStyleId
        Get
            ' Same lazy rule as the start-of-day style: read once from the configuration on
            ' first access unless Load or the setter already supplied a value.
            If IsTimeSpanChooseYearQuarterMonthStyleInitialized = False Then
                ' Have to read from the configuration object. 
                m_enmTimeSpanChooseYearQuarterMonthStyle = modUtility.MyData.Configuration.ReportFilterYearQuarterMonthPreferredStyle
                IsTimeSpanChooseYearQuarterMonthStyleInitialized = True
            End If

            ' Now the object must have already been derived by (a) reading in from XML or
            ' (b) by initialization above. 
            Return m_enmTimeSpanChooseYearQuarterMonthStyle
        End Get
        Private Set(ByVal value As EReportFilterYearQuarterMonthStyleId)
            m_enmTimeSpanChooseYearQuarterMonthStyle = value
            IsTimeSpanChooseYearQuarterMonthStyleInitialized = True  ' Must do this or else this property is read from the configuration. 
        End Set
    End Property
    Private Property IsTimeSpanChooseYearQuarterMonthStyleInitialized() As Boolean
        Get
            Return m_blnIsTimeSpanChooseYearQuarterMonthStyleInitialized
        End Get
        Set(ByVal value As Boolean)
            m_blnIsTimeSpanChooseYearQuarterMonthStyleInitialized = value
        End Set
    End Property
    Private m_enmTimeSpanChooseYearQuarterMonthStyle As EReportFilterYearQuarterMonthStyleId = ReportFilterYearQuarterMonthStyleDefault
    Private m_blnIsTimeSpanChooseYearQuarterMonthStyleInitialized As Boolean = False

    Public Property EnabledTimeSpanStartDate() As Boolean
        Get
            Return m_blnEnabledTimeSpanStartDate
        End Get
        Private Set(ByVal value As Boolean)
            m_blnEnabledTimeSpanStartDate = value
        End Set
    End Property
    Private m_blnEnabledTimeSpanStartDate As Boolean = False
    Public Property TimeSpanStartDate() As DateTime
        Get
            Return m_dtmTimeSpanStartDate
        End Get
        Private Set(ByVal value As DateTime)
            m_dtmTimeSpanStartDate = value
        End Set
    End Property
    Private m_dtmTimeSpanStartDate As DateTime
    Public Property EnabledTimeSpanStartTime() As Boolean
        Get
            Return m_blnEnabledTimeSpanStartTime
        End Get
        Private Set(ByVal value As Boolean)
            m_blnEnabledTimeSpanStartTime = value
        End Set
    End Property
    Private m_blnEnabledTimeSpanStartTime As Boolean = False
    Public Property TimeSpanStartTime() As DateTime
        Get
            Return m_dtmTimeSpanStartTime
        End Get
        Private Set(ByVal value As DateTime)
            m_dtmTimeSpanStartTime = value
        End Set
    End Property
    Private m_dtmTimeSpanStartTime As DateTime

    Public Property EnabledTimeSpanEndDate() As Boolean
        Get
            Return m_blnEnabledTimeSpanEndDate
        End Get
        Private Set(ByVal value As Boolean)
            m_blnEnabledTimeSpanEndDate = value
        End Set
    End Property
    Private m_blnEnabledTimeSpanEndDate As Boolean = False
    Public Property TimeSpanEndDate() As DateTime
        Get
            Return m_dtmTimeSpanEndDate
        End Get
        Private Set(ByVal value As DateTime)
            m_dtmTimeSpanEndDate = value
        End Set
    End Property
    Private m_dtmTimeSpanEndDate As DateTime
    Public Property EnabledTimeSpanEndTime() As Boolean
        Get
            Return m_blnEnabledTimeSpanEndTime
        End Get
        Private Set(ByVal value As Boolean)
            m_blnEnabledTimeSpanEndTime = value
        End Set
    End Property
    Private m_blnEnabledTimeSpanEndTime As Boolean = False
    Public Property TimeSpanEndTime() As DateTime
        Get
            Return m_dtmTimeSpanEndTime
        End Get
        Private Set(ByVal value As DateTime)
            m_dtmTimeSpanEndTime = value
        End Set
    End Property
    Private m_dtmTimeSpanEndTime As DateTime


End Class
