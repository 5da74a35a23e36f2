' Defines the identifiers and display names for Machine Event status-list columns, and builds the
' list of columns a given status row supports. MEvStatusColumns.Create only ties a list to a
' parent row, which must not be Nothing. Refresh must then be called to fill the list. Refresh
' walks every identifier from MEvStatusColumn.ColumnIds and asks the parent row whether it
' supports that column.
Option Explicit On
Option Strict Off

''' <summary>
''' Represents a column to be displayed in a Machine 
''' Event Report's status list.
''' </summary>
Public Class MEvStatusColumn

    ''' <summary>
    ''' Members have implicit values counting up from zero in declaration order. That order decides
    ''' the order of ColumnIds and of the columns Refresh adds.
    ''' </summary>
    Public Enum EColumnId
        Machine
        StatusDescription
        StatusElapsed
        DataItemName
        LastEvent
        ItemDataAsText
        ItemDataTypeName
        ItemDataStatusDescription
        StateValueDataDescription
        StateValueDataValue
        ExtendedDataColumns
        Identifier
        DncFileName
        DncFileVersion
        DncFileId
        UserName
        UserId
        EventTimestamp
        FirstCycleStartTimestamp
        TimespanSinceFirstCycle
        CycleState
        PercentRunning
        PercentStopped
        PercentIdle
        CycleElapsedTime
        CycleCount
        PartsPerCycle
        NominalCycleTime
        AverageCycleTime
        Variance
        ThisCycleStartTimestamp
        ThisCycleRunTime
        ThisCyclePercentComplete
        ThisCycleStoppedTime
        ThisCycleIdleTime
        LastTimestamp
        TimespanSinceEvent
        ExceptionCount
        Export_MachineCostRates
        Export_OEE_Today2
        Export_OOE_Today2
        Export_TEEP_Today2
        Export_PartsTime_Today2
        Export_OEE_Yesterday
        Export_OOE_Yesterday
        Export_TEEP_Yesterday
        Export_PartsTime_Yesterday
        Export_OEE_Week
        Export_OOE_Week
        Export_TEEP_Week
        Export_PartsTime_Week
        Export_OEE_Month
        Export_OOE_Month
        Export_TEEP_Month
        Export_PartsTime_Month
        ChtUrl
    End Enum

    ''' <summary>
    ''' A new list is built on every read, so callers get a fresh read-only snapshot each time.
    ''' </summary>
    Public Shared ReadOnly Property ColumnIds As ObjectModel.ReadOnlyCollection(Of EColumnId)
        Get
            Dim oList As New List(Of EColumnId)
            ' Enum.GetValues sorts by underlying value. With implicit numbering that is the
            ' declaration order, so Machine comes first and ChtUrl last.
            Dim oEnumerator = [Enum].GetValues(GetType(EColumnId)).GetEnumerator
            While oEnumerator.MoveNext
                Dim oColumnId As EColumnId = CType(oEnumerator.Current, EColumnId)
                oList.Add(oColumnId)
            End While
            Return oList.AsReadOnly
        End Get
    End Property

    Private Sub New()
        ' Private Constructor.
    End Sub
    Private Sub New(ByVal idValue As EColumnId, ByVal dataItemValue As MEvDataItem, ByVal isHiddenValue As Boolean)
        Id = idValue
        DataItem = dataItemValue
        IsHidden = isHiddenValue
    End Sub
    ''' <summary>
    ''' This is the only way to make a column, because both constructors are private. The data item
    ''' may be Nothing.
    ''' </summary>
    Public Shared Function Create(ByVal idValue As EColumnId, ByVal dataItem As MEvDataItem, Optional ByVal isHidden As Boolean = False) As MEvStatusColumn
        ' An id cast from an integer outside the enum, such as CType(999, EColumnId), fails this
        ' check, and Nothing is returned instead of a column.
        If [Enum].IsDefined(GetType(EColumnId), idValue) Then
            Return New MEvStatusColumn(idValue, dataItem, isHidden)
        Else
            Return Nothing
        End If
    End Function

    Private _id As EColumnId = EColumnId.Machine
    Public Property Id As EColumnId
        Get
            Return _id
        End Get
        Private Set(value As EColumnId)
            _id = value
        End Set
    End Property

    Private _DataItem As MEvDataItem = Nothing
    Public Property DataItem As MEvDataItem
        Get
            Return _DataItem
        End Get
        Private Set(value As MEvDataItem)
            _DataItem = value
        End Set
    End Property

    ''' <summary>
    ''' Members without a case below fall through to the enum member name. For example,
    ''' PercentStopped shows as "PercentStopped" and Export_OEE_Today2 as "Export_OEE_Today2".
    ''' </summary>
    Public Overrides Function ToString() As String
        Select Case Id
            ' An extended data column takes its caption from its data item when it has one.
            ' Columns made by Refresh have no data item, so they show the generic caption.
            Case EColumnId.ExtendedDataColumns
                If DataItem IsNot Nothing Then
                    Return DataItem.ItemName
                Else
                    Return "Extended Data Columns"
                End If
            Case EColumnId.AverageCycleTime : Return "Average Cycle Time"
            Case EColumnId.CycleCount : Return "Cycle Count"
            Case EColumnId.CycleElapsedTime : Return "Cycle Elapsed Time"
            Case EColumnId.CycleState : Return "Cycle State"
            Case EColumnId.DataItemName : Return "Data Item Name"
            Case EColumnId.DncFileId : Return "NC File Id"
            Case EColumnId.DncFileName : Return "NC File Name"
            Case EColumnId.DncFileVersion : Return "NC File Version"
            Case EColumnId.EventTimestamp : Return "Event Timestamp"
            Case EColumnId.ExceptionCount : Return "Exception Count"
            Case EColumnId.FirstCycleStartTimestamp : Return "First Cycle Start Time"
            Case EColumnId.Identifier : Return "Identifier"
            Case EColumnId.ItemDataAsText : Return "Item Data"
            Case EColumnId.ItemDataStatusDescription : Return "Item Data Status Description"
            Case EColumnId.ItemDataTypeName : Return "Item Data Type Name"
            Case EColumnId.LastEvent : Return "Last Event"
            Case EColumnId.LastTimestamp : Return "Last Timestamp"
            Case EColumnId.Machine : Return "Machine"
            Case EColumnId.NominalCycleTime : Return "Nominal Cycle Time"
            Case EColumnId.PartsPerCycle : Return "Parts per Cycle"
            Case EColumnId.PercentIdle : Return "Percent Idle"
            Case EColumnId.PercentRunning : Return "Percent Running"
            Case EColumnId.StateValueDataDescription : Return "State Value Data Description"
            Case EColumnId.StateValueDataValue : Return "State Value Data Value"
            Case EColumnId.StatusDescription : Return "Status Description"
            Case EColumnId.StatusElapsed : Return "Status Elapsed"
            Case EColumnId.ThisCycleIdleTime : Return "This Cycle Idle Time"
            Case EColumnId.ThisCyclePercentComplete : Return "This Cycle Percent Complete"
            Case EColumnId.ThisCycleRunTime : Return "This Cycle Run Time"
            Case EColumnId.ThisCycleStartTimestamp : Return "This Cycle Start Timestamp"
            Case EColumnId.ThisCycleStoppedTime : Return "This Cycle Stopped Time"
            Case EColumnId.TimespanSinceEvent : Return "Timespan Since Event"
            Case EColumnId.TimespanSinceFirstCycle : Return "Timespan Since First Cycle"
            Case EColumnId.UserId : Return "User Id"
            Case EColumnId.UserName : Return "User Name"
            Case EColumnId.Variance : Return "Variance"
            Case Else : Return Id.ToString
        End Select
    End Function

    Private _isHidden As Boolean = False
    Public Property IsHidden As Boolean
        Get
            Return _isHidden
        End Get
        Private Set(value As Boolean)
            _isHidden = value
        End Set
    End Property

End Class
''' <summary>
''' Represents a collection of columns to be displayed 
''' in a Machine Event Report's status list.
''' </summary>
Public Class MEvStatusColumns : Inherits List(Of MEvStatusColumn)

    Private Sub New()
        ' Private Constructor.
    End Sub
    Private Sub New(ByVal oParent As MEvStatusRow)
        Me.Parent = oParent
    End Sub
    ''' <summary>
    ''' Returns Nothing for a missing parent, so Refresh can rely on Parent being set for every list
    ''' it runs on.
    ''' </summary>
    Public Shared Function Create(ByVal parent As MEvStatusRow) As MEvStatusColumns
        If parent IsNot Nothing Then
            Return New MEvStatusColumns(parent)
        Else
            Return Nothing
        End If
    End Function

    Private _Parent As MEvStatusRow = Nothing
    Public Property Parent As MEvStatusRow
        Get
            Return _Parent
        End Get
        Private Set(value As MEvStatusRow)
            _Parent = value
        End Set
    End Property

    ''' <summary>
    ''' The list is cleared first, so calling Refresh again rebuilds the list and does not append
    ''' duplicates.
    ''' </summary>
    Public Sub Refresh()
        Clear()
        For Each column In MEvStatusColumn.ColumnIds
            If Parent.SupportsColumn(column) Then
                ' Every id from ColumnIds is defined, so Create always returns a column here. Each
                ' column is made with no data item and not hidden.
                Dim oColumn = MEvStatusColumn.Create(column, Nothing)
                If Not oColumn Is Nothing Then
                    Add(oColumn)
                End If
            End If
        Next
    End Sub

End Class
