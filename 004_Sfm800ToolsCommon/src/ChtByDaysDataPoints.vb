' Abstract base for one bar of a by-days chart. A bar is an ordered list of data points plus a
' parent set, offset, time window, data class and shift, all fixed by the protected constructor.
' Subclasses supply the bar label, the visibility flag and the exception/normal flags. Append
' tells a subclass through OnListChanged each time it adds a point, so the subclass can drop state
' derived from the list. Every identifying property has a private setter, so it changes only
' through the constructor.
Imports System.Collections.ObjectModel
Imports Sfm800ToolsCommon.Cht7DayDataPointsSet

Public MustInherit Class ChtByDaysDataPoints
  Private _Points As New List(Of ChtByDaysDataPoint)

  Public MustOverride ReadOnly Property BarIdentifier() As Object
  Public MustOverride ReadOnly Property HasAssociatedMachineTool() As Boolean
  Public MustOverride ReadOnly Property AssociatedMachineTool() As MachineTool
  Public MustOverride ReadOnly Property SetName() As String
  ''' <summary>
  ''' Append calls this after each successful Add; implementations use it to invalidate cached
  ''' values derived from Points.
  ''' </summary>
  Protected MustOverride Sub OnListChanged()
  Public MustOverride ReadOnly Property IsBarVisible() As Boolean
  Public MustOverride ReadOnly Property HasExceptionPoints() As Boolean
  Public MustOverride ReadOnly Property HasNormalPoints() As Boolean

  ''' <summary>
  ''' Returns a read-only view over the live list, so points appended later show up in a view
  ''' obtained earlier; overriding classes may return a different list.
  ''' </summary>
  Public Overridable ReadOnly Property Points As ReadOnlyCollection(Of ChtByDaysDataPoint)
    Get
      Return _Points.AsReadOnly
    End Get
  End Property

  ''' <summary>
  ''' Returns the appended point, or Nothing when p is Nothing or when Add or OnListChanged throws;
  ''' if OnListChanged throws, the point is already in the list.
  ''' </summary>
  Public Function Append(ByVal p As ChtByDaysDataPoint) As ChtByDaysDataPoint
    If p Is Nothing Then
      Return Nothing
    Else
      Try
        _Points.Add(p)
        OnListChanged()
        Return p
      Catch ex As Exception
        Return Nothing
      End Try
    End If
  End Function
#Region " Default constructor "
  ''' <summary>
  ''' Private, so derived classes must go through the protected constructor.
  ''' </summary>
  Private Sub New()
  End Sub
#End Region
#Region " Explicit constructor "
  Protected Sub New( _
    ByVal oParent As ChtByDaysDataPointsSet, _
    ByVal enmDataClass As ChtByDaysDataPoint.EDataClass, _
    ByVal intOffset As Integer, _
    ByVal dtmBegin As Date, _
    ByVal dtmEnd As Date, _
    ByVal oShift As MEvShift _
  )
    Parent = oParent
    DataClass = enmDataClass
    Offset = intOffset
    BeginTime = dtmBegin
    EndTime = dtmEnd
    Shift = oShift
  End Sub
#End Region
#Region " Property Parent "
  Private _Parent As ChtByDaysDataPointsSet = Nothing
  Public Property Parent() As ChtByDaysDataPointsSet
    Get
      Return _Parent
    End Get
    Private Set(ByVal Value As ChtByDaysDataPointsSet)
      _Parent = Value
    End Set
  End Property
#End Region
#Region " Property Offset "
  Private m_intOffset As Integer = -1
  Public Property Offset() As Integer
    Get
      Return m_intOffset
    End Get
    Private Set(ByVal Value As Integer)
      m_intOffset = Value
    End Set
  End Property
#End Region
#Region " Property BeginTime "
  Private m_dtmBeginTime As Date = Date.Today
  Public Property BeginTime() As Date
    Get
      Return m_dtmBeginTime
    End Get
    Private Set(ByVal Value As Date)
      m_dtmBeginTime = Value
    End Set
  End Property
#End Region
#Region " Property EndTime "
  Private m_dtmEndTime As Date = Date.Today.AddDays(1)
  Public Property EndTime() As Date
    Get
      Return m_dtmEndTime
    End Get
    Private Set(ByVal Value As Date)
      m_dtmEndTime = Value
    End Set
  End Property
#End Region
#Region " Property DataClass "
  Private m_enmDataClass As ChtByDaysDataPoint.EDataClass = ChtByDaysDataPoint.EDataClass.MachineEvent
  Public Property DataClass() As ChtByDaysDataPoint.EDataClass
    Get
      Return m_enmDataClass
    End Get
    Private Set(ByVal Value As ChtByDaysDataPoint.EDataClass)
      m_enmDataClass = Value
    End Set
  End Property
#End Region
  ''' <summary>
  ''' True only for a non-negative offset and a window of positive length; for example Begin 06:00
  ''' and End 06:00 on the same day is invalid.
  ''' </summary>
  Public ReadOnly Property IsValid() As Boolean
    Get
      Return Offset >= 0 AndAlso BeginTime < EndTime
    End Get
  End Property
#Region " Property Shift "
  Private _Shift As MEvShift = MEvShift.CreateNoShift
  Public Property Shift() As MEvShift
    Get
      Return _Shift
    End Get
    Private Set(ByVal Value As MEvShift)
      ' Nothing is replaced by a no-shift instance, so Shift never returns Nothing.
      If Value Is Nothing Then Value = MEvShift.CreateNoShift
      _Shift = Value
    End Set
  End Property
#End Region

End Class
