' Wraps one machine-event record whose value is a state, exposing when that state started and
' ended and which chart category it belongs to. Points are built through the shared factories,
' which return Nothing for a missing record or category. The protected CreateCategorized override
' lets the base class produce a categorized copy from the same record and shift. This point type
' never reports consolidation or a transfer outcome.
Imports Sfm800ToolsCommon.MEvDataRecord
Imports Sfm800ToolsCommon.MEvConstants

Public Class MEvStateDataPoint
    Inherits MEvDataPoint
#Region "Object Creation"
    Private Sub New(ByVal r As MEvDataRecord, _
                 ByVal oShift As MEvShift)
        MyBase.New(r, oShift)
    End Sub

    Protected Sub New(ByVal r As MEvDataRecord, _
                 ByVal oShift As MEvShift, _
                 ByVal c As Cht7DayDataCategory)
        MyBase.New(r, oShift, c)
    End Sub

#End Region
#Region "Standard Properties"
    ''' <summary>
    ''' A StateEnd record with elapsed-time data started at ElapsedTime.StartTime. Every other
    ''' record, including a StateEnd without that data, starts at its own timestamp.
    ''' </summary>
    Public ReadOnly Property StateStart As System.DateTime
        Get
            With Me.EvDataRecord
                Select Case .Value.RoleId
                    Case EMEvValueRoleId.StateEnd
                        If .ElapsedTime.Exists Then
                            Return .ElapsedTime.StartTime
                        Else
                            Return .DateTimeStamp
                        End If
                    Case Else
                        Return .DateTimeStamp
                End Select
            End With
        End Get
    End Property
    ''' <summary>
    ''' True only when the start lies strictly before the end, which can happen only for a StateEnd
    ''' record whose elapsed-time start precedes its timestamp. For every other record StateStart
    ''' equals StateEnd, so this is False.
    ''' </summary>
    Public ReadOnly Property HasStateEnd As Boolean
        Get
            With Me.EvDataRecord
                Return .DateTimeStampExists AndAlso Me.StateStart < Me.StateEnd
            End With
        End Get
    End Property
    Public ReadOnly Property StateEnd As System.DateTime
        Get
            With Me.EvDataRecord
                Return .DateTimeStamp
            End With
        End Get
    End Property

    Public Shared Shadows Function CreateUncategorized(ByVal r As MEvDataRecord, ByVal oShift As MEvShift) As MEvStateDataPoint
        If r Is Nothing Then Return Nothing
        Return New MEvStateDataPoint(r, oShift)
    End Function
    Public Shared Overloads Function CreateCategorized(ByVal r As MEvDataRecord, _
                                                    ByVal oShift As MEvShift, _
                                                    ByVal c As Cht7DayDataCategory) As MEvStateDataPoint
        If r Is Nothing Then Return Nothing
        If c Is Nothing Then Return Nothing
        Return New MEvStateDataPoint(r, oShift, c)
    End Function

    ''' <summary>
    ''' Reuses this point's record and shift with the new category; a Nothing category gives
    ''' Nothing.
    ''' </summary>
    Protected Overrides Function CreateCategorized(ByVal c As Cht7DayDataCategory) As ChtDataPoint
        Return CreateCategorized(Me.EvDataRecord, Me.Shift, c)
    End Function

    ''' <summary>
    ''' Scans the categories in order for one whose Number equals the record's ValueId. The first
    ''' match wins, and no match returns Nothing.
    ''' </summary>
    Public Overrides Function GetCategory(ByVal categories As Cht7DayDataCategories) As Cht7DayDataCategory
        Dim evValueId As Integer = Me.EvDataRecord.Value.ValueId
        For Each c As Cht7DayDataCategory In categories
            If c.Number = evValueId Then
                Return c
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' The reference point plays no part; the category depends only on this record's value.
    ''' </summary>
    Public Overrides Function GetCategory(ByVal categories As Cht7DayDataCategories, ByVal dpReference As ChtDataPoint) As Cht7DayDataCategory
        Return Me.GetCategory(categories)
    End Function
    Public Overrides ReadOnly Property TransferFailed As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overrides ReadOnly Property TransferSucceeded As Boolean
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Any status other than Normal counts as an exception.
    ''' </summary>
    Public Overrides ReadOnly Property IsException As Boolean
        Get
            With EvDataRecord
                Select Case .Value.StatusId
                    Case EMEvValueStatusId.Normal
                        Return False
                    Case Else
                        Return True
                End Select
            End With
        End Get
    End Property

#End Region
#Region "Consolidation"
    Public Overrides ReadOnly Property IsConsolidated As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overrides Function TryConsolidate(ByVal dp As ChtDataPoint) As Boolean
        Return False
    End Function
    ''' <summary>
    ''' Returns a fresh, empty read-only list on each call, since these points never merge.
    ''' </summary>
    Public Overrides ReadOnly Property ConsolidatedPoints As System.Collections.ObjectModel.ReadOnlyCollection(Of ChtDataPoint)
        Get
            Dim dps As List(Of ChtDataPoint) = New List(Of ChtDataPoint)
            Return dps.AsReadOnly
        End Get
    End Property
#End Region
    Public Overrides Function MakeFormatContext() As ChtDataRecord.FormatContext
        Return ChtDataRecord.FormatContext.Create(ChtDataRecord.FormatContext.ContextTypeId.Singleton)
    End Function
    Public Overrides Function GetDataItem() As MEvDataItem
        Return DataItem
    End Function
    ''' <summary>
    ''' A later or equal StateStart counts as newer, and this point is reported newer than any point
    ''' of another type.
    ''' </summary>
    Public Overrides Function IsNewerThan(ByVal p As ChtDataPoint) As Boolean
        If TypeOf p Is MEvStateDataPoint Then
            With DirectCast(p, MEvStateDataPoint)
                Return Me.StateStart >= .StateStart
            End With
        End If
        Return True
    End Function


End Class
