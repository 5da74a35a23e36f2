''' <summary>
''' Checks how progress feedback reaches the user. In a chart status label, the first counter shows
''' at once, later counters wait for a flush, and a finished status freezes the text. In a batch
''' status file, status changes and flushes rewrite the file, and an abort file found on flush
''' aborts the run, is deleted, and the final status is written just once.
''' </summary>
Public Class UserFeedbackChartTests

    <Fact>
    Public Sub ProgressTextShowsTheFirstCounterAtOnceAndTheLatestOnFlush()
        Dim progress As New ToolStripStatusLabel
        Dim uf As UserFeedbackChart = UserFeedbackChart.Create(Nothing, Nothing, progress)
        uf.UpdateRetrievedRecordCount(40)
        ' The text is an hh:mm:ss time followed by the counter, and no flush was needed for this
        ' first one.
        Assert.Matches("^\d\d:\d\d:\d\d RDR\(40\)$", progress.Text)
        uf.UpdateMergedDataCount(5, 10)
        ' After the flush, both counters show, with the retrieved count first.
        uf.UpdateFlush()
        Assert.EndsWith(" RDR(40) MDR(5/10)", progress.Text)
    End Sub

    <Theory>
    <InlineData(UserFeedback.EStatus.Completed)>
    Public Sub FinishedStatusKeepsTheLastProgressText(status As UserFeedback.EStatus)
        Dim progress As New ToolStripStatusLabel
        Dim uf As UserFeedbackChart = UserFeedbackChart.Create(Nothing, Nothing, progress)
        uf.UpdateRetrievedRecordCount(40)
        uf.StatusId = status
        ' The finished status replaces the progress text with one that has no counters, and later
        ' updates and flushes leave it unchanged.
        Dim strFinal As String = progress.Text
        Assert.DoesNotContain("RDR", strFinal)
        uf.UpdateRetrievedRecordCount(7)
        uf.UpdateFlush()
        Assert.Equal(strFinal, progress.Text)
    End Sub

End Class

Public Class UserFeedbackPPTests
    Implements IDisposable

    ''' <summary>
    ''' A new Guid folder per instance keeps the status and abort files of each test apart.
    ''' </summary>
    Private ReadOnly strFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), "sfmpp" & Guid.NewGuid().ToString("N"))
    Private ReadOnly strStatus As String = IO.Path.Combine(strFolder, "status.xml")
    Private ReadOnly strAbort As String = IO.Path.Combine(strFolder, "abort.txt")

    Public Sub New()
        IO.Directory.CreateDirectory(strFolder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.Directory.Delete(strFolder, True)
    End Sub

    <Fact>
    Public Sub StatusFileHoldsStatusAndTheCountersOnFlush()
        Dim uf As UserFeedbackPP = UserFeedbackPP.Create(strStatus, strAbort)
        uf.StatusId = UserFeedback.EStatus.ProcessData
        ' Setting StatusId alone writes the status file, and ProcessData is written as StatusId 1.
        Dim x As XElement = XElement.Load(strStatus)
        Assert.Equal("OEEFeedback", x.Name.LocalName)
        Assert.Equal("1", x.@StatusId)
        Assert.Contains("Status: Processing Data", x.Value)
        uf.UpdateSavedPoints(3, 8)
        uf.UpdateFlush()
        Assert.Contains("Saving elapsed time segments: 3 of 8", XElement.Load(strStatus).Value)
    End Sub

    <Fact>
    Public Sub AbortFileAbortsTheRunIsDeletedAndTheFinalStatusIsWrittenOnce()
        Dim uf As UserFeedbackPP = UserFeedbackPP.Create(strStatus, strAbort)
        ' An empty abort file is enough, because the flush checks only that it is there.
        IO.File.WriteAllText(strAbort, "")
        uf.UpdateFlush()
        Assert.Equal(UserFeedback.EStatus.Aborted, uf.StatusId)
        Assert.False(IO.File.Exists(strAbort))
        Assert.Equal("-3", XElement.Load(strStatus).@StatusId)
        Assert.Equal("Aborted", XElement.Load(strStatus).@StatusName)
        ' With the status file gone, a second flush does not write it again, which shows the final
        ' status is written only once.
        IO.File.Delete(strStatus)
        uf.UpdateFlush()
        Assert.False(IO.File.Exists(strStatus))
    End Sub

End Class
