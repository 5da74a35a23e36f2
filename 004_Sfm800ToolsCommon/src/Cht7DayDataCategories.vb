''' <summary>
''' list of categories with the identified
'''     capabilities added to the underlying List(Of T) class 
''' </summary>
''' <remarks></remarks>
''' ******************************************************************************************
Public Class Cht7DayDataCategories
    Inherits List(Of Cht7DayDataCategory)

    ''' <summary>
    ''' Keyed by category number. AddCategory checks this first, so a later category with a number
    ''' already present is dropped silently and the first one wins.
    ''' </summary>
    Private m_DictionaryByNumber As New Dictionary(Of Integer, Cht7DayDataCategory)
    ''' <summary>
    ''' Largest number accepted so far. It stays -1 while nothing has been added, which tells an
    ''' empty set apart from one holding only number 0.
    ''' </summary>
    Private m_intHighestNumber As Integer = -1

    ''' <summary>
    ''' Holds the NoData-coloured categories keyed by their category number, not by ordinal. Its
    ''' Count before an add becomes the new NoData colour ordinal.
    ''' </summary>
    Private m_DictionaryByNoDataColorOrdinal As New Dictionary(Of Integer, Cht7DayDataCategory)
    Private m_intHighestNoDataColorOrdinal As Integer = -1

    ''' <summary>
    ''' Same scheme for Data-coloured categories, so Data ordinals run 0, 1, 2 in the order Data
    ''' categories are added.
    ''' </summary>
    Private m_DictionaryByDataColorOrdinal As New Dictionary(Of Integer, Cht7DayDataCategory)
    Private m_intHighestDataColorOrdinal As Integer = -1

    ''' <summary>
    ''' The first category added with IsStandardValue; later ones asking for that role do not
    ''' replace it.
    ''' </summary>
    Private m_StandardMissingValue As Cht7DayDataCategory = Nothing

    ''' <summary>
    '''  dictate whether or not NoData categories will be listed in the legend
    ''' </summary>
    ''' <remarks></remarks>
    Private m_enmDisplayNoDataRule As Cht7DayDataCategory.EDisplayNoDataRule = Cht7DayDataCategory.EDisplayNoDataRule.NamedCategory

    Private Sub New()
        ' ============================================
        ' private so can only be instantiated with the DisplayNoDataRule required
    End Sub
    ''' <summary>
    ''' Every category created afterwards receives this rule, and it picks the grey used for Base
    ''' NoData categories. Its setter is private, so the rule is fixed for the life of the set.
    ''' </summary>
    Public Sub New(enmDisplayNoDataRule As Cht7DayDataCategory.EDisplayNoDataRule)
        ' ============================================
        DisplayNoDataRule = enmDisplayNoDataRule
    End Sub
    ''' <summary>
    ''' A Session category is Data-coloured only when enmSessionSeriesCategoryId is Active. Any
    ''' other series category makes it NoData-coloured, and then enmActive and oDI are not stored on
    ''' it.
    ''' </summary>
    Public Sub AddCategorySession(intNumber As Integer _
                                , strName As String _
                                , enmStandardMissingValueRule As Cht7DayDataCategory.EStandardMissingValueRule _
                                , enmShowAssociatedDataRule As Cht7DayDataCategory.EShowAssociatedDataRule _
                                , enmSessionSeriesCategoryId As MEvDataPoints.ESeriesCategory _
                                , enmActive As MEvDataPoints.ESeriesSubcategoryActive _
                                , oDI As MEvDataItem)
        ' ============================================
        AddCategory(intNumber, strName, enmStandardMissingValueRule, enmShowAssociatedDataRule, Cht7DayDataCategory.ECategoryType.Session, enmSessionSeriesCategoryId, enmActive, oDI)
    End Sub
    ''' <summary>
    ''' Other categories are always Data-coloured. The NoData series category and NoIdentifierA1
    ''' passed here only fill the stored fields and do not affect the colour.
    ''' </summary>
    Public Sub AddCategoryOther(intNumber As Integer _
                                , strName As String _
                                , enmStandardMissingValueRule As Cht7DayDataCategory.EStandardMissingValueRule _
                                , enmShowAssociatedDataRule As Cht7DayDataCategory.EShowAssociatedDataRule)
        ' ============================================
        AddCategory(intNumber, strName, enmStandardMissingValueRule, enmShowAssociatedDataRule, Cht7DayDataCategory.ECategoryType.Other, MEvDataPoints.ESeriesCategory.NoData, MEvDataPoints.ESeriesSubcategoryActive.NoIdentifierA1, Nothing)
    End Sub
    ''' <summary>
    ''' State categories follow the Session rule: only ESeriesCategory.Active gives a Data colour,
    ''' otherwise a NoData grey. No data item or subcategory is kept.
    ''' </summary>
    Public Sub AddCategoryState(intNumber As Integer _
                                , strName As String _
                                , enmStandardMissingValueRule As Cht7DayDataCategory.EStandardMissingValueRule _
                                , enmShowAssociatedDataRule As Cht7DayDataCategory.EShowAssociatedDataRule _
                                , enmCategory As MEvDataPoints.ESeriesCategory)
        ' ============================================
        AddCategory(intNumber, strName, enmStandardMissingValueRule, enmShowAssociatedDataRule, Cht7DayDataCategory.ECategoryType.State, enmCategory, MEvDataPoints.ESeriesSubcategoryActive.NoIdentifierA1, Nothing)
    End Sub
    ''' <summary>
    ''' Builds a category, gives it the next ordinal of its colour family, and registers it in the
    ''' list and the dictionaries. Example: adding an Active session 3, then Other 7, then a
    ''' non-Active state 2 gives Data ordinals 0 and 1 and NoData ordinal 0. HighestNumber ends at
    ''' 7, while the list order stays 3, 7, 2.
    ''' </summary>
    Private Sub AddCategory(ByVal intNumber As Integer _
                            , strName As String _
                            , enmStandardMissingValueRule As Cht7DayDataCategory.EStandardMissingValueRule _
                            , enmShowAssociatedDataRule As Cht7DayDataCategory.EShowAssociatedDataRule _
                            , enmCategoryType As Cht7DayDataCategory.ECategoryType _
                            , enmSessionSeriesCategoryId As MEvDataPoints.ESeriesCategory _
                            , enmActive As MEvDataPoints.ESeriesSubcategoryActive _
                            , oDI As MEvDataItem)
        ' ============================================
        Dim enmColorType As Cht7DayDataCategory.ESeriesColorType
        Dim intColorOrdinal As Integer
        Dim rc As Cht7DayDataCategory

        ' Numbers outside 0..CategoryMax (0..88 with the current enums) are ignored without an
        ' error. A rejected add shows up only as an unchanged Count or a FindMatch miss.
        If intNumber < 0 OrElse intNumber > Cht7DayDataCategory.CategoryMax Then
            Return
        End If

        If m_DictionaryByNumber.ContainsKey(intNumber) Then
            Return
        End If

        ' NoData is the default; only an Active Session or State, or any Other, switches to Data.
        enmColorType = Cht7DayDataCategory.ESeriesColorType.NoData
        Select Case enmCategoryType
            Case Cht7DayDataCategory.ECategoryType.Session, Cht7DayDataCategory.ECategoryType.State
                Select Case enmSessionSeriesCategoryId
                    Case MEvDataPoints.ESeriesCategory.Active
                        enmColorType = Cht7DayDataCategory.ESeriesColorType.Data

                End Select

            Case Cht7DayDataCategory.ECategoryType.Other
                enmColorType = Cht7DayDataCategory.ESeriesColorType.Data

        End Select

        intColorOrdinal = 0
        rc = Nothing
        Select Case enmColorType
            Case Cht7DayDataCategory.ESeriesColorType.Data
                ' Read before the new category is added, so the first Data category gets 0. The
                ' dictionaries change only here, so items removed through inherited List methods
                ' still count.
                intColorOrdinal = m_DictionaryByDataColorOrdinal.Count
                ' ============================================
                rc = Cht7DayDataCategory.CreateData(intNumber _
                                                    , intColorOrdinal _
                                                    , strName _
                                                    , enmStandardMissingValueRule _
                                                    , enmShowAssociatedDataRule _
                                                    , DisplayNoDataRule _
                                                    , enmCategoryType _
                                                    , enmSessionSeriesCategoryId _
                                                    , enmActive _
                                                    , oDI _
                                                    )

            Case Cht7DayDataCategory.ESeriesColorType.NoData
                ' NoData ordinals are counted separately, so both families start at 0 without
                ' interfering.
                intColorOrdinal = m_DictionaryByNoDataColorOrdinal.Count
                rc = Cht7DayDataCategory.CreateNoData(intNumber _
                                                      , intColorOrdinal _
                                                      , strName _
                                                      , enmStandardMissingValueRule _
                                                      , enmShowAssociatedDataRule _
                                                      , DisplayNoDataRule _
                                                      , enmCategoryType _
                                                      , enmSessionSeriesCategoryId _
                                                      )

            Case Else
                ' =========================================
                Return
        End Select

        If rc Is Nothing Then
            Return
        End If

        ' Only the first category carrying IsStandardValue becomes StandardMissingValue, and the
        ' setter itself also refuses to replace a held value.
        Select Case enmStandardMissingValueRule
            Case Cht7DayDataCategory.EStandardMissingValueRule.IsStandardValue
                If StandardMissingValue Is Nothing Then
                    StandardMissingValue = rc
                Else
                    enmStandardMissingValueRule = Cht7DayDataCategory.EStandardMissingValueRule.NotStandardValue
                End If

        End Select

        ' This registration is what the duplicate check above relies on for later adds.
        m_DictionaryByNumber.Add(rc.Number, rc)

        ' Adding to the family dictionary raises its Count, so the next category of the same
        ' family gets the following ordinal.
        Select Case enmColorType
            Case Cht7DayDataCategory.ESeriesColorType.Data
                m_DictionaryByDataColorOrdinal.Add(rc.Number, rc)

            Case Cht7DayDataCategory.ESeriesColorType.NoData
                m_DictionaryByNoDataColorOrdinal.Add(rc.Number, rc)

        End Select

        ' The base list keeps insertion order, which need not match number order.
        Add(rc)

        If HighestNumber < intNumber Then
            HighestNumber = intNumber
        End If
    End Sub
    Public Property HighestNumber As Integer
        ' ============================================
        Get
            Return m_intHighestNumber
        End Get
        Private Set(value As Integer)
            m_intHighestNumber = value
        End Set
    End Property
    Public Property StandardMissingValue As Cht7DayDataCategory
        ' ======================================================
        Get
            Return m_StandardMissingValue
        End Get
        Private Set(value As Cht7DayDataCategory)
            ' Write-once: any assignment after the first value is ignored.
            If m_StandardMissingValue Is Nothing Then
                m_StandardMissingValue = value
            End If
        End Set
    End Property
    Public Property DisplayNoDataRule As Cht7DayDataCategory.EDisplayNoDataRule
        ' =====================================================================
        Get
            Return m_enmDisplayNoDataRule
        End Get
        Private Set(value As Cht7DayDataCategory.EDisplayNoDataRule)
            m_enmDisplayNoDataRule = value
        End Set
    End Property
    ''' <summary>
    ''' Scans the list rather than m_DictionaryByNumber, so items put in through inherited List
    ''' methods are found too. It returns the instance held here with the same Number, not rc
    ''' itself, or Nothing when rc is Nothing or no number matches.
    ''' </summary>
    Public Function FindMatch(rc As Cht7DayDataCategory) As Cht7DayDataCategory
        ' ==================================================================
        If rc Is Nothing Then
            Return Nothing
        End If

        For Each rcTemp As Cht7DayDataCategory In Me

            If rcTemp.Number = rc.Number Then
                Return rcTemp
            End If

        Next rcTemp

        Return Nothing
    End Function

End Class
