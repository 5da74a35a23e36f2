' Routes application feedback to three tool strip items and to message boxes: status text, issue
' text with a background colour, and a one-line progress summary. Each progress Update method
' stores its count and total in private properties, then calls PostFeedback, which decides whether
' Serialize rebuilds the progress line. Update and flush rules always render, while show rules
' render at most once per second, so frequent counter changes do not redraw constantly. Setting
' MachineTotal clears the merged, processed and retrieved counters, which starts a new session.
' Once a Completed, Aborted or Failed status has been reported, rendering stops.
Imports Sfm800ToolsCommon


Imports System.Text

Imports Sfm800DbStructure.Common

''' <summary>
''' Implements the user feedback functions
''' </summary>
Public Class UserFeedbackChart
    Inherits UserFeedback

#Region "OBSERVATION - ESTADO, DATAMINE, TÉCNICO"

    ''' <summary>
    ''' Kept private so that instances come only from Create.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Any of the three items may be Nothing; each method that writes to one returns early instead,
    ''' which turns that channel off.
    ''' </summary>
    Private Sub New(itemStatus As ToolStripItem,
                    itemIssue As ToolStripItem,
                    itemProgress As ToolStripItem)
        Status = itemStatus
        Issue = itemIssue
        Progress = itemProgress
    End Sub

    ''' <summary>
    ''' Shows the current status of the application on the screen
    ''' </summary>
    Private Property Status As ToolStripItem = Nothing

    ''' <summary>
    ''' Potential issue for the user to pay attention
    ''' </summary>
    Private Property Issue As ToolStripItem = Nothing

    ''' <summary>
    ''' Progress data as an observer
    ''' </summary>
    Private Property Progress As ToolStripItem = Nothing

    ''' <summary>
    ''' Shadows the base Create so callers get this type back; both constructors are private, so
    ''' this is the way to build one.
    ''' </summary>
    Public Shared Shadows Function Create(itemStatus As ToolStripItem,
                                          itemIssue As ToolStripItem,
                                          itemProgress As ToolStripItem) As UserFeedbackChart

        Return New UserFeedbackChart(itemStatus, itemIssue, itemProgress)
    End Function

#End Region 'OBSERVATION - ESTADO, DATAMINE, TÉCNICO

#Region "MESSAGES"

    Public Overrides Sub Message(strMessage As String, Optional strTitle As String = "")
        ' MsgBox is modal, so the caller waits until the user presses OK.
        MsgBox(strMessage, MsgBoxStyle.OkOnly, strTitle)
    End Sub

    Public Overrides Sub Message(ex As Exception)
        ' A Nothing exception shows no box at all.
        If Not ex Is Nothing Then
            MsgBox(FormatMessage(ex), MsgBoxStyle.OkOnly, "An error happened")
        End If
    End Sub

#End Region 'MESSAGES

#Region "STATUS MESSAGES"

    Public Overrides Sub UpdateIssue(strText As String)

        If Issue Is Nothing Then
            Return
        End If

        ' Reuses the item's current background colour, so only the text changes.
        UpdateIssue(strText, Issue.BackColor)

    End Sub

    Public Overrides Sub UpdateIssue(strText As String, backColor As Color)

        If Issue Is Nothing Then
            Return
        End If

        Issue.Text = strText
        Issue.BackColor = backColor

    End Sub

    Public Overrides Sub UpdateStatus(strText As String)

        If Status Is Nothing Then
            Return
        End If

        Status.Text = strText
    End Sub

#End Region 'STATUS MESSAGES

#Region "PROGRESS REPORTING"

    Private _currentDataItem As MEvDataItem = Nothing
    Private Property CurrentDataItem As MEvDataItem
        Get
            Return _currentDataItem
        End Get
        Set(value As MEvDataItem)
            _currentDataItem = value
        End Set
    End Property

    Private _dataItemCount As Integer = 0
    Private Property DataItemCount As Integer
        Get
            Return _dataItemCount
        End Get
        Set(value As Integer)
            _dataItemCount = value
        End Set
    End Property

    Private _dataItemTotal As Integer = 0
    Private Property DataItemTotal As Integer
        Get
            Return _dataItemTotal
        End Get
        Set(value As Integer)
            _dataItemTotal = value
        End Set
    End Property

    ''' <summary>
    ''' Serialize reads item only while total is above zero, showing its base name with count/total.
    ''' </summary>
    Public Overrides Sub UpdateDataItemCount(item As MEvDataItem, count As Integer, total As Integer)
        CurrentDataItem = item
        DataItemCount = count
        DataItemTotal = total

        ' The update rule skips the one-second throttle, so a change of data item shows at once.
        PostFeedback(EPostRule.UPDATE_RULE)

    End Sub

    Private _currentMachineTool As MachineTool = Nothing
    Private Property CurrentMachineTool As MachineTool
        Get
            Return _currentMachineTool
        End Get
        Set(value As MachineTool)
            _currentMachineTool = value
        End Set
    End Property

    Private _machineCount As Integer = 0
    Private Property MachineCount As Integer
        Get
            Return _machineCount
        End Get
        Set(value As Integer)
            _machineCount = value
        End Set
    End Property

    'This determines the start of a session set for population of data
    Private _machineTotal As Integer = 0
    Private Property MachineTotal As Integer
        Get
            Return _machineTotal
        End Get
        Set(value As Integer)
            _machineTotal = value
            ' Every new machine total starts a session: the merged, processed and retrieved
            ' counters return to zero, so their segments drop out of the progress line until they
            ' are reported again.
            MergedDataTotal = 0
            ProcessedTotal = 0
            RetrievedRecordCount = 0
        End Set
    End Property

    Public Overrides Sub UpdateMachineCount(item As MachineTool, count As Integer, total As Integer)
        CurrentMachineTool = item
        MachineCount = count
        MachineTotal = total
        PostFeedback(EPostRule.UPDATE_RULE)
    End Sub

    Private _elapsedTimeSegments As Integer = 0
    Private Property ElapsedTimeSegments As Integer
        Get
            Return _elapsedTimeSegments
        End Get
        Set(value As Integer)
            _elapsedTimeSegments = value
        End Set
    End Property

    ''' <summary>
    ''' With the show rule, the render may be skipped if the last one was under a second ago; the
    ''' value is still stored and appears in the next render.
    ''' </summary>
    Public Overrides Sub UpdateElapsedTimeSegments(count As Integer)
        ElapsedTimeSegments = count
        PostFeedback(EPostRule.SHOW_RULE)
    End Sub

    Private _mergedDataCount As Integer = 0
    Private Property MergedDataCount As Integer
        Get
            Return _mergedDataCount
        End Get
        Set(value As Integer)
            _mergedDataCount = value
        End Set
    End Property

    Private _mergedDataTotal As Integer = 0
    Private Property MergedDataTotal As Integer
        Get
            Return _mergedDataTotal
        End Get
        Set(value As Integer)
            _mergedDataTotal = value
        End Set
    End Property

    Public Overrides Sub UpdateMergedDataCount(count As Integer, total As Integer)
        MergedDataCount = count
        MergedDataTotal = total
        PostFeedback(EPostRule.SHOW_RULE)
    End Sub

    Private _processedCount As Integer = 0
    Private Property ProcessedCount As Integer
        Get
            Return _processedCount
        End Get
        Set(value As Integer)
            _processedCount = value
        End Set
    End Property

    Private _processedTotal As Integer = 0
    Private Property ProcessedTotal As Integer
        Get
            Return _processedTotal
        End Get
        Set(value As Integer)
            _processedTotal = value
        End Set
    End Property

    Public Overrides Sub UpdateProcessedCount(count As Integer, total As Integer)
        ProcessedCount = count
        ProcessedTotal = total
        PostFeedback(EPostRule.SHOW_RULE)
    End Sub

    Private _retrievedRecordCount As Integer = 0
    Private Property RetrievedRecordCount As Integer
        Get
            Return _retrievedRecordCount
        End Get
        Set(value As Integer)
            _retrievedRecordCount = value
        End Set
    End Property

    Public Overrides Sub UpdateRetrievedRecordCount(count As Integer)
        RetrievedRecordCount = count
        PostFeedback(EPostRule.SHOW_RULE)
    End Sub

    Private _currentProcessedSetName As String = ""
    Private Property CurrentProcessedSetName As String
        Get
            Return _currentProcessedSetName
        End Get
        Set(value As String)
            _currentProcessedSetName = value
        End Set
    End Property

    Private _processedSetsCount As Integer = 0
    Private Property ProcessedSetsCount As Integer
        Get
            Return _processedSetsCount
        End Get
        Set(value As Integer)
            _processedSetsCount = value
        End Set
    End Property

    Private _processedSetsTotal As Integer = 0
    Private Property ProcessedSetsTotal As Integer
        Get
            Return _processedSetsTotal
        End Get
        Set(value As Integer)
            _processedSetsTotal = value
        End Set
    End Property

    Public Overrides Sub UpdateProcessedSets(setName As String, count As Integer, total As Integer)
        CurrentProcessedSetName = setName
        ProcessedSetsCount = count
        ProcessedSetsTotal = total
        PostFeedback(EPostRule.SHOW_RULE)
    End Sub

    Private _savedPointsCount As Integer = 0
    Private Property SavedPointsCount As Integer
        Get
            Return _savedPointsCount
        End Get
        Set(value As Integer)
            _savedPointsCount = value
        End Set
    End Property

    Private _savedPointsTotal As Integer = 0
    Private Property SavedPointsTotal As Integer
        Get
            Return _savedPointsTotal
        End Get
        Set(value As Integer)
            _savedPointsTotal = value
        End Set
    End Property

    Public Overrides Sub UpdateSavedPoints(count As Integer, total As Integer)
        SavedPointsCount = count
        SavedPointsTotal = total
        PostFeedback(EPostRule.SHOW_RULE)
    End Sub

    ''' <summary>
    ''' Forces a render of the counters as they stand, ignoring the throttle.
    ''' </summary>
    Public Overrides Sub UpdateFlush()

        PostFeedback(EPostRule.FLUSH_RULE)

    End Sub

    Public Overrides Sub UpdateAfterStatusIdChange()
        ' Zeroing the totals hides their segments, because Serialize writes a segment only when
        ' its total is above zero, or, for elapsed segments and retrieved records, when the value
        ' itself is; counts are left as they are. StartTime is not reset, so the elapsed time
        ' keeps running.
        DataItemTotal = 0
        MachineTotal = 0

        ProcessedSetsTotal = 0
        SavedPointsTotal = 0

        ElapsedTimeSegments = 0
        MergedDataTotal = 0
        ProcessedTotal = 0
        RetrievedRecordCount = 0

        PostFeedback(EPostRule.UPDATE_RULE)
    End Sub


    Private _lastUpdateTimestamp As DateTime = DateTime.MinValue
    Private Property LastUpdateTimestamp As DateTime
        Get
            Return _lastUpdateTimestamp
        End Get
        Set(value As DateTime)
            _lastUpdateTimestamp = value
        End Set
    End Property

    ''' <summary>
    ''' Example with show rules: a render at t = 0.0 s, a call at t = 0.6 s returns (0.6 &lt; 1),
    ''' and a call at t = 1.2 s renders. LastUpdateTimestamp is set after Serialize even when
    ''' Serialize returned early, so those calls also restart the one-second window.
    ''' </summary>
    Protected Overrides Sub PostFeedback(rule As EPostRule)
        Dim dateNow As DateTime = Now
        Select Case rule

            'Always update
            Case EPostRule.UPDATE_RULE, EPostRule.FLUSH_RULE

            Case EPostRule.SHOW_RULE
                ' New DateTime equals DateTime.MinValue, the starting value, so the first show
                ' call always renders.
                If LastUpdateTimestamp <> New DateTime Then
                    Dim TimeElapsed As TimeSpan = dateNow.Subtract(LastUpdateTimestamp)
                    If TimeElapsed.TotalSeconds < 1 Then
                        Return
                    End If
                End If
            ' Rules other than the three named above are ignored and never render.
            Case Else
                Return
        End Select

        Serialize()

        LastUpdateTimestamp = dateNow
    End Sub
#End Region 'PROGRESS REPORTING

#Region "SERIALIZATION"

    ''' <summary>
    ''' Set from IsFinished after each render; while the status is final and this is True, Serialize
    ''' returns without touching the progress text.
    ''' </summary>
    Private HasReportedCompleteAbortOrFail As Boolean = False

    ''' <summary>
    ''' Captured when the instance is built; the elapsed time shown is measured from this point and
    ''' is never reset.
    ''' </summary>
    Private StartTime As DateTime = DateTime.Now
    Private Sub Serialize()


        If Progress Is Nothing Then
            Return
        End If

        Dim strPhase As String = ""

        Try

            'Update status
            Select Case StatusId
                Case EStatus.Completed,
                     EStatus.Aborted,
                     EStatus.Failed
                    Debug.Print("Status = " + StatusId.ToString())

                    If HasReportedCompleteAbortOrFail Then
                        Debug.Print("Already reported")
                        Return
                    End If

                    Debug.Print("Reporting now")

            End Select

            Dim sb As StringBuilder = New StringBuilder()
            strPhase = "Processing time"
            Dim elapsedTimeSpan As TimeSpan = DateTime.Now.Subtract(StartTime)
            ' Rounds to whole seconds so that TimeSpan.ToString prints no fraction: 75.6 s becomes
            ' 76 s and prints as 00:01:16.
            elapsedTimeSpan = TimeSpan.FromSeconds(Math.Round(elapsedTimeSpan.TotalSeconds))
            sb.Append(elapsedTimeSpan.ToString())

            'Machine name
            If MachineTotal > 0 Then
                strPhase = "machine total"
                sb.Append(" ")
                ' Segments follow the elapsed time in a fixed order, each after a single space;
                ' with MachineCount 2 and MachineTotal 5, this appends the machine key followed by
                ' (2/5).
                sb.AppendFormat("{0}({1}/{2})", CurrentMachineTool.Key, MachineCount, MachineTotal)
            End If

            'Data item name with its data processing
            If DataItemTotal > 0 Then
                strPhase = "data item total"
                sb.Append(" ")
                sb.AppendFormat("DI{0}({1}/{2})",
                                CurrentDataItem.BaseDataItemName,
                                DataItemCount, DataItemTotal)
            End If

            'Retrieved record count
            If RetrievedRecordCount > 0 Then
                strPhase = "retrieved record count"
                sb.Append(" ")
                ' Only a count is shown for retrieved records, with no total.
                sb.AppendFormat("RDR({0})", RetrievedRecordCount)
            End If


            'Record expanded/merged
            If MergedDataTotal > 0 Then
                strPhase = "merged data total"
                sb.Append(" ")
                sb.AppendFormat("MDR({0}/{1})", MergedDataCount, MergedDataTotal)
            End If

            'Show processed sets 
            If ProcessedSetsTotal > 0 Then
                strPhase = "processed sets total"
                sb.Append(" ")
                sb.AppendFormat("PS({0}/{1})",
                                        ProcessedSetsCount,
                                        ProcessedSetsTotal)
            End If

            'Catch up to incoming merge data
            If ProcessedTotal > 0 Then
                strPhase = "processed total"
                sb.Append(" ")
                sb.AppendFormat("PR({0}/{1})", ProcessedCount, ProcessedTotal)
            End If

            'Elapsed time segments
            If ElapsedTimeSegments > 0 Then
                strPhase = "calculated elapsed time segments"
                sb.Append(" ")
                sb.AppendFormat("CETS({0})", ElapsedTimeSegments)
            End If

            'Final loop points to be saved to the database
            If SavedPointsTotal > 0 Then
                strPhase = "saved points total"
                sb.Append(" ")
                sb.AppendFormat("SETS({0}/{1})",
                                      SavedPointsCount, SavedPointsTotal)
            End If

            ' Written only after the whole line is built, so an exception in any segment leaves
            ' the previous text showing.
            Progress.Text = sb.ToString()
            HasReportedCompleteAbortOrFail = IsFinished

        Catch ex As Exception

            ' strPhase holds the last segment begun, so the debug output names where the failure
            ' happened; the exception is not rethrown.
            Debug.Print(strPhase)
            Debug.Print(ex.Message)
            Debug.Print("")

        End Try

    End Sub

#End Region 'SERIALIZATION

End Class

Public Class UserFeedbackOEE_OLD

End Class
