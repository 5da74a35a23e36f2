''' <summary>
''' What a host hands the rules wrapper: its description, under an application name of its own so
''' that each test keeps its log and profiles in a folder it removes afterwards.
''' </summary>
Friend Class TestClient
    Implements IRulesClientInfo

    Friend Sub New()
        ' A fresh GUID in "N" form (32 hex digits, no hyphens) keeps each instance's folder apart
        ' from other runs and fit for a path.
        AppName = "Sfm800DbRulesTests_" & Guid.NewGuid().ToString("N")
    End Sub

    Friend Shared ReadOnly Property AdapterFolder(ByVal appName As String) As String
        Get
            ' This must match the path the adapter's SetupDll builds under application data; if
            ' that layout changes, RemoveFolder leaves files behind.
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "CciSfm800DDbAdapter", appName)
        End Get
    End Property

    ''' <summary>
    ''' Sets the wrapper up as the main program does; the result must be Success.
    ''' </summary>
    Friend Function StartWrapper(ByVal userName As String) As DbRulesWrapper
        Dim wrapper As DbRulesWrapper = DbRulesWrapper.Create(Nothing)
        Dim description As String = ""
        ' Me goes in as the client description; the flags, the 7 days of logs and the modes are
        ' fixed, as the main program would pass them.
        Dim result = wrapper.SetupSfmFactoryDLL(Me, userName, False, True, False, False, False, False, False, False, False, False, 7, False,
            DbRulesWrapper.ClientDbConnectionModeIdEnum.Permanent, DbRulesWrapper.ClientTestDbConnectionModeIdEnum.Disable,
            DbRulesWrapper.ClientDbLogCallstackModeIdEnum.OnErrors, description, False)
        ' The description is checked first, so a failed setup shows the adapter's message rather
        ' than just a wrong result value.
        Assert.Equal("Success", description)
        Assert.Equal(DbRulesWrapper.SetupSfmFactoryDLLResult.Success, result)
        Return wrapper
    End Function

    Friend Sub RemoveFolder()
        ' The adapter only creates the folder when it first writes a log line or a profile, so it
        ' may be missing; Directory.Delete would throw then. The recursive delete also takes the
        ' Logs and Profiles subfolders.
        If Directory.Exists(AdapterFolder(AppName)) Then Directory.Delete(AdapterFolder(AppName), True)
    End Sub

    Public ReadOnly Property AppName As String Implements IRulesClientInfo.AppName
    Public ReadOnly Property AppPath As String = AppDomain.CurrentDomain.BaseDirectory Implements IRulesClientInfo.AppPath
    ''' <summary>
    ''' The version numbers are fixed; Revision, RevisionHigh, RevisionLow and StartModeId keep
    ''' their default zero or first member.
    ''' </summary>
    Public ReadOnly Property Major As Integer = 7 Implements IRulesClientInfo.Major
    Public ReadOnly Property Minor As Integer = 3 Implements IRulesClientInfo.Minor
    Public ReadOnly Property Build As Integer = 266 Implements IRulesClientInfo.Build
    Public ReadOnly Property Revision As Integer Implements IRulesClientInfo.Revision
    Public ReadOnly Property RevisionHigh As Integer Implements IRulesClientInfo.RevisionHigh
    Public ReadOnly Property RevisionLow As Integer Implements IRulesClientInfo.RevisionLow
    Public ReadOnly Property ProcessId As IRulesClientInfo.EProcessId = IRulesClientInfo.EProcessId.Real Implements IRulesClientInfo.ProcessId
    Public ReadOnly Property ProcessName As String = "ShopFloorManagerMDI" Implements IRulesClientInfo.ProcessName
    Public ReadOnly Property StartModeId As IRulesClientInfo.EAppStartConstants Implements IRulesClientInfo.StartModeId
End Class
