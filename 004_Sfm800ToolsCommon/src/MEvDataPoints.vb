Option Explicit On
Option Strict On

''' <summary>Defines a set of data points to cover a display range for Machine Event processing.</summary>
''' <remarks>This class differs from the OEE version in the point objects it expects to maintain.</remarks>
Public MustInherit Class MEvDataPoints

    '''<summary>This constant defines the time range represented by this object.</summary>
    Protected Const m_lngcNumberOfDays As Long = 7


    ''' <summary>Provides an enumeration of numeric codes for the major Series Category.</summary>
    ''' <remarks>These values are keys to the dictionary that maintains each category.</remarks>
    Public Enum ESeriesCategory
        ''' <summary>
        ''' The values run 0 to 7 in declaration order and serve as dictionary keys. Inserting or
        ''' reordering members changes the key of every category after the change.
        ''' </summary>
        NoData
        Idle
        OutsideOfShiftIdleNoData
        OutsideOfShiftActive
        NotScheduledForWork
        Active
        StandbyTime
        StateEnd
        ' Other names of the same categories.
        Paused = Idle
        IdleTime = Idle
        OutOfShift = OutsideOfShiftIdleNoData
        OutOfNonFutureShift = OutsideOfShiftActive
        Run = Active
        ExceptionRun = Active
        ScheduledDowntime = NotScheduledForWork
        ExceptionScheduledDowntime = NotScheduledForWork
    End Enum 'ESeriesCategory


    '''<summary>Provides an enumeration of numeric codes for the minor Series Subcategory when the parent 
    ''' category is Active.</summary>
    Public Enum ESeriesSubcategoryActive
        ''' <summary>
        ''' The implicit values run 0 to 6, so the same ordering caution applies to this
        ''' enumeration.
        ''' </summary>
        NoIdentifierA1
        MatchingIdentifierA
        OtherIdentifierA
        NoIdentifierException
        MatchingIdentifierException
        OtherIdentifierException
        NotScheduledForWork
        IsASessionStartException = NoIdentifierException
        IsASessionEndException = MatchingIdentifierException
        IsASessionStartAndSessionEndException = OtherIdentifierException
    End Enum 'ESeriesSubcategory


    '''<summary>Provides an enumeration of differing seven-day-chart styles.</summary>
    ''' <remarks>A corresponding control factory must be present for each style.</remarks>
    Public Enum StyleId
        ''' <summary>
        ''' SevenDay has the value 0 and is also the default of the style field.
        ''' </summary>
        SevenDay
        Utilization
        OneDay
        Preprocess
        s7Day = SevenDay
        s1Day = OneDay
        s30Day = Utilization
        s24Hour = Preprocess
    End Enum


    ''' <summary>
    ''' This constructor is private, so derived classes must call one of the protected constructors
    ''' and always supply range, shift and style.
    ''' </summary>
    Private Sub New()
    End Sub
    ''' <summary>
    ''' This form leaves ProductionDateTimeRange as Nothing until the public setter assigns a range.
    ''' </summary>
    Protected Sub New(ByVal startDateTime As MEvStartEndDateTime, ByVal endDateTime As MEvStartEndDateTime, _
            ByVal shift As MEvShift, ByVal styleId As MEvDataPoints.StyleId)
        ' Start and end are stored as given; nothing here checks their order or that they span the
        ' seven-day range.
        Me.StartDateTime = startDateTime
        Me.EndDateTime = endDateTime
        Me.Shift = shift
        Me.Style = styleId
    End Sub
    ''' <summary>Creates a data point chart appropriate to the description.</summary>
    ''' <param name="startDateTime">Identifies the first date and time represented by this chart.</param>
    ''' <param name="endDateTime">Identifies the last date and time represented by this chart.</param>
    ''' <param name="shift">Holds the production name for this chart.</param>
    ''' <param name="styleId">Identifies the type and visuals for the chart.</param>
    ''' <param name="pdtr">Identifies production time for the chart.</param>
    ''' <remarks>The production date/time range must cover the entire overall range.</remarks>
    Protected Sub New(ByVal startDateTime As MEvStartEndDateTime, ByVal endDateTime As MEvStartEndDateTime, _
            ByVal shift As MEvShift, ByVal styleId As MEvDataPoints.StyleId, _
            ByVal pdtr As MEvDataRecords.ProductionDateTimeRange)
        Me.StartDateTime = startDateTime
        Me.EndDateTime = endDateTime
        Me.Shift = shift
        Me.Style = styleId
        Me.ProductionDateTimeRange = pdtr
    End Sub


    '''<summary>This provides access to the date point categories for this collection.</summary>
    ''' <value>Reference to an existing set of categories to be used</value>
    ''' <returns>Reference to the existing set of categories</returns>
    ''' <remarks>Users should use the public property interfaces in those classes to
    ''' access required category information.</remarks>
    Public Property Categories() As Cht7DayDataCategories
        Get
            Return _Categories
        End Get
        Set(ByVal Value As Cht7DayDataCategories)
            _Categories = Value
        End Set
    End Property
    ''' <summary>
    ''' Each instance starts with its own category set using the NamedCategory no-data rule. The
    ''' setter can replace that set and accepts Nothing.
    ''' </summary>
    Private _Categories As New Cht7DayDataCategories(Cht7DayDataCategory.EDisplayNoDataRule.NamedCategory)


    '''<summary>Starting date and time represented by this set.</summary>
    Private _startDateTime As MEvStartEndDateTime = MEvStartEndDateTime.CreateNone()

    ''' <summary>Returns or sets (assigns) the starting date and time represented by this object.</summary>
    ''' <value>Starting date and time of the object</value>
    ''' <returns>Starting date and time of the object</returns>
    Public Property StartDateTime() As MEvStartEndDateTime
        Get
            Return _startDateTime
        End Get
        Private Set(ByVal value As MEvStartEndDateTime)
            _startDateTime = value
        End Set
    End Property


    '''<summary>Ending date and time represented by this set.</summary>
    Private _endDateTime As MEvStartEndDateTime = MEvStartEndDateTime.CreateNone()

    ''' <summary>Returns or sets (assigns) the ending date and time represented by this object.</summary>
    ''' <value>Ending date and time of the object</value>
    ''' <returns>Ending date and time of the object</returns>
    Public Property EndDateTime() As MEvStartEndDateTime
        Get
            Return _endDateTime
        End Get
        Private Set(ByVal value As MEvStartEndDateTime)
            _endDateTime = value
        End Set
    End Property


    '''<summary>Shift to be graphed; or <see ref="MEvShift.NoShift">shift pseudo-constant</see> if no shift is to be graphed.</summary>
    Private _Shift As MEvShift = MEvShift.CreateNoShift()

    ''' <summary>Returns or sets (assigns) the current shift to be represented on the seven day chart.</summary>
    ''' <value>Reference to the required shift</value>
    ''' <returns>Reference to the required shift object or the
    ''' <see ref="MEvShift.NoShift">no-shift pseudo-constant</see> if no shift is set.</returns>
    Public Property Shift() As MEvShift
        Get
            Return _Shift
        End Get
        Private Set(ByVal value As MEvShift)
            _Shift = value
        End Set
    End Property


    '''<summary>Style for this set of units of machine event-related time.</summary>
    Private _styleId As MEvDataPoints.StyleId = MEvDataPoints.StyleId.SevenDay

    ''' <summary>Returns or sets (assigns) the current style for this set of objects.</summary>
    ''' <value>Style identifier; must be one of the enumerated values in <see ref="StyleId">StyleId</see></value>
    ''' <returns>Current style identifier value</returns>
    Public Property Style() As MEvDataPoints.StyleId
        Get
            Return _styleId
        End Get
        Private Set(ByVal value As MEvDataPoints.StyleId)
            _styleId = value
        End Set
    End Property


    '''<summary>Production range available for this set of objects or <b>null</b> if none is set.</summary>
    Private _productionDateTimeRange As MEvDataRecords.ProductionDateTimeRange = Nothing

    ''' <summary>Returns or sets (assigns) the production range for this object.</summary>
    ''' <value>Reference to the production range to be added</value>
    ''' <returns>Reference to the current production range or <b>null</b></returns>
    ''' <remarks>The production date/time range must cover the entire overall range.</remarks>
    Public Property ProductionDateTimeRange() As MEvDataRecords.ProductionDateTimeRange
        Get
            Return _productionDateTimeRange
        End Get
        Set(ByVal Value As MEvDataRecords.ProductionDateTimeRange)
            ' The coverage rule in the remarks is not checked here; any range, or Nothing, is
            ' accepted.
            _productionDateTimeRange = Value
        End Set
    End Property

End Class 'MEvDataPoints
