' Reports the progress of a long-running job by rewriting an XML status file and polling for an
' abort file. Each Update method stores its counts in private properties, then calls PostFeedback.
' PostFeedback throttles TimeSpan posts to one per second, checks the abort file and calls
' Serialize. Serialize turns the nonzero counters into a multi-line report and saves it as an
' OEEFeedback element. Once a terminal status (Aborted, Failed or Completed) has been saved,
' further writes are skipped while the status stays terminal. Message writes to debug output and,
' when the logging switch is on, to the application log.
Imports Sfm800DbStructure

Public Class UserFeedbackPP
    Inherits Sfm800ToolsCommon.UserFeedback

    ''' <summary>
    ''' Captured when the instance is built; Serialize reports the time elapsed since then as
    ''' "Processing Time".
    ''' </summary>
    Dim StartTime As Date = DateTime.Now
    ''' <summary>
    ''' Set only after a status file with a terminal status has been saved, so that final file is
    ''' not overwritten by later posts.
    ''' </summary>
    Dim HasReportedCompleteAbortOrFail As Boolean


    ''' <summary>
    ''' The only public way to build an instance, since both constructors are private.
    ''' </summary>
    Public Shared Function Create(ByVal fileNameStatus As String, ByVal fileNameAbort As String) As UserFeedbackPP
        Return New UserFeedbackPP(fileNameStatus, fileNameAbort)
    End Function
    ''' <summary>
    ''' Leaves both file names empty; an empty FileNameAbort makes CheckForAbort skip the file check
    ''' entirely.
    ''' </summary>
    Private Sub New()
        MyBase.New()
    End Sub
    Private Sub New(ByVal fileNameStatus As String, ByVal fileNameAbort As String)
        MyBase.New()
        Me.FileNameStatus = fileNameStatus
        Me.FileNameAbort = fileNameAbort
    End Sub


    Private _fileNameStatus As String = ""
    Public Property FileNameStatus() As String
        Get
            Return Me._fileNameStatus
        End Get
        Private Set(ByVal value As String)
            Me._fileNameStatus = value
        End Set
    End Property

    Private _fileNameAbort As String = ""
    ''' <summary>
    ''' The mere existence of a file at this path signals an abort; CheckForAbort deletes it once it
    ''' has been seen.
    ''' </summary>
    Public Property FileNameAbort() As String
        Get
            Return Me._fileNameAbort
        End Get
        Private Set(ByVal value As String)
            Me._fileNameAbort = value
        End Set
    End Property

#Region "Data Item Update"
    ''' <summary>
    ''' Read by Serialize only when DataItemTotal is above zero, and its BaseDataItemName is then
    ''' dereferenced, so it must be set whenever that total is set.
    ''' </summary>
    Private _currentDataItem As Sfm800ToolsCommon.MEvDataItem = Nothing
    Private Property CurrentDataItem() As Sfm800ToolsCommon.MEvDataItem
        Get
            Return Me._currentDataItem
        End Get
        Set(ByVal value As Sfm800ToolsCommon.MEvDataItem)
            Me._currentDataItem = value
        End Set
    End Property

    Private _dataItemCount As Integer = 0
    Private Property DataItemCount() As Integer
        Get
            Return Me._dataItemCount
        End Get
        Set(ByVal value As Integer)
            Me._dataItemCount = value
        End Set
    End Property

    Private _dataItemTotal As Integer = 0
    Private Property DataItemTotal() As Integer
        Get
            Return Me._dataItemTotal
        End Get
        Set(ByVal value As Integer)
            Me._dataItemTotal = value
        End Set
    End Property
#End Region 'Data item Update

#Region "Machine Update"
    Private _currentMachineTool As Sfm800ToolsCommon.MachineTool = Nothing
    Private Property CurrentMachineTool() As Sfm800ToolsCommon.MachineTool
        Get
            Return Me._currentMachineTool
        End Get
        Set(ByVal value As Sfm800ToolsCommon.MachineTool)
            Me._currentMachineTool = value
        End Set
    End Property

    Private _machineCount As Integer = 0
    Private Property MachineCount() As Integer
        Get
            Return Me._machineCount
        End Get
        Set(ByVal value As Integer)
            Me._machineCount = value
        End Set
    End Property

    Private _machineTotal As Integer = 0
    ''' <summary>
    ''' Machine-level total; a nonzero value adds the "Machine:" line to the report.
    ''' </summary>
    Private Property MachineTotal() As Integer
        Get
            Return Me._machineTotal
        End Get
        Set(ByVal value As Integer)
            ' Every assignment, even of an unchanged value, zeroes the three counters below, so
            ' their report lines disappear until the next machine's work fills them again.
            Me._machineTotal = value

            'Clear other variables set for DataItem
            Me.MergedDataTotal = 0
            Me.ProcessedTotal = 0
            Me.RetrievedRecordCount = 0
        End Set
    End Property
#End Region 'Machine Update

    ''' <summary>
    ''' strTitle is ignored; any exception from writing the log is caught here, so logging never
    ''' reaches the caller.
    ''' </summary>
    Public Overloads Overrides Sub Message(ByVal strMessage As String, Optional ByVal strTitle As String = "")
        Try
            System.Diagnostics.Debug.Print(strMessage)
            If Sfm800DbStructure.CommandLineSwitches.Switches.IsLogging Then
                My.Application.Log.WriteEntry(Date.Now.ToString() + vbCrLf + strMessage)
            End If
        Catch ex As Exception
            Dim Msg As String = ex.Message & vbCrLf & "StackTrace:" & vbCrLf & ex.StackTrace
            Msg = Sfm800DbStructure.Common.FormatMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The formatted text is printed to debug output here and again by the string overload, so it
    ''' appears twice there.
    ''' </summary>
    Public Overloads Overrides Sub Message(ByVal ex As Exception)
        Dim Msg As String
        Msg = Sfm800DbStructure.Common.FormatMessage(ex)
        System.Diagnostics.Debug.Print(Msg)
        Me.Message(Msg, "")
    End Sub

    ''' <summary>
    ''' Updates nothing: the thrown NotImplementedException is caught at once and reported through
    ''' Message, so callers return normally.
    ''' </summary>
    Public Overrides Sub UpdateIssue(ByVal strText As String)
        Try  'Serious error
            Throw New NotImplementedException
        Catch ex As Exception
            Me.Message(ex)
        End Try
    End Sub
    Public Overrides Sub UpdateIssue(ByVal strText As String, ByVal backColor As System.Drawing.Color)
        Try 'Serious error
            Throw New NotImplementedException
        Catch ex As Exception
            Me.Message(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Like UpdateIssue, only routes a caught NotImplementedException to Message.
    ''' </summary>
    Public Overrides Sub UpdateStatus(ByVal strText As String)
        Try 'Serious error
            Throw New NotImplementedException
        Catch ex As Exception
            Me.Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Date.MinValue means nothing has been posted yet, so the first TimeSpan post is never
    ''' throttled.
    ''' </summary>
    Private _lastUpdateTimestamp As Date = Date.MinValue
    Private Property LastUpdateTimestamp() As Date
        Get
            Return Me._lastUpdateTimestamp
        End Get
        Set(ByVal value As Date)
            Me._lastUpdateTimestamp = value
        End Set
    End Property

    ''' <summary>
    ''' Complete and None always write; TimeSpan writes only if at least one second has passed since
    ''' the last write of any kind; any other rule returns without writing. Example: a write at
    ''' 10:00:00.2 followed by a TimeSpan post at 10:00:00.9 gives 0.7 s and is dropped; a post at
    ''' 10:00:01.3 gives 1.1 s and is written.
    ''' </summary>
    Protected Overrides Sub PostFeedback(ByVal rule As EPostRule)
        Dim timestamp As Date = Now()
        Select Case rule
            Case EPostRule.Complete, EPostRule.None
            Case EPostRule.TimeSpan
                With LastUpdateTimestamp
                    If Not .Equals(Date.MinValue) Then
                        Dim ts As TimeSpan = timestamp.Subtract(Me.LastUpdateTimestamp)
                        If ts.TotalSeconds < 1 Then Return 'must be at least 1 second between updates
                    End If
                End With
            Case Else
                Return
        End Select

        ' Checked before serializing, so an abort request is reflected in the very file written by
        ' this call.
        Me.CheckForAbort()
        Me.Serialize()
        ' Updated after every write, so a None or Complete post also restarts the one-second
        ' window.
        Me.LastUpdateTimestamp = timestamp

    End Sub

    ''' <summary>
    ''' Takes no action once the status is already Aborted, so the abort file is looked for only
    ''' until it has been found once.
    ''' </summary>
    Private Sub CheckForAbort()
        If Me.StatusId = EStatus.Aborted Then
            'Do nothing if already aborted.
        Else
            Dim fileName As String = Me.FileNameAbort
            If fileName.Length > 0 Then
                If My.Computer.FileSystem.FileExists(fileName) Then

                    ' Status is set before the delete, so a failed delete (swallowed below) still
                    ' leaves the job aborted.
                    Me.StatusId = EStatus.Aborted

                    Try
                        My.Computer.FileSystem.DeleteFile(fileName)
                    Catch ex As Exception
                    End Try
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Posts with None, so each data item change is written immediately rather than throttled.
    ''' </summary>
    Public Overrides Sub UpdateDataItemCount(ByVal item As Sfm800ToolsCommon.MEvDataItem, ByVal count As Integer, ByVal total As Integer)
        Me.CurrentDataItem = item
        Me.DataItemCount = count
        Me.DataItemTotal = total
        Me.PostFeedback(EPostRule.None)
    End Sub

    Public Overrides Sub UpdateMachineCount(ByVal item As Sfm800ToolsCommon.MachineTool, ByVal count As Integer, ByVal total As Integer)
        Me.CurrentMachineTool = item
        Me.MachineCount = count
        ' Through the MachineTotal setter, this also clears the merged, processed and retrieved
        ' counters left over from the previous machine.
        Me.MachineTotal = total
        Me.PostFeedback(EPostRule.None)
    End Sub

    Private _elapsedTimeSegments As Integer = 0
    Private Property ElapsedTimeSegments() As Integer
        Get
            Return Me._elapsedTimeSegments
        End Get
        Set(ByVal value As Integer)
            Me._elapsedTimeSegments = value
        End Set
    End Property
    ''' <summary>
    ''' A bare count with no total; it is shown whenever it is above zero.
    ''' </summary>
    Public Overrides Sub UpdateElapsedTimeSegments(ByVal count As Integer)
        Me.ElapsedTimeSegments = count
        Me.PostFeedback(EPostRule.TimeSpan)
    End Sub

    Private _mergedDataCount As Integer = 0
    Private Property MergedDataCount() As Integer
        Get
            Return Me._mergedDataCount
        End Get
        Set(ByVal value As Integer)
            Me._mergedDataCount = value
        End Set
    End Property

    Private _mergedDataTotal As Integer = 0
    Private Property MergedDataTotal() As Integer
        Get
            Return Me._mergedDataTotal
        End Get
        Set(ByVal value As Integer)
            Me._mergedDataTotal = value
        End Set
    End Property
    ''' <summary>
    ''' Like the other per-record updates, throttled to one write per second.
    ''' </summary>
    Public Overrides Sub UpdateMergedDataCount(ByVal count As Integer, ByVal total As Integer)
        Me.MergedDataCount = count
        Me.MergedDataTotal = total
        Me.PostFeedback(EPostRule.TimeSpan)
    End Sub


    Private _processedCount As Integer = 0
    Private Property ProcessedCount() As Integer
        Get
            Return Me._processedCount
        End Get
        Set(ByVal value As Integer)
            Me._processedCount = value
        End Set
    End Property

    Private _processedTotal As Integer = 0
    Private Property ProcessedTotal() As Integer
        Get
            Return Me._processedTotal
        End Get
        Set(ByVal value As Integer)
            Me._processedTotal = value
        End Set
    End Property
    Public Overrides Sub UpdateProcessedCount(ByVal count As Integer, ByVal total As Integer)
        Me.ProcessedCount = count
        Me.ProcessedTotal = total
        Me.PostFeedback(EPostRule.TimeSpan)
    End Sub


    Private _retrievedRecordCount As Integer = 0
    Private Property RetrievedRecordCount() As Integer
        Get
            Return Me._retrievedRecordCount
        End Get
        Set(ByVal value As Integer)
            Me._retrievedRecordCount = value
        End Set
    End Property
    ''' <summary>
    ''' A count with no total, so its report line shows no percentage.
    ''' </summary>
    Public Overrides Sub UpdateRetrievedRecordCount(ByVal count As Integer)
        Me.RetrievedRecordCount = count
        Me.PostFeedback(Sfm800ToolsCommon.UserFeedback.EPostRule.TimeSpan)
    End Sub

    Private _currentProcessedSetName As String = ""
    Private Property CurrentProcessedSetName() As String
        Get
            Return Me._currentProcessedSetName
        End Get
        Set(ByVal value As String)
            Me._currentProcessedSetName = value
        End Set
    End Property

    Private _processedSetsCount As Integer = 0
    Private Property ProcessedSetsCount() As Integer
        Get
            Return Me._processedSetsCount
        End Get
        Set(ByVal value As Integer)
            Me._processedSetsCount = value
        End Set
    End Property

    Private _processedSetsTotal As Integer = 0
    Private Property ProcessedSetsTotal() As Integer
        Get
            Return Me._processedSetsTotal
        End Get
        Set(ByVal value As Integer)
            Me._processedSetsTotal = value
        End Set
    End Property

    Public Overrides Sub UpdateProcessedSets(ByVal setName As String, ByVal count As Integer, ByVal total As Integer)
        Me.CurrentProcessedSetName = setName
        Me.ProcessedSetsCount = count
        Me.ProcessedSetsTotal = total
        Me.PostFeedback(EPostRule.TimeSpan)
    End Sub


    Private _savedPointsCount As Integer = 0
    Private Property SavedPointsCount() As Integer
        Get
            Return Me._savedPointsCount
        End Get
        Set(ByVal value As Integer)
            Me._savedPointsCount = value
        End Set
    End Property

    Private _savedPointsTotal As Integer = 0
    Private Property SavedPointsTotal() As Integer
        Get
            Return Me._savedPointsTotal
        End Get
        Set(ByVal value As Integer)
            Me._savedPointsTotal = value
        End Set
    End Property
    ''' <summary>
    ''' Stored as saved points, but reported under the "Saving elapsed time segments" label.
    ''' </summary>
    Public Overrides Sub UpdateSavedPoints(ByVal count As Integer, ByVal total As Integer)
        Me.SavedPointsCount = count
        Me.SavedPointsTotal = total
        Me.PostFeedback(EPostRule.TimeSpan)
    End Sub

    ''' <summary>
    ''' Once a terminal status has been reported, returns before building anything; otherwise each
    ''' section is added only when its total (or, for untotalled counters, its count) is above zero.
    ''' </summary>
    Private Sub Serialize()
        Select Case Me.StatusId
            Case EStatus.Aborted, EStatus.Failed, EStatus.Completed
                System.Diagnostics.Debug.Print("Status = " & Me.StatusId.ToString)
                If Me.HasReportedCompleteAbortOrFail Then
                    System.Diagnostics.Debug.Print("Already reported")
                    Return
                Else
                    System.Diagnostics.Debug.Print("Reporting now")
                End If
        End Select

        Dim sb As New System.Text.StringBuilder

        Dim timestamp As Date = DateTime.Now
        Dim ts As TimeSpan = timestamp.Subtract(Me.StartTime)
        ' Rounds to whole seconds before formatting, e.g. 83.6 s becomes 84 s and prints as
        ' "00:01:24".
        ts = TimeSpan.FromSeconds(Math.Round(ts.TotalSeconds))
        sb.Append("Processing Time: " & ts.ToString)
        sb.AppendLine()

        'Status
        sb.AppendFormat("Status: {0}", Me.StatusName)

        'Machine
        If Me.MachineTotal > 0 Then
            sb.AppendLine()
            ' CurrentMachineTool is dereferenced here; UpdateMachineCount sets it together with
            ' MachineTotal.
            sb.AppendFormat("Machine: {0} ({1} of {2}, {3})", Me.CurrentMachineTool.Name, Me.MachineCount, Me.MachineTotal, Me.Percent(Me.MachineCount, Me.MachineTotal))
        End If


        'Data Item
        If Me.DataItemTotal > 0 Then
            sb.AppendLine()
            sb.AppendFormat("Data Item: {0} ({1} of {2}, {3})", Me.CurrentDataItem.BaseDataItemName, Me.DataItemCount, Me.DataItemTotal, Me.Percent(Me.DataItemCount, Me.DataItemTotal))
        End If

        ' Untotalled counter, so it is gated on the count itself.
        If Me.RetrievedRecordCount > 0 Then
            sb.AppendLine()
            sb.AppendFormat("Retrieved data records: {0}", Me.RetrievedRecordCount)
        End If

        If Me.MergedDataTotal > 0 Then
            sb.AppendLine()
            sb.AppendFormat("Merging data records: {0} of {1}, {2}", Me.MergedDataCount, Me.MergedDataTotal, Me.Percent(Me.MergedDataCount, Me.MergedDataTotal))
        End If

        If Me.ProcessedSetsTotal > 0 Then
            sb.AppendLine()
            sb.AppendFormat("Processing set: {0} ({1} of {2}, {3})", Me.CurrentProcessedSetName, Me.ProcessedSetsCount, Me.ProcessedSetsTotal, Me.Percent(Me.ProcessedSetsCount, Me.ProcessedSetsTotal))
        End If

        If Me.ProcessedTotal > 0 Then
            sb.AppendLine()
            sb.AppendFormat("Processing records: {0} of {1}, {2}", Me.ProcessedCount, Me.ProcessedTotal, Me.Percent(Me.ProcessedCount, Me.ProcessedTotal))
        End If

        If Me.ElapsedTimeSegments > 0 Then
            sb.AppendLine()
            sb.AppendFormat("Calculating elapsed time segments: {0}", Me.ElapsedTimeSegments)
        End If

        If Me.SavedPointsTotal > 0 Then
            sb.AppendLine()
            sb.AppendFormat("Saving elapsed time segments: {0} of {1}, {2}", Me.SavedPointsCount, Me.SavedPointsTotal, Me.Percent(Me.SavedPointsCount, Me.SavedPointsTotal))
        End If

        Try
            ' The report text becomes the element's content; the attributes carry the status as
            ' its numeric value ("d" format) and as its raw enum name, unlike the friendlier
            ' StatusName used in the text.
            Dim xElement As New System.Xml.Linq.XElement("OEEFeedback")
            xElement.SetValue(sb.ToString)
            xElement.Add(New System.Xml.Linq.XAttribute("StatusId", Me.StatusId.ToString("d")))
            xElement.Add(New System.Xml.Linq.XAttribute("StatusName", Me.StatusId.ToString))
            Dim xElementClone As New System.Xml.Linq.XElement(xElement)

            ' Overwrites the whole status file on each call.
            xElementClone.Save(Me.FileNameStatus)

            ' The flag is set only after Save returned; if Save throws, the empty Catch swallows
            ' it and the next post tries again.
            Select Case Me.StatusId
                Case EStatus.Aborted, EStatus.Failed, EStatus.Completed
                    Me.HasReportedCompleteAbortOrFail = True
                    System.Diagnostics.Debug.Print("Reporting completed")
            End Select
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Gives readable text for three statuses and falls back to the enum name for every other one.
    ''' </summary>
    Private Function StatusName() As String
        Select Case Me.StatusId
            Case EStatus.NotStarted
                Return "Not Started"
            Case EStatus.ProcessData
                Return "Processing Data"
            Case EStatus.SaveData
                Return "Saving Data"
            Case Else
                Return Me.StatusId.ToString
        End Select
    End Function

    ''' <summary>
    ''' Returns an empty string for a zero total instead of dividing; otherwise uses the culture's
    ''' percent format with two decimals, e.g. 3 of 8 gives 0.375, shown as 37.50%.
    ''' </summary>
    Private Function Percent(ByVal count As Integer, ByVal total As Integer) As String
        If total = 0 Then Return ""
        Return (count / total).ToString("P")
    End Function

    ''' <summary>
    ''' Posts with Complete, which bypasses the one-second throttle and forces a write of the
    ''' current state.
    ''' </summary>
    Public Overrides Sub UpdateFlush()
        Me.PostFeedback(Sfm800ToolsCommon.UserFeedback.EPostRule.Complete)
    End Sub

    ''' <summary>
    ''' Zeroing every total hides all the previous phase's sections, since Serialize prints them
    ''' only for nonzero values; the counts themselves are left as they are. The None post then
    ''' writes the new status at once, including a terminal one.
    ''' </summary>
    Public Overrides Sub UpdateAfterStatusIdChange()
        Me.DataItemTotal = 0
        Me.MachineTotal = 0
        Me.ProcessedSetsTotal = 0
        Me.SavedPointsTotal = 0
        Me.ElapsedTimeSegments = 0
        Me.MergedDataTotal = 0
        Me.ProcessedTotal = 0
        Me.RetrievedRecordCount = 0

        Me.PostFeedback(Sfm800ToolsCommon.UserFeedback.EPostRule.None)
    End Sub

End Class
