''' <summary>
''' Start of ShopFloorManagerChart: runs the function named by the root element of the command
''' file given as the first argument. Returns 0 when the function ran to its end, 1 when the
''' command file is missing or not valid, 2 when the function failed or was aborted.
''' </summary>
Public Module StartChart

    <STAThread()>
    Public Function Main(args As String()) As Integer
        ' Parse shows its own message for an unreadable file or a version mismatch.
        Dim cps As ChartParameters = ChartParameters.Parse(If(args.Length > 0, args(0), ""))
        If cps Is Nothing Then
            Return 1
        End If
        Utility.Parameters = cps
        ' The feedbacks write to this program's log, so its writer goes to the same folder.
        If cps.LogFolder.Length > 0 Then
            Sfm800DbStructure.CommandLineSwitches.Switches.StartLogChart(cps.GetLogPath())
            My.Application.Log.DefaultFileLogWriter.Location = Logging.LogFileLocation.Custom
            My.Application.Log.DefaultFileLogWriter.CustomLocation = cps.GetLogPath()
            My.Application.Log.DefaultFileLogWriter.AutoFlush = True
        End If
        cps.UpdateSignal(InvokerSignalFile.EAutoProcessSignalStatusId.Started, cps.WindowTitle, InvokerSignalFile.EUpdateMode.Always2, InvokerSignalFile.EPrefixTypeId.Update)

        ' Export and evaluate report their progress through the signal file, so their feedbacks
        ' only log their messages. Evaluate gets one per step, as each step finishes its own.
        Dim ufs As UserFeedback() = {UserFeedbackPP.Create("", ""), UserFeedbackPP.Create("", ""), UserFeedbackPP.Create("", "")}
        Dim strResult As String = "Completed"
        Try
            Dim dtmNow As Date = Now
            ' The chart window refreshes the span at each build, where it shows a failure.
            If cps.FunctionId <> ChartParameters.EFunction.DisplayChart Then cps.Filter.RefreshTimeSpan(dtmNow, dtmNow)
            Dim drs As MEvDataRecords = Utility.MyData.MachineEventHandler.DataRecords
            Select Case cps.FunctionId
                Case ChartParameters.EFunction.DisplayChart
                    Application.EnableVisualStyles()
                    Dim frm As New ChartForm(cps)
                    ufs(0) = frm.Feedback
                    Application.Run(frm)
                Case ChartParameters.EFunction.PreprocessReportData
                    ufs(0) = UserFeedbackPP.Create(cps.PreprocessFileNameStatus, cps.PreprocessFileNameAbort)
                    drs.BuildPreprocessReportData(ufs(0), cps, dtmNow, cps.Filter.GetShift())
                Case ChartParameters.EFunction.ArchivePurge
                    ufs(0) = UserFeedbackPP.Create(cps.ArchivePurgeFileNameStatus, cps.ArchivePurgeFileNameAbort)
                    ArchivePurgeRun.Run(ufs(0), cps)
                Case ChartParameters.EFunction.ExportStatus
                    drs.ExportStatus(ufs(0), cps)
                Case ChartParameters.EFunction.EvaluateOEEDataPerformanceData
                    drs.BuildOEEDataPerformanceData(ufs(0), ufs(1), ufs(2), cps, dtmNow, cps.Filter.GetShift())
            End Select
        Catch ex As Exception
            ufs(0).Message(ex)
            ufs(0).StatusId = UserFeedback.EStatus.Failed
            strResult = "Failed: " & ex.Message
        End Try

        ' The feedbacks that a run to its end leaves Completed.
        Dim ufsFinishing As UserFeedback() = If(cps.FunctionId = ChartParameters.EFunction.EvaluateOEEDataPerformanceData, {ufs(1), ufs(2)}, {ufs(0)})
        Dim intExitCode As Integer = 0
        For Each uf As UserFeedback In ufsFinishing
            If uf.StatusId <> UserFeedback.EStatus.Completed Then
                If strResult = "Completed" Then strResult = If(uf.StatusId = UserFeedback.EStatus.Aborted, "Aborted", "Failed")
                intExitCode = 2
            End If
        Next
        ' The result stands alone, without the prefix of the last step.
        cps.UpdateSignal(InvokerSignalFile.EAutoProcessSignalStatusId.Completed, strResult, InvokerSignalFile.EUpdateMode.Always2, InvokerSignalFile.EPrefixTypeId.Clear)
        Return intExitCode
    End Function

End Module
