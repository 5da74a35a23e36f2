' Describes one chart category (its number, name, legend and standard-value rules, and session
' links) and derives its fill colour and hatch style from the colour ordinal passed to one of the
' two factory methods. CreateData picks from seven data colours and CreateNoData from five greys.
' Once an ordinal passes its palette's size, the colour cycles again and a hatch pattern is added,
' which is why CategoryMax is sized from the enum counts. The grey for a plain NoData category
' depends on DisplayNoDataRule, so the constructors set that rule before they compute the colour.
' The nested Times structure and the HideWhenHasNoPoints and HasPoints flags are plain values with
' public setters.
Imports System.Drawing
Imports System.Windows.Forms.DataVisualization.Charting

''' <summary>
''' class to describe a category of data for reports based on the 7-day activity chart, for example.
''' </summary>
''' <remarks></remarks>
''' **************************************************************************************
Partial Public Class Cht7DayDataCategory

    ''' <summary>
    ''' Chooses the grey for a Base NoData category: NamedCategory gives the darker
    ''' NoDataNamedCategory shade, and EmptySpace gives NoDataOther.
    ''' </summary>
    Public Enum EDisplayNoDataRule
        ' ====================================
        NamedCategory
        EmptySpace
    End Enum

    Public Enum EShowAssociatedDataRule
        ' ============================
        Shows
        DoesNotShow
    End Enum

    Public Enum EStandardMissingValueRule
        ' ==================================
        NotStandardValue
        IsStandardValue
    End Enum

    Private m_StandardMissingValueRule As EStandardMissingValueRule = EStandardMissingValueRule.NotStandardValue
    Private m_ShowAssociatedDataRule As EShowAssociatedDataRule = EShowAssociatedDataRule.DoesNotShow
    Private m_intNumber As Integer
    ''' <summary>
    ''' Position within the category's colour family; ordinal 0 is the first of its family.
    ''' </summary>
    Private m_intColorOrdinal As Integer = 0
    ''' <summary>
    ''' Never Nothing, because it starts empty and the Name setter trims whatever it receives.
    ''' </summary>
    Private m_strName As String = ""

    ' ===========================================
    '  how series are colored
    '  how patterns applied in PNG to create black and white form

    Private Enum EPaletteColorNumber
        ' ============================
        NoDataNamedCategory
        NoDataOther
        Idle
        OutOfShiftIdleNoData
        OutOfShiftActive
        NotScheduledForWork

        ''' <summary>
        ''' The seven data colours follow the six greys. PaletteColorNumberToColor matches members
        ''' by name, so their order here does not change any colour.
        ''' </summary>
        Vermillion
        SkyBlue
        BluishGreen
        Yellow
        Blue
        Orange
        ReddishPurple
    End Enum

    ''' <summary>
    ''' Order matters: the NoData constructor maps ColorOrdinal Mod 5 onto these members, so ordinal
    ''' 0 is Base, 1 Idle, 4 NotScheduledForWork and 5 Base again. Inserting or reordering members
    ''' shifts every NoData category's grey and changes CategoryMax.
    ''' </summary>
    Private Enum ESeriesColorNoData
        ' ==========================
        Base
        Idle
        OutOfShiftIdleNoData
        OutsideOfShiftActive
        NotScheduledForWork
    End Enum

    ''' <summary>
    ''' Cycled by ColorOrdinal Mod 7 in the data constructor: ordinal 0 is Vermillion, 6
    ''' ReddishPurple and 7 Vermillion again. Adding a member changes both the cycle and
    ''' CategoryMax.
    ''' </summary>
    Private Enum ESeriesColorData
        ' ===========================
        Vermillion
        SkyBlue
        BluishGreen
        Yellow
        Blue
        Orange
        ReddishPurple
    End Enum

    ''' <summary>
    ''' The order sets the hatch sequence for ordinals past a palette's size, and the count of 11
    ''' feeds CategoryMax.
    ''' </summary>
    Public Enum EPatternNumber
        ' ======================
        DarkDownward
        DashedVertical
        WideUpward
        DashedDownward
        LightHorizontal
        ZigZag
        LightVertical
        DashedUpward
        WideDownward
        DashedHorizontal
        DarkUpward
    End Enum

    ''' <summary>
    ''' Chosen by Cht7DayDataCategories from the category type and series category; it decides which
    ''' factory, and so which palette, a category uses.
    ''' </summary>
    Public Enum ESeriesColorType
        ' ========================
        NoData
        Data
    End Enum

    ''' <summary>
    ''' Other is always Data-coloured; Session and State are Data-coloured only for an Active series
    ''' category.
    ''' </summary>
    Public Enum ECategoryType
        ' ======================
        Other
        Session
        State
    End Enum

    ''' <summary>
    ''' Shared fields initialise in textual order, so these counts must stay above
    ''' m_intCategoryCount, which reads them.
    ''' </summary>
    Private Shared m_intSeriesColorNoDataCount As Integer = System.Enum.GetValues(GetType(ESeriesColorNoData)).Length
    Private Shared m_intSeriesColorDataCount As Integer = System.Enum.GetValues(GetType(ESeriesColorData)).Length
    Private Shared m_intPatternNumberCount As Integer = System.Enum.GetValues(GetType(EPatternNumber)).Length

    ''' <summary>
    ''' With 5 NoData greys, 7 data colours and 11 patterns, this is 5 + 7 × (11 + 1) = 89, so valid
    ''' numbers run 0..88. The data part counts each colour once solid and once per pattern.
    ''' </summary>
    Private Shared m_intCategoryCount As Integer = m_intSeriesColorNoDataCount + m_intSeriesColorDataCount * (m_intPatternNumberCount + 1)
    Private Shared m_intCategoryMax As Integer = m_intCategoryCount - 1

    ''' <summary>
    ''' The upper bound Cht7DayDataCategories enforces on category numbers. The setter stores
    ''' nothing, so the value follows only from the enum sizes.
    ''' </summary>
    Public Shared Property CategoryMax As Integer
        Get
            Return m_intCategoryMax
        End Get
        Set(value As Integer)

        End Set
    End Property

    ''' <summary>
    ''' Stays None unless a constructor meets an ordinal past the palette or a NotScheduledForWork
    ''' series category.
    ''' </summary>
    Private m_HatchStyle As ChartHatchStyle = ChartHatchStyle.None
    ''' <summary>
    ''' Left at its default, DarkDownward, in the solid-fill branches, so HatchStyle rather than
    ''' this value tells whether a pattern is drawn.
    ''' </summary>
    Private m_PatternNumber As EPatternNumber
    Private m_DisplayColor As Color

    ''' <summary>
    ''' Each of the 11 patterns has its own ChartHatchStyle; Case Else returns None only for a value
    ''' outside the enum.
    ''' </summary>
    Private Function PatternNumberToHatchStyle(ByVal enmPattern As EPatternNumber) As ChartHatchStyle
        ' =======================================================================================
        Select Case enmPattern
            Case EPatternNumber.DarkDownward
                Return ChartHatchStyle.DarkDownwardDiagonal

            Case EPatternNumber.DarkUpward
                Return ChartHatchStyle.DarkUpwardDiagonal

            Case EPatternNumber.LightVertical
                Return ChartHatchStyle.LightVertical

            Case EPatternNumber.LightHorizontal
                Return ChartHatchStyle.LightHorizontal

            Case EPatternNumber.DashedDownward
                Return ChartHatchStyle.DashedDownwardDiagonal

            Case EPatternNumber.DashedUpward
                Return ChartHatchStyle.DashedUpwardDiagonal

            Case EPatternNumber.ZigZag
                Return ChartHatchStyle.ZigZag

            Case EPatternNumber.WideUpward
                Return ChartHatchStyle.WideUpwardDiagonal

            Case EPatternNumber.WideDownward
                Return ChartHatchStyle.WideDownwardDiagonal

            Case EPatternNumber.DashedHorizontal
                Return ChartHatchStyle.DashedHorizontal

            Case EPatternNumber.DashedVertical
                Return ChartHatchStyle.DashedVertical

            Case Else
                Return ChartHatchStyle.None

        End Select
    End Function
    Public Property DisplayColor As Color
        ' =================================
        Get
            Return m_DisplayColor
        End Get
        Private Set(value As Color)
            m_DisplayColor = value
        End Set
    End Property
    ''' <summary>
    ''' Idle, OutOfShiftIdleNoData, OutsideOfShiftActive and NotScheduledForWork each map to their
    ''' own grey. Base falls to Case Else, where DisplayNoDataRule picks the shade, so that rule
    ''' must be set before this runs.
    ''' </summary>
    Private Function SeriesColorNoDataToColor(ByVal enmColor As ESeriesColorNoData) As Color
        ' ==============================================================================
        Dim enmPC As EPaletteColorNumber = EPaletteColorNumber.NoDataOther

        Select Case enmColor
            Case ESeriesColorNoData.Idle
                enmPC = EPaletteColorNumber.Idle

            Case ESeriesColorNoData.OutOfShiftIdleNoData
                enmPC = EPaletteColorNumber.OutOfShiftIdleNoData

            Case ESeriesColorNoData.OutsideOfShiftActive
                enmPC = Cht7DayDataCategory.EPaletteColorNumber.OutOfShiftActive

            Case ESeriesColorNoData.NotScheduledForWork
                enmPC = EPaletteColorNumber.NotScheduledForWork

            Case Else
                Select Case DisplayNoDataRule
                    Case EDisplayNoDataRule.NamedCategory
                        enmPC = EPaletteColorNumber.NoDataNamedCategory

                    Case Else
                        enmPC = EPaletteColorNumber.NoDataOther

                End Select

        End Select

        Return PaletteColorNumberToColor(enmPC)
    End Function
    ''' <summary>
    ''' Maps each of the seven data colours by name. A value outside the enum throws
    ''' ArgumentOutOfRangeException carrying both its number and its name.
    ''' </summary>
    Private Function SeriesColorDataToColor(ByVal enmColor As ESeriesColorData) As Color
        ' ============================================================================
        Dim enmPC As EPaletteColorNumber = EPaletteColorNumber.NoDataOther

        Select Case enmColor
            Case ESeriesColorData.Vermillion
                enmPC = EPaletteColorNumber.Vermillion

            Case ESeriesColorData.SkyBlue
                enmPC = EPaletteColorNumber.SkyBlue

            Case ESeriesColorData.BluishGreen
                enmPC = EPaletteColorNumber.BluishGreen

            Case ESeriesColorData.Yellow
                enmPC = EPaletteColorNumber.Yellow

            Case ESeriesColorData.Blue
                enmPC = EPaletteColorNumber.Blue

            Case ESeriesColorData.Orange
                enmPC = EPaletteColorNumber.Orange

            Case ESeriesColorData.ReddishPurple
                enmPC = EPaletteColorNumber.ReddishPurple

            Case Else
                ' ========================================
                Throw New System.ArgumentOutOfRangeException("enmColor" _
                                            , String.Format("unmapped enumeration value {0}, name = {1}" _
                                                            , enmColor.ToString("d") _
                                                            , enmColor.ToString _
                                                            ) _
                                            )
        End Select

        Return PaletteColorNumberToColor(enmPC)
    End Function
    ''' <summary>
    ''' All colours share alpha 204, which is 80% opaque, so whatever lies beneath partly shows
    ''' through. The NoData shades form a grey ramp: black for NotScheduledForWork, then 32, 64,
    ''' 128, 160 and 192. Every palette member has a case, so clr is always assigned.
    ''' </summary>
    Private Function PaletteColorNumberToColor(ByVal enmPC As EPaletteColorNumber) As Color
        ' ==================================================================================
        Dim clr As Color

        Select Case enmPC
            Case EPaletteColorNumber.Orange '  e.g., 230, 159, 0
                ' ============================================
                clr = Color.FromArgb(204, 230, 159, 0)

            Case EPaletteColorNumber.SkyBlue  ' 86, 180, 233
                clr = Color.FromArgb(204, 86, 180, 233)

            Case EPaletteColorNumber.BluishGreen  ' 0, 158, 155
                clr = Color.FromArgb(204, 0, 158, 155)

            Case EPaletteColorNumber.Yellow  ' 240, 228, 66
                clr = Color.FromArgb(204, 240, 228, 66)

            Case EPaletteColorNumber.Blue  '  0, 114, 178
                clr = Color.FromArgb(204, 0, 114, 178)

            Case EPaletteColorNumber.Vermillion ' 213, 94, 0
                clr = Color.FromArgb(204, 213, 94, 0)

            Case EPaletteColorNumber.ReddishPurple '  204, 121, 167
                clr = Color.FromArgb(204, 204, 121, 167)

            Case EPaletteColorNumber.NotScheduledForWork
                clr = Color.FromArgb(204, 0, 0, 0)

            Case EPaletteColorNumber.NoDataNamedCategory
                clr = Color.FromArgb(204, 32, 32, 32)

            Case EPaletteColorNumber.NoDataOther
                clr = Color.FromArgb(204, 64, 64, 64)

            Case EPaletteColorNumber.Idle
                clr = Color.FromArgb(204, 128, 128, 128)

            Case EPaletteColorNumber.OutOfShiftIdleNoData
                clr = Color.FromArgb(204, 160, 160, 160)

            Case EPaletteColorNumber.OutOfShiftActive
                clr = Color.FromArgb(204, 192, 192, 192)

        End Select

        Return clr
    End Function

    ''' <summary>
    ''' Empty() builds through this. Number -1 lies outside the 0..CategoryMax range that
    ''' Cht7DayDataCategories accepts, and alpha 0 makes the colour fully transparent. ColorOrdinal
    ''' and StandardMissingValueRule keep their field defaults.
    ''' </summary>
    Private Sub New()
        ' =========================================================
        ' private so can only be instantiated with required arguments
        Number = -1
        Name = ""
        DisplayColor = Color.FromArgb(0, 0, 0, 0)
        HatchStyle = ChartHatchStyle.None
        ShowAssociatedDataRule = EShowAssociatedDataRule.DoesNotShow
        DisplayNoDataRule = EDisplayNoDataRule.NamedCategory
        CategoryType = ECategoryType.Other
        SessionSeriesCategoryId = MEvDataPoints.ESeriesCategory.NoData
        SessionSeriesSubcategoryActiveId = MEvDataPoints.ESeriesSubcategoryActive.NoIdentifierA1
        SessionDataItem = Nothing
    End Sub

    ''' <summary>
    ''' NoData constructor. The grey is ColorOrdinal Mod 5, chosen by position alone, so the third
    ''' NoData category added (ordinal 2) is OutOfShiftIdleNoData whatever its series category.
    ''' Ordinals 0..4 are solid, except that a NotScheduledForWork series category gets
    ''' DarkDownward. From ordinal 5 on, the pattern is (ordinal − 5) Mod 11; for example, ordinal 7
    ''' is OutOfShiftIdleNoData with WideUpward. The subcategory stays NoIdentifierA1 and the data
    ''' item stays Nothing.
    ''' </summary>
    Private Sub New(intNumber As Integer _
                    , intColorOrdinal As Integer _
                    , strName As String _
                    , enmStandardMissingValueRule As EStandardMissingValueRule _
                    , enmShowAssociatedDataRule As EShowAssociatedDataRule _
                    , enmDisplayNoDataRule As EDisplayNoDataRule _
                    , enmCategoryType As ECategoryType _
                    , enmSessionSeriesCategoryId As MEvDataPoints.ESeriesCategory _
                    )
        ' ======================================================================================================
        Number = intNumber
        ColorOrdinal = intColorOrdinal
        Name = strName
        ' Must come before the colour lookup below, which reads DisplayNoDataRule for a Base grey.
        DisplayNoDataRule = enmDisplayNoDataRule
        StandardMissingValueRule = enmStandardMissingValueRule
        ShowAssociatedDataRule = enmShowAssociatedDataRule
        CategoryType = enmCategoryType
        SessionSeriesCategoryId = enmSessionSeriesCategoryId
        SessionSeriesSubcategoryActiveId = MEvDataPoints.ESeriesSubcategoryActive.NoIdentifierA1
        SessionDataItem = Nothing

        SeriesColorType = ESeriesColorType.NoData
        ' Example: ordinal 6 gives 6 Mod 5 = 1, the Idle grey, and being past 4 also a
        ' DashedVertical hatch from (6 − 5) Mod 11 = 1.
        SeriesColorNoData = CType((ColorOrdinal Mod m_intSeriesColorNoDataCount), ESeriesColorNoData)

        Me.DisplayColor = SeriesColorNoDataToColor(SeriesColorNoData)

        ' Only the first five NoData ordinals can be solid, and the NotScheduledForWork check
        ' applies only in that range.
        If ColorOrdinal < m_intSeriesColorNoDataCount Then
            Select Case enmSessionSeriesCategoryId
                Case MEvDataPoints.ESeriesCategory.NotScheduledForWork
                    Me.PatternNumber = EPatternNumber.DarkDownward
                    Me.HatchStyle = PatternNumberToHatchStyle(Me.PatternNumber)

                Case Else
                    Me.HatchStyle = ChartHatchStyle.None
            End Select
        Else
            Dim intPattern As Integer = ColorOrdinal - m_intSeriesColorNoDataCount
            Me.PatternNumber = CType(intPattern Mod m_intPatternNumberCount, EPatternNumber)
            Me.HatchStyle = PatternNumberToHatchStyle(Me.PatternNumber)
        End If
    End Sub

    ''' <summary>
    ''' Data constructor. The colour is ColorOrdinal Mod 7, and ordinals 0..6 are solid. From
    ''' ordinal 7 on, the pattern is (ordinal − 7) Mod 11; for example, ordinal 9 gives BluishGreen
    ''' (9 Mod 7 = 2) with WideUpward ((9 − 7) Mod 11 = 2). Because 7 and 11 share no factor,
    ''' ordinals 7..83 give 77 different colour and pattern pairs, and ordinal 84 repeats ordinal
    ''' 7's Vermillion with DarkDownward.
    ''' </summary>
    Private Sub New(intNumber As Integer _
                    , intColorOrdinal As Integer _
                    , strName As String _
                    , enmStandardMissingValueRule As EStandardMissingValueRule _
                    , enmShowAssociatedDataRule As EShowAssociatedDataRule _
                    , enmDisplayNoDataRule As EDisplayNoDataRule _
                    , enmCategoryType As ECategoryType _
                    , enmSessionSeriesCategoryId As MEvDataPoints.ESeriesCategory _
                    , enmActive As MEvDataPoints.ESeriesSubcategoryActive _
                    , oDI As MEvDataItem _
                    )
        ' ==================================================================================================================
        Number = intNumber
        ColorOrdinal = intColorOrdinal
        Name = strName
        DisplayNoDataRule = enmDisplayNoDataRule
        StandardMissingValueRule = enmStandardMissingValueRule
        ShowAssociatedDataRule = enmShowAssociatedDataRule
        CategoryType = enmCategoryType
        SessionSeriesCategoryId = enmSessionSeriesCategoryId
        SessionSeriesSubcategoryActiveId = enmActive
        SessionDataItem = oDI
        SeriesColorType = ESeriesColorType.Data
        SeriesColorData = CType((ColorOrdinal Mod m_intSeriesColorDataCount), ESeriesColorData)

        Me.DisplayColor = SeriesColorDataToColor(SeriesColorData)

        ' Data ordinals 0..6 each have a distinct colour, so they need no hatch to be told apart.
        If ColorOrdinal < m_intSeriesColorDataCount Then
            Me.HatchStyle = ChartHatchStyle.None
        Else
            Dim intPattern As Integer = ColorOrdinal - m_intSeriesColorDataCount
            Me.PatternNumber = CType(intPattern Mod m_intPatternNumberCount, EPatternNumber)
            Me.HatchStyle = PatternNumberToHatchStyle(Me.PatternNumber)
        End If
    End Sub

    ''' <summary>
    ''' Has a public setter, unlike the other identity properties; NoData categories start with
    ''' Nothing here.
    ''' </summary>
    Public Property SessionDataItem As MEvDataItem
        ' ======================================================
        Get
            Return m_SessionDataItem
        End Get
        Set(value As MEvDataItem)
            m_SessionDataItem = value
        End Set
    End Property
    Public Property SessionSeriesSubcategoryActiveId As MEvDataPoints.ESeriesSubcategoryActive
        ' =====================================================================================
        Get
            Return m_SessionSeriesSubcategoryActiveId
        End Get
        Private Set(value As MEvDataPoints.ESeriesSubcategoryActive)
            m_SessionSeriesSubcategoryActiveId = value
        End Set
    End Property
    ''' <summary>
    ''' Builds a NoData-coloured category. Cht7DayDataCategories supplies intColorOrdinal from how
    ''' many NoData categories it already holds.
    ''' </summary>
    Public Shared Function CreateNoData(intNumber As Integer _
                                        , intColorOrdinal As Integer _
                                        , strName As String _
                                        , enmStandardMissingValueRule As EStandardMissingValueRule _
                                        , enmShowAssociatedDataRule As EShowAssociatedDataRule _
                                        , enmDisplayNoDataRule As EDisplayNoDataRule _
                                        , enmCategoryType As ECategoryType _
                                        , enmSessionSeriesCategoryId As MEvDataPoints.ESeriesCategory _
                                        ) As Cht7DayDataCategory
        ' ===========================================================================================================================================================
        Return New Cht7DayDataCategory(intNumber _
                                       , intColorOrdinal _
                                       , strName _
                                       , enmStandardMissingValueRule _
                                       , enmShowAssociatedDataRule _
                                       , enmDisplayNoDataRule _
                                       , enmCategoryType _
                                       , enmSessionSeriesCategoryId _
                                       )
    End Function
    ''' <summary>
    ''' Builds a Data-coloured category and keeps enmActive and oDI, which IsException and
    ''' SessionDataItem later read.
    ''' </summary>
    Public Shared Function CreateData(intNumber As Integer _
                                         , intColorOrdinal As Integer _
                                         , strName As String _
                                         , enmStandardMissingValueRule As EStandardMissingValueRule _
                                         , enmShowAssociatedDataRule As EShowAssociatedDataRule _
                                         , enmDisplayNoDataRule As EDisplayNoDataRule _
                                         , enmCategoryType As ECategoryType _
                                         , enmSessionSeriesCategoryId As MEvDataPoints.ESeriesCategory _
                                         , enmActive As MEvDataPoints.ESeriesSubcategoryActive _
                                         , oDI As MEvDataItem _
                                         ) As Cht7DayDataCategory
        ' ========================================================================================================================================================================
        Return New Cht7DayDataCategory(intNumber _
                                       , intColorOrdinal _
                                       , strName _
                                       , enmStandardMissingValueRule _
                                       , enmShowAssociatedDataRule _
                                       , enmDisplayNoDataRule _
                                       , enmCategoryType _
                                       , enmSessionSeriesCategoryId _
                                       , enmActive _
                                       , oDI _
                                       )
    End Function
    ''' <summary>
    ''' Set once by a constructor; Cht7DayDataCategories keys its dictionaries and FindMatch on this
    ''' value.
    ''' </summary>
    Public Property Number As Integer
        ' ==============================
        Get
            Return m_intNumber
        End Get
        Private Set(value As Integer)
            m_intNumber = value
        End Set
    End Property
    ''' <summary>
    ''' Assigned from the size of the category's colour family at add time; the constructors turn it
    ''' into a colour and a pattern.
    ''' </summary>
    Public Property ColorOrdinal As Integer
        ' =====================================
        Get
            Return m_intColorOrdinal
        End Get
        Private Set(value As Integer)
            m_intColorOrdinal = value
        End Set
    End Property
    Public Property Name As String
        ' =============================
        Get
            Return m_strName
        End Get
        Private Set(value As String)
            ' Trimmed on store, so leading and trailing blanks never reach ToString. A Nothing
            ' value throws NullReferenceException.
            m_strName = value.Trim
        End Set
    End Property
    Private Property SeriesColorType As ESeriesColorType
        ' ======================================================
        Get
            Return _seriesColorType
        End Get
        Set(value As ESeriesColorType)
            _seriesColorType = value
        End Set
    End Property
    Private Property SeriesColorData As ESeriesColorData
        ' ==================================================
        Get
            Return _seriesColorData
        End Get
        Set(value As ESeriesColorData)
            _seriesColorData = value
        End Set
    End Property
    Private Property SeriesColorNoData As ESeriesColorNoData
        ' ====================================================
        Get
            Return _seriesColorNoData
        End Get
        Set(value As ESeriesColorNoData)
            _seriesColorNoData = value
        End Set
    End Property
    ''' <summary>
    ''' None means a solid fill; otherwise it is the ChartHatchStyle matching PatternNumber.
    ''' </summary>
    Public Property HatchStyle As ChartHatchStyle
        ' ========================================
        Get
            Return m_HatchStyle
        End Get
        Private Set(value As ChartHatchStyle)
            m_HatchStyle = value
        End Set
    End Property
    Public Property PatternNumber As EPatternNumber
        '' ==========================================
        Get
            Return m_PatternNumber
        End Get
        Private Set(value As EPatternNumber)
            m_PatternNumber = value
        End Set
    End Property
    ''' <summary>
    ''' Returns a new placeholder on each call, with Number -1 and a transparent colour, rather than
    ''' a shared instance.
    ''' </summary>
    Public Shared Function Empty() As Cht7DayDataCategory
        ' ==================================================
        Return New Cht7DayDataCategory
    End Function

    Partial Public Structure Times

        Public DisplayedStartTime As Date
        Public ActualStartTime As Date

        Public EndTime As Date

        Public DisplayedDuration As TimeSpan
        Public ActualDuration As TimeSpan

        ''' <summary>
        ''' Stores dtmActualStartTime first, then hands the other three values to the three-argument
        ''' Init overload.
        ''' </summary>
        Public Sub Init(ByVal dtmBegin As Date _
                        , ByVal dtmEnd As Date _
                        , ByVal styleId As MEvDataPoints.StyleId _
                        , ByVal dtmActualStartTime As Date _
                        )
            Me.ActualStartTime = dtmActualStartTime
            Init(dtmBegin, dtmEnd, styleId)
        End Sub

    End Structure
    Public Property StandardMissingValueRule As EStandardMissingValueRule
        ' ====================================================================
        Get
            Return Me.m_StandardMissingValueRule
        End Get
        Private Set(value As EStandardMissingValueRule)
            Me.m_StandardMissingValueRule = value
        End Set
    End Property
    Public Overrides Function ToString() As String
        ' ==================================================================
        Return "Category: " & Name
    End Function
    Public Property ShowAssociatedDataRule As EShowAssociatedDataRule
        ' ===========================================================
        Get
            Return m_ShowAssociatedDataRule
        End Get
        Private Set(value As EShowAssociatedDataRule)
            m_ShowAssociatedDataRule = value
        End Set
    End Property
    ''' <summary>
    '''   how to present names of category for which there is no data in a reports legend
    '''   listing of categories
    ''' </summary>
    ''' <remarks></remarks>
    ''' ****************************************************************************
    Public Property DisplayNoDataRule As EDisplayNoDataRule
        ' ==================================================
        Get
            Return m_enmDisplayNoDataRule
        End Get
        Private Set(value As EDisplayNoDataRule)
            m_enmDisplayNoDataRule = value
        End Set
    End Property
    Public Property CategoryType As ECategoryType
        ' =======================================
        Get
            Return m_CategoryType
        End Get
        Private Set(value As ECategoryType)
            m_CategoryType = value
        End Set
    End Property

    Private m_enmDisplayNoDataRule As EDisplayNoDataRule = EDisplayNoDataRule.NamedCategory
    Private m_CategoryType As ECategoryType = ECategoryType.Other
    Private m_enmSessionSeriesCategoryId As MEvDataPoints.ESeriesCategory = MEvDataPoints.ESeriesCategory.NoData
    Private m_SessionSeriesSubcategoryActiveId As MEvDataPoints.ESeriesSubcategoryActive = MEvDataPoints.ESeriesSubcategoryActive.NoIdentifierA1
    Private m_SessionDataItem As MEvDataItem = Nothing
    ''' <summary>
    ''' Backing fields for the private colour properties. Their defaults (NoData, Vermillion and
    ''' Base) are what a category keeps for whichever of them its constructor does not set.
    ''' </summary>
    Private _seriesColorType As Cht7DayDataCategory.ESeriesColorType
    Private _seriesColorData As Cht7DayDataCategory.ESeriesColorData
    Private _seriesColorNoData As Cht7DayDataCategory.ESeriesColorNoData

    Public Property SessionSeriesCategoryId As MEvDataPoints.ESeriesCategory
        ' ==================================================================
        Get
            Return m_enmSessionSeriesCategoryId
        End Get
        Private Set(value As MEvDataPoints.ESeriesCategory)
            m_enmSessionSeriesCategoryId = value
        End Set
    End Property
    ''' <summary>
    ''' True only for the three session start and end exception subcategories. A NoData category,
    ''' whose subcategory the constructor fixes at NoIdentifierA1, reports False.
    ''' </summary>
    Public ReadOnly Property IsException As Boolean
        ' ========================================
        Get
            Select Case SessionSeriesSubcategoryActiveId
                Case MEvDataPoints.ESeriesSubcategoryActive.IsASessionStartException,
                    MEvDataPoints.ESeriesSubcategoryActive.IsASessionEndException,
                    MEvDataPoints.ESeriesSubcategoryActive.IsASessionStartAndSessionEndException

                    Return True

                Case Else
                    ' =========================================
                    Return False
            End Select
        End Get
    End Property
    ''' <summary>
    ''' A plain flag with a public setter, False until a caller sets it.
    ''' </summary>
    Public Property HideWhenHasNoPoints As Boolean
        Get
            Return _hideWhenHasNoPoints
        End Get
        Set(value As Boolean)
            _hideWhenHasNoPoints = value
        End Set
    End Property

    ''' <summary>
    ''' Starts False for each new category; the constructors do not set it.
    ''' </summary>
    Public Property HasPoints As Boolean
        Get
            Return _hasPoints
        End Get
        Set(value As Boolean)
            _hasPoints = value
        End Set
    End Property
    Private _hideWhenHasNoPoints As Boolean = False
    Private _hasPoints As Boolean = False
End Class
