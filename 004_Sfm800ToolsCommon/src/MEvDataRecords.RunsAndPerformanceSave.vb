' Draws a per-machine utilization chart with an optional text summary and routes status exports.
' It builds the by-days points behind an export event status and saves them through the OEE status
' row. It also preprocesses OEE and performance data into INSERT statements for the performance
' database. Preprocessing runs BuildByDaysDataPointsSet, then
' BuildPreprocessPerformanceSaveDataCommands to group one INSERT list per session and machine,
' then BuildPreprocessPerformanceSaveData to verify or create the database, clean stale rows and
' run the lists. One evaluated OEEDataPerformanceDataInterval is shared by the OEE and performance
' passes and decides which points are saved.
Option Compare Binary
Option Explicit On
Option Strict On

Imports System.Data.OleDb
Imports System.Windows.Forms.DataVisualization.Charting
Imports Sfm800DbStructure.Common

Partial Public Class MEvDataRecords

#Region "MACHINEUTILZATION"
#Region "MACHINEUTILZATIONRUN"
    ''' <summary>
    ''' Returns Nothing on every path; its result is the rebuilt chart and the optional details
    ''' pane. The combined utilization list is fetched once for the current filter and shift. The
    ''' first item of that list supplies the legend and the series, and every item then adds one
    ''' point per category.
    ''' </summary>
    Public Function BuildUtilizationChartRun(ByVal uf As UserFeedback, _
                                                 ByVal cps As ChartParameters, _
                                                 ByVal oC As Chart, _
                                                 ByVal oDTP As IDetailsTextPane, _
                                                 ByVal enmSelectedChartType As SeriesChartType, _
                                                 ByVal dbydLastFocus As ChtByDaysDataPoint, _
                                                 ByVal enmBuildSummaryChartType As BuildSummaryChartType, _
                                                 ByVal dtmUpdateTime As DateTime) As DataPoint

        Dim mutc As MachineUtilizationCombined
        Dim lstMutc As List(Of MachineUtilizationCombined)
        Dim o7DC As Cht7DayDataCategory
        Dim o7DDC As Cht7DayDataCategories
        Dim o7DDP As Cht7DayDataPointsSet
        Dim oLegend As Legend
        Dim iCatIndex As Integer
        Dim dblUtilizationSeconds As Double
        Dim oDP As DataPoint = Nothing
        Dim iTemp As Integer


        ' One MachineUtilizationCombined per machine is expected; each item becomes one X position
        ' on the chart through its XValue.
        lstMutc = MyData.MachineEventHandler.GetMachineUtilizationDataCombined(uf, cps, Parameters.Filter, dtmUpdateTime, Parameters.Filter.GetShift)


        ' A missing or empty list returns Nothing before the chart or feedback is touched, so any
        ' earlier chart stays as it was.
        If lstMutc Is Nothing OrElse lstMutc.Count = 0 Then

            Return Nothing

        End If

        ' The first item serves as a template: its points set gives the legend categories and its
        ' Categories give the series names. The loop further down reuses mutc for every machine,
        ' this one included.
        mutc = lstMutc.FirstOrDefault()
        o7DDP = mutc.UtilizationCombinedDataPointsSet

        ' Without a points set there is nothing to take the legend from, so the run is flagged in
        ' red before anything on the chart is cleared.
        If o7DDP Is Nothing Then
            uf.UpdateIssue("no data to display", Color.Red)
            Return Nothing
        Else
            uf.UpdateIssue("data available to display", Color.Yellow)
        End If

        ' Clearing legends and series first makes the method repeatable on the same chart without
        ' keeping series from an earlier run.
        oC.Legends.Clear()
        oC.Series.Clear()
        ' After clearing, this is the only legend, and it holds only the custom items added below.
        oLegend = oC.Legends.Add("Categories")

        ' Legend entries are custom items carrying each category's color and hatch, so the legend
        ' matches the point styling while the series themselves stay out of it.
        For Each o7DC In o7DDP.Categories
            iCatIndex = oLegend.CustomItems.Add(o7DC.DisplayColor, o7DC.Name)
            With oLegend.CustomItems(iCatIndex)
                .BackHatchStyle = o7DC.HatchStyle
            End With
        Next o7DC


        o7DDC = mutc.Categories

        ' One series per category name. Points are later looked up by this name, so every
        ' machine's categories must use names created here from the first item.
        For Each o7DC In o7DDC
            With oC.Series.Add(o7DC.Name)
                .ChartType = enmSelectedChartType
                ' Labels are switched on per series, but each point overrides this below so that
                ' zero values stay unlabeled.
                .IsValueShownAsLabel = True
                .IsVisibleInLegend = False
            End With
        Next

        If (oDTP IsNot Nothing) Then

            oDTP.MyLabel.Text = "Summary Details"
            ' The pane is emptied once, before all machines, and then only appended to, one block
            ' per machine.
            oDTP.MyRTB.Text = ""

        End If

        For Each mutc In lstMutc
            If (oDTP IsNot Nothing) Then
                oDTP.MyRTB.AppendText(String.Format("Machine: {0}", mutc.MachineTool.Name) & vbCrLf)
            End If
            For Each o7DC In mutc.Categories
                With oC.Series(o7DC.Name)
                    ' The Y value is the category's time span in seconds; for example, a span of 1
                    ' h 30 min plots as 5400.
                    dblUtilizationSeconds = mutc.SeriesTimeSpan(o7DC).TotalSeconds
                    ' AddXY returns the new point's index, which is used to style that point. All
                    ' categories of one machine share mutc.XValue and so sit at the same X
                    ' position.
                    iTemp = .Points.AddXY(mutc.XValue, dblUtilizationSeconds)
                    With .Points(iTemp)
                        .AxisLabel = mutc.MachineTool.Name
                        .Color = o7DC.DisplayColor
                        .BackHatchStyle = o7DC.HatchStyle
                        ' The tooltip text comes from the item's default indexer for the category,
                        ' and the same text is copied into the details pane.
                        .ToolTip = mutc(o7DC)
                        .IsValueShownAsLabel = dblUtilizationSeconds <> 0.0#
                        ' Only categories with positive time are listed. A machine with no time in
                        ' any category therefore shows just its name line followed by a blank
                        ' line.
                        If (oDTP IsNot Nothing AndAlso dblUtilizationSeconds > 0) Then
                            oDTP.MyRTB.AppendText(.ToolTip & vbCrLf)
                        End If
                    End With
                End With
            Next
            If (oDTP IsNot Nothing) Then
                oDTP.MyRTB.AppendText(vbCrLf)
            End If
        Next mutc

        ' Done is reported only after points were built; the early returns above leave the status
        ' as they set it.
        uf.UpdateStatus("done")
        Return oDP

    End Function

#End Region
#End Region

#Region "STATUS EXPORT"
    ''' <summary>
    ''' Dispatches on the row type and then, for standard rows, on the row id. Status rows are
    ''' evaluated and saved, and ActivePrograms rows are reported. Any other combination does
    ''' nothing.
    ''' </summary>
    Public Sub ExportStatus(ByVal uf As UserFeedback, _
                                ByVal cps As ChartParameters)
        Select Case cps.Status.RowTypeId
            Case ChartExportStatus.ERowTypeId.Standard
                Select Case cps.Status.StandardRowId
                    Case ChartExportStatus.EStandardRowId.Status
                        ExportStatusHandler.EvaluateAndSaveStatus(Me, uf, cps)
                    Case ChartExportStatus.EStandardRowId.ActivePrograms
                        ExportStatusHandler.ReportActivePrograms(Me, uf, cps)
                End Select
        End Select
    End Sub

#End Region

#Region "EVENTSTATUSCHARTBYDAYS"

    ''' <summary>
    ''' Builds the cht7dDDPsOEEActual, cht7dDDPsOEEPlanned, cht7dDDPsPerformance 
    ''' , & cht7dDDPUtilization data constructs for immediate & later save of
    ''' export event status
    ''' </summary>
    ''' <param name="uf"></param>
    ''' <param name="cps"></param>
    ''' <param name="o7DDS"></param>
    ''' <remarks></remarks>
    Public Function BuildExportEventStatus(ByVal uf As UserFeedback, _
                                           ByVal cps As ChartParameters, _
                                           ByVal enmEST As ChartParameters.EExportStatusTimespan, _
                                           ByRef o7DDS As ChtByDaysDataPointsSet) As Boolean


        ' bSuccess is never assigned, so the Failed path below returns False.
        Dim bSuccess As Boolean
        Dim bContinue As Boolean
        Try


            'build timespan & other parameters
            'filter, equipment category...
            bContinue = cps.InitializeExportEventStatusFilter(enmEST)
            ' A filter that cannot be set up for the requested timespan ends the call with False
            ' before any data is built.
            If Not bContinue Then
                Return False
            End If

            'construct the event data by days chart data preprocess
            o7DDS = BuildByDaysDataPointsSet(uf, cps, ChtByDaysDataPointsSet.EChtByDaysDataPointsSetTypeId.PreprocessGeneral, _
                                                      cps.Status.ReferenceTime, _
                                                      cps.Filter.GetShift, Nothing)

            ' When the build has already finished the feedback, its status is kept, and only the
            ' presence of a points set decides the result.
            If uf.IsFinished Then
                Return o7DDS IsNot Nothing
            End If

            ' A missing set with unfinished feedback marks the run as Failed and returns False.
            If o7DDS Is Nothing Then
                If Not uf.IsFinished Then
                    uf.StatusId = UserFeedback.EStatus.Failed
                    Return bSuccess
                End If
            End If

            ' Reaching this line means o7DDS was set by the build, so the result is True and the
            ' set is returned through the ByRef parameter for saving.
            Return o7DDS IsNot Nothing

        Catch ex As Exception
            ' Exceptions are reported, not rethrown, and the status is left unchanged. Because no
            ' Return is reached after the catch, the function yields the default False once the
            ' flush has run.
            uf.Message(FormatMessage(ex))
        End Try
        uf.UpdateFlush()
    End Function

    ''' <summary>
    ''' Saves a built collection of by-days points sets for the machine identified in the status
    ''' parameters. It then sets the status to Completed or Failed, but only if the feedback is not
    ''' already finished.
    ''' </summary>
    Public Function SaveExportEventStatus(ByVal uf As UserFeedback, _
                                          ByVal cps As ChartParameters, _
                                          ByVal oPointsSets As ChtByDaysDataPointsSets) As Boolean

        Dim bSuccess As Boolean = False
        Dim oMachineTool As MachineTool

        Try

            ' The machine is looked up by the id held in the export status parameters and passed
            ' on as returned.
            oMachineTool = MyData.MachineTools.ItemById(cps.Status.MachineId)


            'save the export event status data : overall then for the selected machine
            bSuccess = BuildExportEventStatusSaveData(uf, cps.Status.ReferenceTime, _
                                                       oMachineTool, _
                                                       oPointsSets)       'everything is there

            If bSuccess Then

                If Not uf.IsFinished Then
                    uf.StatusId = UserFeedback.EStatus.Completed
                End If
            Else
                If Not uf.IsFinished Then
                    uf.StatusId = UserFeedback.EStatus.Failed
                End If
            End If

        Catch ex As Exception
            ' Exceptions are reported without changing the status. The method then returns
            ' whatever bSuccess held, which stays False when the save itself threw.
            uf.Message(FormatMessage(ex))
        End Try
        uf.UpdateFlush()
        Return bSuccess
    End Function

    ''' <summary>
    ''' Hands the save to the standard OEE status row of the machine event handler. The reference
    ''' time is passed as the update time, together with the machine and all points sets.
    ''' </summary>
    Private Function BuildExportEventStatusSaveData(ByVal uf As UserFeedback, _
                                                          ByVal updateTime As DateTime, _
                                                          ByVal machineTool As MachineTool, _
                                                          ByVal oPointsSets As ChtByDaysDataPointsSets) As Boolean

        Dim row As MEvStatusRow
        Dim rows As MEvStatusRows = MyData.MachineEventHandler.StatusRows


        row = rows.GetStandardRow(MEvStatusRow.EStandardRowId.OEE)
        Return row.SaveOEEData(uf, updateTime, machineTool, oPointsSets)

    End Function

#End Region

#Region "PREPROCESS CHT7DDPS"
    ''' <summary>
    ''' Runs one preprocessing pass. The interval is evaluated first and shared, then OEE data and
    ''' performance data are built in that order, each reporting to its own feedback object. An
    ''' interval that fails to evaluate throws before either build starts.
    ''' </summary>
    Public Sub BuildOEEDataPerformanceData(ByVal ufEvaluate As UserFeedback, ByVal ufOEEData As UserFeedback, ByVal ufPerformance As UserFeedback, ByVal cps As ChartParameters, ByVal dtmUpdateTime As DateTime, ByVal oShift As MEvShift)
        Dim oInterval As OEEDataPerformanceDataInterval = BuildOEEDataPerformanceDataGetInterval(ufEvaluate, ufOEEData, ufPerformance, cps, dtmUpdateTime, oShift)
        BuildPreprocessOEEData(ufOEEData, cps, dtmUpdateTime, oShift, oInterval)
        BuildPreprocessPerformanceData(ufPerformance, cps, dtmUpdateTime, oShift, oInterval)
    End Sub

    ''' <summary>
    ''' Creates the interval from all three feedback objects, the update time and the shift.
    ''' Evaluate must succeed, otherwise an ApplicationException is thrown, so callers never receive
    ''' an unevaluated interval.
    ''' </summary>
    Public Function BuildOEEDataPerformanceDataGetInterval(ByVal ufEvaluate As UserFeedback, ByVal ufOEEData As UserFeedback, ByVal ufPerformance As UserFeedback, ByVal cps As ChartParameters, ByVal dtmUpdateTime As DateTime, ByVal oShift As MEvShift) As OEEDataPerformanceDataInterval
        Dim oInterval As OEEDataPerformanceDataInterval = OEEDataPerformanceDataInterval.Create(Me, ufEvaluate, ufOEEData, ufPerformance, cps, dtmUpdateTime, oShift)
        If oInterval.Evaluate Then
            Return oInterval
        End If
        Throw New ApplicationException("cannot evaluate OOEData & Performance Data interval")
    End Function

    Public Sub BuildPreprocessReportData(ByVal uf As UserFeedback, _
                                         ByVal cps As ChartParameters, _
                                         ByVal dtmUpdateTime As DateTime, _
                                         ByVal oShift As MEvShift)

        ' The mode is read from the shared Utility.Parameters, not from cps. Only OEE reports and
        ' performance reports are handled; any other mode is reported and fails the feedback.
        Select Case Utility.Parameters.PreprocessMode
            Case ChartParameters.EPreprocessMode.OeeReport
                BuildPreprocessOEEReport(uf, cps, dtmUpdateTime, oShift)
            Case ChartParameters.EPreprocessMode.PerformanceReport
                BuildPreprocessPerformanceReport(uf, cps, dtmUpdateTime, oShift)
            Case Else
                uf.UpdateStatus(String.Format("Preprocess mode '{0}' is not supported", Utility.Parameters.PreprocessMode.ToString))
                uf.StatusId = UserFeedback.EStatus.Failed
        End Select

    End Sub

    ''' <summary>
    ''' Builds the cht7dDDPsPerformance data construct for save
    ''' </summary>
    ''' <param name="uf"></param>
    ''' <param name="cps"></param>
    ''' <param name="dtmUpdateTime"></param>
    ''' <remarks></remarks>
    Private Sub BuildPreprocessPerformanceData(ByVal uf As UserFeedback, _
                                               ByVal cps As ChartParameters, _
                                               ByVal dtmUpdateTime As DateTime, _
                                               ByVal oShift As MEvShift, _
                                               ByVal oInterval As OEEDataPerformanceDataInterval)

        Dim oPerformanceDataPoints As ChtByDaysDataPointsSet
        Dim bSuccess As Boolean

        Try

            'construct the overall chart data points (performance results)
            oPerformanceDataPoints = BuildByDaysDataPointsSet(uf, cps, ChtByDaysDataPointsSet.EChtByDaysDataPointsSetTypeId.PreprocessPerformanceData, dtmUpdateTime, oShift, oInterval)
            ' The build may finish the feedback itself; in that case nothing is saved and its
            ' status is kept.
            If uf.IsFinished Then
                Exit Sub
            End If
            ' A missing set fails the run. After these checks the points set is known to be
            ' present.
            If oPerformanceDataPoints Is Nothing Then

                If Not uf.IsFinished Then
                    uf.StatusId = UserFeedback.EStatus.Failed
                    Exit Sub
                End If

            End If

            ' The interval is passed on so that only points inside it are written and stale rows
            ' can be removed before the inserts.
            bSuccess = BuildPreprocessPerformanceDataSaveData(cps, uf, oPerformanceDataPoints, oInterval)
            If bSuccess Then
                If Not uf.IsFinished Then
                    uf.StatusId = UserFeedback.EStatus.Completed
                End If
            Else
                If Not uf.IsFinished Then
                    uf.StatusId = UserFeedback.EStatus.Failed
                End If
            End If

        Catch ex As Exception
            ' An exception here marks the run as Failed before its message is reported.
            uf.StatusId = UserFeedback.EStatus.Failed
            uf.Message(FormatMessage(ex))
        End Try

        uf.UpdateFlush()

    End Sub

    ''' <summary>
    ''' Follows the same flow as BuildPreprocessPerformanceData but for a report. The set is built
    ''' without an interval and saved without base-point rows, so every point is written and no
    ''' stale rows are cleaned.
    ''' </summary>
    Private Sub BuildPreprocessPerformanceReport(ByVal uf As UserFeedback, _
                                                 ByVal cps As ChartParameters, _
                                                 ByVal dtmUpdateTime As DateTime, _
                                                 ByVal oShift As MEvShift)

        Dim oPerformanceDataPoints As ChtByDaysDataPointsSet
        Dim bSuccess As Boolean

        Try

            'construct the overall chart data points (performance results)
            oPerformanceDataPoints = BuildByDaysDataPointsSet(uf, cps, ChtByDaysDataPointsSet.EChtByDaysDataPointsSetTypeId.PreprocessPerformanceReport, dtmUpdateTime, oShift, Nothing)

            If uf.IsFinished Then
                Exit Sub
            End If

            'data construct time totals chart data points
            If oPerformanceDataPoints Is Nothing Then
                If Not uf.IsFinished Then
                    uf.StatusId = UserFeedback.EStatus.Failed
                    Exit Sub
                End If
            End If

            bSuccess = BuildPreprocessPerformanceReportSaveData(uf, oPerformanceDataPoints)
            If bSuccess Then
                If Not uf.IsFinished Then
                    uf.StatusId = UserFeedback.EStatus.Completed
                End If
            Else
                If Not uf.IsFinished Then
                    uf.StatusId = UserFeedback.EStatus.Failed
                End If
            End If

        Catch ex As Exception

            uf.StatusId = UserFeedback.EStatus.Failed
            uf.Message(FormatMessage(ex))

        End Try

        uf.UpdateFlush()

    End Sub

    ''' <summary>
    ''' Decides for each by-days point whether it is written. With no interval, or a Complete one,
    ''' every point is saved. Otherwise only points ending strictly after the interval start are
    ''' kept: a start of 08:00 keeps a point ending at 08:30 and drops one ending exactly at 08:00.
    ''' </summary>
    Private Function BuildPreprocessPerformanceDataSaveData_SaveThisDp(ByVal uf As UserFeedback, _
                                                                       ByVal mt As MachineTool, _
                                                                       ByVal dp As ChtByDaysDataPoint, _
                                                                       ByVal oInterval As OEEDataPerformanceDataInterval) As Boolean

        If oInterval Is Nothing OrElse oInterval.IntervalTypeId = OEEDataPerformanceDataInterval.EIntervalTypeId.Complete Then
            Return True
        Else
            If oInterval.IntervalStart.DateTimeStamp < dp.EndTime Then
                Return True
            Else
                Return False
            End If
        End If

    End Function

    ''' <summary>
    ''' Removes existing rows for this machine and point before new rows are inserted, but only for
    ''' an Incremental interval; a Complete or missing interval leaves existing rows alone.
    ''' </summary>
    Private Sub BuildPreprocessPerformanceDataSaveData_CleanStaleData(ByVal uf As UserFeedback, _
                                                                     ByVal mt As MachineTool, _
                                                                     ByVal dp As ChtByDaysDataPoint, _
                                                                     ByVal oInterval As OEEDataPerformanceDataInterval)

        Try
            If oInterval IsNot Nothing AndAlso oInterval.IntervalTypeId = OEEDataPerformanceDataInterval.EIntervalTypeId.Incremental Then
                With MyStructurePerformance
                    .CleanStaleData(mt, dp)
                End With
            End If
        Catch ex As Exception
            ' A failed clean is reported and swallowed, so the inserts for this machine still run
            ' afterwards.
            uf.Message(FormatMessage(ex), "")
        End Try

    End Sub

    ''' <summary>
    ''' Checks that the performance database opens and that its table exists. The passed connection
    ''' is read only for its data source, and a separate connection is opened from the connection
    ''' string.
    ''' </summary>
    Private Function BuildPreprocessPerformanceSaveDataVerifyDb(ByVal uf As UserFeedback, _
                                                                ByVal connectionString As String, _
                                                                ByVal ocnn As OleDbConnection) As Boolean

        Dim strDataSource As String = ocnn.DataSource
        Debug.Print("Data source: " & strDataSource)
        Dim oCommand As OleDbCommand
        Dim strSql As String

        Try
            Using oConnection As New OleDbConnection(connectionString)
                oConnection.Open()
                oCommand = oConnection.CreateCommand()
                With MyStructurePerformance
                    ' COUNT(*) always returns exactly one row when the table exists, so HasRows is
                    ' True in that case. A missing database or table raises an exception, which is
                    ' reported and yields False.
                    strSql = "SELECT COUNT(*)  FROM " & SQLDelimit(.Name)
                End With
                oCommand.CommandText = strSql
                Using oReader As OleDbDataReader = oCommand.ExecuteReader()
                    If oReader.HasRows Then
                        Return True
                    End If
                End Using
            End Using
        Catch ex As Exception
            uf.Message(FormatMessage(ex), "")
            Return False
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Recreates the performance database file from scratch. Any file at the connection's data
    ''' source is deleted, its folder is created if needed, an empty database is made through the
    ''' ADOX catalog, and the performance table is added.
    ''' </summary>
    Private Function BuildPreprocessPerformanceSaveDataCreateDb(ByVal uf As UserFeedback, _
                                                                ByVal connectionString As String, _
                                                                ByVal ocnn As OleDbConnection) As Boolean

        Dim strDataSource As String = ocnn.DataSource
        Debug.Print("Data source: " & strDataSource)
        Dim oCatalog As Object
        Dim oCatalogType As Type
        Dim strFolder As String

        With My.Computer.FileSystem
            Try
                ' Deleting the file first discards all earlier rows; in the shown code only the
                ' report path calls this method.
                If .FileExists(strDataSource) Then
                    .DeleteFile(strDataSource)
                End If
                strFolder = .GetParentPath(strDataSource)
                If Not .DirectoryExists(strFolder) Then
                    .CreateDirectory(strFolder)
                End If

                ' ADOX is reached by its ProgID through late binding, so Create is invoked by name
                ' with the connection string as its only argument.
                oCatalogType = Type.GetTypeFromProgID("ADOX.Catalog")
                oCatalog = Activator.CreateInstance(oCatalogType)
                oCatalogType.InvokeMember("Create", Reflection.BindingFlags.InvokeMethod, Nothing, oCatalog, New Object() {connectionString})

                Using oConnection As New OleDbConnection(connectionString)
                    oConnection.Open()
                    MyStructurePerformance.CreateTable(oConnection)
                End Using
            Catch ex As Exception
                uf.Message(FormatMessage(ex), "")
                Return False
            End Try

            ' Success is judged by the file existing afterwards; any exception earlier returns
            ' False once it has been reported.
            Return .FileExists(strDataSource)
        End With

    End Function

    ''' <summary>
    ''' Saves the performance data of an evaluation run: one row per session and, for each, a row
    ''' in the machine event table that marks the session as processed.
    ''' </summary>
    Private Function BuildPreprocessPerformanceDataSaveData(ByVal cps As ChartParameters, _
                                                            ByVal uf As UserFeedback, _
                                                            ByVal o7DDS As ChtByDaysDataPointsSet, _
                                                            ByVal oInterval As OEEDataPerformanceDataInterval) As Boolean

        ' The evaluation variant: base-point rows are built as well, and the interval both filters
        ' the points and triggers stale-row cleaning.
        Return BuildPreprocessPerformanceSaveData(uf, BuildPreprocessPerformanceSaveDataCommands(cps, uf, o7DDS, oInterval, True), oInterval, True)

    End Function

    ''' <summary>
    ''' Saves the performance data of a report run: one row per session.
    ''' </summary>
    Private Function BuildPreprocessPerformanceReportSaveData(ByVal uf As UserFeedback, _
                                                              ByVal o7DDS As ChtByDaysDataPointsSet) As Boolean

        ' cps and the interval are Nothing here. cps is read only when base-point commands are
        ' built, which this call switches off.
        Return BuildPreprocessPerformanceSaveData(uf, BuildPreprocessPerformanceSaveDataCommands(Nothing, uf, o7DDS, Nothing, False), Nothing, False)

    End Function

    ''' <summary>
    ''' Builds the INSERT commands machine by machine: one list per session found among the base
    ''' points of the points to be saved. A session spanning several points is saved once, with
    ''' the first of them.
    ''' </summary>
    Friend Function BuildPreprocessPerformanceSaveDataCommands(ByVal cps As ChartParameters, _
                                                               ByVal uf As UserFeedback, _
                                                               ByVal o7DDS As ChtByDaysDataPointsSet, _
                                                               ByVal oInterval As OEEDataPerformanceDataInterval, _
                                                               ByVal bWithBasePoints As Boolean) As List(Of SaveDataMachineCommands)

        ' One entry per machine that has at least one row to save.
        Dim lstRv As New List(Of SaveDataMachineCommands)

        For Each oDPs As ChtByDaysDataPoints In o7DDS.DataPointsSet
            ' Points sets without an associated machine tool are skipped.
            If Not oDPs.HasAssociatedMachineTool Then Continue For
            Dim oMC As SaveDataMachineCommands = SaveDataMachineCommands.Create(oDPs.AssociatedMachineTool)
            ' lstSaved is kept per machine, so a session point reached from several by-days points
            ' is written only once, under the first of them.
            Dim lstSaved As New List(Of MEvSessionDataPoint)
            For Each dp As ChtByDaysDataPoint In oDPs.Points
                If Not BuildPreprocessPerformanceDataSaveData_SaveThisDp(uf, oMC.MachineTool, dp, oInterval) Then Continue For
                For Each bdp As ChtDataPoint In dp.BaseDataPoints.Points
                    ' Only base points that are session points with an event record produce rows;
                    ' all other base points are ignored.
                    Dim sdp As MEvSessionDataPoint = TryCast(bdp, MEvSessionDataPoint)
                    If sdp Is Nothing OrElse sdp.EvDataRecord Is Nothing OrElse lstSaved.Contains(sdp) Then Continue For
                    lstSaved.Add(sdp)
                    Dim lstCommands As New List(Of String)
                    ' The performance row always comes first in each list and uses the by-days
                    ' point's production data. The base-point row follows it only for evaluations.
                    lstCommands.Add(BuildPreprocessPerformanceSaveDataCommand(oMC.MachineTool, dp, sdp, dp.ProductionData))
                    If bWithBasePoints Then
                        lstCommands.Add(BuildPreprocessPerformanceSaveDataBasePointCommand(cps, oMC.MachineTool, dp, sdp))
                    End If
                    ' Each command list is stored against its by-days point, so one point can
                    ' carry several lists when it contains several sessions.
                    oMC.Add(dp, lstCommands)
                Next
            Next
            ' Machines whose points were all filtered out or had no session records add nothing.
            If oMC.Points.Count > 0 Then lstRv.Add(oMC)
        Next

        Return lstRv

    End Function

    ''' <summary>
    ''' Verifies the target database or creates it (an evaluation: its tables), cleans the stale rows
    ''' of each machine and runs the commands, reporting the saved points.
    ''' </summary>
    Private Function BuildPreprocessPerformanceSaveData(ByVal uf As UserFeedback, _
                                                        ByVal lstMachines As List(Of SaveDataMachineCommands), _
                                                        ByVal oInterval As OEEDataPerformanceDataInterval, _
                                                        ByVal bWithBasePoints As Boolean) As Boolean

        Dim strConnectionString As String
        Dim bCreated As Boolean
        Dim iSaved As Integer = 0
        ' The total is counted before any database work so that progress can start at 0 of the
        ' total.
        Dim iTotal As Integer = SaveDataMachineCommands.CountPoints(lstMachines)

        uf.StatusId = UserFeedback.EStatus.SaveData
        uf.UpdateSavedPoints(iSaved, iTotal)

        Try
            strConnectionString = DbConfig.ConnectionString(Sfm800DbStructure.DbConfiguration.EDbType.Performance)
            Using oConnection As New OleDbConnection(strConnectionString)
                bCreated = False
                ' If verification fails, a report recreates the database (replacing any existing
                ' file) and stops on failure, while an evaluation skips recreation. In both cases
                ' the database then counts as newly created.
                If Not BuildPreprocessPerformanceSaveDataVerifyDb(uf, strConnectionString, oConnection) Then
                    If Not bWithBasePoints AndAlso Not BuildPreprocessPerformanceSaveDataCreateDb(uf, strConnectionString, oConnection) Then
                        Return False
                    End If
                    bCreated = True
                End If
                ' The connection is opened only after verification or creation, which both work on
                ' connections of their own.
                oConnection.Open()
                ' An evaluation (rows with base points) saves into the history database, which is
                ' never replaced: its missing tables are created in it.
                If bCreated AndAlso bWithBasePoints Then
                    MyStructurePerformance.CreateTable(oConnection)
                    MyStructurePerformanceDataMachEv.CreateTable(oConnection)
                End If
                ' For each machine, stale rows are cleaned using its first data point before its
                ' commands run. The first machine whose commands fail ends the save with False.
                For Each oMC As SaveDataMachineCommands In lstMachines
                    BuildPreprocessPerformanceDataSaveData_CleanStaleData(uf, oMC.MachineTool, oMC.FirstDataPoint, oInterval)
                    If Not SaveDataExecuteCommands(uf, oConnection, oMC, iSaved, iTotal) Then
                        Return False
                    End If
                Next
            End Using
        Catch ex As Exception
            ' Exceptions are reported and turned into False, so callers mark the run as Failed.
            uf.Message(FormatMessage(ex), "")
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Wraps the column and value lists into one INSERT statement for the performance table; a row
    ''' with no column at all throws instead of producing an empty INSERT.
    ''' </summary>
    Private Function BuildPreprocessPerformanceSaveDataCommand(ByVal mt As MachineTool, _
                                                               ByVal dp As ChtByDaysDataPoint, _
                                                               ByVal sdp As MEvSessionDataPoint, _
                                                               ByVal pd As OEEProductionData) As String

        Dim strColumnList As String
        Dim strValueList As String
        Dim tsPerformance As PerformanceTableStructure
        Dim sbCommand As System.Text.StringBuilder

        If dp Is Nothing Then
            Throw New ArgumentNullException("dp")
        End If

        tsPerformance = MyStructurePerformance
        strColumnList = ""
        strValueList = ""

        If MakeColumnAndValueListsPerformance(mt, tsPerformance, dp, sdp, pd, strColumnList, strValueList) Then
            sbCommand = New System.Text.StringBuilder()
            ' The statement spans two lines: INSERT INTO with the delimited table name and column
            ' list, then VALUES with the value list.
            sbCommand.AppendLine("INSERT INTO " & SQLDelimit(tsPerformance.Name) & " " & strColumnList)
            sbCommand.AppendLine("VALUES " & strValueList)
            Return sbCommand.ToString()
        Else
            Throw New ApplicationException("failed to create column and value lists")
        End If

    End Function

    ''' <summary>
    ''' Builds the INSERT for the machine-event row of a session in the same way. Both points must
    ''' be present, and failing to build the lists throws.
    ''' </summary>
    Private Function BuildPreprocessPerformanceSaveDataBasePointCommand(ByVal cps As ChartParameters, _
                                                                        ByVal mt As MachineTool, _
                                                                        ByVal dp As ChtByDaysDataPoint, _
                                                                        ByVal bdp As ChtDataPoint) As String

        Dim strColumnList As String
        Dim strValueList As String
        Dim tsPerformanceMachEv As PerformanceMachEvTableStructure
        Dim sbCommand As System.Text.StringBuilder

        If dp Is Nothing Then
            Throw New ArgumentNullException("dp")
        End If
        If bdp Is Nothing Then
            Throw New ArgumentNullException("bdp")
        End If

        tsPerformanceMachEv = MyStructurePerformanceDataMachEv
        strColumnList = ""
        strValueList = ""

        If MakeColumnAndValueListsPerformanceMachEv2(cps, mt, tsPerformanceMachEv, dp, bdp, strColumnList, strValueList) Then
            sbCommand = New System.Text.StringBuilder()
            sbCommand.AppendLine("INSERT INTO " & SQLDelimit(tsPerformanceMachEv.Name) & " " & strColumnList)
            sbCommand.AppendLine("VALUES " & strValueList)
            Return sbCommand.ToString()
        Else
            Throw New ApplicationException("failed to create column and value lists")
        End If

    End Function

    ''' <summary>
    ''' Builds matching column and value lists for one session row. It walks the table's columns in
    ''' their defined order and skips auto-increment columns and columns without a performance
    ''' column id. Values are ready-made SQL literals from the SQL helper functions, and numbers use
    ''' the invariant culture so the decimal separator is always a point.
    ''' </summary>
    Private Function MakeColumnAndValueListsPerformance(ByVal mt As MachineTool, _
                                                        ByVal ts As Sfm800DbStructure.Table, _
                                                        ByVal dp As ChtByDaysDataPoint, _
                                                        ByVal sdp As MEvSessionDataPoint, _
                                                        ByVal pd As OEEProductionData, _
                                                        ByRef strColumnList As String, _
                                                        ByRef strValueList As String) As Boolean

        Dim dblActualProductionSeconds As Double
        Dim bNotFirst As Boolean
        Dim strDurationSeconds As String
        Dim bHasJobNumber As Boolean
        Dim bHasUser As Boolean
        Dim strJobNumber As String
        Dim oUser As User
        Dim oNewestDataPoint As ChtDataPoint
        Dim oDataItem As MEvDataItem
        Dim oDataRecord As MEvDataRecord
        Dim iNominalCycleTimeSeconds As Integer
        Dim dblPerformance As Double
        Dim iBaseDataPointCount As Integer
        Dim bSuccess As Boolean
        Dim sbColumns As System.Text.StringBuilder
        Dim sbValues As System.Text.StringBuilder
        Dim strSessionJobNumber As String
        Dim enmUtilizationRoleId As MEvConstants.EMEvUtilizationRoleId
        Dim oColumnId As PerformanceTableStructure.ColumnId
        Dim bInclude As Boolean
        Dim strValue As String

        If ts Is Nothing Then
            Throw New ArgumentNullException("ts")
        End If
        If dp Is Nothing Then
            Throw New ArgumentNullException("dp")
        End If

        sbColumns = New System.Text.StringBuilder()
        sbValues = New System.Text.StringBuilder()
        bNotFirst = False
        bSuccess = False

        iBaseDataPointCount = dp.BaseDataPoints.Points.Count
        strDurationSeconds = Math.Round(dp.DisplayedDuration.TotalSeconds).ToString()
        enmUtilizationRoleId = dp.UtilizationRoleId

        oNewestDataPoint = GetNewestBaseDataPoint(dp)
        oDataItem = Nothing
        oDataRecord = Nothing
        If oNewestDataPoint IsNot Nothing Then
            oDataItem = oNewestDataPoint.GetDataItem()
            oDataRecord = TryCast(oNewestDataPoint.DataRecord, MEvDataRecord)
        End If

        ' Performance is nominal cycle time over reported actual production time, in percent. A 60
        ' s nominal with 75 s actual gives 80, and 60 s with 45 s gives 133.33, so values above
        ' 100 are kept.
        iNominalCycleTimeSeconds = pd.NominalCycleTimeInSeconds
        dblActualProductionSeconds = sdp.ActualProductionSecondsReported
        dblPerformance = 0.0#
        ' The job number written comes from the session's event record, trimmed. The HasJobNumber
        ' column below is taken from the by-days point instead.
        strSessionJobNumber = sdp.EvDataRecord.JobNumber.Trim()

        ' With no reported production time the ratio cannot be formed, so performance stays 0.
        If dblActualProductionSeconds > 0 Then
            dblPerformance = iNominalCycleTimeSeconds / dblActualProductionSeconds * 100
        Else
            Debug.Print("No actual production: quality?")
        End If

        oUser = Nothing
        ' User and job lookups return through ByRef arguments. oUser stays Nothing when no user
        ' was logged in, which is why the user id and name columns are guarded.
        bHasUser = dp.TryGetLoggedInUser(oUser)
        strJobNumber = ""
        bHasJobNumber = dp.TryGetJobNumber(strJobNumber)

        For Each oColumn As Sfm800DbStructure.Column In ts.Columns
            oColumnId = TryCast(oColumn.ColumnId, PerformanceTableStructure.ColumnId)
            If oColumnId IsNot Nothing AndAlso Not oColumn.AutoIncrement Then
                strValue = ""
                bInclude = True
                Select Case oColumnId.Id
                    Case PerformanceTableStructure.ColumnId.EColumnId.MachineId
                        strValue = mt.Id.ToString()
                    Case PerformanceTableStructure.ColumnId.EColumnId.MachineName
                        strValue = SQLQuote(mt.Name)
                    ' Start and Finish take the session's own times. The StartDate,
                    ' StartTimeOfDay, FinishDate and FinishTimeOfDay columns below take the
                    ' by-days point's displayed start and end instead.
                    Case PerformanceTableStructure.ColumnId.EColumnId.Start
                        strValue = SQLDateTime(sdp.SessionStart)
                    Case PerformanceTableStructure.ColumnId.EColumnId.Finish
                        strValue = SQLDateTime(sdp.SessionEnd)
                    Case PerformanceTableStructure.ColumnId.EColumnId.TotalParts
                        strValue = pd.TotalParts.ToString()
                    Case PerformanceTableStructure.ColumnId.EColumnId.BadParts
                        strValue = pd.BadParts.ToString()
                    ' The reference flag is always written, while the id, name and version columns
                    ' are written only when a reference exists and are otherwise left out of the
                    ' INSERT.
                    Case PerformanceTableStructure.ColumnId.EColumnId.HasNcFileReference
                        strValue = SQLBoolean(pd.NcFile.HasReference)
                    Case PerformanceTableStructure.ColumnId.EColumnId.NcFileId
                        bInclude = pd.NcFile.HasReference
                        strValue = pd.NcFile.Id.ToString()
                    Case PerformanceTableStructure.ColumnId.EColumnId.NcFileName
                        bInclude = pd.NcFile.HasReference
                        strValue = SQLQuote(pd.NcFile.Name)
                    Case PerformanceTableStructure.ColumnId.EColumnId.NcFileVersion
                        bInclude = pd.NcFile.HasReference
                        strValue = pd.NcFile.Version.ToString()
                    Case PerformanceTableStructure.ColumnId.EColumnId.NominalCycleTimeInSeconds
                        strValue = iNominalCycleTimeSeconds.ToString()
                    Case PerformanceTableStructure.ColumnId.EColumnId.ActualCycleTimeInSeconds
                        strValue = dblActualProductionSeconds.ToString(Globalization.CultureInfo.InvariantCulture)
                    Case PerformanceTableStructure.ColumnId.EColumnId.TotalCycleTimeInSeconds
                        strValue = sdp.EvDataRecord.ElapsedTime.Span.TotalSeconds.ToString(Globalization.CultureInfo.InvariantCulture)
                    Case PerformanceTableStructure.ColumnId.EColumnId.NonProductionCycleTimeInSeconds
                        strValue = sdp.NonProductionSecondsReported.ToString(Globalization.CultureInfo.InvariantCulture)
                    Case PerformanceTableStructure.ColumnId.EColumnId.Performance
                        ' The format 0.0### keeps at least one and at most four decimals, so 80
                        ' becomes 80.0 and 133.3333... becomes 133.3333.
                        strValue = dblPerformance.ToString("0.0###", Globalization.CultureInfo.InvariantCulture)
                    Case PerformanceTableStructure.ColumnId.EColumnId.NcFileNameVersion
                        ' Combined keys are joined with colons; for example, file P1 version 3 on
                        ' machine M gives P1:3 here and P1:3:M for the last variant.
                        strValue = SQLQuote(pd.NcFile.Name & ":" & pd.NcFile.Version.ToString())
                    Case PerformanceTableStructure.ColumnId.EColumnId.MachineNameNcFileNameVersion
                        strValue = SQLQuote(mt.Name & ":" & pd.NcFile.Name & ":" & pd.NcFile.Version.ToString())
                    Case PerformanceTableStructure.ColumnId.EColumnId.NcFileNameVersionMachineName
                        strValue = SQLQuote(pd.NcFile.Name & ":" & pd.NcFile.Version.ToString() & ":" & mt.Name)
                    Case PerformanceTableStructure.ColumnId.EColumnId.JobNumber
                        strValue = SQLQuote(strSessionJobNumber)
                    Case PerformanceTableStructure.ColumnId.EColumnId.StartDate
                        strValue = SQLDateOnly(dp.DisplayedStartTime)
                    Case PerformanceTableStructure.ColumnId.EColumnId.StartTimeOfDay
                        strValue = SQLTimeOnly(dp.DisplayedStartTime)
                    Case PerformanceTableStructure.ColumnId.EColumnId.FinishDate
                        strValue = SQLDateOnly(dp.EndTime)
                    Case PerformanceTableStructure.ColumnId.EColumnId.FinishTimeOfDay
                        strValue = SQLTimeOnly(dp.EndTime)
                    Case PerformanceTableStructure.ColumnId.EColumnId.IsUserLoggedIn
                        strValue = SQLBoolean(bHasUser)
                    Case PerformanceTableStructure.ColumnId.EColumnId.UserLoginId
                        bInclude = bHasUser
                        If bInclude Then
                            strValue = oUser.Id.ToString()
                        End If
                    Case PerformanceTableStructure.ColumnId.EColumnId.UserLoginName
                        bInclude = bHasUser
                        If bInclude Then
                            strValue = SQLQuote(oUser.Name)
                        End If
                    Case PerformanceTableStructure.ColumnId.EColumnId.HasJobNumber
                        strValue = SQLBoolean(bHasJobNumber)
                End Select

                ' A separator goes before every included column except the first, so columns and
                ' values line up one to one.
                If bInclude Then
                    If bNotFirst Then
                        sbColumns.Append(", ")
                        sbValues.Append(", ")
                    Else
                        bNotFirst = True
                    End If
                    sbColumns.Append(SQLDelimit(oColumnId.Name))
                    sbValues.Append(strValue)
                    ' A single included column is enough to make the row valid; the caller throws
                    ' when there was none.
                    bSuccess = True
                End If
            End If
        Next

        strColumnList = "(" & sbColumns.ToString() & ")"
        strValueList = "(" & sbValues.ToString() & ")"
        Return bSuccess

    End Function

    ''' <summary>
    ''' Builds the column and value lists for a session's machine-event row. bdp must be a session
    ''' data point with an event record, otherwise an ArgumentException is thrown. The Select fills
    ''' the record id, the machine id and the by-days point's displayed start and end.
    ''' </summary>
    Private Function MakeColumnAndValueListsOEEMachEv2(ByVal cps As ChartParameters, _
                                                       ByVal mt As MachineTool, _
                                                       ByVal ts As Sfm800DbStructure.Table, _
                                                       ByVal dp As ChtByDaysDataPoint, _
                                                       ByVal bdp As ChtDataPoint, _
                                                       ByRef strColumnList As String, _
                                                       ByRef strValueList As String) As Boolean

        Dim bNotFirst As Boolean
        Dim oRecord As MEvDataRecord
        Dim bOverrun As Boolean
        Dim tsOverrun As TimeSpan
        Dim iDurationSeconds As Integer
        Dim iNominalCycleTimeSeconds As Integer
        Dim iSmallStopMaxSeconds As Integer
        Dim iColumnCount As Integer
        Dim oNewestDataPoint As ChtDataPoint
        Dim oDataItem As MEvDataItem
        Dim oDataRecord As MEvDataRecord
        Dim oProductionData As OEEProductionData
        Dim iBaseDataPointCount As Integer
        Dim bSuccess As Boolean
        Dim sbColumns As System.Text.StringBuilder
        Dim sbValues As System.Text.StringBuilder
        Dim oSessionDataPoint As MEvSessionDataPoint
        Dim tsDuration As TimeSpan
        Dim enmUtilizationRoleId As MEvConstants.EMEvUtilizationRoleId
        Dim oColumnId As OEEMachEvTableStructure.ColumnId
        Dim strDescription As String
        Dim bInclude As Boolean
        Dim bQuoted As Boolean
        Dim strUnits As String
        Dim strValue As String
        Dim strFormat As String

        If ts Is Nothing Then
            Throw New ArgumentNullException("ts")
        End If
        If dp Is Nothing Then
            Throw New ArgumentNullException("dp")
        End If

        oSessionDataPoint = TryCast(bdp, MEvSessionDataPoint)
        If oSessionDataPoint Is Nothing Then
            Throw New ArgumentException("invalid parameter", "bdp")
        End If
        oRecord = oSessionDataPoint.EvDataRecord
        If oRecord Is Nothing Then
            Throw New ArgumentException("invalid parameter: missing data record", "bdp")
        End If

        sbColumns = New System.Text.StringBuilder()
        sbValues = New System.Text.StringBuilder()
        bNotFirst = False
        bSuccess = False

        iBaseDataPointCount = dp.BaseDataPoints.Points.Count
        oProductionData = dp.ProductionData
        tsDuration = dp.DisplayedDuration
        ' Convert.ToInt32 rounds to the nearest integer and sends halves to the even value, so
        ' 89.5 s becomes 90 and 90.5 s also becomes 90.
        iDurationSeconds = Convert.ToInt32(tsDuration.TotalSeconds)
        iSmallStopMaxSeconds = Convert.ToInt32(cps.EventSmallStopMaxTime.TotalSeconds)
        enmUtilizationRoleId = dp.UtilizationRoleId

        oNewestDataPoint = GetNewestBaseDataPoint(dp)
        oDataItem = Nothing
        oDataRecord = Nothing
        If oNewestDataPoint IsNot Nothing Then
            oDataItem = oNewestDataPoint.GetDataItem()
            oDataRecord = TryCast(oNewestDataPoint.DataRecord, MEvDataRecord)
        End If

        iNominalCycleTimeSeconds = oProductionData.NominalCycleTimeInSeconds
        bOverrun = (enmUtilizationRoleId = MEvConstants.EMEvUtilizationRoleId.Overrun)
        tsOverrun = tsDuration
        iColumnCount = 0

        For Each oColumn As Sfm800DbStructure.Column In ts.Columns
            oColumnId = TryCast(oColumn.ColumnId, OEEMachEvTableStructure.ColumnId)
            If oColumnId IsNot Nothing AndAlso Not oColumn.AutoIncrement Then
                strValue = ""
                bInclude = True
                strDescription = ""
                strUnits = ""
                strFormat = ""
                bQuoted = False
                Select Case oColumnId.Id
                    Case OEEMachEvTableStructure.ColumnId.EColumnId.DataRecordId
                        strValue = oRecord.Id.ToString()
                    Case OEEMachEvTableStructure.ColumnId.EColumnId.MachineId
                        strValue = mt.Id.ToString()
                    Case OEEMachEvTableStructure.ColumnId.EColumnId.Finish
                        strValue = SQLDateTime(dp.EndTime)
                    Case OEEMachEvTableStructure.ColumnId.EColumnId.Start
                        strValue = SQLDateTime(dp.DisplayedStartTime)
                End Select

                If bInclude Then
                    iColumnCount += 1
                    ' Each included column is printed to the debug output with its running number,
                    ' its name and its value.
                    Debug.Print(String.Format("{0}: {1} = {2}", iColumnCount, oColumnId.Name, strValue))
                    If bNotFirst Then
                        sbColumns.Append(", ")
                        sbValues.Append(", ")
                    Else
                        bNotFirst = True
                    End If
                    sbColumns.Append(SQLDelimit(oColumnId.Name))
                    sbValues.Append(strValue)
                    bSuccess = True
                End If
            End If
        Next

        ' Both lists are wrapped in parentheses here, so the caller inserts them as they are.
        strColumnList = "(" & sbColumns.ToString() & ")"
        strValueList = "(" & sbValues.ToString() & ")"
        Return bSuccess

    End Function


#End Region

End Class
