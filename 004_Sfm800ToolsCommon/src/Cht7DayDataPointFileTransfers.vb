' Groups the history-record data points that share one file transfer id and keeps a running
' summary of them: first and current start and end points, start and end times, completed transfer
' count, latest queued point and display category. Create checks the id and the categories. Each
' Add accepts only points whose id matches, ignoring case, and drops repeats by serial position.
' Each newly accepted point goes once to EvaluateNewDataPoint, which updates the summary according
' to the record's action. The summary is never rebuilt from the whole list, so the order of the
' Add calls decides the result.
Imports System.Collections.ObjectModel
Imports Sfm800DbApi
Imports Sfm800DbStructure

''' <summary>
'''  File transfers for a 7 day chart: the data points that share one file transfer id,
'''  with the start, end, queue state and category derived from them.
''' </summary>
Public Class Cht7DayDataPointFileTransfers

    Private Sub New()
        MyBase.New()
    End Sub
    Private Sub New(ByVal id As String, ByVal categories As Cht7DayDataCategories)
        MyBase.New()
        Me.Id = id
        Me.Categories = categories
    End Sub

    Public Shared Function Create(ByVal id As String, ByVal categories As Cht7DayDataCategories) As Cht7DayDataPointFileTransfers
        ' A blank or whitespace-only id raises ArgumentException and a Nothing categories raises
        ' ArgumentNullException. The id is stored untrimmed. A Nothing id fails at Trim before
        ' either check runs.
        If (id.Trim.Length > 0) Then
            If (categories Is Nothing) Then
                Throw New ArgumentNullException("categories")
            Else
                Return New Cht7DayDataPointFileTransfers(id, categories)
            End If
        Else
            Throw New ArgumentException("id is invalid; cannot be white space or zero length")
        End If
    End Function

    Public Property Id As String
        Get
            Return _id
        End Get
        Private Set(ByVal value As String)
            _id = value
        End Set
    End Property
    Private _id As String = ""
    ''' <summary>
    ''' Category lookups in EvaluateNewDataPoint resolve against this collection.
    ''' </summary>
    Private Property Categories As Cht7DayDataCategories = Nothing

    Public ReadOnly Property DataPoints As ReadOnlyCollection(Of Cht7DayDataPointFileTransfer)
        Get
            ' AsReadOnly wraps the live list, so callers see points added later but cannot change
            ' the list.
            Return MyList.AsReadOnly
        End Get
    End Property

    ''' <summary>
    ''' MyList keeps insertion order for DataPoints, and MyDictionary, keyed by SerialPosition,
    ''' detects repeats. Add always updates both together.
    ''' </summary>
    Private ReadOnly MyList As New List(Of Cht7DayDataPointFileTransfer)
    Private ReadOnly MyDictionary As New Dictionary(Of Integer, Cht7DayDataPointFileTransfer)

    Public Function Add(ByVal dp As NcFileTransferDataPoint) As Cht7DayDataPointFileTransfer
        If (dp Is Nothing) Then
            Return Nothing
        ElseIf (Not dp.HistoryRecord.FileTransferId.Equals(Id, StringComparison.InvariantCultureIgnoreCase)) Then
            Return Nothing
        Else
            Dim ft As Cht7DayDataPointFileTransfer = Cht7DayDataPointFileTransfer.Create(dp)
            If (ft IsNot Nothing) Then
                Return Add(ft)
            Else
                Return Nothing
            End If
        End If
    End Function
    Public Function Add(ByVal ft As Cht7DayDataPointFileTransfer) As Cht7DayDataPointFileTransfer
        If (ft Is Nothing) Then
            Return Nothing
        ElseIf (ft.DataPoint Is Nothing) Then
            Return Nothing
        ElseIf (Not ft.DataPoint.HistoryRecord.FileTransferId.Equals(Id, StringComparison.InvariantCultureIgnoreCase)) Then
            Return Nothing
        Else
            ' Within a group, the serial position identifies a point. If serial 5 arrives a second
            ' time, the wrapper stored first is returned, and the count and times stay unchanged.
            Dim serial As Integer = ft.DataPoint.HistoryRecord.SerialPosition
            If (MyDictionary.Keys.Contains(serial)) Then
                Return MyDictionary.Item(serial)
            Else
                ' The point is stored before it is evaluated, so DataPoints already contains it
                ' while the summary updates.
                MyDictionary.Add(serial, ft)
                MyList.Add(ft)
                EvaluateNewDataPoint(ft)
                Return ft
            End If
        End If
    End Function

    Public Property Category As Cht7DayDataCategory
        Get
            Return _category
        End Get
        Private Set(ByVal value As Cht7DayDataCategory)
            _category = value
        End Set
    End Property
    Private _category As Cht7DayDataCategory = Nothing
    Public Property TransferCount As Integer
        Get
            Return _transferCount
        End Get
        Private Set(ByVal value As Integer)
            _transferCount = value
        End Set
    End Property
    Private _transferCount As Integer = 0

    Public Property FirstTransferStart As Cht7DayDataPointFileTransfer
        Get
            Return _firstTransferStart
        End Get
        Private Set(ByVal value As Cht7DayDataPointFileTransfer)
            _firstTransferStart = value
        End Set
    End Property
    Private _firstTransferStart As Cht7DayDataPointFileTransfer = Nothing
    Public Property CurrentTransferStart As Cht7DayDataPointFileTransfer
        Get
            Return _currentTransferStart
        End Get
        Private Set(ByVal value As Cht7DayDataPointFileTransfer)
            _currentTransferStart = value
        End Set
    End Property
    Private _currentTransferStart As Cht7DayDataPointFileTransfer = Nothing
    Public Property CurrentTransferEnd As Cht7DayDataPointFileTransfer
        Get
            Return _currentTransferEnd
        End Get
        Private Set(ByVal value As Cht7DayDataPointFileTransfer)
            _currentTransferEnd = value
        End Set
    End Property
    Private _currentTransferEnd As Cht7DayDataPointFileTransfer = Nothing
    Public Property QueuedTransfer As Cht7DayDataPointFileTransfer
        Get
            Return _queuedTransfer
        End Get
        Private Set(ByVal value As Cht7DayDataPointFileTransfer)
            _queuedTransfer = value
        End Set
    End Property
    Private _queuedTransfer As Cht7DayDataPointFileTransfer = Nothing
    ''' <summary>
    ''' Becomes true only after a completion or begin-type action has set FirstTransferStart.
    ''' Queue-only points leave it false.
    ''' </summary>
    Public ReadOnly Property HasStarted As Boolean
        Get
            Return Not (FirstTransferStart Is Nothing)
        End Get
    End Property

    Public Property HasStartTime As Boolean
        Get
            Return _hasStartTime
        End Get
        Private Set(ByVal value As Boolean)
            _hasStartTime = value
        End Set
    End Property
    Private _hasStartTime As Boolean = False
    ''' <summary>
    ''' The setter also raises HasStartTime. EvaluateNewDataPoint writes the start time only while
    ''' HasStartTime is false, so the first point that supplies a start keeps it.
    ''' </summary>
    Public Property StartTime As DateTime
        Get
            Return _startTime
        End Get
        Private Set(ByVal value As DateTime)
            _startTime = value
            HasStartTime = True
        End Set
    End Property
    Private _startTime As DateTime = DateTime.MinValue
    Public Property HasEndTime As Boolean
        Get
            Return _hasEndTime
        End Get
        Private Set(ByVal value As Boolean)
            _hasEndTime = value
        End Set
    End Property
    Private _hasEndTime As Boolean = False
    ''' <summary>
    ''' The setter also raises HasEndTime, which is why the begin branch clears HasEndTime
    ''' separately after resetting the time.
    ''' </summary>
    Public Property EndTime As DateTime
        Get
            Return _endTime
        End Get
        Private Set(ByVal value As DateTime)
            _endTime = value
            HasEndTime = True
        End Set
    End Property
    Private _endTime As DateTime = DateTime.MinValue
    ''' <summary>
    ''' This class neither reads nor writes this flag; its meaning belongs to callers.
    ''' </summary>
    Public Property CompletedReporting As Boolean = False

    ''' <summary>
    ''' Updates the summary from one new point according to its ActionId. The Case ranges rely on
    ''' the numeric order of EActionId values.
    ''' </summary>
    Private Sub EvaluateNewDataPoint(ByVal ft As Cht7DayDataPointFileTransfer)
        If (ft Is Nothing) Then
            Return
        ElseIf (ft.DataPoint Is Nothing) Then
            Return
        Else
            Select Case (ft.DataPoint.HistoryRecord.ActionId)
                ' On a download completion, the first point seen without an earlier start becomes
                ' both the first and the current start. Every completion becomes the current end
                ' and adds one to TransferCount.
                Case NcFileHistoryRecord.EActionId.DownloadThisCompleted, _
                     NcFileHistoryRecord.EActionId.DownloadOtherCompleted
                    If (FirstTransferStart Is Nothing) Then
                        FirstTransferStart = ft
                        CurrentTransferStart = ft
                    End If
                    CurrentTransferEnd = ft
                    TransferCount += 1
                    If (Not HasStartTime) Then
                        If (ft.DataPoint.HistoryRecord.HasFileTransferStartTime) Then
                            StartTime = ft.DataPoint.HistoryRecord.FileTransferStartTime
                        Else
                            ' Without a recorded start time, the start is placed 3 seconds before
                            ' the stamp. For example, a stamp of 10:00:05 gives 10:00:02, so a
                            ' lone completion still spans a short interval.
                            StartTime = ft.DataPoint.HistoryRecord.DateTimeStamp.Subtract(TimeSpan.FromSeconds(3))
                        End If
                    End If
                    EndTime = ft.DataPoint.HistoryRecord.DateTimeStamp

                    ' The first point that can be categorized sets the category. Later completions
                    ' only remap it through the cases below.
                    If (Category Is Nothing) Then
                        Dim dp As ChtDataPoint = ft.DataPoint.ToCategorized(Categories)
                        If (dp IsNot Nothing) Then
                            Category = dp.Category
                        End If
                    Else
                        ' Category.Number is turned into an ESeriesCategory by parsing its text. A
                        ' value that matches no case below leaves the category unchanged.
                        Select Case (CType([Enum].Parse(GetType(NcFileTransferDataPoint.ESeriesCategory), Category.Number.ToString), NcFileTransferDataPoint.ESeriesCategory))
                            ' After a further completion, a "this" update or memory category
                            ' becomes DownloadOtherMemory. DownloadOtherMemory itself stays put.
                            Case (NcFileTransferDataPoint.ESeriesCategory.DownloadThisUpdate)
                                Category = ft.DataPoint.GetCategory(Categories, NcFileTransferDataPoint.ESeriesCategory.DownloadOtherMemory)
                            Case (NcFileTransferDataPoint.ESeriesCategory.DownloadThisMemory)
                                Category = ft.DataPoint.GetCategory(Categories, NcFileTransferDataPoint.ESeriesCategory.DownloadOtherMemory)
                            Case (NcFileTransferDataPoint.ESeriesCategory.DownloadOtherMemory)

                            Case (NcFileTransferDataPoint.ESeriesCategory.DownloadThisDripfeed)
                                ' TransferCount has already been incremented above, so this test
                                ' is true from the second completion on. Example: the first
                                ' completion sets DownloadThisDripfeed (count 1), the second
                                ' switches it to DownloadOtherDripfeed (count 2), and a third
                                ' switches it back. The category alternates with each completion.
                                If (TransferCount > 1) Then
                                    Category = ft.DataPoint.GetCategory(Categories, NcFileTransferDataPoint.ESeriesCategory.DownloadOtherDripfeed)
                                End If
                            ' Administration becomes DownloadOtherDripfeed, and
                            ' DownloadOtherAdministration stays unchanged.
                            Case (NcFileTransferDataPoint.ESeriesCategory.DownloadThisAdministration)
                                Category = ft.DataPoint.GetCategory(Categories, NcFileTransferDataPoint.ESeriesCategory.DownloadOtherDripfeed)

                            Case (NcFileTransferDataPoint.ESeriesCategory.DownloadOtherDripfeed)
                                If (TransferCount > 1) Then
                                    Category = ft.DataPoint.GetCategory(Categories, NcFileTransferDataPoint.ESeriesCategory.DownloadThisDripfeed)
                                End If

                            Case (NcFileTransferDataPoint.ESeriesCategory.DownloadOtherAdministration)
                        End Select
                    End If

                ' Upload completions follow the same start, end, count and time bookkeeping as
                ' downloads. On each later completion, UploadThis and UploadOther swap.
                Case (NcFileHistoryRecord.EActionId.UploadOtherCompleted)
                    If (FirstTransferStart Is Nothing) Then
                        FirstTransferStart = ft
                        CurrentTransferStart = ft
                    End If
                    CurrentTransferEnd = ft
                    TransferCount += 1
                    If (Not HasStartTime) Then
                        If (ft.DataPoint.HistoryRecord.HasFileTransferStartTime) Then
                            StartTime = ft.DataPoint.HistoryRecord.FileTransferStartTime
                        Else
                            StartTime = ft.DataPoint.HistoryRecord.DateTimeStamp.Subtract(TimeSpan.FromSeconds(3))
                        End If
                    End If
                    EndTime = ft.DataPoint.HistoryRecord.DateTimeStamp

                    If (Category Is Nothing) Then
                        Dim dp As ChtDataPoint = ft.DataPoint.ToCategorized(Categories)
                        If (dp IsNot Nothing) Then
                            Category = dp.Category
                        End If
                    Else
                        Select Case (CType([Enum].Parse(GetType(NcFileTransferDataPoint.ESeriesCategory), Category.Number.ToString), NcFileTransferDataPoint.ESeriesCategory))
                            Case (NcFileTransferDataPoint.ESeriesCategory.UploadThis)
                                Category = ft.DataPoint.GetCategory(Categories, NcFileTransferDataPoint.ESeriesCategory.UploadOther)
                            Case (NcFileTransferDataPoint.ESeriesCategory.UploadOther)
                                Category = ft.DataPoint.GetCategory(Categories, NcFileTransferDataPoint.ESeriesCategory.UploadThis)
                        End Select
                    End If

                ' For queue actions, the latest one is kept and may set an initial category. These
                ' actions never touch the starts, ends, times or TransferCount.
                Case NcFileHistoryRecord.EActionId.QueueJobBegin To _
                      NcFileHistoryRecord.EActionId.QueueJobEndCompleted
                    QueuedTransfer = ft
                    If (Category Is Nothing) Then
                        Dim dp As ChtDataPoint = ft.DataPoint.ToCategorized(Categories)
                        If (dp IsNot Nothing) Then
                            Category = dp.Category
                        End If
                    End If

                ' A begin-type action opens a new attempt. It replaces CurrentTransferStart and
                ' clears CurrentTransferEnd, while FirstTransferStart keeps the earliest start.
                ' Without a recorded start time, the stamp itself is used, with no 3 second
                ' offset.
                Case NcFileHistoryRecord.EActionId.PingBegin To _
                      NcFileHistoryRecord.EActionId.TransferJobBeginAttempt
                    If (FirstTransferStart Is Nothing) Then
                        FirstTransferStart = ft
                    End If
                    CurrentTransferStart = ft
                    CurrentTransferEnd = Nothing
                    If (Not HasStartTime) Then
                        If (ft.DataPoint.HistoryRecord.HasFileTransferStartTime) Then
                            StartTime = ft.DataPoint.HistoryRecord.FileTransferStartTime
                        Else
                            StartTime = ft.DataPoint.HistoryRecord.DateTimeStamp
                        End If
                    End If
                    ' HasEndTime is cleared directly because the EndTime setter would set it back
                    ' to True.
                    EndTime = DateTime.MinValue : HasEndTime = False

                ' Failures and cancellations close the current attempt and set the end time, but
                ' they do not add to TransferCount.
                Case NcFileHistoryRecord.EActionId.PingFailed To _
                      NcFileHistoryRecord.EActionId.CanceledByOperator
                    CurrentTransferEnd = ft
                    EndTime = ft.DataPoint.HistoryRecord.DateTimeStamp

                ' Points with any other action still stay in DataPoints, but they leave the
                ' summary unchanged.
                Case Else
            End Select
        End If
    End Sub

End Class ' Cht7DayDataPointFileTransfers
