''' <summary>
'''  The data points of one series of a 7 day chart.
''' </summary>
Public Class Cht7DayDataPoints
    Inherits ChtByDaysDataPoints

    ''' <summary>
    ''' Construction goes only through Create, which checks IsValid from the base class.
    ''' </summary>
    Private Sub New(ByVal parent As Cht7DayDataPointsSet, ByVal enmDataClass As ChtByDaysDataPoint.EDataClass, ByVal intOffset As Integer, ByVal dtmBegin As DateTime, ByVal dtmEnd As DateTime, ByVal oShift As MEvShift)
        MyBase.New(oParent:=parent, _
                   enmDataClass:=enmDataClass, intOffset:=intOffset, _
                   dtmBegin:=dtmBegin, dtmEnd:=dtmEnd, oShift:=oShift)
    End Sub
    ''' <summary>
    ''' Returns Nothing when the base class reports the new series as invalid for these arguments.
    ''' </summary>
    Public Shared Function Create(ByVal parent As Cht7DayDataPointsSet, ByVal enmDataClass As ChtByDaysDataPoint.EDataClass, ByVal intOffset As Integer, ByVal dtmBegin As DateTime, ByVal dtmEnd As DateTime, ByVal oShift As MEvShift) As Cht7DayDataPoints
        Dim oSeries As Cht7DayDataPoints = New Cht7DayDataPoints(parent, enmDataClass, intOffset, dtmBegin, dtmEnd, oShift)
        If (oSeries.IsValid) Then
            Return oSeries
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' With no separate actual times supplied, the scheduled start and duration serve as the actual
    ''' start and duration.
    ''' </summary>
    Public Overloads Function Add(ByVal dtmUpdateTime As DateTime, ByVal dtmStartTime As DateTime, ByVal dtmEndTime As DateTime, ByVal tsDuration As TimeSpan, ByVal oCategory As Cht7DayDataCategory, ByVal enmUtilizationRoleId As MEvConstants.EMEvUtilizationRoleId, ByVal bdps As ChtDataPoints, ByVal includeInOverrunCount As Boolean, ByVal inShiftStatus As MEvSessionDataPoints.GetInShiftStatusResult) As ChtByDaysDataPoint
        Return Add(dtmUpdateTime, dtmStartTime, dtmEndTime, tsDuration, oCategory, enmUtilizationRoleId, dtmStartTime, tsDuration, bdps, includeInOverrunCount, inShiftStatus)
    End Function

    ''' <summary>
    ''' This overload always passes includeInOverrunCount as False.
    ''' </summary>
    Public Overloads Function Add(ByVal dtmUpdateTime As DateTime, ByVal dtmStartTime As DateTime, ByVal dtmEndTime As DateTime, ByVal tsDuration As TimeSpan, ByVal oCategory As Cht7DayDataCategory, ByVal enmUtilizationRoleId As MEvConstants.EMEvUtilizationRoleId, ByVal actualStartTime As DateTime, ByVal actualDuration As TimeSpan, ByVal bdps As ChtDataPoints, ByVal inShiftStatus As MEvSessionDataPoints.GetInShiftStatusResult) As ChtByDaysDataPoint
        Return Add(dtmUpdateTime, dtmStartTime, dtmEndTime, tsDuration, oCategory, enmUtilizationRoleId, actualStartTime, actualDuration, bdps, False, inShiftStatus)
    End Function

    ''' <summary>
    ''' Builds the point with this series' DataClass. A point that ChtByDaysDataPoint.Create refuses
    ''' and an Append that throws both yield Nothing, so callers cannot tell the two apart.
    ''' </summary>
    Private Overloads Function Add(ByVal dtmUpdateTime As DateTime, ByVal dtmStartTime As DateTime, ByVal dtmEndTime As DateTime, ByVal tsDuration As TimeSpan, ByVal oCategory As Cht7DayDataCategory, ByVal enmUtilizationRoleId As MEvConstants.EMEvUtilizationRoleId, ByVal actualStartTime As DateTime, ByVal actualDuration As TimeSpan, ByVal bdps As ChtDataPoints, ByVal includeInOverrunCount As Boolean, ByVal inShiftStatus As MEvSessionDataPoints.GetInShiftStatusResult) As ChtByDaysDataPoint
        Dim gdp As ChtByDaysDataPoint = ChtByDaysDataPoint.Create(DataClass, _
                                                                  dtmUpdateTime, dtmStartTime, dtmEndTime, tsDuration, _
                                                                  oCategory, enmUtilizationRoleId, actualStartTime, actualDuration, bdps, includeInOverrunCount, inShiftStatus)
        If (gdp IsNot Nothing) Then
            Try
                Return Me.Append(gdp)
            Catch ex As Exception
                ' this error occurs if the current user attempts to see events during a period that was eliminated by 
                ' an abrevation setting.
                Return Nothing
            End Try
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Appends a placeholder point of this series' DataClass and returns Nothing on the same
    ''' failures as Add.
    ''' </summary>
    Public Function AddEmpty() As ChtByDaysDataPoint

        Dim gdp As ChtByDaysDataPoint = ChtByDaysDataPoint.Empty(DataClass)
        If (gdp IsNot Nothing) Then
            Try
                Return Me.Append(gdp)
            Catch ex As Exception
                ' this error occurs if the current user attempts to see events during a period that was eliminated by 
                ' an abrevation setting.
                Return Nothing
            End Try
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' True only for a FileTransfer series whose begin time equals its end time, that is, a
    ''' zero-length span. Every other data class gives False.
    ''' </summary>
    Public ReadOnly Property IsPointData As Boolean
        Get
            Select Case (DataClass)
                Case (ChtByDaysDataPoint.EDataClass.FileTransfer)
                    If (BeginTime.Equals(EndTime)) Then
                        Return True
                    Else
                        Return False
                    End If
                Case Else
                    Return False
            End Select
        End Get
    End Property
    
    ''' <summary>
    ''' Both the bar identifier and SetName come from BeginTime, so two series with the same begin
    ''' time share both.
    ''' </summary>
    Public Overrides ReadOnly Property BarIdentifier As Object
        Get
            Return Me.BeginTime
        End Get
    End Property

    ''' <summary>
    ''' Overridden to do nothing, so appending points here skips the base class reaction to list
    ''' changes.
    ''' </summary>
    Protected Overrides Sub OnListChanged()
        Return
    End Sub
    ''' <summary>
    ''' HasExceptionPoints, HasNormalPoints and IsBarVisible are constant True whatever the series
    ''' holds.
    ''' </summary>
    Public Overrides ReadOnly Property HasExceptionPoints As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides ReadOnly Property HasNormalPoints As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides ReadOnly Property IsBarVisible As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides ReadOnly Property SetName As String
        Get
            Return Me.BeginTime.ToString
        End Get
    End Property
    ''' <summary>
    ''' No machine tool is tied to these series, which matches HasAssociatedMachineTool returning
    ''' False.
    ''' </summary>
    Public Overrides ReadOnly Property AssociatedMachineTool As MachineTool
        Get
            Return Nothing
        End Get
    End Property
    Public Overrides ReadOnly Property HasAssociatedMachineTool As Boolean
        Get
            Return False
        End Get
    End Property

End Class ' Cht7DayDataPoints
