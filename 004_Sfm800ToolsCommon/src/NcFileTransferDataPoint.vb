' Wraps one NC file history record as a chart data point for the file-transfer evaluation and
' decides which series category it belongs to. The shared factories build points either
' uncategorized or bound to a category. The overridden CreateCategorized lets the base class
' re-create a point with the same record and shift under another category. ActionIdToCategory
' turns the record's action id into an ESeriesCategory, splitting transfers of the file selected
' in Parameters.Filter from transfers of other files, and the GetCategory overloads look that
' value up by Number in a category collection. The point never consolidates with others and
' reports success or failure from fixed sets of action ids.
Imports Sfm800DbStructure

Public Class NcFileTransferDataPoint
    Inherits ChtDataPoint

    ''' <summary>
    ''' The constructors are private, so points are made only through the factories, which refuse a
    ''' missing record.
    ''' </summary>
    Private Sub New(ByVal r As NcFileHistoryRecord, ByVal oShift As MEvShift)
        MyBase.New(r, oShift)
    End Sub

    Private Sub New(ByVal r As NcFileHistoryRecord, ByVal oShift As MEvShift, ByVal c As Cht7DayDataCategory)
        MyBase.New(r, oShift, c)
    End Sub

    ''' <summary>
    ''' Returns Nothing instead of a point when the record is Nothing, so callers must check the
    ''' result.
    ''' </summary>
    Public Shared Function CreateUncategorized( _
                ByVal r As NcFileHistoryRecord, ByVal oShift As MEvShift _
            ) As NcFileTransferDataPoint
        If r Is Nothing Then Return Nothing

        Return New NcFileTransferDataPoint(r, oShift)
    End Function

    ''' <summary>
    ''' Returns Nothing when either the record or the category is missing, so a point is only made
    ''' when both are present.
    ''' </summary>
    Public Shared Overloads Function CreateCategorized( _
                ByVal r As NcFileHistoryRecord, ByVal oShift As MEvShift, _
                ByVal c As Cht7DayDataCategory _
            ) As NcFileTransferDataPoint
        If r Is Nothing Then Return Nothing
        If c Is Nothing Then Return Nothing

        Return New NcFileTransferDataPoint(r, oShift, c)
    End Function

    Public ReadOnly Property HistoryRecord() As NcFileHistoryRecord
        Get
            ' Reads the record kept by the base class, and yields Nothing if that record is not an
            ' NcFileHistoryRecord.
            Return TryCast(DataRecord, NcFileHistoryRecord)
        End Get
    End Property

    ''' <summary>
    ''' Called through the base class to re-create this point under category c, reusing this point's
    ''' record and shift; the result is Nothing when c is Nothing.
    ''' </summary>
    Protected Overrides Function CreateCategorized(ByVal c As Cht7DayDataCategory) As ChtDataPoint
        Return CreateCategorized(HistoryRecord, Shift, c)
    End Function


    ''' <summary>
    ''' The numeric values matter. GetCategory matches them against each category's Number, and
    ''' NotTransferring is the first value, so a Number above it marks a transferring series.
    ''' </summary>
    Public Enum ESeriesCategory
        NotTransferring
        DownloadThisMemory
        DownloadThisDripfeed
        UploadThis

        DownloadOtherMemory
        DownloadOtherDripfeed
        UploadOther

        StartDownloadThisMemory
        StartDownloadThisDripfeed
        StartUploadThis

        StartDownloadOtherMemory
        StartDownloadOtherDripfeed
        StartUploadOther

        ' Categories of the 7-day transfer evaluation for which no series is made: no action id
        ' maps to them, so they stay out of every chart.
        DownloadThisUpdate
        DownloadThisAdministration
        DownloadOtherAdministration
    End Enum

    ''' <summary>
    ''' The same action ids feed both the Other group and the This group. Which group wins depends
    ''' only on whether a different file is selected in the filter, not on the word Other in an
    ''' action id name. Example: a DataTransferUploadOtherCompleted record whose DncFileId equals
    ''' the selected id gives UploadThis; with another selected id it gives UploadOther.
    ''' </summary>
    Private Function ActionIdToCategory() As ESeriesCategory
        Dim lngDncFileId As Integer

        ' The Other split applies only when the record has a file, a document filter is on and a
        ' file key is set; otherwise every transfer counts as This.
        If HistoryRecord.HasDncFile AndAlso _
                Parameters.Filter.EnabledDocument AndAlso _
                Parameters.Filter.DncFileObjectKey.Length > 0 Then

            ' A selected id of zero counts as no selection, so the point falls through to the This
            ' mapping.
            lngDncFileId = Parameters.Filter.DncFileId

            ' Another file is selected, so this transfer belongs to the other files
            If lngDncFileId <> 0 AndAlso lngDncFileId <> HistoryRecord.DncFileId Then

                Select Case HistoryRecord.ActionId

                ' Download Other (Memory)
                Case NcFileHistoryRecord.EActionId.DataTransferDownloadCompleted, _
                     NcFileHistoryRecord.EActionId.DataTransferDownloadOtherMemoryCompleted, _
                     NcFileHistoryRecord.EActionId.DataTransferDownloadMemoryRequested, _
                     NcFileHistoryRecord.EActionId.DataTransferDownloadMemoryInProgress, _
                     NcFileHistoryRecord.EActionId.DataTransferDownloadOtherMemoryInProgress, _
                     NcFileHistoryRecord.EActionId.DataTransferDownloadMemoryFinished
                    Return ESeriesCategory.DownloadOtherMemory
                Case NcFileHistoryRecord.EActionId.DataTransferDownloadOtherMemoryStarted
                    Return ESeriesCategory.StartDownloadOtherMemory

                ' Download Other (Dripfeed)
                Case NcFileHistoryRecord.EActionId.DataTransferDownloadDripfeedRequested, _
                     NcFileHistoryRecord.EActionId.DataTransferDownloadDripfeedInProgress, _
                     NcFileHistoryRecord.EActionId.DataTransferDownloadOtherDripfeedStarted, _
                     NcFileHistoryRecord.EActionId.DataTransferDownloadOtherDripfeedCompleted
                    Return ESeriesCategory.DownloadOtherDripfeed

                ' Upload Other
                Case NcFileHistoryRecord.EActionId.DataTransferUploadCompleted, _
                     NcFileHistoryRecord.EActionId.DataTransferUploadOtherCompleted, _
                     NcFileHistoryRecord.EActionId.DataTransferUploadRequested, _
                     NcFileHistoryRecord.EActionId.DataTransferUploadInProgress, _
                     NcFileHistoryRecord.EActionId.DataTransferUploadOtherInProgress, _
                     NcFileHistoryRecord.EActionId.DataTransferUploadFinished
                    Return ESeriesCategory.UploadOther
                Case NcFileHistoryRecord.EActionId.DataTransferUploadOtherStarted
                    Return ESeriesCategory.StartUploadOther

                ' Aborted and cancelled transfers, and any action id not listed here, leave this
                ' Select without returning and reach the second Select, which also ends in
                ' NotTransferring.
                Case NcFileHistoryRecord.EActionId.DataTransferUploadOtherAborted, _
                     NcFileHistoryRecord.EActionId.DataTransferDownloadOtherMemoryAborted, _
                     NcFileHistoryRecord.EActionId.DataTransferCancelled, _
                     NcFileHistoryRecord.EActionId.DataTransferDownloadOtherDripfeedAborted

                End Select
            End If
        End If

        Select Case HistoryRecord.ActionId

        ' Download This (Memory)
        Case NcFileHistoryRecord.EActionId.DataTransferDownloadCompleted, _
             NcFileHistoryRecord.EActionId.DataTransferDownloadOtherMemoryCompleted, _
             NcFileHistoryRecord.EActionId.DataTransferDownloadMemoryRequested, _
             NcFileHistoryRecord.EActionId.DataTransferDownloadMemoryInProgress, _
             NcFileHistoryRecord.EActionId.DataTransferDownloadOtherMemoryInProgress, _
             NcFileHistoryRecord.EActionId.DataTransferDownloadMemoryFinished
            Return ESeriesCategory.DownloadThisMemory
        Case NcFileHistoryRecord.EActionId.DataTransferDownloadOtherMemoryStarted
            Return ESeriesCategory.StartDownloadThisMemory

        ' Download This (Dripfeed)
        Case NcFileHistoryRecord.EActionId.DataTransferDownloadDripfeedRequested, _
             NcFileHistoryRecord.EActionId.DataTransferDownloadDripfeedInProgress, _
             NcFileHistoryRecord.EActionId.DataTransferDownloadOtherDripfeedStarted, _
             NcFileHistoryRecord.EActionId.DataTransferDownloadOtherDripfeedCompleted
            Return ESeriesCategory.DownloadThisDripfeed

        ' Upload This
        Case NcFileHistoryRecord.EActionId.DataTransferUploadCompleted, _
             NcFileHistoryRecord.EActionId.DataTransferUploadOtherCompleted, _
             NcFileHistoryRecord.EActionId.DataTransferUploadRequested, _
             NcFileHistoryRecord.EActionId.DataTransferUploadInProgress, _
             NcFileHistoryRecord.EActionId.DataTransferUploadOtherInProgress, _
             NcFileHistoryRecord.EActionId.DataTransferUploadFinished
            Return ESeriesCategory.UploadThis
        Case NcFileHistoryRecord.EActionId.DataTransferUploadOtherStarted
            Return ESeriesCategory.StartUploadThis

        Case NcFileHistoryRecord.EActionId.DataTransferUploadOtherAborted, _
             NcFileHistoryRecord.EActionId.DataTransferDownloadOtherMemoryAborted, _
             NcFileHistoryRecord.EActionId.DataTransferCancelled, _
             NcFileHistoryRecord.EActionId.DataTransferDownloadOtherDripfeedAborted
            ' Aborted transfers are not shown as transferring

        Case Else
            ' Do nothing
        End Select

        ' Reached for aborted, cancelled and unlisted action ids, which are all drawn as idle
        ' time.
        Return ESeriesCategory.NotTransferring
    End Function

    ''' <summary>
    ''' Linear search by Number. It returns Nothing when no category has that number, for example an
    ''' Upload series that MakeCategories left out for the chart type.
    ''' </summary>
    Public Overloads Function GetCategory(ByVal categories As Cht7DayDataCategories, _
                                ByVal enmCategory As ESeriesCategory) As Cht7DayDataCategory

        For Each category As Cht7DayDataCategory In categories
            If category.Number = enmCategory Then Return category
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Categorizes by this point's own action id.
    ''' </summary>
    Public Overrides Function GetCategory(ByVal categories As Cht7DayDataCategories) As Cht7DayDataCategory
        Return GetCategory(categories, ActionIdToCategory())
    End Function

    ''' <summary>
    ''' When the reference is also a file-transfer point, the category comes from the reference's
    ''' action id rather than this point's; any other reference falls back to this point's own
    ''' category.
    ''' </summary>
    Public Overrides Function GetCategory(ByVal categories As Cht7DayDataCategories, _
                                          ByVal dpReference As ChtDataPoint) As Cht7DayDataCategory

        Dim sfdtdpReference As NcFileTransferDataPoint

        sfdtdpReference = TryCast(dpReference, NcFileTransferDataPoint)
        If sfdtdpReference Is Nothing Then Return GetCategory(categories)

        Return sfdtdpReference.GetCategory(categories)
    End Function

    ''' <summary>
    ''' Only the three Other-aborted action ids count as failed. DataTransferCancelled is neither
    ''' failed nor succeeded, and a point without a history record is neither.
    ''' </summary>
    Public Overrides ReadOnly Property TransferFailed() As Boolean
        Get
            If HistoryRecord Is Nothing Then Return False

            Select Case HistoryRecord.ActionId
            Case NcFileHistoryRecord.EActionId.DataTransferUploadOtherAborted, _
            NcFileHistoryRecord.EActionId.DataTransferDownloadOtherMemoryAborted, _
            NcFileHistoryRecord.EActionId.DataTransferDownloadOtherDripfeedAborted
                Return True
            End Select

            Return False
        End Get
    End Property

    ''' <summary>
    ''' Only the four Completed action ids count as success; Finished, Requested and InProgress ids
    ''' do not.
    ''' </summary>
    Public Overrides ReadOnly Property TransferSucceeded() As Boolean
        Get
            If HistoryRecord Is Nothing Then Return False

            Select Case HistoryRecord.ActionId
            Case NcFileHistoryRecord.EActionId.DataTransferUploadOtherCompleted, _
            NcFileHistoryRecord.EActionId.DataTransferDownloadOtherMemoryCompleted, _
            NcFileHistoryRecord.EActionId.DataTransferDownloadCompleted, _
            NcFileHistoryRecord.EActionId.DataTransferUploadCompleted
                Return True
            End Select

            Return False
        End Get
    End Property

    ''' <summary>
    ''' File-transfer points are never merged here; grouping of transfers is done by
    ''' Make7DayDataPointsSet through Cht7DayDataPointFileTransfersSet instead.
    ''' </summary>
    Public Overrides ReadOnly Property IsConsolidated() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Function TryConsolidate(ByVal dp As ChtDataPoint) As Boolean
        Return False
    End Function

    Public Overrides ReadOnly Property ConsolidatedPoints() As System.Collections.ObjectModel.ReadOnlyCollection(Of ChtDataPoint)
        Get
            ' Builds a new empty read-only list on each call.
            Return (New List(Of ChtDataPoint)).AsReadOnly
        End Get
    End Property

    Public Overrides Function MakeFormatContext() As ChtDataRecord.FormatContext

        Return ChtDataRecord.FormatContext.Create(ChtDataRecord.FormatContext.ContextTypeId.Singleton)

    End Function

    Public Overrides Function GetDataItem() As MEvDataItem

        Return Nothing

    End Function

    ''' <summary>
    ''' Compares only with other file-transfer points: a point of any other kind, or one without a
    ''' record, is treated as older. This point without a record is never newer. Equal timestamps
    ''' count as newer, so of two points with the same DateTimeStamp each reports itself as the
    ''' newer.
    ''' </summary>
    Public Overrides Function IsNewerThan( _
        ByVal p As Sfm800ToolsCommon.ChtDataPoint) As Boolean

        Dim newRecord As NcFileHistoryRecord
        Dim other As NcFileTransferDataPoint
        Dim otherRecord As NcFileHistoryRecord

        other = TryCast(p, NcFileTransferDataPoint)
        If other Is Nothing Then Return True

        newRecord = HistoryRecord

        otherRecord = other.HistoryRecord
        If otherRecord Is Nothing Then Return True

        If newRecord Is Nothing Then Return False

        Return (newRecord.DateTimeStamp >= otherRecord.DateTimeStamp)
    End Function

End Class
