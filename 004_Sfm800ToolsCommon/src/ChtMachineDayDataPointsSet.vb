''' <summary>
''' By-days set of machine-day bars, seeded from a seven-day set. The first points object of that
''' set supplies the window and shift, and the set's own data class, categories and style are
''' copied. CreateAndAdd turns a seven-day set into a ChtMachineDayDataPoints bar and appends it,
''' numbering bars by position. The set reports zero sessions for every role.
''' </summary>
Public Class ChtMachineDayDataPointsSet
  Inherits ChtByDaysDataPointsSet
  Private Sub New( _
    ByVal enmDataClass As ChtByDaysDataPoint.EDataClass, _
    ByVal beginTime As DateTime, _
    ByVal endTime As DateTime, _
    ByVal shift As MEvShift, _
    ByVal oCategories As Cht7DayDataCategories, _
    ByVal styleId As MEvDataPoints.StyleId _
  )
    MyBase.New(oCategories, styleId, beginTime, endTime, shift)
    DataClass = enmDataClass
  End Sub
  ''' <summary>
  ''' Returns Nothing for a missing or empty seven-day set.
  ''' </summary>
  Public Shared Function Create(ByVal o7DDPS As Cht7DayDataPointsSet) As ChtMachineDayDataPointsSet
    If Not o7DDPS Is Nothing Then
      Dim p As ChtByDaysDataPoints = o7DDPS.DataPointsSet.FirstOrDefault
      If Not p Is Nothing Then
        Return New ChtMachineDayDataPointsSet( _
          o7DDPS.DataClass, _
          p.BeginTime, _
          p.EndTime, _
          p.Shift, _
          o7DDPS.Categories, _
          o7DDPS.Style _
        )
      End If
    End If
    Return Nothing
  End Function
  Public Sub CreateAndAdd( _
    ByVal machineSelection As MachineTool, _
    ByVal o7dsdps As Cht7DayDataPointsSet, _
    ByVal oDataItem As MEvDataItem, _
    ByVal barIdentifierTypeId As ChtMachineDayDataPoints.EBarIdentifierTypeId, _
    ByVal reportTypeId As ChtMachineDayDataPoints.EReportTypeId _
  )
    ' The offset is the count before adding, so bars get 0, 1, 2 and so on in order; a failed
    ' Create adds nothing and uses up no offset.
    Dim oByDaysDataPoints As ChtMachineDayDataPoints = _
      ChtMachineDayDataPoints.Create(machineSelection, _
        o7dsdps, DataPointsSet.Count, oDataItem, barIdentifierTypeId, reportTypeId _
      )
    If oByDaysDataPoints IsNot Nothing Then DataPointsSet.Add(oByDaysDataPoints)
  End Sub
#Region " Property DataClass "
  Public Property DataClass() As ChtByDaysDataPoint.EDataClass
    Get
      Return _DataClass
    End Get
    Private Set(ByVal value As ChtByDaysDataPoint.EDataClass)
      _DataClass = value
    End Set
  End Property
  Private _DataClass As ChtByDaysDataPoint.EDataClass = ChtByDaysDataPoint.EDataClass.MachineEvent
#End Region
  Public Overrides ReadOnly Property SessionCount(ByVal nurid As MEvDataItemProperties.NormalizedUtilizationRoleId) As Integer
    Get
      Return 0
    End Get
  End Property
End Class
