' Abstract base for a single chart data point, wrapping one ChtDataRecord and the shift it was
' read under. Categorizing never changes a point. ToCategorized asks the subclass for a category
' and checks it. It then has the subclass build a new point through the constructor that also
' takes a category, the only place Category is set. Subclasses also decide transfer success or
' failure, recency, consolidation with other points and the format context used to render the
' record.
Imports System.Collections.ObjectModel

Public MustInherit Class ChtDataPoint
  ''' <summary>
  ''' Live list handed out by MyByDaysDataPoints; callers add to it directly.
  ''' </summary>
  Private m_MyByDaysDataPoints As New List(Of ChtByDaysDataPoint)
#Region " Default constructor "
  Private Sub New()
  End Sub
#End Region
#Region " Explicit constructor "
  ''' <summary>
  ''' Leaves Category as Nothing, which marks an uncategorized point.
  ''' </summary>
  Protected Sub New(ByVal r As ChtDataRecord, ByVal oShift As MEvShift)
    DataRecord = r
    Shift = oShift
  End Sub
#End Region
#Region " Property DataRecord "
  Private m_DataRecord As ChtDataRecord = Nothing
  Public Property DataRecord() As ChtDataRecord
    Get
      Return m_DataRecord
    End Get
    Private Set(ByVal Value As ChtDataRecord)
      m_DataRecord = Value
    End Set
  End Property
#End Region
#Region " Property Shift "
  Private _Shift As MEvShift = Nothing
  Public Property Shift() As MEvShift
    Get
      Return _Shift
    End Get
    Private Set(ByVal Value As MEvShift)
      _Shift = Value
    End Set
  End Property
#End Region
#Region " Property MyByDaysDataPoints "
  ''' <summary>
  ''' Returns the mutable list itself, not a copy.
  ''' </summary>
  Public ReadOnly Property MyByDaysDataPoints() As List(Of ChtByDaysDataPoint)
    Get
      Return m_MyByDaysDataPoints
    End Get
  End Property
#End Region
#Region " ToCategorized "
#Region " Constructor for consolidation operation "
  ''' <summary>
  ''' CreateCategorized implementations use this to build the categorized copy.
  ''' </summary>
  Protected Sub New(ByVal r As ChtDataRecord, ByVal oShift As MEvShift, ByVal c As Cht7DayDataCategory)
    DataRecord = r
    Shift = oShift
    Category = c
  End Sub
#End Region
#Region " Property Category "
  Private _category As Cht7DayDataCategory
  Public Property Category() As Cht7DayDataCategory
    Get
      Return _category
    End Get
    Private Set(ByVal Value As Cht7DayDataCategory)
      _category = Value
    End Set
  End Property
#End Region
  Protected MustOverride Function CreateCategorized(ByVal c As Cht7DayDataCategory) As ChtDataPoint
  ''' <summary>
  ''' Throws rather than returning Nothing when GetCategory yields Nothing or this point already has
  ''' a category, because ValidateToCategorized either returns True or throws.
  ''' </summary>
  Public Function ToCategorized(ByVal categories As Cht7DayDataCategories) As ChtDataPoint
    Dim newCategory As Cht7DayDataCategory = GetCategory(categories)
    If ValidateToCategorized(newCategory) Then
      Return CreateCategorized(newCategory)
    Else
      Return Nothing
    End If
  End Function
  Public MustOverride Function GetCategory(ByVal categories As Cht7DayDataCategories) As Cht7DayDataCategory
  ''' <summary>
  ''' Same as the single-argument overload, except that the category may depend on a reference
  ''' point.
  ''' </summary>
  Public Function ToCategorized(ByVal categories As Cht7DayDataCategories, ByVal dpReference As ChtDataPoint) As ChtDataPoint
    Dim newCategory As Cht7DayDataCategory = GetCategory(categories, dpReference)
    If ValidateToCategorized(newCategory) Then
      Return CreateCategorized(newCategory)
    Else
      Return Nothing
    End If
  End Function
  Public MustOverride Function GetCategory(ByVal categories As Cht7DayDataCategories, ByVal dpReference As ChtDataPoint) As Cht7DayDataCategory
  ''' <summary>
  ''' A point can be categorized only once: calling this on a point that already has a Category
  ''' throws InvalidOperationException.
  ''' </summary>
  Protected Function ValidateToCategorized(ByVal newCategory As Cht7DayDataCategory) As Boolean
    If (newCategory Is Nothing) Then
      Throw New ArgumentNullException("newCategory")
    ElseIf (Category IsNot Nothing) Then
      Throw New InvalidOperationException("Already categorized, cannot categorize again")
    Else
      Return True
    End If
  End Function
#End Region
  Public MustOverride ReadOnly Property TransferSucceeded() As Boolean
  Public MustOverride ReadOnly Property TransferFailed() As Boolean
#Region " IsNewerThan "
  ''' <summary>
  ''' Anything that is not a ChtDataPoint counts as older, Nothing included, so the result is True;
  ''' otherwise the typed overload decides.
  ''' </summary>
  Public Function IsNewerThan(ByVal o As Object) As Boolean
    If TypeOf o Is ChtDataPoint Then
      Dim p As ChtDataPoint = DirectCast(o, ChtDataPoint)
      Return IsNewerThan(p)
    Else
      Return True
    End If
  End Function
  Public MustOverride Function IsNewerThan(ByVal p As ChtDataPoint) As Boolean
#End Region
#Region " TryConsolidate "
  Public MustOverride Function TryConsolidate(ByVal dp As ChtDataPoint) As Boolean
#End Region
  Public MustOverride ReadOnly Property IsConsolidated() As Boolean
  Public MustOverride ReadOnly Property ConsolidatedPoints() As ReadOnlyCollection(Of ChtDataPoint)
  ''' <summary>
  ''' Create a NEW DataRecord.FormatContext object.
  ''' </summary>
  ''' <returns>
  ''' If successful, the return value is a Record.FormatContext object.
  ''' Otherwise, the return value is Nothing.
  ''' </returns>
  Public MustOverride Function MakeFormatContext() As ChtDataRecord.FormatContext

  Public MustOverride Function GetDataItem() As MEvDataItem
End Class
