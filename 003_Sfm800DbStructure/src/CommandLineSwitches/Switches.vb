Namespace CommandLineSwitches

    ''' <summary>
    ''' Shared switches for the whole process: test mode, log chart and the file log writer. All
    ''' state is shared, so a setting made by one caller holds for every other caller.
    ''' </summary>
    Public Class Switches

#Region "Test mode"
        Private Shared _isTestMode As Boolean = False
        Public Shared ReadOnly Property IsTestMode() As Boolean
            Get
                Return _isTestMode
            End Get
        End Property

        Public Shared Sub StartTestMode(ByVal logFolder As String)
            _isTestMode = SetupLogging(logFolder)
        End Sub
#End Region

#Region "Logging"
        ' indicates whether or not debugging is occurring
        Private Shared _isLogging As Boolean = False
        Public Shared Property IsLogging() As Boolean
            Get
                Return _isLogging
            End Get
            Private Set(ByVal value As Boolean)
                _isLogging = value
            End Set
        End Property

        ''' <summary>
        ''' display the environment settings used by the Environment object class (System.Environment)
        ''' </summary>
        ''' <remarks></remarks>
        Private Shared Sub ShowEnvironment()
            ' Writes the command line, user and machine names and every environment variable to
            ' the debug output. In builds without the DEBUG constant, Debug.Print calls are
            ' dropped, arguments included.
            Dim newLine As String = Environment.NewLine

            Debug.Print("")
            Debug.Print("-- Environment members --")

            ' CommandLine property: command line used to start this app.
            Debug.Print("CommandLine: {0}", Environment.CommandLine)

            ' GetCommandLineArgs method: arguments from the command line.
            Dim args() As String = Environment.GetCommandLineArgs()
            Debug.Print("GetCommandLineArgs: {0}", String.Join(", ", args))

            ' CurrentDirectory property: directory in effect at startup. 
            Debug.Print("CurrentDirectory: {0}", Environment.CurrentDirectory)

            ' ExitCode property: status code, 0 by default, exit code returned to calling process. 
            Debug.Print("ExitCode: {0}", Environment.ExitCode)

            ' HasShutdownStarted property: true if the runtime has started to shutdown this app.
            Debug.Print("HasShutdownStarted: {0}", Environment.HasShutdownStarted)

            ' MachineName property: name of this machine.
            Debug.Print("MachineName: {0}", Environment.MachineName)

            ' NewLine property: newline symbols for this environment.
            Debug.Print("NewLine: {0}  first line{0}  second line{0}  third line", Environment.NewLine)

            ' OSVersion property: version and platform ID. 
            Debug.Print("OSVersion: {0}", Environment.OSVersion.ToString())

            ' StackTrace property: call stack. 
            Debug.Print("StackTrace: '{0}'", Environment.StackTrace)

            ' SystemDirectory property: full directory path to the system directory. 
            Debug.Print("SystemDirectory: {0}", Environment.SystemDirectory)

            ' TickCount property: number of milliseconds since the computer started. 
            Debug.Print("TickCount: {0}", Environment.TickCount)

            ' UserDomainName property: network domain name associated with current user. 
            Debug.Print("UserDomainName: {0}", Environment.UserDomainName)

            ' UserInteractive property: true if the process is running in user interactive mode.
            Debug.Print("UserInteractive: {0}", Environment.UserInteractive)

            ' UserName property: identification of current user. 
            Debug.Print("UserName: {0}", Environment.UserName)

            ' Version property: gets value of Version that describes this CLR.
            Debug.Print("Version: {0}", Environment.Version.ToString())

            ' WorkingSet property: amount of physical memory mapped to the process context.
            Debug.Print("WorkingSet: {0}", Environment.WorkingSet)

            ' ExpandEnvironmentVariables method: expand the %SystemDrive% and %SystemRoot% environment variables.
            Dim str As String = "My system drive is %SystemDrive% and my system root is %SystemRoot%"
            Dim str1 As String = Environment.ExpandEnvironmentVariables(str)
            Debug.Print("ExpandEnvironmentVariables: {0}  {1}", newLine, str1)

            ' GetEnvironmentVariable method: returns a string with a single environment variable.
            Debug.Print("GetEnvironmentVariable: {0}  My temporary directory is {1}.", newLine, Environment.GetEnvironmentVariable("TEMP"))

            ' GetEnvironmentVariables method: returns name of all variables.
            Debug.Print("GetEnvironmentVariables: ")

            Dim de As DictionaryEntry
            Dim dict As IDictionary = Environment.GetEnvironmentVariables()
            Dim depos As IDictionaryEnumerator = dict.GetEnumerator()
            Do While depos.MoveNext()
                de = DirectCast(depos.Current, DictionaryEntry)
                Debug.Print("  {0} = {1}", de.Key, de.Value)
            Loop

            ' GetFolderPath method: gets the path to the system special folder.
            Debug.Print("GetFolderPath: {0}", Environment.GetFolderPath(Environment.SpecialFolder.System))

            Dim drives() As String = Environment.GetLogicalDrives()
            Debug.Print("GetLogicalDrives: {0}", String.Join(", ", drives))
        End Sub

        ''' <summary>
        ''' Determine the current log also handles backing up a previous log, when appropriate
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>exceptions encountered while setting up the log are swallowed</remarks>
        Private Shared Function SetupLogging(ByVal logFolder As String) As Boolean
            ' Return value - True when logging is active after this call
            Dim logEnabled As Boolean

            ' Once logging is on, later calls ignore logFolder, so the first folder given stays in
            ' use.
            If IsLogging Then
                ' already logging - nothing to do
                logEnabled = True
            Else
                ' Any exception here is swallowed, and IsLogging stays False so the next call
                ' retries the setup. This includes a Nothing logFolder failing on Trim and a
                ' failed move of the old log.
                Try
                    ' setup debugging screen
                    ShowEnvironment()

                    Debug.Print("Setup Logging:")

                    Dim logWriter As Global.Microsoft.VisualBasic.Logging.FileLogTraceListener = My.Application.Log.DefaultFileLogWriter

                    If logWriter Is Nothing Then
                        Debug.Print("Application Log is missing a default file log writer")

                    Else
                        ' Set up the log file
                        Dim hasLogFolder As Boolean = logFolder.Trim.Length > 0
                        Dim logPath As String = ""
                        If hasLogFolder Then
                            Debug.Print("LogPath: " & logFolder)

                            Dim fileName As String = logWriter.BaseFileName
                            Debug.Print("Base File Name: " & logWriter.BaseFileName)

                            With My.Computer.FileSystem

                                ' Does the file exist at the desired location?
                                logPath = .CombinePath(logFolder, fileName & ".log")
                                Debug.Print("LogFile: " & logPath)
                                ' Only the exact file named BaseFileName plus ".log" is archived.
                                ' With base name "App" and folder "Logs" that file is
                                ' "Logs\App.log".
                                If .FileExists(logPath) Then
                                    ' Path and file exists - we may want to archive it
                                    Debug.Print(vbTab & "Log file exists!!!")

                                    Dim logFile As System.IO.FileInfo = .GetFileInfo(logPath)

                                    ' Here, we're making sure the expected save directory exists before trying to move the file
                                    Dim savePath As String = .CombinePath(logFolder, "Saved")
                                    Debug.Print(vbTab & "Save Path: " & savePath)
                                    If Not .DirectoryExists(savePath) Then
                                        ' create the saved log directory, so we have somewhere to save the log
                                        .CreateDirectory(savePath)
                                    End If

                                    ' create save file name (same as current log, file date attached)
                                    Dim saveFile As String = fileName & " " & logFile.LastWriteTime.ToString("yyyMMdd_HHmmss") & ".log"
                                    ' The archive name is the base name, a space, then the last
                                    ' write time and ".log". The time is year, month, day, an
                                    ' underscore, then hour, minute, second. "yyy" pads the year
                                    ' to at least three digits, so a four-digit year prints in
                                    ' full.
                                    Dim savePathFile As String = .CombinePath(savePath, saveFile)
                                    ' MoveFile throws if that name already exists, as when two
                                    ' logs share the same write second. The old log then stays in
                                    ' place and the setup is abandoned.
                                    Debug.Print("Backup file: " & savePathFile)

                                    ' Backup existing log file
                                    .MoveFile(logPath, savePathFile)
                                End If

                            End With

                            ' set log file parameters
                            logWriter.CustomLocation = logFolder

                            ' Enable the file log writer set up above
                            RegisterFileLogWriter(logWriter)
                        Else
                            Debug.Print("LogPath definition is missing")
                        End If
                    End If

                    ' Reached even when no writer or no folder was found. IsLogging means only
                    ' that setup ran without an exception, not that a file log is configured.
                    IsLogging = True
                    logEnabled = True
                Catch ex As Exception
                    ' Note - we don't bother logging exceptions here!
                End Try
            End If

            Return logEnabled

        End Function

        Private Shared _isLogChartEnabled As Boolean = False
        Public Shared ReadOnly Property IsLogChartEnabled() As Boolean
            Get
                Return _isLogChartEnabled
            End Get
        End Property

        Public Shared Sub StartLogChart(ByVal logFolder As String)
            ' Shares SetupLogging and IsLogging with StartTestMode, so only the first of the two
            ' calls does the setup and archiving.
            _isLogChartEnabled = SetupLogging(logFolder)
        End Sub

        ''' <summary>
        ''' Read when Switches is first used, so FileLogWriter returns the default writer even if
        ''' logging was never set up. RegisterFileLogWriter replaces it.
        ''' </summary>
        Private Shared _fileLogWriter As Global.Microsoft.VisualBasic.Logging.FileLogTraceListener = My.Application.Log.DefaultFileLogWriter
        Public Shared ReadOnly Property FileLogWriter() As Global.Microsoft.VisualBasic.Logging.FileLogTraceListener
            Get
                Return _fileLogWriter
            End Get
        End Property

        ''' <summary>
        ''' Any writer, Nothing included, replaces the current one without checks.
        ''' </summary>
        Public Shared Sub RegisterFileLogWriter(ByVal oWriter As Global.Microsoft.VisualBasic.Logging.FileLogTraceListener)
            _fileLogWriter = oWriter
        End Sub
#End Region

    End Class

End Namespace
