''' <summary>
''' Main window of the DisplayChart function: the chart of the command file's ChartType, a details
''' pane with the summary or the clicked point's description, and a status strip whose status,
''' issue and progress items are fed by UserFeedbackChart.
''' </summary>
Public Class ChartForm
    Inherits Form
    Implements IDetailsTextPane

    Private ReadOnly cps As ChartParameters
    Private ReadOnly cht As New DataVisualization.Charting.Chart
    Private ReadOnly pnlDetails As New Panel
    Private ReadOnly lblDetails As New Label
    Private ReadOnly rtbDetails As New RichTextBox
    Private ReadOnly stStatus As New ToolStripStatusLabel
    Private ReadOnly stIssue As New ToolStripStatusLabel
    Private ReadOnly stProgress As New ToolStripStatusLabel
    Private WithEvents tmrUpdate As New Timer
    ''' <summary>
    ''' The point in focus, handed to the next build so a refresh keeps it.
    ''' </summary>
    Private dbydFocus As ChtByDaysDataPoint = Nothing

    Public Sub New(cps As ChartParameters)
        Me.cps = cps
        Me.Feedback = UserFeedbackChart.Create(stStatus, stIssue, stProgress)
        Me.Text = cps.WindowTitle
        Me.Size = New Size(1024, 700)
        cht.Dock = DockStyle.Fill
        AddHandler cht.MouseClick, AddressOf Chart_MouseClick
        lblDetails.Dock = DockStyle.Top
        rtbDetails.Dock = DockStyle.Fill
        rtbDetails.ReadOnly = True
        pnlDetails.Dock = DockStyle.Right
        pnlDetails.Width = 300
        pnlDetails.Controls.AddRange(New Control() {rtbDetails, lblDetails})
        Dim ss As New StatusStrip
        stProgress.Spring = True
        ss.Items.AddRange(New ToolStripItem() {stStatus, stIssue, stProgress})
        Me.Controls.AddRange(New Control() {cht, pnlDetails, ss})
    End Sub

    Public ReadOnly Property Feedback As UserFeedbackChart

    Public ReadOnly Property MyPanel As Panel Implements IDetailsTextPane.MyPanel
        Get
            Return pnlDetails
        End Get
    End Property

    Public ReadOnly Property MyLabel As Label Implements IDetailsTextPane.MyLabel
        Get
            Return lblDetails
        End Get
    End Property

    Public ReadOnly Property MyRTB As RichTextBox Implements IDetailsTextPane.MyRTB
        Get
            Return rtbDetails
        End Get
    End Property

    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        BuildChart()
    End Sub

    ''' <summary>
    ''' Closing the window ends the chart run; a failed build has already finished it.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        tmrUpdate.Stop()
        If Not Feedback.IsFinished Then Feedback.StatusId = UserFeedback.EStatus.Completed
        MyBase.OnFormClosed(e)
    End Sub

    Private Sub tmrUpdate_Tick(sender As Object, e As EventArgs) Handles tmrUpdate.Tick
        BuildChart()
    End Sub

    ''' <summary>
    ''' Builds the chart for the current time. A failure is shown to the user and closes the
    ''' window, which ends the program. The refresh timer runs while the parameters say the chart
    ''' is updateable.
    ''' </summary>
    Private Sub BuildChart()
        tmrUpdate.Stop()
        Dim dtmNow As Date = Now
        Try
            Feedback.UpdateStatus("Building chart")
            cps.Filter.RefreshTimeSpan(dtmNow, dtmNow)
            ' The builds draw into the first chart area.
            If cht.ChartAreas.Count = 0 Then cht.ChartAreas.Add("Main")
            Dim ct As DataVisualization.Charting.SeriesChartType = cps.PreferredSeriesChartType
            Dim drs As MEvDataRecords = Utility.MyData.MachineEventHandler.DataRecords
            Dim dp As DataVisualization.Charting.DataPoint = Nothing
            Select Case cps.ChartType
                Case ChartParameters.EChartType.MachineUtilization
                    dp = drs.BuildUtilizationChartRun(Feedback, cps, cht, Me, ct, dbydFocus, MEvDataRecords.BuildSummaryChartType.PrimaryOnly, dtmNow)
                Case ChartParameters.EChartType.Machine7Day
                    dp = drs.BuildByDaysChartRun(Feedback, cps, cht, ct, dbydFocus, ChtByDaysDataPointsSet.EChtByDaysDataPointsSetTypeId.By7DaysOneMachine, dtmNow, rtbDetails, cps.Filter.GetShift())
                Case ChartParameters.EChartType.Machine1DaySummary
                    dp = drs.BuildByDaysChartRun(Feedback, cps, cht, ct, dbydFocus, ChtByDaysDataPointsSet.EChtByDaysDataPointsSetTypeId.By1DaySummaryNMachines, dtmNow, rtbDetails, cps.Filter.GetShift())
                Case ChartParameters.EChartType.Machine1DayDetails
                    dp = drs.BuildByDaysChartRun(Feedback, cps, cht, ct, dbydFocus, ChtByDaysDataPointsSet.EChtByDaysDataPointsSetTypeId.By1DayDetailsOneMachine, dtmNow, rtbDetails, cps.Filter.GetShift())
                Case ChartParameters.EChartType.DncFileDownload
                    dp = Utility.MyData.DncFileHistoryRecords.Build7DayChartFileTransfer(Feedback, NcFileHistoryRecords.EFileTransferReportTypes.Download, stStatus, stIssue, cht, ct, dbydFocus, dtmNow)
                Case ChartParameters.EChartType.DncFileUpload
                    dp = Utility.MyData.DncFileHistoryRecords.Build7DayChartFileTransfer(Feedback, NcFileHistoryRecords.EFileTransferReportTypes.Upload, stStatus, stIssue, cht, ct, dbydFocus, dtmNow)
                Case ChartParameters.EChartType.DncFileTransfer
                    dp = Utility.MyData.DncFileHistoryRecords.Build7DayChartFileTransfer(Feedback, NcFileHistoryRecords.EFileTransferReportTypes.AllTransfers, stStatus, stIssue, cht, ct, dbydFocus, dtmNow)
            End Select
            If dp IsNot Nothing Then
                dbydFocus = TryCast(dp.Tag, ChtByDaysDataPoint)
            End If
            cht.Titles.Clear()
            cht.Titles.Add(New DataVisualization.Charting.Title(cps.Filter.MachineSelectionDescription & vbCrLf & cps.EffectiveTimeSpanDescription))
            Feedback.UpdateStatus("Updated " & dtmNow.ToString("T"))
            If cps.IsUpdateable Then
                tmrUpdate.Interval = CInt(Utility.MyData.Configuration.SfmChartsUpdateInterval.TotalMilliseconds)
                tmrUpdate.Start()
            End If
        Catch ex As Exception
            Feedback.Message(ex)
            Feedback.StatusId = UserFeedback.EStatus.Failed
            Close()
        End Try
    End Sub

    ''' <summary>
    ''' Shows the description and values of the clicked point in the details pane and keeps it in
    ''' focus for the next refresh.
    ''' </summary>
    Private Sub Chart_MouseClick(sender As Object, e As MouseEventArgs)
        Dim htr As DataVisualization.Charting.HitTestResult = cht.HitTest(e.X, e.Y)
        If htr.ChartElementType <> DataVisualization.Charting.ChartElementType.DataPoint Then
            Return
        End If
        Dim dbyd As ChtByDaysDataPoint = TryCast(htr.Series.Points(htr.PointIndex).Tag, ChtByDaysDataPoint)
        If dbyd Is Nothing Then
            Return
        End If
        dbydFocus = dbyd
        lblDetails.Text = "Point Details"
        rtbDetails.Text = dbyd.ToDpDescription() & vbCrLf & dbyd.ToDpValues()
    End Sub

End Class
