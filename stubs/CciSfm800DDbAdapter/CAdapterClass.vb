' Stand-in for the outside COM rules adapter (CciSfm800DDbAdapter), which can't be had here.
' Database checks, instance control and sign-in are the host's services and only let the client
' run; the debug log, the user profile store and the NC-file chooser do their work. Log and
' profiles live under <application data>\CciSfm800DDbAdapter\<application name>.

Public Class CAdapterClass
    Implements CAdapter

    Private ReadOnly _instanceControl As New CInstanceControl()
    Private _dataFolder As String = Nothing
    Private _logFileName As String = Nothing
    Private _logDepth As Integer = 0
    Private _userProfile As CUserProfileAdapter = Nothing

    ''' <summary>
    ''' Starts the log at the outermost level. Until SetupDll names the application, lines go to the
    ''' debug output only.
    ''' </summary>
    Public Sub InitDebug() Implements CAdapter.InitDebug
        _logDepth = 0
        _logFileName = Nothing
    End Sub

    Public Function MakeAppInfo(ByVal appName As String, ByVal appPath As String, ByVal major As Integer, ByVal minor As Integer,
                                ByVal build As Integer, ByVal revision As Integer, ByVal revisionHigh As Integer, ByVal revisionLow As Integer,
                                ByVal processId As EClientProcessId, ByVal processName As String,
                                ByVal startMode As EAppStartConstants, ByVal appType As EAppTypeId) As CAppInfo Implements CAdapter.MakeAppInfo
        Return New CAppInfo(appName)
    End Function

    Public Function MakeAppSetupData_(ByVal appInfo As CAppInfo, ByVal guaranteeOneInstance As Boolean, ByVal testMode As Boolean,
                                      ByVal cciLog As Boolean, ByVal fioLog As Boolean, ByVal commLog As Boolean,
                                      ByVal objectLog As Boolean, ByVal instanceLog As Boolean, ByVal semLog As Boolean,
                                      ByVal helperLog As Boolean, ByVal dragLog As Boolean, ByVal daysToKeepLogs As Integer,
                                      ByVal dbLog As Boolean, ByVal dbConnMode As EClientDbConnectionModeId,
                                      ByVal testDbConnMode As EClientTestDbConnectionModeId,
                                      ByVal dbLogCallstackMode As EClientDbLogCallstackModeId, ByVal logSRX As Boolean) As CAppSetupData Implements CAdapter.MakeAppSetupData_
        Return New CAppSetupData(appInfo)
    End Function

    Public Sub SetupDll(ByVal setup As CAppSetupData, ByVal debug As IDebugAdapter, ByVal mode As EDebugAdapterMode) Implements CAdapter.SetupDll
        Dim appName As String = setup.AppInfo.AppName
        _dataFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "CciSfm800DDbAdapter", appName)
        _logFileName = Path.Combine(_dataFolder, "Logs", appName & "_" & Date.Today.ToString("yyyyMMdd") & ".log")
    End Sub

    ''' <summary>
    ''' The stand-in has no database of its own to look for; it reports one defined.
    ''' </summary>
    Public Function IsDbDefined(ByRef dbDefined As Boolean) As EDbDefinedResult Implements CAdapter.IsDbDefined
        dbDefined = True
        Return EDbDefinedResult.REQUEST_IS_SUCCESSFUL
    End Function

    Public ReadOnly Property InstanceControl As CInstanceControl Implements CAdapter.InstanceControl
        Get
            Return _instanceControl
        End Get
    End Property

    ''' <summary>
    ''' A database that is not defined stops the instance, which is how the client sees the failure.
    ''' </summary>
    Public Sub ValidateDb(ByVal owner As IFormData, ByVal dbDefined As Boolean) Implements CAdapter.ValidateDb
        If Not dbDefined Then
            _instanceControl.StopInstance()
        End If
    End Sub

    ''' <summary>
    ''' Signs in the configured name (no password check here) and opens that user's profile. The
    ''' settings may leave the name empty; then the account running the program signs in.
    ''' </summary>
    Public Function SfUserLogin(ByVal userName As String) As Boolean Implements CAdapter.SfUserLogin
        If String.IsNullOrEmpty(userName) Then
            userName = Environment.UserName
        End If
        Dim fileName As String = String.Join("_", userName.Split(Path.GetInvalidFileNameChars())) & ".xml"
        _userProfile = New CUserProfileAdapter(Path.Combine(_dataFolder, "Profiles", fileName))
        Return True
    End Function

    Public Function UserProfile() As CUserProfileAdapter Implements CAdapter.UserProfile
        Return _userProfile
    End Function

    ''' <summary>
    ''' Writes the line, then indents the lines that follow by one more level.
    ''' </summary>
    Public Sub LogPush(ByVal message As String) Implements CAdapter.LogPush
        WriteLogLine(message)
        _logDepth += 1
    End Sub

    ''' <summary>
    ''' Returns to the level of the matching LogPush, then writes the line there.
    ''' </summary>
    Public Sub LogPop(ByVal message As String) Implements CAdapter.LogPop
        If _logDepth > 0 Then
            _logDepth -= 1
        End If
        WriteLogLine(message)
    End Sub

    Public Sub LogOutput(ByVal message As String) Implements CAdapter.LogOutput
        WriteLogLine(message)
    End Sub

    ''' <summary>
    ''' Each line gets a time stamp and two spaces per open LogPush.
    ''' </summary>
    Private Sub WriteLogLine(ByVal message As String)
        Dim line As String = New String(" "c, 2 * _logDepth) & message
        Debug.WriteLine(line)
        If _logFileName IsNot Nothing Then
            Directory.CreateDirectory(Path.GetDirectoryName(_logFileName))
            File.AppendAllText(_logFileName, Date.Now.ToString("yyyy-MM-dd HH:mm:ss.fff") & " " & line & Environment.NewLine)
        End If
    End Sub

    Public Function ClientDbConnectionModeDefault() As EClientDbConnectionModeId Implements CAdapter.ClientDbConnectionModeDefault
        Return EClientDbConnectionModeId.ePermanent
    End Function

    Public Function ClientDbLogCallstackModeDefault() As EClientDbLogCallstackModeId Implements CAdapter.ClientDbLogCallstackModeDefault
        Return EClientDbLogCallstackModeId.eOnErrors
    End Function

    Public Function ClientTestDbConnectionModeDefault() As EClientTestDbConnectionModeId Implements CAdapter.ClientTestDbConnectionModeDefault
        Return EClientTestDbConnectionModeId.eDisable
    End Function

    ''' <summary>
    ''' Asks the user for the record id of the NC file. Cancel, an empty answer or text that is not
    ''' a whole number give 0 (no file).
    ''' </summary>
    Public Function ChooseDncFile(ByVal owner As IFormData, ByVal machineId As Integer) As Integer Implements CAdapter.ChooseDncFile
        Dim title As String = "Choose NC File"
        If owner IsNot Nothing AndAlso owner.IsValid Then
            title = owner.Caption
        End If
        Dim prompt As String = "Record id of the NC file:"
        If machineId <> 0 Then
            prompt = String.Format("Record id of the NC file for machine {0}:", machineId)
        End If
        Dim recId As Integer = 0
        If Integer.TryParse(Interaction.InputBox(prompt, title, "").Trim(), recId) Then
            Return recId
        End If
        Return 0
    End Function

    Public Sub CleanupOnShutdown() Implements CAdapter.CleanupOnShutdown
        _userProfile = Nothing
        _logFileName = Nothing
    End Sub
End Class
