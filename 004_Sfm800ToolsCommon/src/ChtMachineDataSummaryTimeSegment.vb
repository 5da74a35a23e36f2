''' <summary>
''' Immutable pair of a summary time category and its elapsed time, built only through Create, which
''' coerces any undefined category to IdleOrNoData. The two values default to IdleOrNoData and zero,
''' and the private setters keep them fixed after construction.
''' </summary>
Public Class ChtMachineDataSummaryTimeSegment
#Region " Property TypeId "
  Private _typeId As ChtMachineDaySummaryTimes.ESummaryElapsedTimeType = ChtMachineDaySummaryTimes.ESummaryElapsedTimeType.IdleOrNoData
  Public Property TypeId() As ChtMachineDaySummaryTimes.ESummaryElapsedTimeType
    Get
      Return _typeId
    End Get
    Private Set(ByVal Value As ChtMachineDaySummaryTimes.ESummaryElapsedTimeType)
      _typeId = Value
    End Set
  End Property
#End Region
#Region " Property ElapsedTime "
  Private _elapsedTime As TimeSpan = TimeSpan.Zero
  Public Property ElapsedTime() As TimeSpan
    Get
      Return _elapsedTime
    End Get
    Private Set(ByVal Value As TimeSpan)
      _elapsedTime = Value
    End Set
  End Property
#End Region
  Private Sub New()
  End Sub
  Private Sub New(ByVal segmentType As ChtMachineDaySummaryTimes.ESummaryElapsedTimeType, ByVal segmentTime As TimeSpan)
    TypeId = segmentType
    ElapsedTime = segmentTime
  End Sub
  Public Shared Function Create( _
    ByVal typeId As ChtMachineDaySummaryTimes.ESummaryElapsedTimeType, _
    ByVal elapsedTime As TimeSpan _
  ) As ChtMachineDataSummaryTimeSegment
    ' Only the category is checked; the elapsed time is stored as given, negative values included.
    If Not System.Enum.IsDefined(GetType(ChtMachineDaySummaryTimes.ESummaryElapsedTimeType), typeId) Then _
      typeId = ChtMachineDaySummaryTimes.ESummaryElapsedTimeType.IdleOrNoData
    Return New ChtMachineDataSummaryTimeSegment(typeId, elapsedTime)
  End Function
End Class
