' Reads an XML command file and turns it into a validated ChartParameters instance for one of five
' functions: chart display, report-data preprocessing, archive/purge, status export, and
' OEE/performance evaluation. Parse loads the document and picks the function from the root
' element name. It then hands the root to a per-function deserializer, which reads the attributes
' first (with a format-version gate) and then the child elements, and it accepts the result only
' if IsValid holds. Every property has a private setter, so only these deserializers fill it, and
' most setters clear a Validated flag so that IsValid recomputes its cached answer. The finished
' instance then serves as the run's DbConfiguration: it maps database kinds to connection strings,
' builds log paths and window titles, and produces the count, archive, purge and index SQL text,
' with per-threshold archive targets described by ArchiveConnectionDetails.
Imports System.Diagnostics.Debug
Imports Sfm800DbStructure
Imports Sfm800DbStructure.Common
Imports System.Text

Partial Public Class ChartParameters
    Inherits Sfm800DbStructure.DbConfiguration

    ''' <summary>
    ''' Root element names that Parse compares, ignoring case, against the document root to pick the
    ''' EFunction. An unrecognised root yields no instance at all, so a new function needs a
    ''' constant here, a branch in Parse and a case in Deserialize.
    ''' </summary>
    Private Const m_strcRootElementChart As String = "ShopChart"
    Private Const m_strcRootElementPP As String = "ShopPreprocessReportData"
    Private Const m_strcRootElementArchivePurge As String = "ShopArchivePurge"
    Private Const m_strcRootElementExportEventStatus As String = "ShopExportEventStatus"
    Private Const m_strcRootElementEvaluateOEEDataPerformanceData As String = "ShopEvaluateOEEDataPerformanceData"

    ''' <summary>
    ''' Names of child elements whose text content (XElement.Value, which joins all descendant text)
    ''' is copied into the matching property. Unlike the root names, these and the attribute names
    ''' below are matched through XName equality, which is exact and namespace-sensitive, so a
    ''' differently cased or namespaced element is silently ignored.
    ''' </summary>
    Private Const m_strcPrimaryConnectionString As String = "PrimaryConnectionString"
    Private Const m_strcHistoryConnectionString As String = "HistoryConnectionString"
    Private Const m_strcHistArchConnectionString As String = "HistArchConnectionString"
    Private Const m_strcArchivePurgeFileNameStatus As String = "ArchivePurgeFileNameStatus"
    Private Const m_strcArchivePurgeFileNameAbort As String = "ArchivePurgeFileNameAbort"

    ''' <summary>
    ''' Element names read only by the preprocess deserializer; the target connection string also
    ''' backs both target database kinds in ConnectionString.
    ''' </summary>
    Private Const m_strcTargetConnectionString As String = "TargetConnectionString"
    Private Const m_strcPreprocessFileNameStatus As String = "PreprocessFileName"
    Private Const m_strcPreprocessFileNameAbort As String = "PreprocessFileNameAbort"

    ''' <summary>
    ''' The archive/purge command carries an Action element; its attributes, named by the constants
    ''' below, select what to do and on which table and timestamp column.
    ''' </summary>
    Private Const m_strcAction As String = "Action"
    Private Const m_strcActionId As String = "Id"
    Private Const m_strcActionName As String = "Name"

    ''' <summary>
    ''' ThresholdDate is parsed with DateTime.TryParse under the current culture, so the same text
    ''' may read differently on machines with different regional settings.
    ''' </summary>
    Private Const m_strcThresholdDate As String = "ThresholdDate"
        Private Const m_strcDateTimeStampField As String = "DateTimeStampField"
        Private Const m_strcArchiveDataTypeId As String = "DataTypeId"
        Private Const m_strcArchiveDataTypeName As String = "DataTypeName"

        Private Const m_strcTableName As String = "TableName"
    Private Const m_strcSupportTableName As String = "SupportTableName"

    ''' <summary>
    ''' DatabaseDataPath also serves as DatabaseSupportFolder and is required by IsValid only for
    ''' archive/purge. LogFolder is the root under which GetLogPath builds per-function folders.
    ''' SignalFilename is read only by the export and evaluate deserializers.
    ''' </summary>
    Private Const m_strcDatabaseDataPathString As String = "DatabaseDataPath"
    Private Const m_strcLogFolderString As String = "LogFolder"
    Private Const m_strcSignalFilename As String = "SignalFilename"

    ''' <summary>
    ''' ChartType is an attribute of the chart root. The Filter element's Use attribute decides
    ''' whether its Report3Filter child is read at all.
    ''' </summary>
    Private Const m_strcChartTypeString As String = "ChartType"
    Private Const m_strcFilterString As String = "Filter"
    Private Const m_strcUseFilterString As String = "Use"

    Private Const m_strcReportFilterString As String = "Report3Filter"
    ''' <summary>
    ''' DbProviderId is the provider attribute name for the chart, export and evaluate roots; the
    ''' preprocess and archive/purge roots use SourceDbProviderId instead, and all of them land in
    ''' the same SourceDbProviderId property.
    ''' </summary>
    Private Const m_strcDbProviderIdString As String = "DbProviderId"

    Private Const m_strcPreprocessModeString As String = "PreprocessMode"

    Private Const m_strcSourceDbProviderIdString As String = "SourceDbProviderId"
    Private Const m_strcTargetDbProviderIdString As String = "TargetDbProviderId"
    ''' <summary>
    ''' FormatVersion is compared with the value ExpectedVersion picks for the function, as whole
    ''' strings ignoring case, so a partial value such as "8.0" does not match "8.0.0". The chart
    ''' format has its own expected value; the other four share one.
    ''' </summary>
    Private Const m_strcFormatVersionString As String = "FormatVersion"
    Private Const m_strcChartFormatVersionValue As String = "7.3.266"
    Private Const m_strcPreprocesOEEFormatVersionValue As String = "8.0.0"
    Private Const m_strcArchivePurgeFormatVersionValue As String = "8.0.0"
    Private Const m_strcExportEventStatusFormatVersionValue As String = "8.0.0"
    Private Const m_strcEvaluateOEEDataPerformanceDataFormatVersionValue As String = "8.0.0"
    ''' <summary>
    ''' ClientName and ClientVersion are trimmed on assignment and appear only in the
    ''' incompatibility message, naming the program that wrote the command file.
    ''' </summary>
    Private Const m_strcClientNameString As String = "ClientName"
    Private Const m_strcClientVersionString As String = "ClientVersion"

    ''' <summary>
    ''' Read as whole minutes by Integer.TryParse; text that is not an integer falls back to
    ''' m_intcEventSmallStopMaxTimeMinutesDefault.
    ''' </summary>
    Private Const m_strcEventSmallStopMaxTimeMinutes As String = "EventSmallStopMaxTimeMinutes"

    ''' <summary>
    ''' Element whose content is handed to CreateIndexKeyQuerySets.Deserialize; only the
    ''' archive/purge deserializer reads it.
    ''' </summary>
    Private Const m_strcCreateIndexKeyQuerySets As String = "CreateIndexKeyQuerySets"

    ''' <summary>
    ''' Status element, parsed into a ChartExportStatus by ParseStatus for the export and evaluate
    ''' functions; its StandardRowId and MachineId feed GetMachineName and the filter initialisers.
    ''' </summary>
    Private Const m_strcStatusString As String = "Status"

    ''' <summary>
    ''' Parsed as an integer and cast straight to EInstanceSemaphoreModeId without a range check, so
    ''' "1" gives Database and an unlisted number such as "7" is stored as is.
    ''' </summary>
    Private Const m_strcInstanceSemaphoreModeId As String = "InstanceSemaphoreModeId"

    ''' <summary>
    ''' The function a command file asks for, chosen from its root element. FunctionId defaults to
    ''' DisplayChart (0), and code throughout switches on it for the version, validation, log
    ''' folder, window title and connection mapping.
    ''' </summary>
    Public enum EFunction
        DisplayChart
        PreprocessReportData
        ArchivePurge
        ExportStatus
        EvaluateOEEDataPerformanceData
    End Enum

    ''' <summary>
    ''' Parsed from the Action element's Id attribute by name or number. A value Enum.Parse rejects
    ''' becomes Undefined (0), which IsValid refuses for archive/purge.
    ''' </summary>
    Public Enum EArchivePurgeActionId
        Undefined
        ArchiveData
        PurgeArchivedData
        PurgeData
    End Enum

    ''' <summary>
    ''' Parsed from the Action element's DataTypeId attribute the same way; Undefined, or any number
    ''' outside the list, fails IsValid for archive/purge.
    ''' </summary>
    Public Enum EArchiveDataTypeId
        Undefined
        NcFile
        Document
        Operation
        MachineEvent
    End Enum
    ''' <summary>
    ''' Backing field for SignalFile. It stays Nothing unless a SignalFilename element was read, and
    ''' while it is Nothing UpdateSignal does nothing.
    ''' </summary>
    Private _signalFile As InvokerSignalFile = Nothing

    ''' <summary>
    ''' Creates the signal file object for the current file name, stamped with dtmNow. It is called
    ''' from the SignalFilename setter, so each assignment replaces any earlier signal file.
    ''' </summary>
    Private Sub InitializeSignalFile(ByVal dtmNow As DateTime)
        Me.SignalFile = InvokerSignalFile.Create(Me.SignalFilename, dtmNow)

    End Sub
    ''' <summary>
    ''' Forwards a status update to the signal file when one exists and does nothing otherwise, so
    ''' callers can report progress without checking which function the command file named.
    ''' </summary>
    Public Sub UpdateSignal(statusId As InvokerSignalFile.EAutoProcessSignalStatusId,
                            statusDescription As String,
                            typeId As InvokerSignalFile.EUpdateMode,
                            Optional prefixId As InvokerSignalFile.EPrefixTypeId = InvokerSignalFile.EPrefixTypeId.Use)
        If (Me.SignalFile IsNot Nothing) Then
            Me.SignalFile.Update(statusId, statusDescription, typeId, prefixId)
        End If
    End Sub
    Public Property SignalFile As InvokerSignalFile
        Get
            Return Me._signalFile
        End Get
        Private Set(value As InvokerSignalFile)
            Me._signalFile = value
        End Set
    End Property
    ''' <summary>
    ''' Entry point: loads the XML command file, chooses the deserializer from the root element
    ''' name, and returns the instance only when it deserializes and passes IsValid. Every failure
    ''' ends in Nothing: an unreadable file, an unknown root, a version mismatch or invalid content.
    ''' Load errors and version mismatches are also shown in a message box first, so callers need
    ''' only test for Nothing.
    ''' </summary>
    Public Shared Function Parse(strFileName As String) As ChartParameters
        Dim xdCp As XDocument
        Dim cpsType As ChartParameters = Nothing
        ' OpenCommandFile returns Nothing for an empty name or a load failure, after reporting the
        ' failure itself.
        xdCp = ChartParameters.OpenCommandFile(strFileName)
        If xdCp Is Nothing Then
            Return Nothing
        End If
        ' Root names are compared ignoring case here, unlike the exact matching of child names
        ' inside the deserializers.
        If xdCp.Root.Name.ToString().Equals(ChartParameters.m_strcRootElementChart, StringComparison.InvariantCultureIgnoreCase) Then
            cpsType = ChartParameters.Deserialize(ChartParameters.EFunction.DisplayChart, xdCp.Root)

        ElseIf xdCp.Root.Name.ToString().Equals(ChartParameters.m_strcRootElementPP, StringComparison.InvariantCultureIgnoreCase) Then
            cpsType = ChartParameters.Deserialize(ChartParameters.EFunction.PreprocessReportData, xdCp.Root)
        ElseIf xdCp.Root.Name.ToString().Equals(ChartParameters.m_strcRootElementArchivePurge, StringComparison.InvariantCultureIgnoreCase) Then
            cpsType = ChartParameters.Deserialize(ChartParameters.EFunction.ArchivePurge, xdCp.Root)
        ElseIf xdCp.Root.Name.ToString().Equals(ChartParameters.m_strcRootElementExportEventStatus, StringComparison.InvariantCultureIgnoreCase) Then
            cpsType = ChartParameters.Deserialize(ChartParameters.EFunction.ExportStatus, xdCp.Root)
        ElseIf xdCp.Root.Name.ToString().Equals(ChartParameters.m_strcRootElementEvaluateOEEDataPerformanceData, StringComparison.InvariantCultureIgnoreCase) Then
            cpsType = ChartParameters.Deserialize(ChartParameters.EFunction.EvaluateOEEDataPerformanceData, xdCp.Root)
        End If
        ' The deserializers may already have returned Nothing (version mismatch, failed filter or
        ' status); otherwise IsValid is the final gate, either computed now or taken from its
        ' cached result.
        If (cpsType IsNot Nothing) Then
            If cpsType.IsValid Then
                Return cpsType
            Else
                Return Nothing
            End If
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Creates the instance and sets FunctionId before dispatching, because ExpectedVersion,
    ''' IsValidVersion and IsValid all branch on it while the deserializer runs. A Nothing root
    ''' yields Nothing.
    ''' </summary>
    Private Shared Function Deserialize(fid As ChartParameters.EFunction, root As XElement) As ChartParameters
        Dim cps As New ChartParameters
        If (root Is Nothing) Then
            Return Nothing

        End If
        cps.FunctionId = fid
        Select Case fid
            Case EFunction.DisplayChart
                Return DeserializeChart(cps, root)
            Case EFunction.PreprocessReportData
                Return DeserializePreprocessReportData(cps, root)
            Case EFunction.ArchivePurge
                Return DeserializeArchivePurge(cps, root)
            Case EFunction.ExportStatus
                Return DeserializeExportStatus(cps, root)
            Case EFunction.EvaluateOEEDataPerformanceData
                Return DeserializeEvaluateOEEDataPerformanceData(cps, root)

        End Select
        Return Nothing

    End Function
    ''' <summary>
    ''' Reads an archive/purge command. Root attributes give the provider, version and client; child
    ''' elements give the Action, the history and archive connection strings, the paths, the
    ''' status/abort file names and the index-key query sets. Attributes are read first so that the
    ''' version gate can stop before any element is touched.
    ''' </summary>
    Private Shared Function DeserializeArchivePurge(cps As ChartParameters, root As XElement) As ChartParameters
        Dim strError As StringBuilder
        If ((cps Is Nothing) OrElse (root Is Nothing)) Then
            Return Nothing
        End If
        Dim dtmValue As DateTime = DateTime.MinValue
        ' Among elements, a later one overwrites an earlier one with the same name; attributes
        ' cannot repeat in well-formed XML.
        For Each aChild As XAttribute In root.Attributes()
            Dim strLocalName As XName
            strLocalName = aChild.Name
            If (strLocalName = ChartParameters.m_strcSourceDbProviderIdString) Then
                Try
                    ' Enum.Parse accepts either the member name (case-sensitive here) or a number.
                    ' A number outside the enum still parses, which is why IsValid checks
                    ' IsDefined. An unparsable value leaves provider 0, which IsValid rejects.
                    cps.SourceDbProviderId = System.Enum.Parse(GetType(Sfm800DbStructure.DbConfiguration.EProvider), aChild.Value)
                Catch ex As Exception
                    cps.SourceDbProviderId = 0
                End Try
            ElseIf (strLocalName = ChartParameters.m_strcFormatVersionString) Then
                cps.FormatVersion = aChild.Value
            ElseIf (strLocalName = ChartParameters.m_strcClientNameString) Then
                cps.ClientName = aChild.Value
            ElseIf (strLocalName = ChartParameters.m_strcClientVersionString) Then
                cps.ClientVersion = aChild.Value
            End If
        Next
        ' The version gate runs only when a non-blank FormatVersion attribute was present; a
        ' command file without one skips it. On a mismatch the user is told which versions differ
        ' and the method returns Nothing, which Parse passes on.
        If ((cps.FormatVersion.Length > 0) AndAlso (Not cps.IsValidVersion)) Then
            strError = New StringBuilder
            strError.AppendFormat("{0} version {1} is not compatible with {2} version {3}. " & vbCrLf & vbCrLf &
                              "{2} specified Process OEE command format version {4}, " &
                              "but {0} requires Process OEE command format version {5}." & vbCrLf & vbCrLf &
                              "Please upgrade or replace {0} with the version that you received " &
                              "with the {2} version {3} installation set",
                              My.Application.Info.Title, My.Application.Info.Version,
                              cps.ClientName, cps.ClientVersion,
                              cps.FormatVersion, cps.ExpectedVersion)
            MsgBox(strError.ToString())
            Return Nothing
        End If
        For Each eThis As XElement In root.Elements
            Dim strLocalName As XName = eThis.Name
            ' The attributes of every Action element are applied in turn, so with several Action
            ' elements each attribute keeps the last value seen.
            If (strLocalName = m_strcAction) Then
                For Each attrThis As XAttribute In eThis.Attributes
                    Dim strAttrLocalName As XName = attrThis.Name
                    If (strAttrLocalName = m_strcActionId) Then
                        Try
                            cps.ArchivePurgeAction = System.Enum.Parse(GetType(EArchivePurgeActionId), attrThis.Value)
                        Catch ex As Exception
                            cps.ArchivePurgeAction = EArchivePurgeActionId.Undefined
                        End Try
                    ElseIf (strAttrLocalName = m_strcActionName) Then
                        cps.ArchivePurgeActionName = attrThis.Value
                    ElseIf (strAttrLocalName = m_strcThresholdDate) Then
                        ' An unparsable date leaves DateTime.MinValue, the value IsValid treats as
                        ' missing.
                        If (DateTime.TryParse(attrThis.Value, dtmValue)) Then
                            cps.ThresholdDate = dtmValue
                        Else
                            cps.ThresholdDate = DateTime.MinValue
                        End If
                    ElseIf (strAttrLocalName = m_strcDateTimeStampField) Then
                        cps.DateTimeStampField = attrThis.Value
                    ElseIf (strAttrLocalName = m_strcArchiveDataTypeId) Then
                        Try
                            cps.ArchiveDataTypeId = System.Enum.Parse(GetType(EArchiveDataTypeId), attrThis.Value)
                        Catch ex As Exception
                            cps.ArchiveDataTypeId = EArchiveDataTypeId.Undefined
                        End Try
                    ElseIf (strAttrLocalName = m_strcArchiveDataTypeName) Then
                        cps.ArchiveDataTypeName = attrThis.Value
                    ElseIf (strAttrLocalName = ChartParameters.m_strcTableName) Then
                        ' TableName is the source table for counting, archiving and purging; a
                        ' non-blank SupportTableName makes GetArchiveConnectionDetails report a
                        ' support table.
                        cps.TableName = attrThis.Value
                    ElseIf (strAttrLocalName = ChartParameters.m_strcSupportTableName) Then
                        cps.SupportTableName = attrThis.Value
                    End If
                Next
            ElseIf (strLocalName = m_strcHistoryConnectionString) Then
                cps.HistoryConnectionString = eThis.Value
            ElseIf (strLocalName = ChartParameters.m_strcDatabaseDataPathString) Then
                    cps.DatabaseDataPath = eThis.Value
                ElseIf (strLocalName = ChartParameters.m_strcLogFolderString) Then
                    cps.LogFolder = eThis.Value
            ElseIf (strLocalName = ChartParameters.m_strcHistArchConnectionString) Then
                cps.HistArchConnectionString = eThis.Value
            ElseIf (strLocalName = ChartParameters.m_strcArchivePurgeFileNameStatus) Then
                cps.ArchivePurgeFileNameStatus = eThis.Value
            ElseIf (strLocalName = ChartParameters.m_strcArchivePurgeFileNameAbort) Then
                cps.ArchivePurgeFileNameAbort = eThis.Value
            ElseIf (strLocalName = ChartParameters.m_strcCreateIndexKeyQuerySets) Then
                ChartParameters.DeserializeCreateIndexKeyQuerySets(cps, eThis)
            End If

        Next
        ' Archive/purge never reads a Filter element; an empty filter is installed so that members
        ' which dereference Filter do not meet Nothing.
        If (cps.Filter Is Nothing) Then
            cps.Filter = ChartFilter.CreateEmpty
        End If
        Return cps
    End Function
    ''' <summary>
    ''' Loads the query sets from the element. When that succeeds, it drops any flattened query list
    ''' so that GetArchiveDataCreateIndexKeyQueryList rebuilds it from the new sets on next use.
    ''' </summary>
    Private Shared Sub DeserializeCreateIndexKeyQuerySets(cps As ChartParameters, e As XElement)
        If (cps.CreateIndexKeyQuerySets.Deserialize(e)) Then
            cps.CreateIndexKeyQueries = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Reads a chart command: the ChartType, provider, version and client attributes, then the
    ''' connection strings, paths and the Filter element. A Filter element that fails ParseFilter
    ''' aborts with Nothing.
    ''' </summary>
    Private Shared Function DeserializeChart(cps As ChartParameters, root As XElement) As ChartParameters
        Dim strError As StringBuilder
        If ((cps Is Nothing) OrElse (root Is Nothing)) Then
            Return Nothing
        End If

        For Each aChild As XAttribute In root.Attributes()
            Dim strLocalName As XName
            strLocalName = aChild.Name
            If (strLocalName = m_strcChartTypeString) Then
                Try
                    ' Names such as CellTotal parse to the same numbers as DncFileDownload and its
                    ' neighbours, because those members are aliases in EChartType.
                    cps.ChartType = System.Enum.Parse(GetType(EChartType), aChild.Value)
                Catch ex As Exception
                    cps.ChartType = EChartType.Undefined
                End Try
            ElseIf (strLocalName = m_strcDbProviderIdString) Then
                Try
                    cps.SourceDbProviderId = System.Enum.Parse(GetType(Sfm800DbStructure.DbConfiguration.EProvider), aChild.Value)
                Catch ex As Exception
                    cps.SourceDbProviderId = 0
                End Try
            ElseIf (strLocalName = m_strcFormatVersionString) Then
                cps.FormatVersion = aChild.Value
            ElseIf (strLocalName = m_strcClientNameString) Then
                cps.ClientName = aChild.Value
            ElseIf (strLocalName = m_strcClientVersionString) Then
                cps.ClientVersion = aChild.Value
            End If
        Next
        If ((cps.FormatVersion.Length > 0) AndAlso (Not cps.IsValidVersion)) Then
            strError = New StringBuilder
            strError.AppendFormat("{0} version {1} is not compatible with {2} version {3}. " & vbCrLf & vbCrLf &
                              "{2} specified chart format version {4}, " &
                              "but {0} requires chart format version {5}." & vbCrLf & vbCrLf &
                              "Please upgrade or replace {0} with the version that you received " &
                              "with the {2} version {3} installation set",
                              My.Application.Info.Title, My.Application.Info.Version,
                              cps.ClientName, cps.ClientVersion,
                              cps.FormatVersion, cps.ExpectedVersion)
            MsgBox(strError.ToString())
            Return Nothing
        End If

        For Each eThis As XElement In root.Elements
            Dim strLocalName As XName = eThis.Name
            If (strLocalName = m_strcPrimaryConnectionString) Then
                cps.PrimaryConnectionString = eThis.Value
            ElseIf (strLocalName = m_strcHistoryConnectionString) Then
                cps.HistoryConnectionString = eThis.Value
            ElseIf (strLocalName = ChartParameters.m_strcDatabaseDataPathString) Then
                cps.DatabaseDataPath = eThis.Value
            ElseIf (strLocalName = ChartParameters.m_strcLogFolderString) Then
                cps.LogFolder = eThis.Value
            ElseIf (strLocalName = m_strcFilterString) Then
                ' The shared modUtility.Parameters slot is pointed at this instance before the
                ' filter is parsed, and it keeps that reference even when parsing then fails.
                modUtility.Parameters = cps
                ' ParseFilter returns IsValid, which for a chart needs the provider,
                ' PrimaryConnectionString and HistoryConnectionString already set. The Filter
                ' element must therefore follow those elements in the file; placed before them, it
                ' makes the whole chart command fail.
                If (Not ChartParameters.ParseFilter(cps, eThis)) Then
                    Return Nothing
                End If
            End If
        Next
        ' Without a Filter element, or with Use false, an empty filter is installed so that Filter
        ' is never Nothing for a chart.
        If (cps.Filter Is Nothing) Then
            cps.Filter = ChartFilter.CreateEmpty
        End If

        Return cps
    End Function

    ''' <summary>
    ''' Reads an evaluation command. Attributes give the provider, version, client, small-stop
    ''' length and semaphore mode; elements give the connection strings, paths, signal file name,
    ''' the Status element and an optional Filter. Afterwards it builds the evaluation filter from
    ''' the status and any filter read.
    ''' </summary>
    Private Shared Function DeserializeEvaluateOEEDataPerformanceData(cps As ChartParameters, root As XElement) As ChartParameters
        Dim strError As StringBuilder
        Dim intValue As Integer
        If ((cps Is Nothing) OrElse (root Is Nothing)) Then
            Return Nothing
        End If
        intValue = 0
        For Each aChild As XAttribute In root.Attributes()
            Dim strLocalName As XName
            strLocalName = aChild.Name
            If (strLocalName = m_strcDbProviderIdString) Then
                Try
                    cps.SourceDbProviderId = System.Enum.Parse(GetType(Sfm800DbStructure.DbConfiguration.EProvider), aChild.Value)
                Catch ex As Exception
                    cps.SourceDbProviderId = 0
                End Try
            ElseIf (strLocalName = ChartParameters.m_strcFormatVersionString) Then
                cps.FormatVersion = aChild.Value
            ElseIf (strLocalName = ChartParameters.m_strcClientNameString) Then
                cps.ClientName = aChild.Value
            ElseIf (strLocalName = ChartParameters.m_strcClientVersionString) Then
                cps.ClientVersion = aChild.Value
            ElseIf (strLocalName = m_strcEventSmallStopMaxTimeMinutes) Then
                ' A negative integer is accepted as is; for example "-3" gives minus three
                ' minutes, since no range check follows.
                If (Integer.TryParse(aChild.Value, intValue)) Then
                    cps.EventSmallStopMaxTime = TimeSpan.FromMinutes(intValue)
                Else
                    cps.EventSmallStopMaxTime = System.TimeSpan.FromMinutes(m_intcEventSmallStopMaxTimeMinutesDefault)
                End If
            ElseIf (strLocalName = m_strcInstanceSemaphoreModeId) Then
                ' intValue is reused across attributes; it matters only after a successful
                ' TryParse, which overwrites it.
                If (Integer.TryParse(aChild.Value, intValue)) Then
                    cps.InstanceSemaphoreModeId = CType(intValue, ChartParameters.EInstanceSemaphoreModeId)
                Else
                    cps.InstanceSemaphoreModeId = ChartParameters.InstanceSemaphoreModeIdDefault
                End If
            End If
        Next
        If ((cps.FormatVersion.Length > 0) AndAlso (Not cps.IsValidVersion)) Then
            strError = New StringBuilder
            strError.AppendFormat("{0} version {1} is not compatible with {2} version {3}. " & vbCrLf & vbCrLf &
                              "{2} specified Process OEE command format version {4}, " &
                              "but {0} requires Process OEE command format version {5}." & vbCrLf & vbCrLf &
                              "Please upgrade or replace {0} with the version that you received " &
                              "with the {2} version {3} installation set",
                              My.Application.Info.Title, My.Application.Info.Version,
                              cps.ClientName, cps.ClientVersion,
                              cps.FormatVersion, cps.ExpectedVersion)
            MsgBox(strError.ToString())
            Return Nothing
        End If
        ' Element order matters here as in the chart path. Status and Filter are each followed by
        ' an IsValid check, so PrimaryConnectionString and HistoryConnectionString must come
        ' before them.
        For Each eThis As XElement In root.Elements
            Dim strLocalName As XName = eThis.Name
            If (strLocalName = m_strcPrimaryConnectionString) Then
                cps.PrimaryConnectionString = eThis.Value
            ElseIf (strLocalName = ChartParameters.m_strcDatabaseDataPathString) Then
                cps.DatabaseDataPath = eThis.Value
            ElseIf (strLocalName = ChartParameters.m_strcLogFolderString) Then
                cps.LogFolder = eThis.Value
            ElseIf (strLocalName = m_strcSignalFilename) Then
                ' Setting SignalFilename creates the signal file object at once, so a later
                ' SignalFilename element replaces the earlier one.
                cps.SignalFilename = eThis.Value
            ElseIf (strLocalName = m_strcHistoryConnectionString) Then
                cps.HistoryConnectionString = eThis.Value
            ElseIf (strLocalName = m_strcStatusString) Then
                modUtility.Parameters = cps
                ' ParseStatus stores the parsed ChartExportStatus and reports IsValid; a false
                ' result aborts the command.
                If (Not ChartParameters.ParseStatus(cps, eThis)) Then
                    Return Nothing
                End If
            ElseIf (strLocalName = m_strcFilterString) Then
                modUtility.Parameters = cps
                If (Not ChartParameters.ParseFilter(cps, eThis)) Then
                    Return Nothing
                End If
            End If
        Next
        ' Runs after all elements, whatever they contained. It reads Status.MachineId, so a Status
        ' element is required in practice, and its Boolean result is not checked here. This path
        ' installs no empty default Filter; Filter holds whatever the initialiser or ParseFilter
        ' left.
        cps.InitializeEvaluateOEEDataPerformanceDataFilter()
        Return cps
    End Function
    ''' <summary>
    ''' Reads an export-status command: the same attributes as evaluation, then the connection
    ''' strings, paths, signal file name and Status. No Filter element is read. An empty filter is
    ''' installed, and InitializeExportEventStatusFilter can later replace it with one built for a
    ''' chosen time span.
    ''' </summary>
    Private Shared Function DeserializeExportStatus(cps As ChartParameters, root As XElement) As ChartParameters
        Dim strError As StringBuilder
        Dim intValue As Integer
        If ((cps Is Nothing) OrElse (root Is Nothing)) Then
            Return Nothing
        End If
        intValue = 0
        For Each aChild As XAttribute In root.Attributes()
            Dim strLocalName As XName
            strLocalName = aChild.Name
            If (strLocalName = m_strcDbProviderIdString) Then
                Try
                    cps.SourceDbProviderId = System.Enum.Parse(GetType(Sfm800DbStructure.DbConfiguration.EProvider), aChild.Value)
                Catch ex As Exception
                    cps.SourceDbProviderId = 0
                End Try
            ElseIf (strLocalName = ChartParameters.m_strcFormatVersionString) Then
                cps.FormatVersion = aChild.Value
            ElseIf (strLocalName = ChartParameters.m_strcClientNameString) Then
                cps.ClientName = aChild.Value
            ElseIf (strLocalName = ChartParameters.m_strcClientVersionString) Then
                cps.ClientVersion = aChild.Value
            ElseIf (strLocalName = m_strcEventSmallStopMaxTimeMinutes) Then
                If (Integer.TryParse(aChild.Value, intValue)) Then
                    cps.EventSmallStopMaxTime = TimeSpan.FromMinutes(intValue)
                Else
                    cps.EventSmallStopMaxTime = System.TimeSpan.FromMinutes(m_intcEventSmallStopMaxTimeMinutesDefault)
                End If
            ElseIf (strLocalName = m_strcInstanceSemaphoreModeId) Then
                If (Integer.TryParse(aChild.Value, intValue)) Then
                    cps.InstanceSemaphoreModeId = CType(intValue, ChartParameters.EInstanceSemaphoreModeId)
                Else
                    cps.InstanceSemaphoreModeId = ChartParameters.InstanceSemaphoreModeIdDefault
                End If
            End If
        Next
        If ((cps.FormatVersion.Length > 0) AndAlso (Not cps.IsValidVersion)) Then
            strError = New StringBuilder
            strError.AppendFormat("{0} version {1} is not compatible with {2} version {3}. " & vbCrLf & vbCrLf &
                              "{2} specified Process OEE command format version {4}, " &
                              "but {0} requires Process OEE command format version {5}." & vbCrLf & vbCrLf &
                              "Please upgrade or replace {0} with the version that you received " &
                              "with the {2} version {3} installation set",
                              My.Application.Info.Title, My.Application.Info.Version,
                              cps.ClientName, cps.ClientVersion,
                              cps.FormatVersion, cps.ExpectedVersion)
            MsgBox(strError.ToString())
            Return Nothing
        End If
        For Each eThis As XElement In root.Elements
            Dim strLocalName As XName = eThis.Name
            If (strLocalName = m_strcPrimaryConnectionString) Then
                cps.PrimaryConnectionString = eThis.Value
            ElseIf (strLocalName = ChartParameters.m_strcDatabaseDataPathString) Then
                cps.DatabaseDataPath = eThis.Value
            ElseIf (strLocalName = ChartParameters.m_strcLogFolderString) Then
                cps.LogFolder = eThis.Value
            ElseIf (strLocalName = m_strcSignalFilename) Then
                cps.SignalFilename = eThis.Value
            ElseIf (strLocalName = m_strcHistoryConnectionString) Then
                cps.HistoryConnectionString = eThis.Value
            ElseIf (strLocalName = m_strcStatusString) Then
                modUtility.Parameters = cps
                If (Not ChartParameters.ParseStatus(cps, eThis)) Then
                    Return Nothing
                End If
            End If
        Next
        If (cps.Filter Is Nothing) Then
            cps.Filter = ChartFilter.CreateEmpty
        End If
        Return cps
    End Function

    ''' <summary>
    ''' Reads a preprocess command. Attributes give the mode, the source and target providers,
    ''' version, client and small-stop length; elements give the primary, history and target
    ''' connection strings, the status/abort file names and an optional Filter. The target provider
    ''' is read only here and checked by IsValid only for this function.
    ''' </summary>
    Private Shared Function DeserializePreprocessReportData(cps As ChartParameters, root As XElement) As ChartParameters
        Dim strError As StringBuilder
        Dim intValue As Integer
        If ((cps Is Nothing) OrElse (root Is Nothing)) Then
            Return Nothing
        End If
        intValue = 0
        For Each aChild As XAttribute In root.Attributes
            Dim strLocalName As XName
            strLocalName = aChild.Name
            If (strLocalName = m_strcPreprocessModeString) Then
                Try
                    ' OeeReport and PerformanceReport are aliases, so they parse to OverallOEE and
                    ' Performance.
                    cps.PreprocessMode = System.Enum.Parse(GetType(ChartParameters.EPreprocessMode), aChild.Value)
                Catch ex As Exception
                    cps.PreprocessMode = EPreprocessMode.Undefined
                End Try
            ElseIf (strLocalName = m_strcSourceDbProviderIdString) Then
                Try
                    cps.SourceDbProviderId = System.Enum.Parse(GetType(Sfm800DbStructure.DbConfiguration.EProvider), aChild.Value)
                Catch ex As Exception
                    cps.SourceDbProviderId = 0
                End Try
            ElseIf (strLocalName = m_strcTargetDbProviderIdString) Then
                Try
                    cps.TargetDbProviderId = System.Enum.Parse(GetType(Sfm800DbStructure.DbConfiguration.EProvider), aChild.Value)
                Catch ex As Exception
                    cps.TargetDbProviderId = 0
                End Try
            ElseIf (strLocalName = m_strcFormatVersionString) Then
                cps.FormatVersion = aChild.Value
            ElseIf (strLocalName = m_strcClientNameString) Then
                cps.ClientName = aChild.Value
            ElseIf (strLocalName = m_strcClientVersionString) Then
                cps.ClientVersion = aChild.Value
            ElseIf (strLocalName = m_strcEventSmallStopMaxTimeMinutes) Then
                If (Integer.TryParse(aChild.Value, intValue)) Then
                    cps.EventSmallStopMaxTime = TimeSpan.FromMinutes(intValue)
                Else
                    cps.EventSmallStopMaxTime = System.TimeSpan.FromMinutes(m_intcEventSmallStopMaxTimeMinutesDefault)
                End If
            End If
        Next
        If ((cps.FormatVersion.Length > 0) AndAlso (Not cps.IsValidVersion)) Then
            strError = New StringBuilder
            strError.AppendFormat("{0} version {1} is not compatible with {2} version {3}. " & vbCrLf & vbCrLf &
                              "{2} specified Process OEE command format version {4}, " &
                              "but {0} requires Process OEE command format version {5}." & vbCrLf & vbCrLf &
                              "Please upgrade or replace {0} with the version that you received " &
                              "with the {2} version {3} installation set",
                              My.Application.Info.Title, My.Application.Info.Version,
                              cps.ClientName, cps.ClientVersion,
                              cps.FormatVersion, cps.ExpectedVersion)
            MsgBox(strError.ToString())
            Return Nothing
        End If
        For Each eThis As XElement In root.Elements
            Dim strLocalName As XName = eThis.Name
            If (strLocalName = m_strcPrimaryConnectionString) Then
                cps.PrimaryConnectionString = eThis.Value
            ElseIf (strLocalName = ChartParameters.m_strcDatabaseDataPathString) Then
                cps.DatabaseDataPath = eThis.Value
            ElseIf (strLocalName = ChartParameters.m_strcLogFolderString) Then
                cps.LogFolder = eThis.Value
            ElseIf (strLocalName = ChartParameters.m_strcHistoryConnectionString) Then
                cps.HistoryConnectionString = eThis.Value
            ElseIf (strLocalName = ChartParameters.m_strcTargetConnectionString) Then
                cps.TargetConnectionString = eThis.Value
            ElseIf (strLocalName = ChartParameters.m_strcPreprocessFileNameStatus) Then
                cps.PreprocessFileNameStatus = eThis.Value
            ElseIf (strLocalName = ChartParameters.m_strcPreprocessFileNameAbort) Then
                cps.PreprocessFileNameAbort = eThis.Value
            ElseIf (strLocalName = m_strcFilterString) Then
                modUtility.Parameters = cps
                ' For preprocessing, IsValid at this point also needs TargetConnectionString, both
                ' preprocess file names and a defined PreprocessMode. Every one of those must
                ' therefore appear before the Filter element.
                If (Not ChartParameters.ParseFilter(cps, eThis)) Then
                    Return Nothing
                End If
            End If
        Next
        If (cps.Filter Is Nothing) Then
            cps.Filter = ChartFilter.CreateEmpty
        End If
        Return cps
    End Function
    ''' <summary>
    ''' Applies a Filter element: reads its Use attribute and, only when it is true, builds Filter
    ''' from each Report3Filter child using PrimaryConnectionString. It returns IsValid so that the
    ''' caller can abort; Nothing arguments return False.
    ''' </summary>
    Private Shared Function ParseFilter(cps As ChartParameters, eThis As XElement) As Boolean
        If ((cps Is Nothing) OrElse (eThis Is Nothing)) Then
            Return False
        End If
        ' The attribute is read through GetAttributeBoolean. With Use false, the children are
        ' skipped and Filter stays as it was.
        cps.UseFilter = GetAttributeBoolean(eThis, m_strcUseFilterString)
        If (cps.UseFilter) Then
            For Each e As XElement In eThis.Elements
                Dim eName As XName = e.Name
                ' With several Report3Filter children, the last one wins.
                If (eName = m_strcReportFilterString) Then
                    cps.Filter = ChartFilter.FromXmlElement(cps.PrimaryConnectionString, e)
                End If
            Next
        End If
        Return cps.IsValid

    End Function
    ''' <summary>
    ''' Replaces Status with a ChartExportStatus built from the element, then reports IsValid so the
    ''' caller can exit early. Nothing arguments return False.
    ''' </summary>
    Private Shared Function ParseStatus(cps As ChartParameters, eThis As XElement) As Boolean
        If ((cps Is Nothing) OrElse (eThis Is Nothing)) Then
            Return False
        End If
        cps.Status = ChartExportStatus.FromXmlElement(eThis)
        Return cps.IsValid

    End Function

    ''' <summary>
    ''' Loads the command file as an XDocument. An empty name returns Nothing without a message. A
    ''' load failure shows a message box, passes the same text to modLog.TryToLogCommandFileError,
    ''' and returns Nothing.
    ''' </summary>
    Private Shared Function OpenCommandFile(strName As String) As XDocument
        Dim strAlert As String = ""
        Dim blnError As Boolean = False
        Dim xdCmds As XDocument = Nothing
        If (strName.Length > 0) Then
            Try
                xdCmds = XDocument.Load(strName)
            Catch ex As System.Xml.XmlException
                blnError = True
                strAlert = "Cannot load command file: " & ex.SourceUri.ToString() & vbCrLf & vbCrLf & _
                       ex.Message & vbCrLf
            Catch ex As Exception
                blnError = True
                strAlert = "Cannot load command file: " & strName & vbCrLf & vbCrLf & _
                       ex.Message & vbCrLf
            End Try
            If ((blnError)) Then
                MsgBox(strAlert)
                modLog.TryToLogCommandFileError(strName, strAlert)
            End If
        End If
        Return xdCmds
    End Function


    ''' <summary>
    ''' Each connection-string property has a private setter that also clears Validated, so the next
    ''' read of IsValid recomputes instead of returning a stale cached answer.
    ''' </summary>
    Private _primaryConnectionString As String = ""
    Public Property PrimaryConnectionString As String
        Get
            Return _primaryConnectionString
        End Get
        Private Set(value As String)
            Me._primaryConnectionString = value
            Me.Validated = False
        End Set
    End Property


    Private _historyConnectionString As String = ""
    Public Property HistoryConnectionString As String
        Get
            Return _historyConnectionString
        End Get
        Private Set(value As String)
            Me._historyConnectionString = value
            Me.Validated = False

        End Set
    End Property
    ''' <summary>
    ''' Immutable description of one archive step: the source and target connection data and table
    ''' names for a single threshold date. Instances are built only through Create, every setter is
    ''' private, and the object validates itself lazily through IsValid.
    ''' </summary>
    Public Class ArchiveConnectionDetails
        Private Sub New()
        End Sub
        ''' <summary>
        ''' Protected so that a derived class can build instances; outside code must use Create.
        ''' </summary>
        Protected Sub New(providerId As DbConfiguration.EProvider,
                          currentThresholdDate As DateTime,
                          sourceConnectionString As String,
                          targetDataSource As String,
                          sourceTableName As String,
                          sourceTableNameFull As String,
                          targetTableName As String,
                          targetTableNameFull As String,
                          hasSupportTable As Boolean,
                          supportTableName As String,
                          targetConnectionString As String)
            Me.ProviderId = providerId
            Me.CurrentThresholdDate = currentThresholdDate
            Me.SourceConnectionString = sourceConnectionString
            Me.TargetDataSource = targetDataSource
            Me.SourceTableName = sourceTableName
            Me.SourceTableNameFull = sourceTableNameFull
            Me.TargetTableName = targetTableName
            Me.TargetTableNameFull = targetTableNameFull
            Me.HasSupportTable = hasSupportTable
            Me.SupportTableName = supportTableName
            Me.TargetConnectionString = targetConnectionString

        End Sub
        ''' <summary>
        ''' Factory that passes its arguments straight to the constructor in the same order; it
        ''' performs no checks of its own.
        ''' </summary>
        Public Shared Function Create(providerId As DbConfiguration.EProvider,
                          currentThresholdDate As DateTime,
                          sourceConnectionString As String,
                          targetDataSource As String,
                          sourceTableName As String,
                          sourceTableNameFull As String,
                          targetTableName As String,
                          targetTableNameFull As String,
                          hasSupportTable As Boolean,
                          supportTableName As String,
                          targetConnectionString As String) As ArchiveConnectionDetails

            Return New ArchiveConnectionDetails(providerId,
                                                currentThresholdDate,
                                                sourceConnectionString,
                                                targetDataSource,
                                                sourceTableName,
                                                sourceTableNameFull,
                                                targetTableName,
                                                targetTableNameFull,
                                                hasSupportTable,
                                                supportTableName,
                                                targetConnectionString)

        End Function
        Private _providerId As DbConfiguration.EProvider = 0
        Public Property ProviderId As DbConfiguration.EProvider
            Get
                Return Me._providerId
            End Get
            Private Set(value As DbConfiguration.EProvider)
                Me._providerId = value
            End Set
        End Property
        Private _currentThresholdDate As Date = Date.MinValue
        Public Property CurrentThresholdDate As Date
            Get
                Return _currentThresholdDate
            End Get
            Private Set(value As Date)
                Me._currentThresholdDate = value
                Me.IsValidated = False
            End Set
        End Property
        Private _sourceConnectionString As String = ""
        Public Property SourceConnectionString As String
            Get
                Return Me._sourceConnectionString
            End Get
            Private Set(value As String)
                Me._sourceConnectionString = value
                Me.IsValidated = False
            End Set
        End Property
        Private _targetDataSource As String = ""
        Public Property TargetDataSource As String
            Get
                Return Me._targetDataSource
            End Get
            Private Set(value As String)
                Me._targetDataSource = value
                Me.IsValidated = False
            End Set
        End Property
        ''' <summary>
        ''' Not part of IsValid, so its setter leaves IsValidated alone.
        ''' </summary>
        Private _targetConnectionString As String = ""
        Public Property TargetConnectionString As String
            Get
                Return Me._targetConnectionString
            End Get
            Private Set(value As String)
                Me._targetConnectionString = value
            End Set
        End Property
        Private _sourceTableName As String = ""
        Public Property SourceTableName As String
            Get
                Return Me._sourceTableName
            End Get
            Private Set(value As String)
                Me._sourceTableName = value
                Me.IsValidated = False
            End Set
        End Property
        Private _sourceTableNameFull As String = ""
        Public Property SourceTableNameFull As String
            Get
                Return Me._sourceTableNameFull
            End Get
            Private Set(value As String)
                Me._sourceTableNameFull = value
                Me.IsValidated = False
            End Set
        End Property
        Private _targetTableName As String = ""
        Public Property TargetTableName As String
            Get
                Return Me._targetTableName
            End Get
            Private Set(value As String)
                Me._targetTableName = value
                Me.IsValidated = False
            End Set
        End Property
        Private _targetTableNameFull As String = ""
        Public Property TargetTableNameFull As String
            Get
                Return Me._targetTableNameFull
            End Get
            Private Set(value As String)
                Me._targetTableNameFull = value
                Me.IsValidated = False
            End Set
        End Property
        Private _hasSupportTable As Boolean = False
        Public Property HasSupportTable As Boolean
            Get
                Return Me._hasSupportTable
            End Get
            Private Set(value As Boolean)
                Me._hasSupportTable = value
                Me.IsValidated = False
            End Set
        End Property
        Private _supportTableName As String = ""
        Public Property SupportTableName As String
            Get
                Return Me._supportTableName
            End Get
            Private Set(value As String)
                Me._supportTableName = value
                Me.IsValidated = False
            End Set
        End Property
        ''' <summary>
        ''' IsValidated caches the result of IsValid. Setters clear it, but since only the
        ''' constructor calls them, the result is in practice computed once.
        ''' </summary>
        Private IsValidated As Boolean = False
        Private _isValid As Boolean = False
        ''' <summary>
        ''' Requires a real threshold date and a non-blank source connection, target data source,
        ''' source table name and target table name, plus a support table name when HasSupportTable
        ''' is set. Checks stop at the first failure. SourceTableNameFull, TargetTableNameFull and
        ''' TargetConnectionString are not checked.
        ''' </summary>
        Public ReadOnly Property IsValid As Boolean
            Get
                If (Not Me.IsValidated) Then
                    Me._isValid = (Not Me.CurrentThresholdDate.Equals(DateTime.MinValue))
                    If (Me._isValid) Then
                        Me._isValid = (Me.SourceConnectionString.Trim().Length > 0)
                    End If
                    If (Me._isValid) Then
                        Me._isValid = (Me.TargetDataSource.Trim().Length > 0)
                    End If
                    If (Me._isValid) Then
                        Me._isValid = (Me.SourceTableName.Trim().Length > 0)
                    End If
                    If (Me._isValid) Then
                        Me._isValid = (Me.TargetTableName.Trim().Length > 0)
                    End If
                    If (Me._isValid) Then
                        If (Me.HasSupportTable) Then
                            Me._isValid = (Me.SupportTableName.Trim().Length > 0)
                        End If
                    End If
                    Me.IsValidated = True

                End If
                Return Me._isValid
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Works out where one archive step reads and writes for the given threshold date. Source data
    ''' comes from HistoryConnectionString and TableName. For SQL Server the target is a table named
    ''' after the threshold in the archive database; for Jet it is a separate database file per
    ''' table and threshold under a HistoryArchive folder. Other providers throw
    ''' InvalidOperationException.
    ''' </summary>
    Public Function GetArchiveConnectionDetails(currentThresholdDate As Date) As ArchiveConnectionDetails
        Dim hasSupportTable As Boolean
        Dim targetConnectionString As String
        Dim targetDataSource As String = Me.HistArchConnectionString
        Dim strHistoryConnectionString As String = Me.HistoryConnectionString
        Dim sourceTableName As String = Me.TableName
        Dim sourceTableNameFull As String = sourceTableName
        Dim targetTableName As String = Me.TableName
        Dim targetTableNameFull As String = targetTableName
        Dim strcSupportTableName As String = Me.SupportTableName
        ' A support table counts as present only when SupportTableName is non-blank after
        ' trimming.
        hasSupportTable = (strcSupportTableName.Trim().Length > 0)
        targetConnectionString = ""
        Select Case (Me.SourceDbProviderId)
            Case DbConfiguration.EProvider.SqlServer
                ' The OleDbConnection is created only to parse the connection string and read
                ' Database; Open is never called. For a history database "Hist" and table
                ' "Events", the full source name is "Hist.dbo.Events".
                Using c As New OleDb.OleDbConnection(Me.HistoryConnectionString)
                    sourceTableNameFull =
                        String.Format("{0}.dbo.{1}", c.Database, sourceTableName)
                    System.Diagnostics.Debug.Print("Source table name: " & sourceTableName)
                    System.Diagnostics.Debug.Print("Source table name full: " & sourceTableNameFull)
                End Using
                targetConnectionString = Me.HistArchConnectionString
                ' The target table gets the threshold as an eight-digit year-month-day suffix and
                ' is qualified with the archive database, giving "Arch.dbo.Events_yyyyMMdd".
                ' targetDataSource stays the whole HistArchConnectionString, which the SQL Server
                ' support-table command later parses for its database name.
                Using c As New OleDb.OleDbConnection(targetConnectionString)
                    targetTableName =
                        targetTableName & "_" & currentThresholdDate.ToString("yyyyMMdd")
                    targetTableNameFull =
                        String.Format("{0}.dbo.{1}", c.Database, targetTableName)
                    System.Diagnostics.Debug.Print("Target table name: " & targetTableName)
                    System.Diagnostics.Debug.Print("Target table name full: " & targetTableNameFull)
                End Using
            ' For Jet, the archive connection string's Data Source names a database file, whose
            ' folder and file name shape the target. The table name itself is not changed.
            Case DbConfiguration.EProvider.Jet40
                Using c As New OleDb.OleDbConnection(Me.HistArchConnectionString)
                    Dim strDataSource As String =
                        c.DataSource
                    Dim fs = My.Computer.FileSystem
                    Dim fn = fs.GetName(strDataSource)

                    Dim strParent = fs.GetParentPath(strDataSource)
                    ' The target folder is the archive file's parent, then HistoryArchive, then
                    ' TableName. This method only builds the path and creates no folder or file.
                    Dim strHistArchFolderPath = fs.CombinePath(strParent, "HistoryArchive")
                    Dim strHistArchTablePath = fs.CombinePath(strHistArchFolderPath, Me.TableName)
                    Dim fi = fs.GetFileInfo(fn)
                    System.Diagnostics.Debug.Print("Filename: " & fi.Name)
                    ' FileInfo here only splits the name: for "Arch.mdb" the extension is ".mdb",
                    ' the base is "Arch", and the new name becomes "Arch.yyyyMMdd.mdb". A name
                    ' without an extension is kept unchanged, so every threshold then maps to the
                    ' same file.
                    If (fi.Extension.Length > 0) Then
                        System.Diagnostics.Debug.Print("Extension: " & fi.Extension)
                        Dim strBaseName = fi.Name.Substring(0, (fi.Name.Length - fi.Extension.Length))
                        System.Diagnostics.Debug.Print("Base name: " & strBaseName)
                        fn = strBaseName & "." & currentThresholdDate.ToString("yyyyMMdd") & fi.Extension
                        System.Diagnostics.Debug.Print("End file name: " & fn)

                    End If
                    Dim strHistArchTableFn = fs.CombinePath(strHistArchTablePath, fn)
                    targetDataSource = strHistArchTableFn
                    System.Diagnostics.Debug.Print("Target Data Source: " & targetDataSource)
                    ' The target connection string is the archive connection string with the
                    ' original data source text replaced by the new file path, so all other
                    ' settings carry over.
                    targetConnectionString = HistArchConnectionString.Replace(strDataSource, targetDataSource)
                    System.Diagnostics.Debug.Print("Target Connection String: " & targetConnectionString)
                End Using

            Case Else
                Throw New InvalidOperationException("Unsupported database provider: " & Me.GetDbProviderName)
        End Select
        ' Whichever provider branch ran, the returned details carry the source provider and the
        ' unchanged history connection string as the source.
        Return ArchiveConnectionDetails.Create(Me.SourceDbProviderId,
                                               currentThresholdDate,
                                               strHistoryConnectionString,
                                               targetDataSource,
                                               sourceTableName,
                                               sourceTableNameFull,
                                               targetTableName,
                                               targetTableNameFull,
                                               hasSupportTable,
                                               strcSupportTableName,
                                               targetConnectionString)
    End Function
    Private _histArchConnectionString As String = ""
    Public Property HistArchConnectionString As String
        Get
            Return Me._histArchConnectionString
        End Get
        Private Set(value As String)
            Me._histArchConnectionString = value
            Me.Validated = False

        End Set
    End Property
    Private _archivePurgeFileNameStatus As String = ""
    Public Property ArchivePurgeFileNameStatus As String
        Get
            Return Me._archivePurgeFileNameStatus
        End Get
        Private Set(value As String)
            Me._archivePurgeFileNameStatus = value
            Me.Validated = False

        End Set
    End Property
    Private _archivePurgeFileNameAbort As String = ""
    Public Property ArchivePurgeFileNameAbort As String
        Get
            Return Me._archivePurgeFileNameAbort
        End Get
        Private Set(value As String)
            Me._archivePurgeFileNameAbort = value
            Me.Validated = False

        End Set
    End Property
    
    Private _databaseDataPath As String = ""
    Public Property DatabaseDataPath As String
        Get
            Return Me._databaseDataPath
        End Get
        Private Set(value As String)
            Me._databaseDataPath = value
            Me.Validated = False

        End Set
    End Property
    ''' <summary>
    ''' LogFolder's setter does not clear Validated, since IsValid never checks it; an empty value
    ''' makes GetLogPath return "".
    ''' </summary>
    Private _logFolder As String = ""
    Public Property LogFolder As String
        Get
            Return Me._logFolder
        End Get
        Private Set(value As String)
            Me._logFolder = value
        End Set
    End Property
    Private _signalFilename As String = ""
    Public Property SignalFilename As String
        Get
            Return Me._signalFilename
        End Get
        Private Set(value As String)
            Me._signalFilename = value
            ' Assigning a file name creates a new signal file object at once through
            ' InitializeSignalFile.
            Me.InitializeSignalFile(Date.Now)

        End Set
    End Property
    ''' <summary>
    ''' Builds the log folder, creating it on disk as needed, from LogFolder, a fixed program
    ''' subfolder, the FunctionId name and the machine id. It returns "" when LogFolder is empty. A
    ''' failure creating either of the first two levels is wrapped in InvalidOperationException and
    ''' then wrapped again by the outer handler, so the cause sits two InnerException levels down.
    ''' </summary>
    Public Function GetLogPath() As String
        Dim strFunc As String
        Dim strMachine As String
        If (Me.LogFolder.Length = 0) Then
            Return ""
        End If
        ' FunctionId.ToString gives the member name, for example "ExportStatus", so this level is
        ' non-empty for any defined function.
        strFunc = Me.FunctionId.ToString()
        strMachine = Me.GetMachineName()
        Dim strLogPath As String = ""
        Try
            strLogPath = Me.LogFolder()

            Dim fs = My.Computer.FileSystem
            Try
                strLogPath = fs.CombinePath(strLogPath, "SfmChart")
                If (Not fs.DirectoryExists(strLogPath)) Then
                    fs.CreateDirectory(strLogPath)
                End If
            Catch ex As Exception
                Throw New InvalidOperationException("establish program log path", ex)
            End Try

            Try
                If (strFunc.Length > 0) Then

                    strLogPath = fs.CombinePath(strLogPath, strFunc)
                    If (Not fs.DirectoryExists(strLogPath)) Then
                        fs.CreateDirectory(strLogPath)
                    End If
                End If

            Catch ex As Exception
                Throw New InvalidOperationException("establish function path", ex)
            End Try

            ' The machine level is optional: an empty name skips it, and any exception here is
            ' swallowed. That includes the NullReferenceException raised when GetMachineName
            ' returns Nothing, in which case the path ends at the function folder. A machine id of
            ' 12 for an export gives a path ending in ExportStatus\12.
            Try
                If ((strMachine.Length > 0)) Then
                    Dim strMachinePath As String = fs.CombinePath(strLogPath, strMachine)
                    If (Not fs.DirectoryExists(strMachinePath)) Then
                        fs.CreateDirectory(strMachinePath)
                    End If
                    strLogPath = strMachinePath
                End If
            Catch ex As Exception

            End Try
            Return strLogPath
        Catch ex As Exception
            Throw New InvalidOperationException("get log path", ex)
        End Try
    End Function

    ''' <summary>
    ''' Chooses the machine subfolder for GetLogPath. Only export and evaluation can name a machine;
    ''' the other three functions give "".
    ''' </summary>
    Private Function GetMachineName() As String
        Select Case Me.FunctionId
            Case EFunction.ArchivePurge
                Return Me.GetMachineNameStatusArchivePurge()
            Case EFunction.DisplayChart
                Return Me.GetMachineNameStatusDisplayChart()
            Case EFunction.ExportStatus
                Return Me.GetMachineNameExportStatus()
            Case EFunction.EvaluateOEEDataPerformanceData
                Return Me.GetMachineNameEvaluateOEEDataPerformanceData()
            Case EFunction.PreprocessReportData
                Return Me.GetMachineNamePreprocessReportData()
            Case Else
                Return ""
        End Select
    End Function
    Private Function GetMachineNameStatusArchivePurge() As String
        Return ""
    End Function
    Private Function GetMachineNameStatusDisplayChart() As String
        Return ""
    End Function
    ''' <summary>
    ''' Returns the status MachineId as text when the status row is a Machine or Output row, and
    ''' Nothing for any other row. Requires Status to be set.
    ''' </summary>
    Private Function GetMachineNameEvaluateOEEDataPerformanceData() As String
        Select Case (Me.Status.StandardRowId)
            Case ChartExportStatus.EStandardRowId.Machine, ChartExportStatus.EStandardRowId.Output
                Return Me.Status.MachineId.ToString()
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Same rule as the evaluation variant, kept as a separate method for its own function.
    ''' </summary>
    Private Function GetMachineNameExportStatus() As String
        Select Case (Me.Status.StandardRowId)
            Case ChartExportStatus.EStandardRowId.Machine, ChartExportStatus.EStandardRowId.Output
                Return Me.Status.MachineId.ToString()
            Case Else
                Return Nothing
        End Select
    End Function
    Private Function GetMachineNamePreprocessReportData() As String
        Return ""
    End Function

    ''' <summary>
    ''' Private; code outside the class reaches it only through ConnectionString for TargetDb1 and
    ''' TargetDb2. IsValid requires it only for preprocessing.
    ''' </summary>
    Private _targetConnectionString As String = ""
    Private Property TargetConnectionString As String
        Get
            Return Me._targetConnectionString
        End Get
        Set(value As String)
            Me._targetConnectionString = value
            Me.Validated = False

        End Set
    End Property
    Private _preprocessFileNameStatus As String = ""
    Public Property PreprocessFileNameStatus As String
        Get
            Return Me._preprocessFileNameStatus
        End Get
        Private Set(value As String)
            Me._preprocessFileNameStatus = value
            Me.Validated = False

        End Set
    End Property
    Private _preprocessFileNameAbort As String = ""
    Public Property PreprocessFileNameAbort As String
        Get
            Return Me._preprocessFileNameAbort
        End Get
        Private Set(value As String)
            Me._preprocessFileNameAbort = value
            Me.Validated = False

        End Set
    End Property

    ''' <summary>
    ''' The trailing numbers show each member's value. CellTotal, MachineTotal and NcWorkTotal are
    ''' aliases of 3, 4 and 5, so once parsed they cannot be told apart from the Dnc members;
    ''' WindowTitle, PreferredSeriesChartType and IsValidSeriesChartType treat CellTotal exactly as
    ''' DncFileDownload.
    ''' </summary>
    Public Enum EChartType
        Undefined           ' 0
        MachineUtilization  ' 1
        Machine7Day         ' 2
        DncFileDownload     ' 3
        DncFileUpload       ' 4
        DncFileTransfer     ' 5
        Machine1DaySummary ' 6
        Machine1DayDetails ' 7
        CellTotal = DncFileDownload
        MachineTotal = DncFileUpload
        NcWorkTotal = DncFileTransfer
    End Enum

    ''' <summary>
    ''' OeeReport is an alias of OverallOEE (1) and PerformanceReport of Performance (2). Undefined
    ''' (0) fails IsValid for preprocessing.
    ''' </summary>
    Public Enum EPreprocessMode
        Undefined
        OverallOEE
        Performance
        OeeReport = OverallOEE
        PerformanceReport = Performance
    End Enum
    Private _chartType As EChartType = EChartType.Undefined
    Public Property ChartType As EChartType
        Get
            Return Me._chartType
        End Get
        Private Set(value As EChartType)
            Me._chartType = value
            Me.Validated = False

        End Set
    End Property
    ''' <summary>
    ''' Set once by Deserialize before any content is read; defaults to DisplayChart.
    ''' </summary>
    Private _functionId As EFunction = EFunction.DisplayChart
    Public Property FunctionId As EFunction
        Get
            Return Me._functionId
        End Get
        Private Set(value As EFunction)
            Me._functionId = value
            Me.Validated = False

        End Set
    End Property
    ''' <summary>
    ''' Cache flag for IsValid: true once IsValid has computed _isValid, and cleared by the setters
    ''' of the properties that feed validation.
    ''' </summary>
    Private _validated As Boolean = False
    Private Property Validated As Boolean
        Get
            Return Me._validated
        End Get
        Set(value As Boolean)
            Me._validated = value
        End Set
    End Property

    ''' <summary>
    ''' Selects the format version the current function expects. An unknown function gets "", which
    ''' IsValidVersion never compares anyway.
    ''' </summary>
    Private ReadOnly Property ExpectedVersion As String
        Get
            Select Case Me.FunctionId
                Case EFunction.DisplayChart
                    Return m_strcChartFormatVersionValue
                Case EFunction.PreprocessReportData
                    Return m_strcPreprocesOEEFormatVersionValue
                Case EFunction.ArchivePurge
                    Return m_strcArchivePurgeFormatVersionValue
                Case EFunction.ExportStatus
                    Return m_strcExportEventStatusFormatVersionValue
                Case EFunction.EvaluateOEEDataPerformanceData
                    Return m_strcEvaluateOEEDataPerformanceDataFormatVersionValue
                Case Else
                    Return ""
            End Select
        End Get
    End Property
    ''' <summary>
    ''' True only for the five known functions, and only when FormatVersion equals ExpectedVersion
    ''' ignoring case. The deserializers consult it only when a FormatVersion attribute was
    ''' supplied.
    ''' </summary>
    Public ReadOnly Property IsValidVersion As Boolean
        Get
            Select Case Me.FunctionId
                Case EFunction.DisplayChart, EFunction.PreprocessReportData, EFunction.ArchivePurge, EFunction.ExportStatus, EFunction.EvaluateOEEDataPerformanceData
                    Debug.Print("Expected version: " & Me.ExpectedVersion & ", Format version: " & Me.FormatVersion)
                    Return Me.ExpectedVersion.Equals(Me.FormatVersion, StringComparison.InvariantCultureIgnoreCase)
                Case Else
                    Return False
            End Select
        End Get
    End Property

    Private _isValid As Boolean = False
    ''' <summary>
    ''' Validates the parsed command for its function and caches the answer until a setter clears
    ''' Validated. Checks run in this order and stop at the first failure: source provider; target
    ''' provider for preprocessing; primary connection for all but archive/purge; history connection
    ''' for all; archive connection for archive/purge; then the function-specific fields.
    ''' </summary>
    Public Overrides ReadOnly Property IsValid As Boolean
        Get
            If (Not Me.Validated) Then
                ' Provider 0 is what a failed parse leaves, so it is rejected before IsDefined,
                ' which also rejects numbers that parsed but name no member.
                If (Me.SourceDbProviderId = 0) Then
                    Me._isValid = False
                Else
                    Me._isValid = System.Enum.IsDefined(GetType(DbConfiguration.EProvider), Me.SourceDbProviderId)
                End If
                If (Me._isValid) Then
                    If (Me.FunctionId = EFunction.PreprocessReportData) Then
                        If (Me.TargetDbProviderId = 0) Then
                            Me._isValid = False
                        Else
                            Me._isValid = System.Enum.IsDefined(GetType(DbConfiguration.EProvider), Me.TargetDbProviderId)
                        End If
                    End If
                End If
                If (Me._isValid) Then
                    ' Archive/purge reads no primary connection, so only the other four functions
                    ' need one.
                    Select Case Me.FunctionId
                        Case EFunction.DisplayChart, EFunction.PreprocessReportData, EFunction.ExportStatus, EFunction.EvaluateOEEDataPerformanceData
                            Me._isValid = (Me.PrimaryConnectionString.Trim().Length > 0)
                        Case Else
                    End Select
                End If
                If (Me._isValid) Then
                    Me._isValid = (Me.HistoryConnectionString.Trim().Length > 0)
                End If
                If (Me._isValid) Then
                    If (Me.FunctionId = EFunction.ArchivePurge) Then
                        Me._isValid = (Me.HistArchConnectionString.Trim().Length > 0)
                    End If
                End If
                If (Me._isValid) Then
                    Select Case Me.FunctionId
                        ' Archive/purge needs a defined action, a real threshold date, a timestamp
                        ' column, both status and abort file names, a data path, a defined data
                        ' type with a name, and a table name. ActionName and SupportTableName are
                        ' not required.
                        Case EFunction.ArchivePurge
                            If (Me.ArchivePurgeAction = EArchivePurgeActionId.Undefined) Then
                                Me._isValid = False
                            Else
                                Me._isValid = System.Enum.IsDefined(GetType(EArchivePurgeActionId), Me.ArchivePurgeAction)
                            End If
                            If (Me._isValid) Then
                                Me._isValid = Not (Me.ThresholdDate.Equals(DateTime.MinValue))
                            End If
                            If (Me._isValid) Then
                                Me._isValid = (Me.DateTimeStampField.Trim().Length > 0)
                            End If
                            If (Me._isValid) Then
                                Me._isValid = (Me.ArchivePurgeFileNameStatus.Trim().Length > 0)
                            End If
                            If (Me._isValid) Then
                                Me._isValid = (Me.ArchivePurgeFileNameAbort.Trim().Length > 0)
                            End If
                            If (Me._isValid) Then
                                Me._isValid = (Me.DatabaseDataPath.Trim().Length > 0)
                            End If
                            If (Me._isValid) Then
                                If (Me.ArchiveDataTypeId = EArchiveDataTypeId.Undefined) Then
                                    Me._isValid = False
                                Else
                                    Me._isValid = System.Enum.IsDefined(GetType(EArchiveDataTypeId), Me.ArchiveDataTypeId)
                                End If
                            End If
                            If (Me._isValid) Then
                                Me._isValid = (Me.ArchiveDataTypeName.Trim().Length > 0)
                            End If
                            If (Me._isValid) Then
                                Me._isValid = (Me.TableName.Trim().Length > 0)
                            End If
                        ' Preprocessing needs the target connection, both preprocess file names
                        ' and a defined mode other than Undefined.
                        Case EFunction.PreprocessReportData
                            Me._isValid = (Me.TargetConnectionString.Trim().Length > 0)
                            If (Me._isValid) Then
                                Me._isValid = (Me.PreprocessFileNameStatus.Trim().Length > 0)
                            End If
                            If (Me._isValid) Then
                                Me._isValid = (Me.PreprocessFileNameAbort.Trim().Length > 0)
                            End If
                            If (Me._isValid) Then
                                If (Me.PreprocessMode = EPreprocessMode.Undefined) Then
                                    Me._isValid = False
                                Else
                                    Me._isValid = System.Enum.IsDefined(GetType(EPreprocessMode), Me.PreprocessMode)
                                End If
                            End If

                        ' A chart needs a defined ChartType other than Undefined; aliases pass
                        ' because they share defined values. Export and evaluation add nothing
                        ' beyond the common checks.
                        Case EFunction.DisplayChart
                            If (System.Enum.IsDefined(GetType(EChartType), Me.ChartType)) Then
                                Select Case Me.ChartType
                                    Case EChartType.Undefined
                                        Me._isValid = False
                                    Case Else
                                        Me._isValid = True

                                End Select
                            Else
                                Me._isValid = False
                            End If
                        Case Else

                    End Select
                End If
                ' Marks the result as cached; later reads return _isValid until a setter clears
                ' Validated.
                Me.Validated = True
            End If
            Return Me._isValid
        End Get
    End Property
    Private _useFilter As Boolean = False
    Public Property UseFilter As Boolean
        Get
            Return Me._useFilter
        End Get
        Private Set(value As Boolean)
            Me._useFilter = value
            Me.Validated = False
        End Set
    End Property
    ''' <summary>
    ''' Set by ParseFilter, by the filter initialisers or by the deserializers' empty default.
    ''' IsUpdateable, the effective dates and the descriptions dereference it directly.
    ''' </summary>
    Private _filter As ChartFilter = Nothing
    Public Property Filter As ChartFilter
        Get
            Return Me._filter
        End Get
        Private Set(value As ChartFilter)
            Me._filter = value
            Me.Validated = False
        End Set
    End Property

    Private _Status As ChartExportStatus = Nothing
    Public Property Status As ChartExportStatus
        Get
            Return Me._Status
        End Get
        Private Set(value As ChartExportStatus)
            Me._Status = value
            Me.Validated = False
        End Set
    End Property

    Private _preprocessMode As EPreprocessMode = EPreprocessMode.Undefined
    Public Property PreprocessMode As EPreprocessMode
        Get
            Return Me._preprocessMode
        End Get
        Private Set(value As EPreprocessMode)
            Me._preprocessMode = value
        End Set
    End Property

    Private _sourceDbProviderId As DbConfiguration.EProvider = 0
    Public Property SourceDbProviderId() As DbConfiguration.EProvider
        Get
            Return _sourceDbProviderId
        End Get
        Private Set(value As DbConfiguration.EProvider)
            Me._sourceDbProviderId = value
            Me.Validated = False
        End Set
    End Property

    Private _targetDbProviderId As DbConfiguration.EProvider = 0
    Public Property TargetDbProviderId As DbConfiguration.EProvider
        Get
            Return Me._targetDbProviderId
        End Get
        Private Set(value As DbConfiguration.EProvider)
            Me._targetDbProviderId = value
            Me.Validated = False
        End Set
    End Property

    ''' <summary>
    ''' Trimmed on assignment, so surrounding spaces in the attribute do not affect version
    ''' matching, and the deserializers' non-empty test sees the trimmed value.
    ''' </summary>
    Private _formatVersion As String = ""
    Public Property FormatVersion As String
        Get
            Return Me._formatVersion
        End Get
        Private Set(value As String)
            Me._formatVersion = value.Trim()
            Me.Validated = False
        End Set
    End Property
    Private _archivePurgeAction As EArchivePurgeActionId = EArchivePurgeActionId.Undefined
    Public Property ArchivePurgeAction As EArchivePurgeActionId
        Get
            Return Me._archivePurgeAction
        End Get
        Private Set(value As EArchivePurgeActionId)
            Me._archivePurgeAction = value
            Me.Validated = False
        End Set
    End Property
    Private _archivePurgeActionName As String = ""
    Public Property ArchivePurgeActionName As String
        Get
            Return Me._archivePurgeActionName
        End Get
        Private Set(value As String)
            Me._archivePurgeActionName = value
            Me.Validated = False
        End Set
    End Property

    Private _archiveDataTypeId As EArchiveDataTypeId = EArchiveDataTypeId.Undefined
    Public Property ArchiveDataTypeId As EArchiveDataTypeId
        Get
            Return Me._archiveDataTypeId
        End Get
        Private Set(value As EArchiveDataTypeId)
            Me._archiveDataTypeId = value
        End Set
    End Property
    Private _archiveDataTypeName As String = ""
    Public Property ArchiveDataTypeName As String
        Get
            Return Me._archiveDataTypeName
        End Get
        Private Set(value As String)
            Me._archiveDataTypeName = value
        End Set
    End Property
    Private _supportTableName As String = ""
    Public Property SupportTableName As String
        Get
            Return Me._supportTableName
        End Get
        Private Set(value As String)
            Me._supportTableName = value
        End Set
    End Property

    Private _tableName As String = ""
    Public Property TableName As String
        Get
            Return Me._tableName
        End Get
        Private Set(value As String)
            Me._tableName = value
        End Set
    End Property
    Private _thresholdDate As DateTime = Date.MinValue
    Public Property ThresholdDate As DateTime
        Get
            Return Me._thresholdDate
        End Get
        Private Set(value As DateTime)
            Me._thresholdDate = value
            Me.Validated = False
        End Set
    End Property

    Private _dateTimeStampField As String = ""
    Public Property DateTimeStampField As String
        Get
            Return Me._dateTimeStampField
        End Get
        Private Set(value As String)
            Me._dateTimeStampField = value
            Me.Validated = False
        End Set
    End Property
    Private _clientName As String = ""
    Public Property ClientName As String
        Get
            Return Me._clientName
        End Get
        Private Set(value As String)
            Me._clientName = value.Trim()
            Me.Validated = False
        End Set
    End Property

    Private _clientVersion As String = ""
    Public Property ClientVersion As String
        Get
            Return Me._clientVersion
        End Get
        Private Set(value As String)
            Me._clientVersion = value.Trim()
            Me.Validated = False
        End Set
    End Property

    ''' <summary>
    ''' Default small-stop length in minutes, used both as the initial value and as the fallback for
    ''' unparsable attributes.
    ''' </summary>
    Private Const m_intcEventSmallStopMaxTimeMinutesDefault As Integer = 5


    Private _eventSmallStopMaxTime As TimeSpan = TimeSpan.FromMinutes(m_intcEventSmallStopMaxTimeMinutesDefault)
    Public Property EventSmallStopMaxTime As TimeSpan
        Get
            Return Me._eventSmallStopMaxTime
        End Get
        Private Set(value As TimeSpan)
            Me._eventSmallStopMaxTime = value
        End Set
    End Property
    ''' <summary>
    ''' XML is the default semaphore mode when the attribute is absent or not an integer.
    ''' </summary>
    Private Const InstanceSemaphoreModeIdDefault As EInstanceSemaphoreModeId = ChartParameters.EInstanceSemaphoreModeId.XML
    Private _InstanceSemaphoreModeId As EInstanceSemaphoreModeId = InstanceSemaphoreModeIdDefault
    Public Property InstanceSemaphoreModeId As EInstanceSemaphoreModeId
        Get
            Return Me._InstanceSemaphoreModeId
        End Get
        Private Set(value As EInstanceSemaphoreModeId)
            Me._InstanceSemaphoreModeId = value
        End Set
    End Property

    ''' <summary>
    ''' Caption text, picked by function and then by archive action or chart type. Unknown values
    ''' fall through to a caption naming the raw value; for example, an undefined chart type 9 gives
    ''' a caption ending in "Undefined Chart Type 9".
    ''' </summary>
    Public ReadOnly Property WindowTitle As String
        Get
            Select Case (Me.FunctionId)
                Case EFunction.ArchivePurge
                    Select Case Me.ArchivePurgeAction
                        Case EArchivePurgeActionId.ArchiveData
                            Return "Archive History Data"
                        Case EArchivePurgeActionId.PurgeArchivedData
                            Return "Purge History Archive Data"
                        Case EArchivePurgeActionId.PurgeData
                            Return "Purge History Data"
                        Case Else
                            Return "Undefined Archive/Purge Action number " & Me.ArchivePurgeAction.ToString()
                    End Select

                Case EFunction.DisplayChart
                    Select Case Me.ChartType
                        Case EChartType.Machine7Day
                            Return "ShopChart 7-Day Report"
                        Case EChartType.Machine1DaySummary
                            Return "ShopChart 1-Day Summary Report"
                        Case EChartType.Machine1DayDetails
                            Return "ShopChart 1-Day Details Report"
                        Case EChartType.MachineUtilization
                            Return "ShopChart Utilization Report"
                        Case EChartType.DncFileDownload
                            Return "ShopChart ShopNCFile Download Report"
                        Case EChartType.DncFileUpload
                            Return "ShopChart ShopNCFile Upload Report"
                        Case EChartType.DncFileTransfer
                            Return "ShopChart ShopNCFile Transfer Report"
                        Case Else
                            Return "ShopChart Undefined Chart Type " & CInt(Me.ChartType)
                    End Select
                Case EFunction.PreprocessReportData
                    Return "Pre-process Report Data"
                Case EFunction.ExportStatus
                    Return "Export Status"
                Case EFunction.EvaluateOEEDataPerformanceData
                    Return "Evaluate OEE Data and Performance Data"
                Case Else
                    Return "Undefined ShopChart Function number " & Me.FunctionId.ToString()
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Default chart style: MachineUtilization is a 100% stacked bar, the other listed chart types
    ''' are plain stacked bars, and anything else, including Undefined, is stacked columns.
    ''' </summary>
    Public ReadOnly Property PreferredSeriesChartType As System.Windows.Forms.DataVisualization.Charting.SeriesChartType
        Get
            Select Case Me.ChartType
                Case EChartType.MachineUtilization
                    Return System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedBar100
                Case EChartType.Machine7Day, EChartType.Machine1DaySummary, EChartType.Machine1DayDetails, EChartType.DncFileDownload, EChartType.DncFileUpload, EChartType.DncFileTransfer
                    Return System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedBar
                Case Else
                    Return System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedColumn
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Tells whether a chart style suits the chart type. Utilisation accepts only a 100% stacked
    ''' bar or column, the other listed types accept a plain stacked bar or column, and any other
    ''' type also accepts a pie. Unlisted combinations keep the default False.
    ''' </summary>
    Public Function IsValidSeriesChartType(enmCT As System.Windows.Forms.DataVisualization.Charting.SeriesChartType) As Boolean
        Dim blnIsValid As Boolean
        Select Case Me.ChartType
            Case EChartType.Machine7Day, EChartType.Machine1DaySummary, EChartType.Machine1DayDetails, EChartType.DncFileDownload
                Select Case enmCT
                    Case System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedBar, System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedColumn
                        blnIsValid = True
                    Case Else
                End Select
            Case EChartType.DncFileUpload, EChartType.DncFileTransfer
                Select Case enmCT
                    Case System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedBar, System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedColumn
                        blnIsValid = True
                    Case Else
                End Select
            Case EChartType.MachineUtilization
                Select Case enmCT
                    Case System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedBar100, System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedColumn100
                        blnIsValid = True
                    Case Else
                End Select
            Case Else
                Select Case enmCT
                    Case System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedBar, System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedColumn, System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Pie
                        blnIsValid = True
                    Case Else
                End Select
        End Select
        Return blnIsValid
    End Function

    ''' <summary>
    ''' Whether the chart's time span can still receive data. With no filter end date, it is
    ''' updateable when the effective end equals the time-only literal (DateTime.MinValue) or is
    ''' after today. With an end date whose date-and-time lies in the future, it needs an effective
    ''' end after today; an end already past gives False. Filter must be set.
    ''' </summary>
    Public ReadOnly Property IsUpdateable As Boolean
        Get
            Dim blnIsUpdateable As Boolean
            If (Not Me.Filter.EnabledTimeSpanEndDate) Then
                blnIsUpdateable = ((Me.EffectiveEndDate = #12:00:00 AM#) OrElse (Me.EffectiveEndDate > DateTime.Now.Date))
            ElseIf (Me.Filter.TimeSpanEndDateAndTime > DateTime.Now) Then
                blnIsUpdateable = (Me.EffectiveEndDate > DateTime.Now.Date)
            End If
            Return blnIsUpdateable
        End Get
    End Property
    ''' <summary>
    ''' Builds an export filter for the given span and for the machine named by Status.MachineId,
    ''' looked up in MyData.MachineTools. On success it turns filtering on and installs the filter;
    ''' on failure the previous filter stays and it returns False.
    ''' </summary>
    Public Function InitializeExportEventStatusFilter(enmEST As EExportStatusTimespan) As Boolean
        Dim mt As MachineTool = MyData.MachineTools.ItemById(Me.Status.MachineId)
        Dim cf As ChartFilter = Nothing
        If (ChartFilter.TryMakeExportEventStatus(Me, enmEST, mt, cf)) Then
            Me.UseFilter = True
            Me.Filter = cf
            Return True
        Else
            Return False

        End If

    End Function

    ''' <summary>
    ''' Works like the export initialiser but is seeded with the current Filter, so a filter read
    ''' from the command file is passed to the builder. Only a successful build replaces Filter and
    ''' sets UseFilter.
    ''' </summary>
    Public Function InitializeEvaluateOEEDataPerformanceDataFilter() As Boolean
        Dim mt As MachineTool = MyData.MachineTools.ItemById(Me.Status.MachineId)
        Dim cf As ChartFilter = Me.Filter
        If (ChartFilter.TryMakeEvaluateOEEDataPerformanceDataFilter(Me, mt, cf)) Then
            Me.UseFilter = True
            Me.Filter = cf
            Return True
        Else
            Return False

        End If

    End Function
    ''' <summary>
    ''' Time spans that InitializeExportEventStatusFilter accepts.
    ''' </summary>
    Public Enum EExportStatusTimespan
        Today2
        Yesterday
        SevenDaysEndingToday
        LastMonth
    End Enum
    ''' <summary>
    ''' False only for a Custom span whose end is enabled and already reached at
    ''' EffectiveDateCalculationTime. Those branches leave the getter without a Return, which in
    ''' Visual Basic yields False. Any non-custom choice, an undefined choice, or a custom span
    ''' without an end date counts as open. For example, a custom end of yesterday evening, with the
    ''' calculation time now, gives False.
    ''' </summary>
    Public ReadOnly Property IsTimespanRelativeOrStillOpen As Boolean
        Get
            If (Me.Filter.TimeSpanSpecification.IsDefinedTimeSpanChoice) Then
                Select Case Me.Filter.TimeSpanSpecification.TimeSpanChoice
                    Case ChartFilterTimeSpan.ETimeSpanChoice.Custom
                        If (Me.Filter.TimeSpanSpecification.EnabledTimeSpanEndDate) Then
                            If (Me.Filter.TimeSpanSpecification.EnabledTimeSpanEndTime) Then
                                If (Me.EffectiveDateCalculationTime < Me.Filter.TimeSpanEndDateAndTime) Then
                                    Return True
                                Else

                                End If
                            Else
                                If (Me.EffectiveDateCalculationTime < Me.Filter.TimeSpanEndDate) Then
                                    Return True
                                Else

                                End If

                            End If
                        Else
                            Return True
                        End If

                    Case Else
                        Return True
                End Select
            Else
                Return True
            End If
        End Get
    End Property
    ''' <summary>
    ''' Reference time for span calculations. Until a value is assigned, each read returns the
    ''' current time afresh, because the getter stores Now without setting the initialised flag.
    ''' Once a value is assigned, that fixed value is returned.
    ''' </summary>
    Property EffectiveDateCalculationTime As DateTime
        Get
            If (Not Me.InitializedEffectiveDateCalculationTime) Then
                Me._effectiveDateCalculationTime = Now
            End If
            Return Me._effectiveDateCalculationTime
        End Get
        Set(value As DateTime)
            Me._effectiveDateCalculationTime = value
            Me.InitializedEffectiveDateCalculationTime = True
        End Set
    End Property
    Private _effectiveDateCalculationTime As DateTime
    Private _initializedEffectiveDateCalculationTime As Boolean
    Private Property InitializedEffectiveDateCalculationTime As Boolean
        Get
            Return Me._initializedEffectiveDateCalculationTime
        End Get
        Set(value As Boolean)
            Me._initializedEffectiveDateCalculationTime = value
        End Set
    End Property

    ''' <summary>
    ''' Returns an explicitly assigned start, or else the filter's start date-and-time. Assigning it
    ''' sets HasEffectiveStartDate, which also changes EffectiveTimeSpanDescription.
    ''' </summary>
    Property EffectiveStartDate As DateTime
        Get
            If (Me.HasEffectiveStartDate) Then
                Return Me._effectiveStartDate
            Else
                Return Me.Filter.TimeSpanStartDateAndTime
            End If
        End Get
        Set(value As DateTime)
            Me._effectiveStartDate = value
            Me.HasEffectiveStartDate = True
        End Set
    End Property
    Private _effectiveStartDate As DateTime
    Private _hasEffectiveStartDate As Boolean
    Private Property HasEffectiveStartDate As Boolean
        Get
            Return Me._hasEffectiveStartDate
        End Get
        Set(value As Boolean)
            Me._hasEffectiveStartDate = value
        End Set
    End Property
    ''' <summary>
    ''' Same pattern for the end: an assigned value wins over the filter's end date-and-time.
    ''' </summary>
    Property EffectiveEndDate As DateTime
        Get
            If (Me.HasEffectiveEndDate) Then
                Return Me._effectiveEndDate
            Else
                Return Me.Filter.TimeSpanEndDateAndTime
            End If

        End Get
        Set(value As DateTime)
            Me._effectiveEndDate = value
            Me.HasEffectiveEndDate = True
        End Set
    End Property
    Private _effectiveEndDate As DateTime
    Private _hasEffectiveEndDate As Boolean
    Private Property HasEffectiveEndDate As Boolean
        Get
            Return Me._hasEffectiveEndDate
        End Get
        Set(value As Boolean)
            Me._hasEffectiveEndDate = value
        End Set
    End Property

    ''' <summary>
    ''' Text describing the span. Utilisation charts use the filter's own description. Other charts
    ''' first list any assigned effective start or end on one line, then, for a defined choice other
    ''' than All, the choice name plus the custom range when a start or end is enabled. For example,
    ''' with only an effective end set, the first line reads "Effective time span: to" followed by
    ''' that end.
    ''' </summary>
    Public ReadOnly Property EffectiveTimeSpanDescription As String
        Get
            If (Me.ChartType = EChartType.MachineUtilization) Then
                Return Me.Filter.TimeSpanDescription
            Else
                Dim sbReturn As New StringBuilder
                If (Me.HasEffectiveStartDate Or Me.HasEffectiveEndDate) Then
                    sbReturn.Append("Effective time span: ")
                    If (Me.HasEffectiveStartDate) Then
                        If (Me.HasEffectiveEndDate) Then
                            sbReturn.AppendFormat("from {0} to {1}",
                                                  Me.EffectiveStartDate,
                                                  Me.EffectiveEndDate)
                        Else
                            sbReturn.AppendFormat("from {0}",
                                                  Me.EffectiveStartDate)
                        End If
                    Else
                        sbReturn.AppendFormat("to {0}",
                                              Me.EffectiveEndDate)
                    End If
                    sbReturn.AppendLine()
                End If
                Dim cf = Me.Filter
                If (cf.TimeSpanSpecification.IsDefinedTimeSpanChoice) Then
                    Select Case (cf.TimeSpanSpecification.TimeSpanChoice)
                        Case ChartFilterTimeSpan.ETimeSpanChoice.All
                        Case Else
                            sbReturn.AppendFormat("Specified time span = {0}",
                                                  cf.TimeSpanSpecification.TimeSpanChoiceName)

                            Select Case cf.TimeSpanSpecification.TimeSpanChoice
                                Case ChartFilterTimeSpan.ETimeSpanChoice.Custom
                                    ' With the start enabled, the end-time flag decides between
                                    ' "from start to end" and "from start" alone; without a start,
                                    ' only "to end" is written.
                                    If (cf.EnabledTimeSpanStartDate Or
                                        cf.EnabledTimeSpanEndDate) Then
                                        sbReturn.Append(": ")
                                        If (cf.EnabledTimeSpanStartDate) Then
                                            If (cf.EnabledTimeSpanEndTime) Then
                                                sbReturn.AppendFormat("from {0} to {1}",
                                                                      cf.TimeSpanStartDateAndTime,
                                                                      cf.TimeSpanEndDateAndTime)
                                            Else
                                                sbReturn.AppendFormat("from {0}",
                                                                      cf.TimeSpanStartDateAndTime)
                                            End If
                                        Else
                                            sbReturn.AppendFormat("to {0}",
                                                                  cf.TimeSpanEndDateAndTime)
                                        End If
                                    End If
                                Case Else
                            End Select

                    End Select

                End If
                cf = Nothing
                Return sbReturn.ToString()
            End If
        End Get
    End Property
    ''' <summary>
    ''' Maps a database kind to its connection string for code that works through DbConfiguration;
    ''' the history and primary kinds map to their own properties.
    ''' </summary>
    Default Public Overrides ReadOnly Property ConnectionString(typeId As DbConfiguration.EDbType) As String
        Get
            Select Case typeId
                Case DbConfiguration.EDbType.HistoryDb
                    Return Me.HistoryConnectionString
                Case DbConfiguration.EDbType.PrimaryDb
                    Return Me.PrimaryConnectionString
                ' Both target database kinds map to the single TargetConnectionString. An
                ' evaluation file has none: its OEE and performance tables are read beside MachEv2
                ' (MEvDataRecords.SevenDayDataPoints), in the history database. Any other EDbType throws.
                Case DbConfiguration.EDbType.TargetDb1, DbConfiguration.EDbType.TargetDb2
                    If Me.FunctionId = EFunction.EvaluateOEEDataPerformanceData Then Return Me.HistoryConnectionString
                    Return Me.TargetConnectionString
                Case Else
                    Throw New ArgumentOutOfRangeException("typeId", typeId, "undefined enumeration value")
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Exposes this instance under its base type.
    ''' </summary>
    Public ReadOnly Property DbConfig As Sfm800DbStructure.DbConfiguration
        Get
            Return Me
        End Get
    End Property


    ''' <summary>
    ''' The source provider stands for the provider of the whole configuration.
    ''' </summary>
    Public Overrides ReadOnly Property BaseDbProviderId As DbConfiguration.EProvider
        Get
            Return Me.SourceDbProviderId
        End Get
    End Property

    ''' <summary>
    ''' Event data items for the run: the three batch functions use all session items, ordered by
    ''' GetSessionEventDataItemList, while charts and archive/purge take the filter's selection.
    ''' </summary>
    Public Function GetEventDataItemList() As List(Of MEvDataItem)
        Select Case Me.FunctionId
            Case EFunction.PreprocessReportData, EFunction.ExportStatus, EFunction.EvaluateOEEDataPerformanceData
                Return Me.GetSessionEventDataItemList()
            Case Else
                Return Me.Filter.GetFilteredEventDataItemList()
        End Select
    End Function
    ''' <summary>
    ''' Refreshes the shared machine event data items and keeps only Session items. Production-role
    ''' sessions come first, then user-login Information sessions together with sessions of any
    ''' other role. Information sessions that are not user logins are dropped.
    ''' </summary>
    Private Function GetSessionEventDataItemList() As List(Of MEvDataItem)
        Dim lstReturn As New List(Of MEvDataItem)
        Dim lstOtherSessions As New List(Of MEvDataItem)
        Dim lstUserLoginSessions As New List(Of MEvDataItem)
        Dim edis As MEvDataItems = MyData.MachineEventHandler.DataItems
        edis.Refresh()
        For Each edThis As MEvDataItem In edis
            Select Case (edThis.Properties.ValueTypeId)
                Case (MEvConstants.EMEvValueTypeId.Session)

                    Select Case edThis.Properties.UtilizationRoleId
                        Case MEvConstants.EMEvUtilizationRoleId.Production
                            lstOtherSessions.Add(edThis)
                        Case MEvConstants.EMEvUtilizationRoleId.Information
                            If (edThis.Properties.IsUserLogin) Then
                                lstUserLoginSessions.Add(edThis)
                            Else

                            End If
                        Case Else
                            lstUserLoginSessions.Add(edThis)
                    End Select
            End Select
        Next

        ' Appending the two lists in turn keeps Production sessions ahead of all others while
        ' preserving enumeration order within each group.
        lstReturn.AddRange(lstOtherSessions)
        lstReturn.AddRange(lstUserLoginSessions)
        Return lstReturn
    End Function

    ''' <summary>
    ''' Counts rows older than the threshold. The timestamp column must be strictly less than the
    ''' date-only literal, so rows on the threshold date are not counted. Jet and SQL Server share
    ''' the text; other providers throw.
    ''' </summary>
    Public Function GetCountRecordsCommand(dtmThresholdDate As DateTime) As String

        Select Case Me.SourceDbProviderId
            Case DbConfiguration.EProvider.Jet40, DbConfiguration.EProvider.SqlServer
                Return "SELECT COUNT(*) FROM " & SQLDelimit(Me.TableName) &
                    " WHERE " & SQLDelimit(Me.DateTimeStampField) &
                    " < " & SQLDateOnly(dtmThresholdDate)
            Case Else
                Throw New InvalidOperationException("Invalid DB Provider: " & Me.GetDbProviderName())
        End Select
    End Function
    ''' <summary>
    ''' Earliest timestamp in the table, with the same text for both supported providers; an empty
    ''' table gives a NULL result.
    ''' </summary>
    Public Function GetEarliestTimestampCommand() As String

        Select Case Me.SourceDbProviderId
            Case DbConfiguration.EProvider.Jet40, DbConfiguration.EProvider.SqlServer
                Return _
                    "SELECT MIN(" & SQLDelimit(Me.DateTimeStampField) & _
                    ") FROM " & SQLDelimit(Me.TableName)
            Case Else
                Throw New InvalidOperationException("Invalid DB Provider: " & Me.GetDbProviderName())
        End Select
    End Function
    ''' <summary>
    ''' Command that copies the support table into the archive target, chosen by provider.
    ''' </summary>
    Public Function GetArchiveDataSupportTableCommand(targetDataSource As String) As String
        Select Case (Me.SourceDbProviderId)
            Case DbConfiguration.EProvider.Jet40
                Return GetArchiveDataSupportTableCommandJet40(targetDataSource)
            Case DbConfiguration.EProvider.SqlServer
                Return GetArchiveDataSupportTableCommandSqlServer(targetDataSource)
            Case Else
                Throw New InvalidOperationException("Invalid DB Provider: " & Me.GetDbProviderName())
        End Select
    End Function
    Private Function GetArchiveDataSupportTableCommandJet40(targetDataSource As String) As String
        Return String.Format("SELECT * INTO [{0}] IN '{1}' FROM [{0}]",
                                  Me.SupportTableName.Replace("]", "]]"),
                                  If(targetDataSource, "").Replace("'", "''"))

    End Function

    Private Function GetArchiveDataSupportTableCommandSqlServer(targetDataSource As String) As String
        ' SELECT INTO writes a copy of the support table into the archive database, named by the
        ' Database of the targetDataSource connection string, as <database>.dbo.<support table>.
        ' Every threshold step archives into that one database, so an earlier step's copy is
        ' replaced, as each Jet step gets a fresh one. Brackets in the names are doubled, and Nothing is treated as "".
        Dim csb As New System.Data.Common.DbConnectionStringBuilder()
        ' DbConnectionStringBuilder matches keys ignoring case. Initial Catalog wins over
        ' Database, and with neither the database part is left empty.
        Dim database As Object = Nothing
        csb.ConnectionString = If(targetDataSource, "")
        If Not csb.TryGetValue("Initial Catalog", database) Then
            csb.TryGetValue("Database", database)
        End If
        Dim strTarget As String = String.Format("[{0}].dbo.[{1}]",
                                  If(database, "").ToString().Replace("]", "]]"),
                                  Me.SupportTableName.Replace("]", "]]"))
        ' OBJECT_ID receives the bracketed name as a Unicode string literal, so its single quotes
        ' are doubled on top of the doubled brackets.
        Return String.Format("IF OBJECT_ID(N'{0}') IS NOT NULL DROP TABLE {1}; SELECT * INTO {1} FROM [{2}]",
                             strTarget.Replace("'", "''"), strTarget, Me.SupportTableName.Replace("]", "]]"))

    End Function

    ''' <summary>
    ''' The query sets loaded from the command file; the field creates the instance, and
    ''' DeserializeCreateIndexKeyQuerySets fills it.
    ''' </summary>
    Private ReadOnly Property CreateIndexKeyQuerySets As CreateIndexKeyQuerySets
        Get
            Return Me._createIndexKeyQuerySets
        End Get
    End Property

    ''' <summary>
    ''' Cached flat list built from the sets; Nothing means it has not been built yet, or that a new
    ''' deserialisation invalidated it.
    ''' </summary>
    Private Property CreateIndexKeyQueries As List(Of CreateIndexKeyQuery)
        Get
            Return _createIndexKeyQueries
        End Get
        Set(value As List(Of CreateIndexKeyQuery))
            _createIndexKeyQueries = value
        End Set
    End Property

    ''' <summary>
    ''' Flattens the included query sets into one list, in set order and then query order, and
    ''' caches it.
    ''' </summary>
    Private Sub MakeCreateIndexKeyQueries()
        Dim lstq As New List(Of CreateIndexKeyQuery)
        For Each s As CreateIndexKeyQuerySet In Me.CreateIndexKeyQuerySets.Items
            If MakeCreateIndexKeyQueriesIncludeQuerySet(s) Then
                For Each q As CreateIndexKeyQuery In s.Items
                    lstq.Add(q)
                Next
            End If

        Next
        Me.CreateIndexKeyQueries = lstq
    End Sub

    ''' <summary>
    ''' Jet includes every set. SQL Server includes only sets whose TableName equals TableName
    ''' exactly, case included. Other providers include none, which gives an empty list.
    ''' </summary>
    Private Function MakeCreateIndexKeyQueriesIncludeQuerySet(s As CreateIndexKeyQuerySet) As Boolean
        Select Case (Me.SourceDbProviderId)
            Case DbConfiguration.EProvider.Jet40
                Return True
            Case DbConfiguration.EProvider.SqlServer
                If (s.TableName.Equals(Me.TableName)) Then
                    Return True
                End If
            Case Else
        End Select
        Return False
    End Function
    Private _createIndexKeyQuerySets As New CreateIndexKeyQuerySets
    Private _createIndexKeyQueries As List(Of CreateIndexKeyQuery) = Nothing
    ''' <summary>
    ''' Builds the list on first use, then returns a read-only view of the cached list.
    ''' </summary>
    Public Function GetArchiveDataCreateIndexKeyQueryList() As System.Collections.ObjectModel.ReadOnlyCollection(Of CreateIndexKeyQuery)
        If Me.CreateIndexKeyQueries Is Nothing Then
            Me.MakeCreateIndexKeyQueries()
        End If
        Return Me.CreateIndexKeyQueries.AsReadOnly()
    End Function
    Public Function GetArchiveDataCommand(acd As ArchiveConnectionDetails) As String

        Select Case Me.SourceDbProviderId
            Case DbConfiguration.EProvider.Jet40
                Return GetArchiveDataCommandJet40(acd)

            Case DbConfiguration.EProvider.SqlServer
                Return (GetArchiveDataCommandSqlServer(acd))
            Case Else
                Throw New InvalidOperationException("Invalid DB Provider: " & Me.GetDbProviderName())
        End Select
    End Function
    ''' <summary>
    ''' Jet: copies the matching rows into a new table in the external file named by
    ''' TargetDataSource. The target table keeps the source name, since a new file per threshold
    ''' keeps the steps apart.
    ''' </summary>
    Private Function GetArchiveDataCommandJet40(acd As ArchiveConnectionDetails) As String
        Dim strFormat As String = "SELECT * INTO {0} IN '{1}' FROM {2} WHERE {3} < {4}"

        Return _
            String.Format(
                strFormat,
                SQLDelimit(acd.TargetTableName),
                If(acd.TargetDataSource, "").Replace("'", "''"),
                SQLDelimit(Me.TableName),
                SQLDelimit(Me.DateTimeStampField),
                SQLDateOnly(acd.CurrentThresholdDate))
    End Function

    ''' <summary>
    ''' SQL Server: copies the matching rows into the dated target table. The full names come from
    ''' ArchiveConnectionDetails and are inserted without further quoting.
    ''' </summary>
    Private Function GetArchiveDataCommandSqlServer(acd As ArchiveConnectionDetails) As String

        Dim strFormat As String = "SELECT * INTO {0} FROM {1} WHERE {2} < {3}"

        Return _
            String.Format(
                strFormat,
                acd.TargetTableNameFull,
                acd.SourceTableNameFull,
                SQLDelimit(Me.DateTimeStampField),
                SQLDateOnly(acd.CurrentThresholdDate))
    End Function
    ''' <summary>
    ''' Deletes rows older than the threshold by the same strict less-than rule as the count and
    ''' archive commands, so counting, archiving and purging with one threshold touch the same rows.
    ''' </summary>
    Public Function GetPurgeDataCommand(dtmThresholdDate As DateTime) As String

        Select Case Me.SourceDbProviderId
            Case DbConfiguration.EProvider.Jet40
                Return (Me.GetPurgeDataCommandJet40(dtmThresholdDate))
            Case DbConfiguration.EProvider.SqlServer
                Return (Me.GetPurgeDataCommandSqlServer(dtmThresholdDate))
            Case Else
                Throw New InvalidOperationException("Invalid DB Provider: " & Me.GetDbProviderName())
        End Select

    End Function
    ''' <summary>
    ''' Jet and SQL Server get the same text.
    ''' </summary>
    Private Function GetPurgeDataCommandJet40(dtmThresholdDate As DateTime) As String
        Return "DELETE FROM " & SQLDelimit(Me.TableName) &
            " WHERE " & SQLDelimit(Me.DateTimeStampField) &
            " < " & SQLDateOnly(dtmThresholdDate)

    End Function
    Private Function GetPurgeDataCommandSqlServer(dtmThresholdDate As DateTime) As String
        Return "DELETE FROM " & SQLDelimit(Me.TableName) &
            " WHERE " & SQLDelimit(Me.DateTimeStampField) &
            " < " & SQLDateOnly(dtmThresholdDate)

    End Function

    ''' <summary>
    ''' Provider name for messages; a number that names no member gives "Undefined provider number"
    ''' followed by the number.
    ''' </summary>
    Private Function GetDbProviderName() As String
        If (System.Enum.IsDefined(GetType(DbConfiguration.EProvider), Me.SourceDbProviderId)) Then
            Return Me.SourceDbProviderId.ToString()
        Else
            Return "Undefined provider number " & CInt(Me.SourceDbProviderId)
        End If
    End Function

    ''' <summary>
    ''' Upper limit per action: 20000 for both purge actions, 70000 for archiving, and
    ''' Integer.MaxValue for anything else.
    ''' </summary>
    Public ReadOnly Property ArchivePurgeMaximumProcessCount(enmAction As EArchivePurgeActionId) As Integer
        Get
            Select Case (enmAction)
                Case EArchivePurgeActionId.PurgeArchivedData, EArchivePurgeActionId.PurgeData
                    Return 20000
                Case EArchivePurgeActionId.ArchiveData
                    Return 70000
                Case Else
                    Return Integer.MaxValue
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Minimum day gap per action: 45 for archiving and 2 for every other value.
    ''' </summary>
    Public ReadOnly Property ArchivePurgeMinimumDateDifferenceInDays(enmAction As EArchivePurgeActionId) As Integer
        Get
            Select Case enmAction
                Case EArchivePurgeActionId.ArchiveData
                    Return 45
                Case Else
                    Return 2
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Only archiving asks for month boundaries.
    ''' </summary>
    Public ReadOnly Property ArchivePurgeForceMonthBoundary(enmAction As EArchivePurgeActionId) As Boolean
        Get
            Select Case enmAction
                Case EArchivePurgeActionId.ArchiveData
                    Return True
                Case Else
                    Return False
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Progress line for an archive step. r is the purged count over the records to process,
    ''' elapsed time is rounded to whole seconds, and the remaining time scales elapsed by total
    ''' over done, then subtracts elapsed. For example, 1000 to process and 250 done after 60 s give
    ''' 25.00%, an estimate of 240 s and 00:03:00 remaining. With nothing to process, r stays 1
    ''' (100.00%) and both times are zero; once done reaches the total, remaining stays zero.
    ''' </summary>
    Public Function GetMessageArchiveCompleted(aps As ArchivePurgeStatus, acd As ArchiveConnectionDetails, currentTime As DateTime) As String
        Dim strAction = "Deleted"
        If (Me.ArchivePurgeAction = EArchivePurgeActionId.ArchiveData) Then
            strAction = "Archived"
        End If

        Dim r As Double = 1
        Dim tsAfterSoFar As TimeSpan = TimeSpan.FromSeconds(0)
        Dim tsRemaining As TimeSpan = TimeSpan.FromSeconds(0)
        If (aps.RecordsToProcess > 0) Then

            r = aps.PurgedRecordsCount / aps.RecordsToProcess
            tsAfterSoFar = TimeSpan.FromSeconds(Math.Round(currentTime.Subtract(aps.ProcessingStartTime).TotalSeconds))
            If ((aps.PurgedRecordsCount > 0) AndAlso (aps.RecordsToProcess > aps.PurgedRecordsCount)) Then
                Dim tsEstProcTimeInSeconds = TimeSpan.FromSeconds(((aps.RecordsToProcess / aps.PurgedRecordsCount) * tsAfterSoFar.TotalSeconds))
                tsRemaining = tsEstProcTimeInSeconds.Subtract(tsAfterSoFar)
            End If
        End If
        Return (String.Format("{0}: archived {1} and purged {2} of {3} records [ {4} ], ending {5} in {6}, time remaining = {7}", strAction,
                                         aps.ArchivedRecordsCount,
                                         aps.PurgedRecordsCount,
                                         aps.RecordsToProcess,
                                         r.ToString("0.00%"),
                                         acd.CurrentThresholdDate.ToString("d"),
                                         tsAfterSoFar.ToString(),
                                         tsRemaining))

    End Function
    ''' <summary>
    ''' The same progress line as GetMessageArchiveCompleted, followed by a line with the index/key
    ''' query text for this step.
    ''' </summary>
    Public Function GetMessageArchiveCreatedIndexKey(q As CreateIndexKeyQuery, aps As ArchivePurgeStatus, acd As ArchiveConnectionDetails, currentTime As DateTime) As String
        Dim sb As New System.Text.StringBuilder
        Dim strAction = "Deleted"
        If (Me.ArchivePurgeAction = EArchivePurgeActionId.ArchiveData) Then
            strAction = "Archived"
        End If

        Dim r As Double = 1
        Dim tsAfterSoFar As TimeSpan = TimeSpan.FromSeconds(0)
        Dim tsRemaining As TimeSpan = TimeSpan.FromSeconds(0)
        If (aps.RecordsToProcess > 0) Then

            r = aps.PurgedRecordsCount / aps.RecordsToProcess
            tsAfterSoFar = TimeSpan.FromSeconds(Math.Round(currentTime.Subtract(aps.ProcessingStartTime).TotalSeconds))
            If ((aps.PurgedRecordsCount > 0) AndAlso (aps.RecordsToProcess > aps.PurgedRecordsCount)) Then
                Dim tsEstProcTimeInSeconds = TimeSpan.FromSeconds(((aps.RecordsToProcess / aps.PurgedRecordsCount) * tsAfterSoFar.TotalSeconds))
                tsRemaining = tsEstProcTimeInSeconds.Subtract(tsAfterSoFar)
            End If
        End If
        sb.AppendLine(String.Format("{0}: archived {1} and purged {2} of {3} records [ {4} ], ending {5} in {6}, time remaining = {7}", strAction,
                                         aps.ArchivedRecordsCount,
                                         aps.PurgedRecordsCount,
                                         aps.RecordsToProcess,
                                         r.ToString("0.00%"),
                                         acd.CurrentThresholdDate.ToString("d"),
                                         tsAfterSoFar.ToString(),
                                         tsRemaining))
        sb.Append("Created index/key: " & q.GetQueryText(acd))
        Return sb.ToString

    End Function
    ''' <summary>
    ''' Shorter progress line naming the action and only the purged count; the arithmetic matches
    ''' GetMessageArchiveCompleted.
    ''' </summary>
    Public Function GetMessagePurgeCompleted(aps As ArchivePurgeStatus, acd As ArchiveConnectionDetails, currentTime As DateTime) As String

        Dim strAction = "Deleted"
        If (Me.ArchivePurgeAction = EArchivePurgeActionId.ArchiveData) Then
            strAction = "Archived"
        End If

        Dim r As Double = 1
        Dim tsAfterSoFar As TimeSpan = TimeSpan.FromSeconds(0)
        Dim tsRemaining As TimeSpan = TimeSpan.FromSeconds(0)
        If (aps.RecordsToProcess > 0) Then
            r = aps.PurgedRecordsCount / aps.RecordsToProcess
            tsAfterSoFar = TimeSpan.FromSeconds(Math.Round(currentTime.Subtract(aps.ProcessingStartTime).TotalSeconds))
            If ((aps.PurgedRecordsCount > 0) AndAlso (aps.RecordsToProcess > aps.PurgedRecordsCount)) Then
                Dim tsEstProcTimeInSeconds = TimeSpan.FromSeconds(((aps.RecordsToProcess / aps.PurgedRecordsCount) * tsAfterSoFar.TotalSeconds))
                tsRemaining = tsEstProcTimeInSeconds.Subtract(tsAfterSoFar)
            End If
        End If
        Return (String.Format("{0} {1} of {2} records [ {3} ], ending {4} in {5}, time remaining = {6}", strAction,
                                         aps.PurgedRecordsCount,
                                         aps.RecordsToProcess,
                                         r.ToString("0.00%"),
                                         acd.CurrentThresholdDate.ToString("d"),
                                         tsAfterSoFar.ToString(),
                                         tsRemaining))

    End Function

    ''' <summary>
    ''' Support files live under DatabaseDataPath.
    ''' </summary>
    Public Overrides ReadOnly Property DatabaseSupportFolder As String
        Get
            Return Me.DatabaseDataPath
        End Get
    End Property

    ''' <summary>
    ''' XML (0) is the default mode, and SemaphoreXml is an alias of it.
    ''' </summary>
    Public Enum EInstanceSemaphoreModeId
        XML
        Database
        SemaphoreXml = XML
    End Enum
End Class
