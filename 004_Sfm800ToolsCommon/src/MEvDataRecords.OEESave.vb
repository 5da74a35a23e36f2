' Turns a by-days set of OEE data points into INSERT statements and writes them through OLE DB
' with the Jet 4 provider. BuildPreprocessOEEData (an evaluation run with an optional interval)
' and BuildPreprocessOEEReport (a report run) first build the point set, then hand it to a shared
' save path. That path builds every command in memory, grouped per machine and per point, before
' touching the database. It then verifies or creates the target, cleans stale rows machine by
' machine and runs the commands point by point. Progress, messages and the final status all go
' through the UserFeedback object, whose IsFinished state can end a run between points. The table
' structure objects that supply table names and columns are created lazily and reused.
Imports System.Text
Imports Sfm800DbStructure
Imports Sfm800DbStructure.Sfm
Imports System.Data.OleDb

Partial Public Class MEvDataRecords


    '   Table Structure objects for the designated data sources; each one is created on first use
    '   by the matching property below.


#Region "Structure and data object builders"

    '
    '   Build and save a data set 
    '
    Private Sub BuildPreprocessOEEData(uf As UserFeedback,
                                         cps As ChartParameters,
                                         dtmUpdateTime As DateTime,
                                         oShift As MEvShift,
                                         oInterval As OEEDataPerformanceDataInterval)
        '
        '   Build a set of Data Points that summarize the daily shift patterns for the named machine (in the Chart Parameters)
        '   over a designated period (probably a month).
        '
        Try
            ' The interval goes to the set builder and, in the save step below, also filters which
            ' points of the set get written.
            Dim oDS As ChtByDaysDataPointsSet
            '
            oDS = BuildByDaysDataPointsSet(uf,
                                           cps,
                                           ChtByDaysDataPointsSet.EChtByDaysDataPointsSetTypeId.PreprocessOEEData,
                                           dtmUpdateTime,
                                           oShift,
                                           oInterval)
            '
            '   Handle failures
            '
            If uf.IsFinished Then Return
            ' A Nothing set while the run is still open counts as a failure, and the status is set
            ' here because nothing else finished the run.
            If oDS Is Nothing Then
                If Not uf.IsFinished Then
                    ' Exit Sub here skips the save step entirely. The UpdateFlush at the end still
                    ' runs, because only the code after End Try is skipped when leaving the Sub,
                    ' not the flush itself.
                    uf.StatusId = UserFeedback.EStatus.Failed
                    Exit Sub
                End If
            End If
            '
            '   Save the processed records
            '
            If BuildPreprocessOEEDataSaveData(cps, uf, oDS, oInterval) Then
                ' Completed or Failed is set only while the run is still open. A status set during
                ' saving, such as the finish that SaveDataExecuteCommands reacts to, is therefore
                ' kept and not overwritten.
                If Not uf.IsFinished Then uf.StatusId = UserFeedback.EStatus.Completed
            Else
                If Not uf.IsFinished Then uf.StatusId = UserFeedback.EStatus.Failed
            End If
        Catch ex As Exception
            ' Errors from building the set, building the commands or saving all end here. The
            ' command builders run before the save opens any connection, so their
            ' ApplicationException lands here too. The message is reported and the run is marked
            ' Failed, even if it had already been finished.
            uf.Message(Common.FormatMessage(ex), "")
            uf.StatusId = UserFeedback.EStatus.Failed
        End Try
        '
        uf.UpdateFlush()
        '
    End Sub

    '
    '   Build and save a data set 
    '
    Private Sub BuildPreprocessOEEReport(uf As UserFeedback,
                                         cps As ChartParameters,
                                         dtmUpdateTime As DateTime,
                                         oShift As MEvShift)
        '
        '   Build a set of Data Points that summarize the daily shift patterns for the named machine (in the Chart Parameters)
        '   over a designated period (probably a month).
        '
        Try
            ' Same flow as BuildPreprocessOEEData, but with the PreprocessOEEReport set type and
            ' no interval. With no interval every point of the set passes the save filter, and no
            ' machine event rows are built.
            Dim oDS As ChtByDaysDataPointsSet
            '
            oDS = BuildByDaysDataPointsSet(uf,
                                           cps,
                                           ChtByDaysDataPointsSet.EChtByDaysDataPointsSetTypeId.PreprocessOEEReport,
                                           dtmUpdateTime,
                                           oShift,
                                           Nothing)
            '
            '   Handle failures
            '
            If uf.IsFinished Then Return
            ' As in the evaluation path: a Nothing set with the run still open becomes Failed and
            ' the save is skipped.
            If oDS Is Nothing Then
                If Not uf.IsFinished Then
                    uf.StatusId = UserFeedback.EStatus.Failed
                    Exit Sub
                End If
            End If
            '
            '   Save the processed records
            '
            If BuildPreprocessOEEReportSaveData(cps, uf, oDS) Then
                ' The status is left alone when the run was finished during the save.
                If Not uf.IsFinished Then uf.StatusId = UserFeedback.EStatus.Completed
            Else
                If Not uf.IsFinished Then uf.StatusId = UserFeedback.EStatus.Failed
            End If
        Catch ex As Exception
            ' Any exception, including one from the command builders, is reported and marks the
            ' report run Failed.
            uf.Message(Common.FormatMessage(ex), "")
            uf.StatusId = UserFeedback.EStatus.Failed
        End Try
        '
        uf.UpdateFlush()
        '
    End Sub


#Region "Build the saved OEE data"

    '
    '   Decide whether a pre-processed OEE data point is to be saved
    '
    Private Function BuildPreprocessOEEDataSaveData_SaveThisDp(dp As ChtByDaysDataPoint,
                                                               cps As ChartParameters,
                                                               uf As UserFeedback,
                                                               o7DDS As ChtByDaysDataPointsSet,
                                                               oInterval As OEEDataPerformanceDataInterval) _
                                                          As Boolean
        '
        '   If there is no interval, or
        '       The interval is Complete, or
        '       The interval start is earlier than the data point end
        '   then save the data point.
        '
        If (oInterval Is Nothing) OrElse
           (oInterval.IntervalTypeId = OEEDataPerformanceDataInterval.EIntervalTypeId.Complete) Then
            ' With no interval, or a Complete one, every point qualifies. The decision rests only
            ' on the interval and the point's end time.
            Return True
        ElseIf oInterval.IntervalStart.DateTimeStamp < dp.EndTime Then
            ' Otherwise only points that end after the interval start qualify. With a start of
            ' 08:00, a point ending 08:30 is saved and a point ending exactly 08:00 is not,
            ' because the test is strict.
            Return True
        Else
            ' A skipped point adds no commands, and a machine whose points are all skipped is
            ' dropped from the save.
            Return False
        End If
        '
    End Function


    '
    '   Remove stale OEE data for the machine and data point from the target database
    '
    Private Sub BuildPreprocessOEEDataSaveData_CleanStaleData(uf As UserFeedback,
                                                              mt As MachineTool,
                                                              dp As ChtByDaysDataPoint)
        '
        Try
            ' The machine and its first saved point are passed, so the clean-up is scoped per
            ' machine.
            MyStructureOEE.CleanStaleData(mt, dp)
            '
        Catch ex As Exception
            ' Errors are reported but not rethrown, so the inserts for this machine still go ahead
            ' when the stale rows could not be removed.
            uf.Message(Common.FormatMessage(ex), "")
        End Try
        '
    End Sub


    '
    '   Confirm that the target database is available
    '
    Private Function BuildPreprocessOEESaveDataVerifyDb(uf As UserFeedback,
                                                        connectionString As String,
                                                        ocnn As OleDbConnection) As Boolean
        '
        Dim strTarget As String
        '
        strTarget = ocnn.DataSource
        ' Only the data source of the passed connection is read. The check itself runs on a
        ' separate connection opened from the connection string. Debug.Print output appears only
        ' in debug builds.
        Debug.Print("Data source: " & strTarget)
        '
        Try
            ' The connection is disposed on every exit from the Using block, including the early
            ' Return True.
            Using oDbCnn As New OleDbConnection(connectionString)
                oDbCnn.Open()
                Dim oCMD As OleDbCommand
                ' COUNT(*) with no WHERE clause returns exactly one row, even for an empty table.
                ' HasRows is therefore True whenever the query runs, so the check passes when the
                ' file opens and the OEE table exists. A missing file or a missing table surfaces
                ' as an exception instead.
                Const strSQLFmt As String = "SELECT COUNT(*) " &
                                            " FROM {0}"
                Dim strSQL As String
                '
                oCMD = oDbCnn.CreateCommand
                ' The table name comes from the OEE structure and is delimited by the Common
                ' helper before it goes into the SQL text.
                strSQL = String.Format(strSQLFmt,
                                       Common.SQLDelimit(MyStructureOEE.Name))
                oCMD.CommandText = strSQL
                '
                Using oDR As OleDbDataReader = oCMD.ExecuteReader
                    If oDR.HasRows Then Return True
                End Using
                '
            End Using
            '
        Catch ex As Exception
            ' The failure is reported even though the caller may go on to create the database. A
            ' first run therefore shows this message before creating the file or its tables.
            uf.Message(Common.FormatMessage(ex), "")
            Return False
        End Try
        '
        Return False
        '
    End Function

    '
    '   Create the target database and confirm that it is available
    '
    Private Function BuildPreprocessOEESaveDataCreateDb(uf As UserFeedback,
                                                        connectionString As String,
                                                        ocnn As OleDbConnection) As Boolean
        '
        Dim strTarget As String
        '
        strTarget = ocnn.DataSource
        ' The data source path of the passed connection is the file that gets created and then
        ' checked for existence.
        Debug.Print("Data source: " & strTarget)
        '
        Try
            ' CreateDbJet4 receives the data source path and the connection string. The OEE table
            ' is created in the new file only when that call reports success.
            If Common.CreateDbJet4(strTarget, connectionString) Then
                Using oDbCnn As New OleDbConnection(connectionString)
                    oDbCnn.Open()
                    ' Only the OEE table is created on this path, which report runs use. The
                    ' machine event table is never created here.
                    MyStructureOEE.CreateTable(oDbCnn)
                End Using
            End If
            '
        Catch ex As Exception
            ' The result comes from checking whether a file exists at the data source path. A
            ' False from CreateDbJet4 therefore still yields True when a file is already there,
            ' while an exception yields False.
            uf.Message(Common.FormatMessage(ex), "")
            Return False
        End Try
        '
        '   Query the platform for the existence of the data file
        '
        Return My.Computer.FileSystem.FileExists(strTarget)
        '
    End Function

    '
    '   Save the OEE data of an evaluation run: one OEE row per data point and, for each session
    '   behind the point, a row in the machine event table that marks the session as processed
    '
    Private Function BuildPreprocessOEEDataSaveData(cps As ChartParameters,
                                                    uf As UserFeedback,
                                                    o7DDS As ChtByDaysDataPointsSet,
                                                    oInterval As OEEDataPerformanceDataInterval) As Boolean
        '
        Return BuildPreprocessOEESaveData(cps, uf, BuildPreprocessOEESaveDataCommands(cps, uf, o7DDS, oInterval, True), True)
        '
    End Function

    '
    '   Save the OEE data of a report run: one OEE row per data point
    '
    Private Function BuildPreprocessOEEReportSaveData(cps As ChartParameters,
                                                      uf As UserFeedback,
                                                      o7DDS As ChtByDaysDataPointsSet) As Boolean
        '
        Return BuildPreprocessOEESaveData(cps, uf, BuildPreprocessOEESaveDataCommands(cps, uf, o7DDS, Nothing, False), False)
        '
    End Function

    '
    '   Build the INSERT commands for the points to be saved, machine by machine
    '
    Friend Function BuildPreprocessOEESaveDataCommands(cps As ChartParameters,
                                                       uf As UserFeedback,
                                                       o7DDS As ChtByDaysDataPointsSet,
                                                       oInterval As OEEDataPerformanceDataInterval,
                                                       bWithBasePoints As Boolean) As List(Of SaveDataMachineCommands)
        '
        Dim lstRv As New List(Of SaveDataMachineCommands)
        '
        For Each oDPs As ChtByDaysDataPoints In o7DDS.DataPointsSet
            ' Point lists with no associated machine tool are skipped entirely, because every
            ' command group is keyed by a machine and filled from it.
            If Not oDPs.HasAssociatedMachineTool Then Continue For
            ' One command group per machine. It is added to the result only if at least one of its
            ' points passes the filter.
            Dim oMC As SaveDataMachineCommands = SaveDataMachineCommands.Create(oDPs.AssociatedMachineTool)
            For Each dp As ChtByDaysDataPoint In oDPs.Points
                ' The interval filter from BuildPreprocessOEEDataSaveData_SaveThisDp. With Nothing
                ' as the interval, as in report runs, every point passes.
                If Not BuildPreprocessOEEDataSaveData_SaveThisDp(dp, cps, uf, o7DDS, oInterval) Then Continue For
                ' Each saved point gets its own list: the OEE row first, then one machine event
                ' row per session. SaveDataExecuteCommands runs a list in this order and counts it
                ' as one saved point.
                Dim lstCommands As New List(Of String)
                ' Builders throw when no column can be included. Because this runs before the save
                ' starts, the exception reaches the caller's catch with nothing written.
                lstCommands.Add(BuildPreprocessOEESaveDataCommand(cps, oMC.MachineTool, dp))
                If bWithBasePoints Then
                    ' Only base points that are session points with a data record produce a
                    ' machine event row. Any other base point is skipped without a message.
                    For Each bdp As ChtDataPoint In dp.BaseDataPoints.Points
                        Dim oSDP As MEvSessionDataPoint = TryCast(bdp, MEvSessionDataPoint)
                        If oSDP IsNot Nothing AndAlso oSDP.EvDataRecord IsNot Nothing Then
                            lstCommands.Add(BuildPreprocessOEESaveDataBasePointCommand(cps, oMC.MachineTool, dp, bdp))
                        End If
                    Next
                End If
                ' Add also records the machine's first passing point, which later scopes the
                ' stale-data clean-up.
                oMC.Add(dp, lstCommands)
            Next
            ' Machines with no passing points are dropped, so they get neither a clean-up nor any
            ' inserts.
            If oMC.Points.Count > 0 Then lstRv.Add(oMC)
        Next
        '
        Return lstRv
        '
    End Function

    '
    '   Verify the target database or create it (an evaluation: its tables), clean the stale rows
    '   of each machine and run the commands, reporting the saved points
    '
    Private Function BuildPreprocessOEESaveData(cps As ChartParameters,
                                                uf As UserFeedback,
                                                lstMachines As List(Of SaveDataMachineCommands),
                                                bWithBasePoints As Boolean) As Boolean
        '
        Dim strConnectionString As String
        ' True when verification failed and this run is creating the database file or its tables.
        Dim bCreated As Boolean
        Dim iSaved As Integer
        Dim iTotal As Integer
        '
        uf.StatusId = UserFeedback.EStatus.SaveData
        ' The total counts points, not commands. Two machines with 4 and 6 saved points give 10,
        ' however many session rows each point carries.
        iTotal = SaveDataMachineCommands.CountPoints(lstMachines)
        iSaved = 0
        ' Reports 0 of the total before the database is touched, so progress starts at zero even
        ' if the save then fails.
        uf.UpdateSavedPoints(iSaved, iTotal)
        '
        Try
            ' The Oee entry of the configuration gives the target. The same string is used by the
            ' verify and create steps, each on its own connection.
            strConnectionString = cps.ConnectionString(DbConfiguration.EDbType.Oee)
            Using oDbCnn As New OleDbConnection(strConnectionString)
                bCreated = False
                ' Verification uses its own connection, so this one is still closed at this point.
                If Not BuildPreprocessOEESaveDataVerifyDb(uf, strConnectionString, oDbCnn) Then
                    ' A report run creates a new database file when verification fails, and gives
                    ' up if creation fails. An evaluation run never creates the file here; it only
                    ' marks its tables for creation below.
                    If Not bWithBasePoints AndAlso Not BuildPreprocessOEESaveDataCreateDb(uf, strConnectionString, oDbCnn) Then Return False
                    bCreated = True
                End If
                ' Opened only after any new file exists, so a report run connects to the file it
                ' just created.
                oDbCnn.Open()
                ' An evaluation (rows with base points) saves into the history database, which is
                ' never replaced: its missing tables are created in it.
                If bCreated AndAlso bWithBasePoints Then
                    MyStructureOEE.CreateTable(oDbCnn)
                    ' Only evaluation runs write session rows, so only they need the machine event
                    ' table.
                    MyStructureOEEDataMachEv.CreateTable(oDbCnn)
                End If
                ' Machines are saved one after another, each cleaned just before its inserts. No
                ' transaction is used: a failure or finish midway leaves earlier machines saved,
                ' the current one partly saved and later ones untouched.
                For Each oMC As SaveDataMachineCommands In lstMachines
                    BuildPreprocessOEEDataSaveData_CleanStaleData(uf, oMC.MachineTool, oMC.FirstDataPoint)
                    ' Returning False inside the Using block still closes and disposes the
                    ' connection.
                    If Not SaveDataExecuteCommands(uf, oDbCnn, oMC, iSaved, iTotal) Then Return False
                Next
            End Using
        Catch ex As Exception
            ' SQL errors raised by any insert land here, are reported, and make the save return
            ' False.
            uf.Message(Common.FormatMessage(ex), "")
            Return False
        End Try
        '
        Return True
        '
    End Function

    '
    '   Run the commands of one machine, point by point; False when the run was finished
    '   (aborted) meanwhile
    '
    Private Function SaveDataExecuteCommands(uf As UserFeedback,
                                             oDbCnn As OleDbConnection,
                                             oMC As SaveDataMachineCommands,
                                             ByRef iSaved As Integer,
                                             iTotal As Integer) As Boolean
        '
        Dim oCMD As OleDbCommand = oDbCnn.CreateCommand
        '
        For Each lstCommands As List(Of String) In oMC.Points
            ' A point's commands run in list order on a single reused command object, so its OEE
            ' row is inserted before its session rows.
            For Each strSQL As String In lstCommands
                oCMD.CommandText = strSQL
                oCMD.ExecuteNonQuery()
            Next
            ' Progress counts points across all machines through the ByRef counter. The third
            ' point overall of a 10-point save reports 3 of 10, whichever machine it belongs to.
            iSaved += 1
            uf.UpdateSavedPoints(iSaved, iTotal)
            ' The finish check comes only after a whole point is written. A run is therefore never
            ' stopped between a point's OEE row and its session rows.
            If uf.IsFinished Then Return False
        Next
        '
        Return True
        '
    End Function

    '
    '   The commands that save the points of one machine: one list per point. Stale rows are
    '   cleaned from the start of the first point.
    '
    Friend Class SaveDataMachineCommands
        '
        Private Sub New(mt As MachineTool)
            ' The machine is fixed at construction. FirstDataPoint starts as Nothing and Points
            ' starts empty.
            MachineTool = mt
        End Sub
        '
        Public Shared Function Create(mt As MachineTool) As SaveDataMachineCommands
            ' The constructor is private, so groups are created only through this factory.
            Return New SaveDataMachineCommands(mt)
        End Function
        '
        Public ReadOnly Property MachineTool As MachineTool
        ''' <summary>
        ''' The first point passed to Add, which is the machine's first point that passed the save
        ''' filter. It stays Nothing until then.
        ''' </summary>
        Public Property FirstDataPoint As ChtByDaysDataPoint
        ''' <summary>
        ''' One inner list per point, in the order added, each holding that point's INSERT
        ''' statements in execution order.
        ''' </summary>
        Public ReadOnly Property Points As New List(Of List(Of String))
        '
        Public Sub Add(dp As ChtByDaysDataPoint, lstCommands As List(Of String))
            ' Only the first Add sets the point; later points leave it unchanged.
            If FirstDataPoint Is Nothing Then FirstDataPoint = dp
            Points.Add(lstCommands)
        End Sub
        '
        Public Shared Function CountPoints(lstMachines As List(Of SaveDataMachineCommands)) As Integer
            ' Sums the point lists of all machines. An empty machine list gives 0, and the save
            ' then still verifies the target but runs no commands.
            Dim iCount As Integer = 0
            For Each oMC As SaveDataMachineCommands In lstMachines
                iCount += oMC.Points.Count
            Next
            Return iCount
        End Function
        '
    End Class
    '
    '   OEE Data table structure
    '
    Private ReadOnly Property MyStructureOEE As OEETableStructure
        Get
            ' Created on the first read with the Jet 4 OLE DB provider and returned unchanged on
            ' later reads, so its name and columns are shared by every builder.
            If _myStructureOEE Is Nothing Then
                _myStructureOEE = OEETableStructure.Create(Sfm800DbStructure.DbConfiguration.EProvider.Jet4OleDb)
            End If
            Return _myStructureOEE
        End Get
    End Property
    '
    '   OEE Data Machine Event table structure 
    '
    Private ReadOnly Property MyStructureOEEDataMachEv As OEEMachEvTableStructure
        Get
            ' Lazily created in the same way; used for the session rows and for table creation in
            ' evaluation runs.
            If _myStructureOEEDataMachEv Is Nothing Then
                _myStructureOEEDataMachEv = OEEMachEvTableStructure.Create(Sfm800DbStructure.DbConfiguration.EProvider.Jet4OleDb)
            End If
            Return _myStructureOEEDataMachEv
        End Get
    End Property
    '
    '   Performance Data table structure 
    '
    Private ReadOnly Property MyStructurePerformance As PerformanceTableStructure
        Get
            ' Lazily created with the same provider, like the OEE structures.
            If _myStructurePerformance Is Nothing Then
                _myStructurePerformance = PerformanceTableStructure.Create(Sfm800DbStructure.DbConfiguration.EProvider.Jet4OleDb)
            End If
            Return _myStructurePerformance
        End Get
    End Property
    '
    '   Performance Data Machine Event table structure 
    '
    Private ReadOnly Property MyStructurePerformanceDataMachEv As PerformanceMachEvTableStructure
        Get
            ' Created on first read and then reused, like the structures above.
            If _myStructurePerformanceDataMachEv Is Nothing Then
                _myStructurePerformanceDataMachEv = PerformanceMachEvTableStructure.Create(Sfm800DbStructure.DbConfiguration.EProvider.Jet4OleDb)
            End If
            Return _myStructurePerformanceDataMachEv
        End Get
    End Property

    '
    '   Create and return a command to stash the data into the database... when there is not an entry in the MEvDataItem sub-structure
    '
    Private Function BuildPreprocessOEESaveDataCommand(cps As ChartParameters,
                                                       mt As MachineTool,
                                                       dp As ChtByDaysDataPoint) As String
        '
        Dim oTS As OEETableStructure
        '
        If dp Is Nothing Then Throw New ArgumentNullException("dp")
        ' The OEE structure supplies both the table name and the columns that the lists are built
        ' from.
        oTS = MyStructureOEE
        Dim strColumnList, strValueList As String
        strColumnList = ""
        strValueList = ""
        ' The two lists come back through the ByRef arguments, each already wrapped in
        ' parentheses.
        If MakeColumnAndValueListsOEE(cps,
                                      mt,
                                      oTS,
                                      dp,
                                      strColumnList, strValueList) Then
            Dim sb As StringBuilder
            sb = New StringBuilder
            ' The first line holds the delimited table name and the column list, the second holds
            ' VALUES and the value list. AppendLine ends each part with a line break.
            sb.AppendLine("INSERT INTO " & Common.SQLDelimit(oTS.Name) & " " & strColumnList)
            sb.AppendLine("VALUES " & strValueList)
            Return sb.ToString
        Else
            ' Raised when no column was included. It propagates out of
            ' BuildPreprocessOEESaveDataCommands to the run's catch.
            Throw New ApplicationException("failed to create column and value lists")
        End If
        '
    End Function

    '
    '   Create and return a command to stash the data into the database... when there IS an entry in the MEvDataItem sub-structure
    '
    Private Function BuildPreprocessOEESaveDataBasePointCommand(cps As ChartParameters,
                                                                mt As MachineTool,
                                                                dp As ChtByDaysDataPoint,
                                                                bdp As ChtDataPoint) As String
        '
        Dim oTS As OEEMachEvTableStructure
        '
        If dp Is Nothing Then Throw New ArgumentNullException("dp")
        If bdp Is Nothing Then Throw New ArgumentNullException("bdp")
        ' Session rows go to the OEE machine event table, not to the OEE table.
        oTS = MyStructureOEEDataMachEv
        Dim strColumnList, strValueList As String
        strColumnList = ""
        strValueList = ""
        ' Both the by-days point and the base point are passed on, so the row can draw on either.
        If MakeColumnAndValueListsOEEMachEv2(cps,
                                             mt,
                                             oTS,
                                             dp,
                                             bdp,
                                             strColumnList, strValueList) Then
            Dim sb As StringBuilder
            sb = New StringBuilder
            sb.AppendLine("INSERT INTO " & Common.SQLDelimit(oTS.Name) & " " & strColumnList)
            sb.AppendLine("VALUES " & strValueList)
            Return sb.ToString
        Else
            ' As for the OEE row, an empty column list ends the whole command build with this
            ' exception.
            Throw New ApplicationException("failed to create column and value lists")
        End If
        '
    End Function


    ''' <summary>
    ''' Builds matching "(col, ...)" and "(val, ...)" lists for one OEE row. A column is included
    ''' only while bInclude stays True, so an omitted column takes whatever the table gives it.
    ''' Values come back already quoted or formatted by the Common helpers, and numbers are bare.
    ''' Returns False when no column was included, and the lists are then "()".
    ''' </summary>
    Private Function MakeColumnAndValueListsOEE(cps As ChartParameters,
                                                mt As MachineTool,
                                                ts As Table,
                                                dp As ChtByDaysDataPoint,
                                                ByRef strColumnList As String,
                                                ByRef strValueList As String) As Boolean
        '
        Dim strvl As StringBuilder
        Dim strcl As StringBuilder
        Dim bNeedComma As Boolean
        Dim bRv As Boolean
        '
        If ts Is Nothing Then Throw New ArgumentNullException("ts")
        If dp Is Nothing Then Throw New ArgumentNullException("dp")
        '
        strcl = New StringBuilder
        strvl = New StringBuilder
        bNeedComma = False
        bRv = False
        Dim iCount As Integer
        Dim oNewestDataPoint As ChtDataPoint
        Dim odi As MEvDataItem
        Dim oDataRecord As MEvDataRecord
        Dim oPD As OEEProductionData
        Dim bOverrun As Boolean
        Dim tsDuration As TimeSpan
        Dim tsOverrun As TimeSpan
        Dim iDurationSeconds As Integer
        Dim tsSmallStopLimit As TimeSpan
        Dim iSmallStopMaxSeconds As Integer
        Dim eUtilizationRole As MEvConstants.EMEvUtilizationRoleId
        '
        '   Set up locals to reflect candidate values
        '
        iCount = dp.BaseDataPoints.Points.Count
        oPD = dp.ProductionData
        tsDuration = dp.DisplayedDuration
        ' Convert.ToInt32 rounds to the nearest whole second, with halves going to even: 90.5 s
        ' becomes 90 and 91.5 s becomes 92. A period longer than Int32.MaxValue seconds throws
        ' OverflowException.
        iDurationSeconds = System.Convert.ToInt32(tsDuration.TotalSeconds)
        tsSmallStopLimit = cps.EventSmallStopMaxTime
        iSmallStopMaxSeconds = System.Convert.ToInt32(tsSmallStopLimit.TotalSeconds)
        eUtilizationRole = dp.UtilizationRoleId
        '
        '   Retrieve the most recently done Data Point (hopefully there's just one at this point)
        '
        oNewestDataPoint = GetNewestBaseDataPoint(dp)
        odi = Nothing
        oDataRecord = Nothing
        If oNewestDataPoint IsNot Nothing Then
            odi = oNewestDataPoint.GetDataItem
            oDataRecord = TryCast(oNewestDataPoint.DataRecord, MEvDataRecord)
        End If
        '
        Dim iNominalCycleTimeSeconds As Integer
        ' ProductionData is read here for every point, so it must not be Nothing. The part count
        ' and identifier columns rely on it too.
        iNominalCycleTimeSeconds = oPD.NominalCycleTimeInSeconds
        ' Only the Overrun role counts as an overrun, and the overrun time is the whole displayed
        ' duration.
        bOverrun = (eUtilizationRole = MEvConstants.EMEvUtilizationRoleId.Overrun)
        tsOverrun = tsDuration
        '
        Dim LoggedInUser As User = Nothing
        ' The logged-in user and the job number are looked up once per point. The Try methods fill
        ' the ByRef locals and report whether a value exists.
        Dim bUserLoggedIn As Boolean = dp.TryGetLoggedInUser(LoggedInUser)
        Dim strJobNumber As String = ""
        Dim bHasJobNumber As Boolean = dp.TryGetJobNumber(strJobNumber)
        '
        '   Iterate over each column in the table and build the create command
        '
        Dim iColumnCount As Integer
        iColumnCount = 0
        ' Columns are visited in the table's order, which fixes the order of both lists. The lists
        ' stay aligned because each included column appends to both.
        For Each col In ts.Columns
            Dim oTSC As OEETableStructure.ColumnId
            Dim strv As String
            Dim bInclude As Boolean
            '
            '   Confirm that this is a column with an entry
            '
            oTSC = TryCast(col.ColumnId, OEETableStructure.ColumnId)
            ' Columns whose id is not an OEE column id are left out of the INSERT, and so are
            ' auto-increment columns, which the database fills.
            If oTSC Is Nothing OrElse col.AutoIncrement Then Continue For
            '
            '   Initialize some test values
            '
            strv = ""
            ' A column is written unless its case clears bInclude.
            bInclude = True
            Dim strDisplayName As String
            strDisplayName = "" : Dim strOverrunInfoText As String : strOverrunInfoText = ""
            Dim strVersion As String
            strVersion = "" : Dim bRequested As Boolean
            bRequested = False : Dim iVersion As Integer : iVersion = 0

            '
            Dim iV As Integer
            If 1 = 1 Then
                ' Each case leaves strv as a ready SQL literal: numbers as bare digits, text
                ' through SQLQuote, flags through SQLBoolean and times through the date helpers.
                Select Case oTSC.Id
                    Case OEETableStructure.ColumnId.EColumnId.MachineId
                        iV = mt.Id : strv = iV.ToString
                    Case OEETableStructure.ColumnId.EColumnId.MachineName
                        strv = Common.SQLQuote(mt.Name)
                    Case OEETableStructure.ColumnId.EColumnId.ActiveSessionCount
                        ' The session count is the number of base points behind this by-days
                        ' point.
                        strv = iCount.ToString
                    Case OEETableStructure.ColumnId.EColumnId.ElapsedSeconds
                        strv = iDurationSeconds.ToString
                    Case OEETableStructure.ColumnId.EColumnId.TotalParts
                        iV = oPD.TotalParts : strv = iV.ToString
                        If eUtilizationRole = MEvConstants.EMEvUtilizationRoleId.Production Then
                            Debug.Print("Recorded parts = " & oPD.TotalParts.ToString)
                        End If
                    Case OEETableStructure.ColumnId.EColumnId.BadParts
                        iV = oPD.BadParts : strv = iV.ToString
                        If eUtilizationRole = MEvConstants.EMEvUtilizationRoleId.Production Then
                            Debug.Print("Recorded bad parts = " & oPD.BadParts.ToString)
                        End If
                    Case OEETableStructure.ColumnId.EColumnId.HasIdentifier
                        ' The flag is always written, True or False, while the identifier columns
                        ' after it are omitted when there is no identifier.
                        strv = Common.SQLBoolean(oPD.Identifier.HasIdentifier)
                    Case OEETableStructure.ColumnId.EColumnId.IdentifierRawText
                        bInclude = oPD.Identifier.HasIdentifier
                        If bInclude Then strv = Common.SQLQuote(oPD.Identifier.RawText)
                    Case OEETableStructure.ColumnId.EColumnId.IdentifierTypeId
                        bInclude = oPD.Identifier.HasIdentifier
                        ' Format "D" writes the enum's numeric value, not its name.
                        If bInclude Then strv = oPD.Identifier.TypeId.ToString("D")
                    Case OEETableStructure.ColumnId.EColumnId.IdentifierTypeName
                        bInclude = oPD.Identifier.HasIdentifier
                        If bInclude Then strv = Common.SQLQuote(oPD.Identifier.TypeName)
                    Case OEETableStructure.ColumnId.EColumnId.IdentifierDescription
                        bInclude = oPD.Identifier.HasIdentifier
                        If bInclude Then strv = Common.SQLQuote(oPD.Identifier.Description)
                    Case OEETableStructure.ColumnId.EColumnId.IdentifierText
                        bInclude = oPD.Identifier.HasIdentifier
                        If bInclude Then strv = Common.SQLQuote(oPD.Identifier.Text)
                    Case OEETableStructure.ColumnId.EColumnId.IdentifierVersion
                        ' The version column needs both an identifier and a version. And evaluates
                        ' both sides, which is harmless here.
                        bInclude = oPD.Identifier.HasIdentifier And oPD.Identifier.HasVersion
                        ' In a single-line If, every statement after Then, colons included,
                        ' belongs to the Then part, so iV and strv are both set only when bInclude
                        ' is True.
                        If bInclude Then iV = oPD.Identifier.Version : strv = iV.ToString
                    Case OEETableStructure.ColumnId.EColumnId.NominalCycleTimeInSeconds
                        strv = iNominalCycleTimeSeconds.ToString
                        '
                    Case OEETableStructure.ColumnId.EColumnId.NewestSessionItemId
                        ' 0 stands for "no newest session item".
                        If odi Is Nothing Then
                            strv = "0"
                        Else
                            iV = odi.BaseDataItemNumber : strv = iV.ToString
                        End If
                    Case OEETableStructure.ColumnId.EColumnId.NewestSessionItemName
                        If odi Is Nothing Then
                            strv = Common.SQLQuote("")
                        Else
                            strv = Common.SQLQuote(odi.BaseDataItemName)
                        End If
                    Case OEETableStructure.ColumnId.EColumnId.NewestSessionHasJobNumber
                        ' The flag comes from the newest session's data item, not from the point's
                        ' own job number lookup.
                        If odi Is Nothing Then
                            bRequested = False
                        Else
                            bRequested = odi.Properties.RequiresJobNumber
                        End If
                        strv = Common.SQLBoolean(bRequested)
                    Case OEETableStructure.ColumnId.EColumnId.NewestSessionJobNumber
                        strv = Common.SQLQuote("")
                        ' The newest session's job number is written only when its data item asks
                        ' for one and the record is present. Otherwise an empty quoted string is
                        ' written.
                        If (odi IsNot Nothing) AndAlso
                       (odi.Properties.RequiresJobNumber) AndAlso
                       (oDataRecord IsNot Nothing) Then
                            strv = Common.SQLQuote(oDataRecord.JobNumber)
                        End If
                    Case OEETableStructure.ColumnId.EColumnId.NewestSessionHasEstimatedCycleTime ' Cycle time is requested in this MTC for this job
                        If odi Is Nothing Then
                            bRequested = False
                        Else
                            bRequested = odi.Properties.RequiresCycleTime
                        End If
                        strv = Common.SQLBoolean(bRequested)
                    Case OEETableStructure.ColumnId.EColumnId.NewestSessionEstimatedCycleTimeSeconds ' Cycle time for this job, when requested
                        strv = "0"
                        ' The estimated cycle time follows the same rule, with 0 when it is not
                        ' requested or the record is missing.
                        If (odi IsNot Nothing) AndAlso
                        (odi.Properties.RequiresCycleTime) AndAlso
                        (oDataRecord IsNot Nothing) Then
                            iV = oDataRecord.EstimatedCycleTimeSeconds : strv = iV.ToString
                        End If
                    Case OEETableStructure.ColumnId.EColumnId.Finish
                        ' Finish uses EndTime while Start uses DisplayedStartTime. The date and
                        ' time-of-day columns below split the same pair of times.
                        strv = Common.SQLDateTime(dp.EndTime)
                    Case OEETableStructure.ColumnId.EColumnId.Start
                        strv = Common.SQLDateTime(dp.DisplayedStartTime)
                    Case OEETableStructure.ColumnId.EColumnId.RoleId
                        ' Lowercase "d" also writes the numeric value of the role.
                        strv = eUtilizationRole.ToString("d")
                    Case OEETableStructure.ColumnId.EColumnId.RoleName
                        ' The readable name comes from MakeColumnAndValueListsGetOEERoleName, for
                        ' example "Break" for PlannedDowntime.
                        strv = Common.SQLQuote(MakeColumnAndValueListsGetOEERoleName(eUtilizationRole))
                        '
                        '   MTC Machine Event data
                        '
                    Case OEETableStructure.ColumnId.EColumnId.MachineNameRoleName
                        ' Unlike RoleName this uses the enum name. A machine M1 in PlannedDowntime
                        ' gives 'M1:PlannedDowntime', not 'M1:Break'.
                        strv = Common.SQLQuote(mt.Name & ":" & eUtilizationRole.ToString)
                    Case OEETableStructure.ColumnId.EColumnId.StartDate
                        strv = Common.SQLDateOnly(dp.DisplayedStartTime)
                    Case OEETableStructure.ColumnId.EColumnId.StartTimeOfDay
                        strv = Common.SQLTimeOnly(dp.DisplayedStartTime)
                    Case OEETableStructure.ColumnId.EColumnId.FinishDate
                        strv = Common.SQLDateOnly(dp.EndTime)
                    Case OEETableStructure.ColumnId.EColumnId.FinishTimeOfDay
                        strv = Common.SQLTimeOnly(dp.EndTime)
                    Case OEETableStructure.ColumnId.EColumnId.IsUserLoggedIn
                        ' The flag is always written. The user id and name columns are written
                        ' only when a user is logged in.
                        strv = Common.SQLBoolean(bUserLoggedIn)
                    Case OEETableStructure.ColumnId.EColumnId.UserLoginId
                        bInclude = bUserLoggedIn
                        ' LoggedInUser is read only when the lookup succeeded, so it is never
                        ' dereferenced as Nothing here.
                        If bInclude Then iV = LoggedInUser.Id : strv = iV.ToString
                    Case OEETableStructure.ColumnId.EColumnId.UserLoginName
                        bInclude = bUserLoggedIn
                        If bInclude Then strv = Common.SQLQuote(LoggedInUser.Name)
                    Case OEETableStructure.ColumnId.EColumnId.HasJobNumber
                        strv = Common.SQLBoolean(bHasJobNumber)
                    Case OEETableStructure.ColumnId.EColumnId.JobNumber
                        bInclude = bHasJobNumber
                        ' The job number from the point's own lookup, which is separate from the
                        ' newest-session job number above.
                        If bInclude Then strv = Common.SQLQuote(strJobNumber)
                        '
                        '   Display name and overrun information texts
                        '
                    Case OEETableStructure.ColumnId.EColumnId.MachineNameRoleNameSessionItemName
                        If Not (odi Is Nothing) Then strDisplayName = odi.BaseDataItemName
                        ' With no newest data item the last part is empty, for example
                        ' 'M1:Production:'.
                        strv = Common.SQLQuote(mt.Name & ":" & eUtilizationRole.ToString & ":" & strDisplayName)
                    Case OEETableStructure.ColumnId.EColumnId.MachineRoleSessionIdTextVersion
                        If Not (odi Is Nothing) Then strDisplayName = odi.BaseDataItemName
                        If oPD.Identifier.HasIdentifier Then
                            strOverrunInfoText = oPD.Identifier.Text
                            If oPD.Identifier.HasVersion Then
                                iV = oPD.Identifier.Version : strVersion = iV.ToString
                            End If
                        End If
                        ' Missing parts stay empty but keep their colons. M1 in Overrun with item
                        ' Job, identifier text ABC and version 3 gives 'M1:Overrun:Job:ABC:3';
                        ' with no identifier it gives 'M1:Overrun:Job::'.
                        strv = Common.SQLQuote(mt.Name & ":" & eUtilizationRole.ToString & ":" & strDisplayName & ":" & strOverrunInfoText & ":" & strVersion)
                        '
                        '   Overrun columns, only filled in for the overrun roles
                        '
                    Case OEETableStructure.ColumnId.EColumnId.ExceedsNominalTime,
                     OEETableStructure.ColumnId.EColumnId.ExceedsNominalTimeCount,
                     OEETableStructure.ColumnId.EColumnId.ExcessTimeSeconds
                        ' The overrun columns are included only when the role is Overrun.
                        ' Information gives bOverrun = False, so for Information and every other
                        ' role the columns are omitted from the INSERT, not written as zero.
                        Select Case eUtilizationRole
                            Case MEvConstants.EMEvUtilizationRoleId.Information, MEvConstants.EMEvUtilizationRoleId.Overrun
                                bInclude = bOverrun
                            Case Else
                                bInclude = False
                        End Select
                        If bInclude Then
                            Select Case oTSC.Id
                                Case OEETableStructure.ColumnId.EColumnId.ExceedsNominalTime
                                    ' The columns are included only for Overrun, so this always
                                    ' writes the SQL true value.
                                    strv = Common.SQLBoolean(bOverrun)
                                Case OEETableStructure.ColumnId.EColumnId.ExcessTimeSeconds
                                    Dim dX As Double
                                    ' Unlike the whole seconds used elsewhere, this keeps the
                                    ' fraction, e.g. 95.5, formatted with the invariant culture.
                                    dX = tsOverrun.TotalSeconds
                                    strv = dX.ToString(System.Globalization.CultureInfo.InvariantCulture)
                                Case OEETableStructure.ColumnId.EColumnId.ExceedsNominalTimeCount
                                    ' When the point is not to be counted, the count column is
                                    ' omitted rather than written as 0. Otherwise it gets 1, so
                                    ' each counted overrun point adds one to a sum of the column.
                                    If dp.IncludeInOverrunCount Then
                                        Debug.Print("Recorded overrun count = 1")
                                        strv = "1"
                                    Else
                                        bInclude = False
                                    End If
                                Case Else
                            End Select
                        End If
                        '
                        '   Duration columns
                        '
                    Case OEETableStructure.ColumnId.EColumnId.IdleElapsedSeconds,
                             OEETableStructure.ColumnId.EColumnId.IdleSmallStopElapsedSeconds,
                             OEETableStructure.ColumnId.EColumnId.IdleLongStopElapsedSeconds,
                             OEETableStructure.ColumnId.EColumnId.InformationElapsedSeconds,
                             OEETableStructure.ColumnId.EColumnId.ProductionElapsedSeconds,
                             OEETableStructure.ColumnId.EColumnId.ProductionElapsedOverrunSeconds,
                             OEETableStructure.ColumnId.EColumnId.ProductionElapsedNominalSeconds,
                             OEETableStructure.ColumnId.EColumnId.InterruptedProductionElapsedSeconds,
                             OEETableStructure.ColumnId.EColumnId.PlannedDowntimeElapsedSeconds,
                             OEETableStructure.ColumnId.EColumnId.NotScheduledForWorkElapsedSeconds
                        ' Each duration column starts at "0", so unlike the overrun columns it is
                        ' always written.
                        strv = "0"
                        ' With no base points the whole period counts as a long stop, split by the
                        ' small stop limit. With a 300 s limit and a 180 s period, IdleElapsedSeconds
                        ' = 180, IdleSmallStopElapsedSeconds = 180 and IdleLongStopElapsedSeconds =
                        ' 0. A period of exactly 300 s goes to the small stop.
                        If iCount = 0 Then
                            Select Case oTSC.Id
                                Case OEETableStructure.ColumnId.EColumnId.IdleElapsedSeconds
                                    strv = iDurationSeconds.ToString
                                Case OEETableStructure.ColumnId.EColumnId.IdleSmallStopElapsedSeconds
                                    If tsDuration <= tsSmallStopLimit Then strv = iDurationSeconds.ToString Else strv = "0"
                                Case OEETableStructure.ColumnId.EColumnId.IdleLongStopElapsedSeconds
                                    If tsDuration > tsSmallStopLimit Then strv = iDurationSeconds.ToString Else strv = "0"
                            End Select
                        Else
                            ' With base points, the period's seconds go to the columns picked by
                            ' the role. Information fills InformationElapsedSeconds and
                            ' ProductionElapsedSeconds, Overrun fills ProductionElapsedSeconds and
                            ' ProductionElapsedOverrunSeconds, Production fills
                            ' ProductionElapsedNominalSeconds,
                            ' and the other listed roles fill their own column. Every other
                            ' duration column stays "0".
                            Select Case oTSC.Id
                                Case OEETableStructure.ColumnId.EColumnId.InformationElapsedSeconds
                                    Select Case eUtilizationRole
                                        Case MEvConstants.EMEvUtilizationRoleId.Information
                                            strv = iDurationSeconds.ToString
                                    End Select
                                Case OEETableStructure.ColumnId.EColumnId.InterruptedProductionElapsedSeconds
                                    Select Case eUtilizationRole
                                        Case MEvConstants.EMEvUtilizationRoleId.InterruptedProduction
                                            strv = iDurationSeconds.ToString
                                    End Select
                                Case OEETableStructure.ColumnId.EColumnId.NotScheduledForWorkElapsedSeconds
                                    Select Case eUtilizationRole
                                        Case MEvConstants.EMEvUtilizationRoleId.NotScheduledForWork
                                            strv = iDurationSeconds.ToString
                                    End Select
                                Case OEETableStructure.ColumnId.EColumnId.PlannedDowntimeElapsedSeconds
                                    Select Case eUtilizationRole
                                        Case MEvConstants.EMEvUtilizationRoleId.PlannedDowntime
                                            strv = iDurationSeconds.ToString
                                    End Select
                                Case OEETableStructure.ColumnId.EColumnId.ProductionElapsedSeconds
                                    Select Case eUtilizationRole
                                        Case MEvConstants.EMEvUtilizationRoleId.Information, MEvConstants.EMEvUtilizationRoleId.Overrun
                                            strv = iDurationSeconds.ToString
                                    End Select
                                Case OEETableStructure.ColumnId.EColumnId.ProductionElapsedOverrunSeconds
                                    Select Case eUtilizationRole
                                        Case MEvConstants.EMEvUtilizationRoleId.Overrun
                                            strv = iDurationSeconds.ToString
                                        Case Else
                                            strv = "0"
                                    End Select
                                Case OEETableStructure.ColumnId.EColumnId.ProductionElapsedNominalSeconds
                                    Select Case eUtilizationRole
                                        Case MEvConstants.EMEvUtilizationRoleId.Production
                                            strv = iDurationSeconds.ToString
                                        Case Else
                                            strv = "0"
                                    End Select
                                Case Else
                            End Select
                        End If
                End Select

            End If
            '
            '   Save the column name and Value
            '
            If bInclude Then
                ' The running number only labels the debug output line.
                iColumnCount = iColumnCount + 1
                Debug.Print(String.Format("{0}: {1} = {2}", iColumnCount, oTSC.Name, strv))
                ' A comma goes before every column after the first, in both lists at once, so
                ' names and values stay paired.
                If bNeedComma Then
                    strvl.Append(", ")
                    strcl.Append(", ")
                Else
                    bNeedComma = True
                End If
                ' Column names are delimited, and values are appended as already formatted.
                strcl.Append(Common.SQLDelimit(oTSC.Name))
                strvl.Append(strv)
                bRv = True
            End If
            '
        Next
        ' With no included column the lists are "()", and the False result makes the command
        ' builder throw.
        strColumnList = "(" & strcl.ToString & ")"
        strValueList = "(" & strvl.ToString & ")"
        '
        Return bRv
        '
    End Function


    ''' <summary>
    ''' Builds the column and value lists for one session row of the performance machine event table
    ''' from a session base point. The data record id and machine id go in as numbers, and Start and
    ''' Finish take the session's own bounds rather than the by-days point's. bdp must be a session
    ''' point with a data record, else ArgumentException. The lists and the result follow the same
    ''' joining rules as MakeColumnAndValueListsOEE.
    ''' </summary>
    Private Function MakeColumnAndValueListsPerformanceMachEv2(cps As ChartParameters,
                                                mt As MachineTool,
                                                ts As Table,
                                                dp As ChtByDaysDataPoint,
                                                bdp As ChtDataPoint,
                                                ByRef strColumnList As String,
                                                ByRef strValueList As String) As Boolean
        '
        Dim oDR As MEvDataRecord
        Dim strvl As StringBuilder
        Dim strcl As StringBuilder
        Dim bNeedComma As Boolean
        Dim bRv As Boolean
        '
        If ts Is Nothing Then Throw New ArgumentNullException("ts")
        If dp Is Nothing Then Throw New ArgumentNullException("dp")
        Dim oSDP As MEvSessionDataPoint
        ' TryCast yields Nothing for a base point of another type, which is rejected in the same
        ' way as a missing bdp.
        oSDP = TryCast(bdp, MEvSessionDataPoint)
        If oSDP Is Nothing Then Throw New ArgumentException("invalid parameter", "bdp")
        oDR = oSDP.EvDataRecord
        ' The data record supplies the row's record id.
        If oDR Is Nothing Then Throw New ArgumentException("invalid parameter: missing data record", "bdp")
        '
        strcl = New StringBuilder
        strvl = New StringBuilder
        bNeedComma = False
        bRv = False
        Dim iCount As Integer
        Dim oNewestDataPoint As ChtDataPoint
        Dim odi As MEvDataItem
        Dim oDataRecord As MEvDataRecord
        Dim oPD As OEEProductionData
        Dim bOverrun As Boolean
        Dim tsDuration As TimeSpan
        Dim tsOverrun As TimeSpan
        Dim iDurationSeconds As Integer
        Dim tsSmallStopLimit As TimeSpan
        Dim iSmallStopMaxSeconds As Integer
        Dim eUtilizationRole As MEvConstants.EMEvUtilizationRoleId
        '
        '   Set up locals to reflect candidate values
        '
        iCount = dp.BaseDataPoints.Points.Count
        oPD = dp.ProductionData
        tsDuration = dp.DisplayedDuration
        iDurationSeconds = System.Convert.ToInt32(tsDuration.TotalSeconds)
        tsSmallStopLimit = cps.EventSmallStopMaxTime
        iSmallStopMaxSeconds = System.Convert.ToInt32(tsSmallStopLimit.TotalSeconds)
        eUtilizationRole = dp.UtilizationRoleId
        '
        '   Retrieve the most recently done Data Point (hopefully there's just one at this point)
        '
        oNewestDataPoint = GetNewestBaseDataPoint(dp)
        odi = Nothing
        oDataRecord = Nothing
        If oNewestDataPoint IsNot Nothing Then
            odi = oNewestDataPoint.GetDataItem
            oDataRecord = TryCast(oNewestDataPoint.DataRecord, MEvDataRecord)
        End If
        '
        Dim iNominalCycleTimeSeconds As Integer
        iNominalCycleTimeSeconds = oPD.NominalCycleTimeInSeconds
        bOverrun = (eUtilizationRole = MEvConstants.EMEvUtilizationRoleId.Overrun)
        tsOverrun = tsDuration
        '
        '   Iterate over each column in the table and build the create command
        '
        Dim iColumnCount As Integer
        iColumnCount = 0
        For Each col In ts.Columns
            Dim oTSC As PerformanceMachEvTableStructure.ColumnId
            Dim strv As String
            Dim bInclude As Boolean
            '
            '   Confirm that this is a column with an entry
            '
            oTSC = TryCast(col.ColumnId, PerformanceMachEvTableStructure.ColumnId)
            ' Only performance machine event column ids are used; columns with other ids and
            ' auto-increment columns are skipped.
            If oTSC Is Nothing OrElse col.AutoIncrement Then Continue For
            '
            '   Initialize some test values
            '
            strv = ""
            bInclude = True
            Dim strDisplayName As String
            strDisplayName = "" : Dim strOverrunInfoText As String : strOverrunInfoText = ""
            Dim strVersion As String
            strVersion = "" : Dim bHasVersion As Boolean
            bHasVersion = False

            '
            Dim iV As Integer
            If 1 = 1 Then
                Select Case oTSC.Id
                    Case PerformanceMachEvTableStructure.ColumnId.EColumnId.DataRecordId
                        iV = oDR.Id : strv = iV.ToString
                    Case PerformanceMachEvTableStructure.ColumnId.EColumnId.MachineId
                        iV = mt.Id : strv = iV.ToString

                    Case PerformanceMachEvTableStructure.ColumnId.EColumnId.Finish
                        ' The session bounds, so each row covers one session rather than the whole
                        ' by-days period.
                        strv = Common.SQLDateTime(oSDP.SessionEnd)
                    Case PerformanceMachEvTableStructure.ColumnId.EColumnId.Start
                        strv = Common.SQLDateTime(oSDP.SessionStart)
                End Select

            End If
            '
            '   Save the column name and Value
            '
            If bInclude Then
                iColumnCount = iColumnCount + 1
                Debug.Print(String.Format("{0}: {1} = {2}", iColumnCount, oTSC.Name, strv))
                If bNeedComma Then
                    strvl.Append(", ")
                    strcl.Append(", ")
                Else
                    bNeedComma = True
                End If
                ' Same pairing as in the OEE builder: delimited name and formatted value, with a
                ' comma before every pair after the first.
                strcl.Append(Common.SQLDelimit(oTSC.Name))
                strvl.Append(strv)
                bRv = True
            End If
            '
        Next
        ' An empty result gives "()" lists and False.
        strColumnList = "(" & strcl.ToString & ")"
        strValueList = "(" & strvl.ToString & ")"
        '
        Return bRv
        '
    End Function

    ''' <summary>
    ''' Maps roles to the display names written in RoleName. Roles without a case, such as
    ''' Production or Information, fall back to the enum name.
    ''' </summary>
    Private Function MakeColumnAndValueListsGetOEERoleName(roleId As MEvConstants.EMEvUtilizationRoleId) As String
        '
        Dim strRv As String
        '
        Select Case roleId
            Case MEvConstants.EMEvUtilizationRoleId.InterruptedProduction : strRv = "Interrupt"
            Case MEvConstants.EMEvUtilizationRoleId.NotScheduledForWork : strRv = "Time Not Scheduled"
            Case MEvConstants.EMEvUtilizationRoleId.PlannedDowntime : strRv = "Break"
            Case MEvConstants.EMEvUtilizationRoleId.IdleLongStop : strRv = "Long Stop"
            Case MEvConstants.EMEvUtilizationRoleId.IdleSmallStop : strRv = "Small Stop"
            Case MEvConstants.EMEvUtilizationRoleId.IdleGeneric : strRv = "Idle"
            Case MEvConstants.EMEvUtilizationRoleId.Overrun : strRv = "Overrun"
            Case Else : strRv = roleId.ToString
        End Select
        '
        Return strRv
        '
    End Function
    '
    '   Return the newest base data point 
    '
    Private Function GetNewestBaseDataPoint(dp As ChtByDaysDataPoint) As ChtDataPoint
        '
        '   Return the most-recently created Data Point from the set
        '
        Dim iEnum As IEnumerator(Of ChtDataPoint) = Nothing
        Dim oDPrv As ChtDataPoint
        Dim oEnum As System.Collections.ObjectModel.ReadOnlyCollection(Of ChtDataPoint)
        Dim oDP As ChtDataPoint
        '
        If dp Is Nothing Then Return Nothing
        ' A missing or empty base set gives Nothing, which the callers treat as "no newest
        ' session".
        If dp.BaseDataPoints Is Nothing Then Return Nothing
        oEnum = dp.BaseDataPoints.Points
        oDPrv = Nothing
        If (oEnum.Count = 0) Then Return Nothing
        '
        '   Iterate over each item in the set and find the most recently created one
        '
        Try
            ' The enumerator is walked by hand so that the Finally block disposes it even when
            ' IsNewerThan throws.
            iEnum = oEnum.GetEnumerator
            While iEnum.MoveNext
                oDP = iEnum.Current
                ' The first point is compared with Nothing, so the result depends on how
                ' IsNewerThan treats Nothing. After that, a point replaces the kept one only when
                ' IsNewerThan returns True for it.
                If oDP.IsNewerThan(oDPrv) Then oDPrv = oDP
            End While
        Finally
            If iEnum IsNot Nothing Then iEnum.Dispose()
        End Try
        ' The kept point, or Nothing if no point ever passed the test.
        Return oDPrv
        '
    End Function

#End Region

#End Region

End Class
