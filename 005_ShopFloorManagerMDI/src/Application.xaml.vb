' Drives startup and shutdown of the WPF application and acts as the debug callback client for the
' database rules layer. On Startup, EvaluateCommandLineArguments first creates the shared
' DbRulesWrapper with this object as its callback client. ValidateCommandLineArguments then loads
' and checks the configuration file named on the command line. Only if both succeed is the rules
' library set up from the configuration and the main window shown; each failure path shows an
' ErrorWindow instead. While running, a one-second DispatcherTimer keeps calling UpdateInstance,
' and Exit stops the timer before disposing the wrapper.
Imports Sfm800DbStructure.Common
Imports Sfm800DbRules

Imports System.IO
Imports System.Runtime.CompilerServices.RuntimeHelpers

Imports System.Windows
Imports System.Windows.Threading

Partial Public Class Application
    Inherits System.Windows.Application
    Implements DebugCallbackClientInterface
#Region "Private Fields"


    ''' <summary>
    ''' Set from ValidateCommandLineArguments; when it is False, NotReadyToRunReason explains why.
    ''' </summary>
    Private _isReadyToRun As Boolean = False

    Private _NotReadyToRunReason As String = ""

    Private _configuration As ShopFloorManagerMDI.AppConfiguration = Nothing

    Private _isTestMode As Boolean = False

    ''' <summary>
    ''' Created once by InitializeDbRulesWrapper and released on Exit. AppConfiguration reaches it
    ''' through My.Application while parsing, so it must exist before the configuration is loaded.
    ''' </summary>
    Private _dbRulesWrapper As DbRulesWrapper = Nothing

    ''' <summary>
    ''' WithEvents lets _dispatcherTimer_Tick handle its Tick. The timer is started only after a
    ''' successful setup.
    ''' </summary>
    Private WithEvents _dispatcherTimer As New DispatcherTimer

#End Region
    Private Const _strcTestMode As String = "/test"

#Region "Constructors-Destructor"

    Public Sub New()

    End Sub

#End Region
#Region "Properties"

    Public Property IsReadyToRun As Boolean
        Get
            Return _isReadyToRun
        End Get
        Private Set(value As Boolean)
            _isReadyToRun = value
        End Set
    End Property

    Public ReadOnly Property DbRulesWrapper As DbRulesWrapper
        Get
            Return _dbRulesWrapper
        End Get
    End Property

#End Region


#Region "Commands Area"

    Private Sub InitializeDbRulesWrapper(oClient As DebugCallbackClientInterface)
        ' Guarded so that repeated calls reuse the existing wrapper instead of creating a second
        ' one.
        If (_dbRulesWrapper Is Nothing) Then
            _dbRulesWrapper = DbRulesWrapper.Create(oClient)
        End If
    End Sub

    Private Sub CleanupRulesWrapper()
        Try
            ' Cleared after disposal so a second call does nothing. Any exception is reported
            ' rather than interrupting shutdown.
            If (Not _dbRulesWrapper Is Nothing) Then
                _dbRulesWrapper.Dispose()
                _dbRulesWrapper = Nothing
            End If
        Catch ex As Exception
            MsgBox("Problem cleaning up rules wrapper: " & vbNewLine & ex.ToString)
        End Try
    End Sub

    Private Sub Application_Exit(sender As Object, e As Windows.ExitEventArgs) Handles Me.Exit
        ' The timer is stopped first, so no Tick reaches UpdateInstance while the wrapper is being
        ' disposed.
        CleanupInstanceUpdateTimer()
        CleanupRulesWrapper()
        Debug.Print("Application_Exit")
    End Sub

    Private Sub Application_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup
        Try
            ' Any exception escaping startup is shown to the user; the returned result is not
            ' inspected here.
            EvaluateCommandLineArguments(e.Args, EvaluateCommandLineArgumentsSourceEnum.DirectExecution)
        Catch ex As Exception
            MsgBox(FormatMessage(ex), MsgBoxStyle.OkOnly, "Error during startup")
        End Try
    End Sub

    Public Function EvaluateCommandLineArguments(args() As String, enmSource As EvaluateCommandLineArgumentsSourceEnum) As EvaluateCommandLineArgumentsResultEnum
        Dim enmResult As EvaluateCommandLineArgumentsResultEnum = EvaluateCommandLineArgumentsResultEnum.Failure
        ' Must come before validation, because AppConfiguration uses the wrapper to parse the
        ' connection and call-stack modes.
        InitializeDbRulesWrapper(Me)
        Me.IsReadyToRun = ValidateCommandLineArguments(args)

        If (Me.IsReadyToRun) Then
            Dim wrapper As DbRulesWrapper = Me.DbRulesWrapper
            Dim oConfig As AppConfiguration = Me.Configuration
            If (wrapper Is Nothing) Then
                Dim win As New ErrorWindow
                win.Show()
            Else
                Dim strErrorMsg As String = ""
                ' Arguments are positional. The configuration's logging switches, log retention,
                ' connection modes and test mode pass straight through, and strErrorMsg becomes
                ' the reason shown when setup fails.
                Dim Result As Sfm800DbRules.DbRulesWrapper.SetupSfmFactoryDLLResult = wrapper.SetupSfmFactoryDLL(Me.MyRulesClientInfo, oConfig.LoginName, False _
                                        , Me._isTestMode _
                                        , oConfig.CCILogEnabled _
                                        , oConfig.FioLogEnabled _
                                        , False _
                                        , oConfig.ObjectLogEnabled _
                                        , oConfig.InstanceLogEnabled _
                                        , oConfig.SemLogEnabled _
                                        , oConfig.HelperLogEnabled _
                                        , oConfig.DragLogEnabled _
                                        , oConfig.DaysToKeepLogs _
                                        , oConfig.DbLogEnabled _
                                        , oConfig.DbConnectionMode _
                                        , oConfig.TestDbConnectionMode _
                                        , oConfig.DbLogCallstackMode _
                                        , strErrorMsg _
                                        , False _
                                        )
                ' Only this path returns Success and starts the instance update timer.
                If (Result = DbRulesWrapper.SetupSfmFactoryDLLResult.Success) Then
                    Dim win As New MainWindow
                    win.Show()
                    SetupInstanceUpdateTimer()
                    enmResult = EvaluateCommandLineArgumentsResultEnum.Success
                Else
                    Dim win As New ErrorWindow
                    NotReadyToRunReason = strErrorMsg
                    win.Show()
                End If
            End If
        Else
            Dim win As New ErrorWindow
            win.Show()
        End If
        If (Me.MainWindow Is Nothing) Then
            Debug.Print("Failed to set main window")
        Else
            Debug.Print("Main window type = " & Me.MainWindow.GetType.Name)
        End If
        Return enmResult
    End Function

    Private Function MyRulesClientInfo() As RulesClientInfo
        Return New RulesClientInfo
    End Function

    Private Function ValidateCommandLineArguments(args() As String) As Boolean
        Dim blnArgumentFound As Boolean = False
        Dim strConfigurationFile As String = ""
        For Each arg As String In args
            ' Arguments are lowercased, so /TEST also selects test mode. Test mode is read only
            ' after the loop, so its position relative to the file path does not matter.
            Select Case arg.ToLower

                Case _strcTestMode
                    Me.IsTestMode = True
                    'Do not process continue processing other arguments

                Case Else
                    ' Each argument overwrites the candidate path until one names an existing
                    ' file, so the first existing file wins. For args missing.xml real.xml,
                    ' real.xml is loaded.
                    If Not (blnArgumentFound) Then
                        strConfigurationFile = arg

                        blnArgumentFound = My.Computer.FileSystem.FileExists(arg)
                    End If
            End Select
        Next
        If (blnArgumentFound) Then
            Me.Configuration = New AppConfiguration(strConfigurationFile)
            If Not (Me.IsTestMode) Then
                'remove test config file
                Try
                    ' Outside test mode the configuration file is deleted once it has been read. A
                    ' failed delete is ignored so that startup continues.
                    Kill(strConfigurationFile)
                Catch ex As Exception
                    Debug.Print("Ignoring failure to delete a file")
                End Try
            End If
        End If

        ' Checks run in order (file found, required settings present, exact version), and only the
        ' first failure's reason is kept.
        If (Me.Configuration Is Nothing) Then
            Me.NotReadyToRunReason = My.Resources.Resources.NotReadyToRunMissingConfigurationFile
        Else
            If Not (Me.Configuration.IsValid) Then
                Me.NotReadyToRunReason = My.Resources.Resources.NotReadyToRunInvalidConfigurationFile
            Else
                If Not (Me.Configuration.IsVersionValid) Then
                    'File version not supported, ShopFloorManagerMdi.exe requires a newer configuration file
                    Me.NotReadyToRunReason = String.Format(My.Resources.Resources.NotReadyToRunConfigurationFileInvalidVersion, My.Application.Info.Title, VersionToString, Me.Configuration.ShopFloorManagerVersion, Me.Configuration.Version)
                Else
                    Return True
                End If
            End If
        End If
        Return False

    End Function

    Private Function VersionToString() As String
        Dim ver As Version = Me.Info.Version
        Return String.Format("{0}.{1}.{2}", ver.Major, ver.Minor, ver.Build)
    End Function


    Public Property NotReadyToRunReason As String
        Get
            Return _NotReadyToRunReason
        End Get
        Private Set(value As String)
            _NotReadyToRunReason = value
        End Set
    End Property


    Public Property Configuration As ShopFloorManagerMDI.AppConfiguration
        Get
            Return _configuration
        End Get
        Private Set(value As ShopFloorManagerMDI.AppConfiguration)
            _configuration = value
            ' Also publishes the configuration to the shared Sfm800DbStructure.Common.DbConfig, so
            ' database code elsewhere sees the same object.
            Sfm800DbStructure.Common.DbConfig = value
        End Set
    End Property

    Public Property IsTestMode As Boolean
        Get
            Return _isTestMode
        End Get
        Private Set(value As Boolean)
            _isTestMode = value
        End Set
    End Property

    Public Sub NotifyConnectionFailure() Implements DebugCallbackClientInterface.NotifyConnectionFailure
        ' TryCast yields Nothing when the main window is not a MainWindow, such as after an
        ' ErrorWindow was shown, and the callback is then dropped.
        Dim frm As MainWindow = TryCast(Me.MainWindow, MainWindow)
        If (Not frm Is Nothing) Then
            frm.NotifyConnectionFailure()
        End If
    End Sub

    Public Sub NotifyError(strMessage As String, strLogged As String) Implements DebugCallbackClientInterface.NotifyError
        Dim frm As MainWindow = TryCast(Me.MainWindow, MainWindow)
        If (Not frm Is Nothing) Then
            frm.NotifyError(strMessage, strLogged)
        End If
    End Sub
    ''' <summary>
    ''' Does nothing once the wrapper has been cleared at exit.
    ''' </summary>
    Public Sub UpdateInstance(blnIsChangingConnectionMode As Boolean)
        If (Not (DbRulesWrapper Is Nothing)) Then
            DbRulesWrapper.UpdateInstance(blnIsChangingConnectionMode)
        End If

    End Sub
    Private Sub SetupInstanceUpdateTimer()
        ' Start is reached only from the success path in EvaluateCommandLineArguments.
        _dispatcherTimer.Interval = New TimeSpan(0, 0, 1) '1 second
        _dispatcherTimer.Start()
    End Sub

    Private Sub CleanupInstanceUpdateTimer()
        _dispatcherTimer.Stop()
    End Sub

    Private Sub _dispatcherTimer_Tick(sender As Object, e As EventArgs) Handles _dispatcherTimer.Tick
        UpdateInstance(False)
    End Sub

#End Region
    ''' <summary>
    ''' Passed to EvaluateCommandLineArguments; the startup handler always passes DirectExecution.
    ''' </summary>
    Public Enum EvaluateCommandLineArgumentsSourceEnum
        DirectExecution
        InvocationFromClientApp
    End Enum

    Public Enum EvaluateCommandLineArgumentsResultEnum
        Failure
        Success
    End Enum
End Class
