' Ordered, append-only list of summary time segments, built one at a time through Add.
Imports System.Collections.ObjectModel

Public Class ChtMachineDataSummaryTimeSegments
#Region " Property Items "
  Private _Items As New List(Of ChtMachineDataSummaryTimeSegment)
  Public ReadOnly Property Items() As ReadOnlyCollection(Of ChtMachineDataSummaryTimeSegment)
    Get
      Return _Items.AsReadOnly
    End Get
  End Property
#End Region
  ''' <summary>
  ''' Returns the stored segment, so the caller sees its TypeId after any coercion to IdleOrNoData.
  ''' </summary>
  Public Function Add( _
    ByVal typeId As ChtMachineDaySummaryTimes.ESummaryElapsedTimeType, _
    ByVal elapsedTime As TimeSpan _
  ) As ChtMachineDataSummaryTimeSegment
    Dim dseObject As ChtMachineDataSummaryTimeSegment = _
      ChtMachineDataSummaryTimeSegment.Create(typeId, elapsedTime)
    If dseObject IsNot Nothing Then _Items.Add(dseObject)
    Return dseObject
  End Function
End Class
