' Chart data point for a session event record: it derives session start and end times from the
' record's role, picks the chart category for the point, and can absorb other points of the same
' item into one consolidated session. The start comes from a close record's elapsed time or from a
' mark's timestamp. The end of a consolidated point is the latest end among itself and all
' absorbed points, cached until another point is absorbed. GetCategory chooses a category from the
' item's utilization role, the filter's event identifier and whether the status is an alarm start.
' IsNewerThan orders points by start time, then by utilization role.
Imports System.Collections.ObjectModel

Public Class MEvSessionDataPoint
    Inherits MEvDataPoint

#Region "Construction/Termination/Initialization"

    ''' <summary>
    ''' Cache for SessionEnd; IsCalculatedSessionEnd says whether it is current, and TryConsolidate
    ''' clears it whenever a point is added.
    ''' </summary>
    Private CalculatedSessionEnd As DateTime = Date.MinValue
    Private IsCalculatedSessionEnd As Boolean = False
    ''' <summary>
    ''' Points absorbed by TryConsolidate, in the order they were accepted; their ends extend
    ''' SessionEnd and their presence makes IsConsolidated true.
    ''' </summary>
    Private _ConsolidatedPoints As New List(Of MEvSessionDataPoint)

#End Region

#Region "Construction/Destruction"

    Protected Sub New(ByVal r As MEvDataRecord, ByVal oShift As MEvShift)
        MyBase.New(r, oShift)
    End Sub

    Protected Sub New(ByVal r As MEvDataRecord, ByVal oShift As MEvShift, ByVal c As Cht7DayDataCategory)
        MyBase.New(r, oShift, c)
    End Sub

#End Region

#Region "Public Properties"

    Public ReadOnly Property HasIdleStart() As Boolean
        Get
            Return EvDataRecord.IdleTime.Exists
        End Get
    End Property

    Public ReadOnly Property IdleStart() As DateTime
        Get
            Return EvDataRecord.IdleTime.StartTime
        End Get
    End Property

    ''' <summary>
    ''' Only close and mark records can report a start: a close record needs an elapsed time, a mark
    ''' needs a timestamp, and every other role reports none.
    ''' </summary>
    Public ReadOnly Property HasSessionStart() As Boolean
        Get
            With EvDataRecord
                Select Case .Value.RoleId
                    Case MEvConstants.EMEvValueRoleId.SessionClose
                        Return .ElapsedTime.Exists
                    Case MEvConstants.EMEvValueRoleId.SessionMark
                        Return .DateTimeStampExists
                    Case Else
                        Return False
                End Select
            End With
        End Get
    End Property

    ''' <summary>
    ''' A close record with an elapsed time starts at that interval's start; every other case,
    ''' including marks and roles for which HasSessionStart is False, falls back to the record's own
    ''' timestamp.
    ''' </summary>
    Public ReadOnly Property SessionStart() As DateTime
        Get
            With EvDataRecord
                Select Case .Value.RoleId
                    Case MEvConstants.EMEvValueRoleId.SessionClose
                        If .ElapsedTime.Exists Then
                            Return .ElapsedTime.StartTime
                        End If
                End Select
                Return .DateTimeStamp
            End With
        End Get
    End Property

    ''' <summary>
    ''' Only a close record with a timestamp has an end, and TryConsolidate requires one of any
    ''' point it absorbs.
    ''' </summary>
    Public ReadOnly Property HasSessionEnd() As Boolean
        Get
            With EvDataRecord
                Select Case .Value.RoleId
                    Case MEvConstants.EMEvValueRoleId.SessionClose
                        Return .DateTimeStampExists
                End Select
                Return False
            End With
        End Get
    End Property

    ''' <summary>
    ''' The record's own timestamp, unlike SessionEnd, which also takes in absorbed points.
    ''' </summary>
    Public ReadOnly Property HeadSessionEnd() As DateTime
        Get
            Return EvDataRecord.DateTimeStamp
        End Get
    End Property

    ''' <summary>
    ''' Takes the latest of the record's timestamp and each absorbed point's SessionEnd, which
    ''' itself recurses into that point's absorbed points; own stamp 10:00 with absorbed ends 10:20
    ''' and 10:05 gives 10:20.
    ''' </summary>
    Public ReadOnly Property SessionEnd() As DateTime
        Get
            If IsCalculatedSessionEnd Then Return CalculatedSessionEnd
            CalculatedSessionEnd = EvDataRecord.DateTimeStamp
            For Each dp As MEvSessionDataPoint In _ConsolidatedPoints
                If CalculatedSessionEnd < dp.SessionEnd Then
                    CalculatedSessionEnd = dp.SessionEnd
                End If
            Next
            IsCalculatedSessionEnd = True
            Return CalculatedSessionEnd
        End Get
    End Property

#End Region

#Region "Public Methods"

    Public Shared Function CreateUncategorized(ByVal r As MEvDataRecord, ByVal oShift As MEvShift) As MEvSessionDataPoint
        If r Is Nothing Then Return Nothing
        Return New MEvSessionDataPoint(r, oShift)
    End Function

    Public Overloads Shared Function CreateCategorized(ByVal r As MEvDataRecord, ByVal oShift As MEvShift, ByVal c As Cht7DayDataCategory) As MEvSessionDataPoint
        If r Is Nothing Then Return Nothing
        If c Is Nothing Then Return Nothing
        Return New MEvSessionDataPoint(r, oShift, c)
    End Function

    ''' <summary>
    ''' Builds a fresh point from this point's record and shift for the given category, so the new
    ''' point starts with no absorbed points.
    ''' </summary>
    Protected Overrides Function CreateCategorized(ByVal c As Cht7DayDataCategory) As ChtDataPoint
        Return CreateCategorized(Me.EvDataRecord, Shift, c)
    End Function

    Public Overrides Function GetCategory(ByVal categories As Cht7DayDataCategories) As Cht7DayDataCategory
        Dim filter As ChartFilter = Parameters.Filter
        If filter Is Nothing Then Return Nothing
        Dim item As MEvDataItem = Me.DataItem
        If item Is Nothing Then Return Nothing
        ' An item whose utilization role is NotScheduledForWork takes the first category of that
        ' series; if none exists, it falls through to the subcategory matching below.
        Select Case item.Properties.UtilizationRoleId
            Case MEvConstants.EMEvUtilizationRoleId.NotScheduledForWork
                For Each category As Cht7DayDataCategory In categories
                    If category.SessionSeriesCategoryId = MEvDataPoints.ESeriesCategory.NotScheduledForWork Then Return category
                Next
        End Select
        ' The no-identifier subcategories apply unless the item requires an identifier and the
        ' filter has a non-empty identifier enabled. Then a case-insensitive match, such as filter
        ' "A12" against point "a12", picks the matching pair, and any other value picks the
        ' other-identifier pair.
        Dim eSeriesSubcategoryActiveKnown As MEvDataPoints.ESeriesSubcategoryActive = MEvDataPoints.ESeriesSubcategoryActive.NoIdentifierA1
        Dim eSeriesSubcategoryActiveException As MEvDataPoints.ESeriesSubcategoryActive = MEvDataPoints.ESeriesSubcategoryActive.NoIdentifierException
        If item.Properties.RequiresIdentifier Then
            If filter.EnabledEventIdentifier And Len(filter.EventIdentifierValue) > 0 Then
                If filter.EventIdentifierValue.Equals(Me.IdentifierValue, StringComparison.InvariantCultureIgnoreCase) Then
                    eSeriesSubcategoryActiveKnown = MEvDataPoints.ESeriesSubcategoryActive.MatchingIdentifierA
                    eSeriesSubcategoryActiveException = MEvDataPoints.ESeriesSubcategoryActive.MatchingIdentifierException
                Else
                    eSeriesSubcategoryActiveKnown = MEvDataPoints.ESeriesSubcategoryActive.OtherIdentifierA
                    eSeriesSubcategoryActiveException = MEvDataPoints.ESeriesSubcategoryActive.OtherIdentifierException
                End If
            End If
        End If
        ' Only the two alarm-start statuses select the exception subcategory, a narrower test than
        ' IsException, which counts every non-Normal status.
        Dim hasAlarmStatus As Boolean = False
        Select Case EvDataRecord.Value.StatusId
            Case MEvConstants.EMEvValueStatusId.AlarmStartGroup0, MEvConstants.EMEvValueStatusId.AlarmStartGroup1
                hasAlarmStatus = True
        End Select
        ' The first category with the chosen subcategory and a session data item of the same
        ' ItemId wins; no match yields Nothing.
        For Each category As Cht7DayDataCategory In categories
            If (category.SessionSeriesSubcategoryActiveId = eSeriesSubcategoryActiveKnown And Not hasAlarmStatus) OrElse (category.SessionSeriesSubcategoryActiveId = eSeriesSubcategoryActiveException And hasAlarmStatus) Then
                Dim mev As MEvDataItem = category.SessionDataItem
                If mev IsNot Nothing Then
                    If mev.ItemId = item.ItemId Then Return category
                End If
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The reference point plays no part; the category depends only on this point.
    ''' </summary>
    Public Overrides Function GetCategory(ByVal categories As Cht7DayDataCategories, ByVal dpReference As ChtDataPoint) As Cht7DayDataCategory
        Return Me.GetCategory(categories)
    End Function

    Public Overrides ReadOnly Property TransferFailed() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property TransferSucceeded() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property IsException() As Boolean
        Get
            With EvDataRecord
                Select Case .Value.StatusId
                    Case MEvConstants.EMEvValueStatusId.Normal
                        Return False
                End Select
                Return True
            End With
        End Get
    End Property

    ''' <summary>
    ''' Absorbs dp only when it belongs to the same item, has a session end, and that end lies less
    ''' than the configured combine timespan after this point's start. With a start of 08:00 and a
    ''' 5-minute timespan, dp ending 08:04 is accepted, while one ending 08:05 is rejected because
    ''' the test is strict.
    ''' </summary>
    Public Overloads Function TryConsolidate(ByVal dp As MEvSessionDataPoint) As Boolean
        If dp Is Nothing Then Return False
        If Not (DataItem.ItemId = dp.DataItem.ItemId) Then Return False
        If Not dp.HasSessionEnd Then Return False
        ' dp's SessionEnd includes its own absorbed points, so a chain of consolidations is
        ' measured to its latest end.
        Dim endTime As DateTime = dp.SessionEnd
        Dim duration As TimeSpan = endTime.Subtract(Me.SessionStart)
        If duration < MyData.Configuration.SfmChartsCombineSessionsTimespan Then
            Me._ConsolidatedPoints.Add(dp)
            ' Invalidates the cached end so the next SessionEnd read includes dp.
            Me.IsCalculatedSessionEnd = False
            Return True
        Else
            Return False
        End If
    End Function

    Public Overrides ReadOnly Property IsConsolidated() As Boolean
        Get
            If Me._ConsolidatedPoints IsNot Nothing Then
                Return Me._ConsolidatedPoints.Count > 0
            Else
                Return False
            End If
        End Get
    End Property

    Public Overrides Function TryConsolidate(ByVal dp As ChtDataPoint) As Boolean
        ' TryCast yields Nothing for any other point type, which the typed overload rejects.
        Return TryConsolidate(TryCast(dp, MEvSessionDataPoint))
    End Function

    Public Overrides ReadOnly Property ConsolidatedPoints() As System.Collections.ObjectModel.ReadOnlyCollection(Of ChtDataPoint)
        Get
            ' A new list is built on each call, so the returned read-only collection cannot change
            ' this point's absorbed points.
            Dim pts As New List(Of ChtDataPoint)
            For Each x As MEvSessionDataPoint In Me._ConsolidatedPoints
                pts.Add(x)
            Next
            Return pts.AsReadOnly()
        End Get
    End Property

    Public Overrides Function MakeFormatContext() As ChtDataRecord.FormatContext
        ' Consolidation wins over the record's role, so a consolidated mark still formats as a
        ' consolidated point.
        If Me.IsConsolidated Then Return ChtDataRecord.FormatContext.Create(ChtDataRecord.FormatContext.ContextTypeId.ConsolidatedPoint)
        Select Case EvDataRecord.Value.RoleId
            Case MEvConstants.EMEvValueRoleId.SessionMark
                Return ChtDataRecord.FormatContext.Create(ChtDataRecord.FormatContext.ContextTypeId.Mark)
        End Select
        Return ChtDataRecord.FormatContext.Create(ChtDataRecord.FormatContext.ContextTypeId.Singleton)
    End Function

    Public Overrides Function GetDataItem() As MEvDataItem
        Return Me.DataItem
    End Function

    ''' <summary>
    ''' Points of any other type count as older. A later SessionStart is newer. On equal starts,
    ''' roles rank NotScheduledForWork, then Maintenance, ProductionNDH, Production, Information. This
    ''' point is newer unless the other point's role ranks higher, and equal roles count as newer.
    ''' </summary>
    Public Overrides Function IsNewerThan(ByVal p As ChtDataPoint) As Boolean
        If TypeOf (p) IsNot MEvSessionDataPoint Then Return True
        Dim pMEv As MEvSessionDataPoint = DirectCast(p, MEvSessionDataPoint)
        If Me.SessionStart > pMEv.SessionStart Then Return True
        If Me.SessionStart < pMEv.SessionStart Then Return False
        ' On equal starts this point loses only to the roles in its inner case;
        ' NotScheduledForWork never loses, and a role of this point outside the five handled here
        ' falls through to False.
        Select Case Me.EvDataRecord.UtilizationRoleId
            Case MEvConstants.EMEvUtilizationRoleId.Information
                Select Case pMEv.EvDataRecord.UtilizationRoleId
                    Case MEvConstants.EMEvUtilizationRoleId.Production, MEvConstants.EMEvUtilizationRoleId.PlannedDowntime, MEvConstants.EMEvUtilizationRoleId.InterruptedProduction, MEvConstants.EMEvUtilizationRoleId.NotScheduledForWork
                        Return False
                    Case Else
                        Return True
                End Select
            Case MEvConstants.EMEvUtilizationRoleId.PlannedDowntime
                Select Case pMEv.EvDataRecord.UtilizationRoleId
                    Case MEvConstants.EMEvUtilizationRoleId.NotScheduledForWork
                        Return False
                    Case Else
                        Return True
                End Select
            Case MEvConstants.EMEvUtilizationRoleId.NotScheduledForWork
                Return True
            Case MEvConstants.EMEvUtilizationRoleId.InterruptedProduction
                Select Case pMEv.EvDataRecord.UtilizationRoleId
                    Case MEvConstants.EMEvUtilizationRoleId.PlannedDowntime, MEvConstants.EMEvUtilizationRoleId.NotScheduledForWork
                        Return False
                    Case Else
                        Return True
                End Select
            Case MEvConstants.EMEvUtilizationRoleId.Production
                Select Case pMEv.EvDataRecord.UtilizationRoleId
                    Case MEvConstants.EMEvUtilizationRoleId.PlannedDowntime, MEvConstants.EMEvUtilizationRoleId.InterruptedProduction, MEvConstants.EMEvUtilizationRoleId.NotScheduledForWork
                        Return False
                    Case Else
                        Return True
                End Select
        End Select
        Return False
    End Function

#End Region

End Class
