' Stand-in for the outside COM rules adapter (CciSfm800DDbAdapter), which can't be had here:
' the adapter's interface, as the rules wrapper calls it. CAdapterClass is the creatable class.

Public Interface CAdapter
    Sub InitDebug()
    Function MakeAppInfo(ByVal appName As String, ByVal appPath As String, ByVal major As Integer, ByVal minor As Integer,
                         ByVal build As Integer, ByVal revision As Integer, ByVal revisionHigh As Integer, ByVal revisionLow As Integer,
                         ByVal processId As EClientProcessId, ByVal processName As String,
                         ByVal startMode As EAppStartConstants, ByVal appType As EAppTypeId) As CAppInfo
    Function MakeAppSetupData_(ByVal appInfo As CAppInfo, ByVal guaranteeOneInstance As Boolean, ByVal testMode As Boolean,
                               ByVal cciLog As Boolean, ByVal fioLog As Boolean, ByVal commLog As Boolean,
                               ByVal objectLog As Boolean, ByVal instanceLog As Boolean, ByVal semLog As Boolean,
                               ByVal helperLog As Boolean, ByVal dragLog As Boolean, ByVal daysToKeepLogs As Integer,
                               ByVal dbLog As Boolean, ByVal dbConnMode As EClientDbConnectionModeId,
                               ByVal testDbConnMode As EClientTestDbConnectionModeId,
                               ByVal dbLogCallstackMode As EClientDbLogCallstackModeId, ByVal logSRX As Boolean) As CAppSetupData
    Sub SetupDll(ByVal setup As CAppSetupData, ByVal debug As IDebugAdapter, ByVal mode As EDebugAdapterMode)
    Function IsDbDefined(ByRef dbDefined As Boolean) As EDbDefinedResult
    ReadOnly Property InstanceControl As CInstanceControl
    Sub ValidateDb(ByVal owner As IFormData, ByVal dbDefined As Boolean)
    Function SfUserLogin(ByVal userName As String) As Boolean
    Function UserProfile() As CUserProfileAdapter
    Sub LogPush(ByVal message As String)
    Sub LogPop(ByVal message As String)
    Sub LogOutput(ByVal message As String)
    Function ClientDbConnectionModeDefault() As EClientDbConnectionModeId
    Function ClientDbLogCallstackModeDefault() As EClientDbLogCallstackModeId
    Function ClientTestDbConnectionModeDefault() As EClientTestDbConnectionModeId
    Function ChooseDncFile(ByVal owner As IFormData, ByVal machineId As Integer) As Integer
    Sub CleanupOnShutdown()
End Interface
