' Wraps one adapter object from the imported adapter library and drives its start-up and shut-down
' for a rules client. A caller gets an instance through Create, which builds the adapter and a
' debug callback around the client. SetupSfmFactoryDLL then configures the library, checks and
' validates the database, starts a permanent instance, logs the user in, requests a DNC session
' and stores the resulting user profile. ChooseNcFile, LogMessage, UpdateInstance and the Parse
' helpers read the same adapter field, so they expect Create to have run. Dispose stops the
' instance and releases the adapter, callback and profile.
Imports CciSfm800DDbAdapter 
Public Class DbRulesWrapper
    Implements IDisposable

#Region " IDisposable Support "
    ''' <summary>
    ''' Set by Init and cleared by Dispose. ChooseNcFile is the only member that tests it for
    ''' Nothing before use; the rest call through it directly.
    ''' </summary>
    Private _adapter As CAdapter = Nothing
    ''' <summary>
    ''' May be Nothing, because DebugCallback.Create returns Nothing when the client passed to
    ''' Create is Nothing. That value is handed to SetupDll unchanged.
    ''' </summary>
    Private _myDebugCallback As DebugCallback = Nothing
    ''' <summary>
    ''' Filled only after a successful login in SetupSfmFactoryDLL, and stays Nothing if setup ends
    ''' before that step.
    ''' </summary>
    Private _userProfile As UserProfile = Nothing

    ''' <summary>
    ''' Private so that instances come only from Create, which runs Init before handing the object
    ''' out.
    ''' </summary>
    Private Sub New() '   Cannot construct without passing client argument
    End Sub

    ''' <summary>
    ''' Builds the adapter and the callback that the adapter reports through. It returns True, so
    ''' Create keeps the object.
    ''' </summary>
    Private Function Init(ByVal oClient As DebugCallbackClientInterface) As Boolean
        Adapter = New CAdapterClass()
        DebugCallback = DebugCallback.Create(oClient)
        Return True
    End Function

    ''' <summary>
    ''' Constructs and initialises the wrapper. If Init reports failure, the half-built object is
    ''' disposed and Nothing is returned, so callers should test the result.
    ''' </summary>
    Public Shared Function Create(ByVal oClient As DebugCallbackClientInterface) As DbRulesWrapper
        Dim oNewMe As New DbRulesWrapper()
        If oNewMe.Init(oClient) Then
            Return oNewMe
        Else
            oNewMe.Dispose()
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Guards Dispose so the adapter shutdown runs at most once. A second call skips to setting
    ''' this flag again.
    ''' </summary>
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Each shutdown step below has its own Try. An exception in one step is shown in a message
        ' box, and the remaining steps still run.
        If Not Me.disposedValue Then
            If disposing Then
            End If

            ' The instance is stopped first, then the adapter's own cleanup runs, and only then is
            ' the reference dropped. After that, no later call reaches the cleaned-up adapter
            ' through the field.
            If Not Adapter Is Nothing Then ' shut down completely when we exit
                Try
                    Adapter.InstanceControl.StopInstance()
                Catch ex As Exception
                    MsgBox("Problem stopping instance:" & vbCrLf & ex.ToString)
                End Try
                Try
                    Adapter.CleanupOnShutdown()
                Catch ex As Exception
                    MsgBox("Problem cleaning up adapter:" & vbCrLf & ex.ToString)
                End Try
                Try
                    Adapter = Nothing
                Catch ex As Exception
                    MsgBox("Problem releasing adapter:" & vbCrLf & ex.ToString)
                End Try
            End If
            Try
                If Not DebugCallback Is Nothing Then DebugCallback = Nothing
            Catch ex As Exception
                MsgBox("Problem disposing of DebugCallback" & vbCrLf & ex.ToString)
            End Try
            Try
                If Not UserProfile Is Nothing Then UserProfile = Nothing
            Catch ex As Exception
                MsgBox("Problem disposing of UserProfile" & vbCrLf & ex.ToString)
            End Try
        End If
        Me.disposedValue = True
    End Sub


    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The callback and adapter properties are private: the wrapper owns both objects and does not
    ''' expose them to callers.
    ''' </summary>
    Private Property DebugCallback() As DebugCallback
        Get
            Return _myDebugCallback
        End Get
        Set(ByVal AssignedValue As DebugCallback)
            _myDebugCallback = AssignedValue
        End Set
    End Property

    Private Property Adapter() As CAdapter
        Get
            Return _adapter
        End Get
        Set(ByVal AssignedValue As CAdapter)
            _adapter = AssignedValue
        End Set
    End Property

#End Region
    ''' <summary>
    ''' By declaration order Failure is 0 and Success is 1.
    ''' </summary>
    Public Enum SetupSfmFactoryDLLResult
        '    Return enum values for SetupSfmFactoryDLL operation.
        Failure
        Success
    End Enum

    ''' <summary>
    ''' Runs an ordered chain in which each step depends on the one before: library setup, database
    ''' definition check, instance start, database validation, login, then DNC session. The first
    ''' failing step sets rstrResultDescription and returns Failure, and later steps are not
    ''' attempted. Success comes back only when the session request yields EGetSessionResult.DNC.
    ''' When oInfo is Nothing, only InitDebug runs and Failure is returned with the generic
    ''' description.
    ''' </summary>
    Public Function SetupSfmFactoryDLL(ByVal oInfo As IRulesClientInfo, _
        ByVal strUserName As String, ByVal blnGuaranteeOneInstance As Boolean, _
        ByVal blnTestMode As Boolean, ByVal blnCCILogEnabled As Boolean, _
        ByVal blnFioLogEnabled As Boolean, ByVal blnCommLogEnabled As Boolean, _
        ByVal blnObjectLogEnabled As Boolean, ByVal blnInstanceLogEnabled As Boolean, _
        ByVal blnSemLogEnabled As Boolean, ByVal blnHelperLogEnabled As Boolean, _
        ByVal blnDragLogEnabled As Boolean, ByVal intDaysToKeepLogs As Integer, _
        ByVal blnDbLogEnabled As Boolean, _
        ByVal enmClientDbConnectionMode As ClientDbConnectionModeIdEnum, _
        ByVal enmClientTestDbConnectionMode As ClientTestDbConnectionModeIdEnum, _
        ByVal enmClientDbLogCallstackMode As ClientDbLogCallstackModeIdEnum, _
        ByRef rstrResultDescription As String, _
        ByVal blnLogSRXEnabled As Boolean) As SetupSfmFactoryDLLResult
        '    Setup SfmFactory DLL, start it running and cause login to occur.
        '    Return SetupSfmFactoryDLLResult.Success or SetupSfmFactoryDLLResult.Failure.
        Dim enmResult As SetupSfmFactoryDLLResult = SetupSfmFactoryDLLResult.Failure
        ' Preset so that every exit path, including oInfo being Nothing, leaves a description for
        ' the caller.
        rstrResultDescription = "Failed to setup SfmFactory DLL properly"

        Adapter.InitDebug()

        If Not (oInfo Is Nothing) Then
            ' Client enums are converted to adapter enums. A process id other than MDI becomes
            ' DNC, an unrecognised start mode becomes user start, and the app type is fixed as
            ' client.
            Dim oAppInfo As CAppInfo = Adapter.MakeAppInfo( _
            oInfo.AppName, _
            oInfo.AppPath, _
            oInfo.Major, _
            oInfo.Minor, _
            oInfo.Build, _
            oInfo.Revision, _
            oInfo.RevisionHigh, _
            oInfo.RevisionLow, _
            ToProcessId(oInfo.ProcessId), _
            oInfo.ProcessName, _
            ToStartModeId(oInfo.StartModeId), _
            EAppTypeId.eClient)

            ' The three mode arguments go through converters that fall back to the adapter's own
            ' defaults for values outside the client enums.
            Dim oAppSetupData As CAppSetupData = Adapter.MakeAppSetupData_(oAppInfo, _
                blnGuaranteeOneInstance, _
                blnTestMode, _
                    blnCCILogEnabled, _
            blnFioLogEnabled, blnCommLogEnabled, _
            blnObjectLogEnabled, blnInstanceLogEnabled, _
            blnSemLogEnabled, blnHelperLogEnabled, _
            blnDragLogEnabled, intDaysToKeepLogs, blnDbLogEnabled, _
            ToAdapterDbConnectionMode(enmClientDbConnectionMode), _
            ToAdapterTestDbConnectionMode(enmClientTestDbConnectionMode), _
            ToAdapterDbLogCallstackMode(enmClientDbLogCallstackMode), _
            blnLogSRXEnabled)
            ' DebugCallback is Nothing here if Create was given no client.
            Adapter.SetupDll(oAppSetupData, DebugCallback, _
                      EDebugAdapterMode.TRUE_DbRules)

            ' Filled by IsDbDefined and passed on to ValidateDb below. Only the request result
            ' decides failure here, not whether a database is defined.
            Dim blnDbDefined As Boolean
            If Adapter.IsDbDefined(blnDbDefined) <> EDbDefinedResult.REQUEST_IS_SUCCESSFUL Then
                rstrResultDescription = "Invalid database"
                Return SetupSfmFactoryDLLResult.Failure
            End If

            ' No return value of StartInstance is used. The IsStarted check that follows is how a
            ' refused start is detected, such as another instance already running.
            Adapter.InstanceControl.StartInstance(EInstanceStartMode.Permanent)
            If Not Adapter.InstanceControl.IsStarted Then
                rstrResultDescription = "Cannot start: another instance is already running"
                Return SetupSfmFactoryDLLResult.Failure
            End If

            ' No return value of ValidateDb is used. The code treats the instance no longer being
            ' started afterwards as a validation failure.
            Adapter.ValidateDb(Nothing, blnDbDefined)
            If Not Adapter.InstanceControl.IsStarted Then
                rstrResultDescription = "Failed to validate database"
                Return SetupSfmFactoryDLLResult.Failure
            End If

            ' Login runs only after the instance has started and survived validation. The user
            ' profile is wrapped only once login succeeds.
            If Not Adapter.SfUserLogin(strUserName) Then
                rstrResultDescription = "Login failed"
                Return SetupSfmFactoryDLLResult.Failure
            End If
            UserProfile = New UserProfile(Adapter.UserProfile())

            '        Get DNC session
            Try
                ' An exception from the session request is shown, written to the adapter log and
                ' turned into a Failure result instead of propagating.
                If Adapter.InstanceControl.GetSessions(EGetSessionMode.DNC) <> EGetSessionResult.DNC Then
                    rstrResultDescription = "Get DNC Session failed"
                Else
                    rstrResultDescription = "Success"
                    enmResult = SetupSfmFactoryDLLResult.Success
                End If
            Catch e As Exception
                MsgBox(e.ToString)
                Adapter.LogOutput(e.ToString)
                rstrResultDescription = "Error while trying to get DNC Session"
            End Try
        End If
        Return enmResult

    End Function

    ''' <summary>
    ''' The setter is public, so callers can replace or clear the profile. Dispose sets it to
    ''' Nothing.
    ''' </summary>
    Public Property UserProfile() As UserProfile
        Get
            Return _userProfile
        End Get
        Set(ByVal AssignedValue As UserProfile)
            _userProfile = AssignedValue
        End Set
    End Property

    ''' <summary>
    ''' Maps the client enum to the adapter enum. Any other integer cast into
    ''' ClientDbConnectionModeIdEnum falls to the adapter default; for example, CType(5,
    ''' ClientDbConnectionModeIdEnum) yields ClientDbConnectionModeDefault().
    ''' </summary>
    Private Function ToAdapterDbConnectionMode(ByVal value As ClientDbConnectionModeIdEnum) As EClientDbConnectionModeId
        Select Case value
            Case ClientDbConnectionModeIdEnum.Permanent
                Return EClientDbConnectionModeId.ePermanent

            Case ClientDbConnectionModeIdEnum.SingleUse
                Return EClientDbConnectionModeId.eSingleUse

            Case Else
                Return Adapter.ClientDbConnectionModeDefault()
        End Select
    End Function

    ''' <summary>
    ''' Same scheme: OnErrors and OnPush map directly, and any other value takes the adapter's
    ''' callstack-mode default.
    ''' </summary>
    Private Function ToAdapterDbLogCallstackMode(ByVal value As ClientDbLogCallstackModeIdEnum) As EClientDbLogCallstackModeId
        Select Case value
            Case ClientDbLogCallstackModeIdEnum.OnErrors
                Return EClientDbLogCallstackModeId.eOnErrors

            Case ClientDbLogCallstackModeIdEnum.OnPush
                Return EClientDbLogCallstackModeId.eOnPush

            Case Else
                Return Adapter.ClientDbLogCallstackModeDefault()
        End Select
    End Function

    ''' <summary>
    ''' Same scheme: Disable and Enable map directly, and any other value takes the adapter's
    ''' test-connection default.
    ''' </summary>
    Private Function ToAdapterTestDbConnectionMode(ByVal value As ClientTestDbConnectionModeIdEnum) As EClientTestDbConnectionModeId
        Select Case value
            Case ClientTestDbConnectionModeIdEnum.Disable
                Return EClientTestDbConnectionModeId.eDisable

            Case ClientTestDbConnectionModeIdEnum.Enable
                Return EClientTestDbConnectionModeId.eEnable

            Case Else
                Return Adapter.ClientTestDbConnectionModeDefault()
        End Select
    End Function

    ''' <summary>
    ''' Only MDI is mapped explicitly; every other process id becomes eDNC.
    ''' </summary>
    Private Function ToProcessId(ByVal sourceId As IRulesClientInfo.EProcessId) As EClientProcessId
        Select Case sourceId
            Case IRulesClientInfo.EProcessId.MDI
                Return EClientProcessId.eMDI

            Case Else
                Return EClientProcessId.eDNC
        End Select
    End Function

    ''' <summary>
    ''' An unrecognised start mode is treated the same as user start.
    ''' </summary>
    Private Function ToStartModeId(ByVal sourceId As IRulesClientInfo.EAppStartConstants) As EAppStartConstants
        Select Case sourceId
            Case IRulesClientInfo.EAppStartConstants.vbAppAutoStart
                Return EAppStartConstants.vbAppAutoStart

            Case IRulesClientInfo.EAppStartConstants.vbAppUserStart
                Return EAppStartConstants.vbAppUserStart

            Case Else
                Return EAppStartConstants.vbAppUserStart

        End Select
    End Function

    ''' <summary>
    ''' Wraps the form reference with FormInfo.Create before the adapter call and prints the result
    ''' to the debug output. When Adapter is Nothing, the function returns 0, the default for its
    ''' Integer result.
    ''' </summary>
    Public Function ChooseNcFile(ByVal oReference As FormInfoClientInterface, _
                                         ByVal intMachineId As Integer) As Integer
        'return result of ChooseDncFile
        If Not Adapter Is Nothing Then
            Dim intResult As Integer = Adapter.ChooseDncFile(FormInfo.Create(oReference), _
                                                     intMachineId)
            System.Diagnostics.Debug.Print("Select ShopNCFile result = " & CStr(intResult))
            ChooseNcFile = intResult
        Else

        End If
    End Function

    ''' <summary>
    ''' DEBUG opens a level (a "begin" line), a message without a level closes it (the "end" line),
    ''' ERROR writes at the current level.
    ''' </summary>
    Public Enum EMessageLevel
        ''' <summary>
        ''' Decrease is 0, Even is 1 and Increase is 2. DEBUG and [ERROR] share values with Increase
        ''' and Even, so LogMessage cannot tell them apart.
        ''' </summary>
        Decrease
        Even
        Increase
        DEBUG = Increase
        [ERROR] = Even
    End Enum

    ''' <summary>
    ''' The default level is Decrease, so LogMessage("x") calls LogPop("x"). LogMessage("x",
    ''' EMessageLevel.DEBUG) has value 2 and calls LogPush. [ERROR] has value 1 and falls to
    ''' LogOutput.
    ''' </summary>
    Public Sub LogMessage(ByVal strMessage As String, Optional ByVal enmLevel As EMessageLevel = EMessageLevel.Decrease)
        Select Case enmLevel
            Case EMessageLevel.Increase
                Adapter.LogPush(strMessage)
            Case EMessageLevel.Decrease
                Adapter.LogPop(strMessage)
            Case Else
                Adapter.LogOutput(strMessage)
        End Select
    End Sub

    ''' <summary>
    ''' Skips the update when no instance is started, for example before SetupSfmFactoryDLL has
    ''' started one.
    ''' </summary>
    Public Sub UpdateInstance(ByVal blnIsChangingConnectionMode As Boolean)
        If Adapter.InstanceControl.IsStarted Then
            Adapter.InstanceControl.Update(blnIsChangingConnectionMode)
        End If
    End Sub

    ''' <summary>
    ''' OnErrors is 0 and OnPush is 1; ParseDbLogCallstackMode accepts exactly these integer
    ''' strings.
    ''' </summary>
    Public Enum ClientDbLogCallstackModeIdEnum
        OnErrors
        OnPush
    End Enum

    ''' <summary>
    ''' Accepts a decimal integer string that names a defined member. Anything else gets the adapter
    ''' default, mapped into the client enum, with OnErrors when that default has no mapping. For
    ''' example, "1" gives OnPush, while "2", "" or "abc" give the default. Int32.TryParse returns
    ''' False for Nothing, so a missing string also takes the default.
    ''' </summary>
    Public Function ParseDbLogCallstackMode(ByVal s As String) As ClientDbLogCallstackModeIdEnum
        Dim m As Integer
        If Int32.TryParse(s, m) Then
            Dim em As ClientDbLogCallstackModeIdEnum = CType(m, ClientDbLogCallstackModeIdEnum)
            ' CType accepts any integer, so IsDefined is what rejects values such as 2.
            If [Enum].IsDefined(GetType(ClientDbLogCallstackModeIdEnum), em) Then
                Return em
            End If
        End If

        Select Case Adapter.ClientDbLogCallstackModeDefault
            Case EClientDbLogCallstackModeId.eOnErrors
                Return ClientDbLogCallstackModeIdEnum.OnErrors
            Case EClientDbLogCallstackModeId.eOnPush
                Return ClientDbLogCallstackModeIdEnum.OnPush
            Case Else
                Return ClientDbLogCallstackModeIdEnum.OnErrors
        End Select
    End Function

    Public Enum ClientDbConnectionModeIdEnum
        Permanent
        SingleUse
    End Enum

    ''' <summary>
    ''' Same scheme as ParseDbLogCallstackMode: "0" is Permanent and "1" is SingleUse. Anything else
    ''' takes the adapter default, or Permanent when that default has no mapping.
    ''' </summary>
    Public Function ParseDbConnectionMode(ByVal s As String) As ClientDbConnectionModeIdEnum
        Dim m As Integer
        If Int32.TryParse(s, m) Then
            Dim em As ClientDbConnectionModeIdEnum = CType(m, ClientDbConnectionModeIdEnum)
            If [Enum].IsDefined(GetType(ClientDbConnectionModeIdEnum), em) Then
                Return em
            End If
        End If

        Select Case Adapter.ClientDbConnectionModeDefault
            Case EClientDbConnectionModeId.ePermanent
                Return ClientDbConnectionModeIdEnum.Permanent
            Case EClientDbConnectionModeId.eSingleUse
                Return ClientDbConnectionModeIdEnum.SingleUse
            Case Else
                Return ClientDbConnectionModeIdEnum.Permanent
        End Select
    End Function

    Public Enum ClientTestDbConnectionModeIdEnum
        Disable
        Enable
    End Enum

    ''' <summary>
    ''' Same scheme: "0" is Disable and "1" is Enable. Anything else takes the adapter default, or
    ''' Disable when that default has no mapping.
    ''' </summary>
    Public Function ParseTestDbConnectionMode(ByVal s As String) As ClientTestDbConnectionModeIdEnum
        Dim m As Integer
        If Int32.TryParse(s, m) Then
            Dim em As ClientTestDbConnectionModeIdEnum = CType(m, ClientTestDbConnectionModeIdEnum)
            If [Enum].IsDefined(GetType(ClientTestDbConnectionModeIdEnum), em) Then
                Return em
            End If
        End If

        Select Case Adapter.ClientTestDbConnectionModeDefault
            Case EClientTestDbConnectionModeId.eDisable
                Return ClientTestDbConnectionModeIdEnum.Disable
            Case EClientTestDbConnectionModeId.eEnable
                Return ClientTestDbConnectionModeIdEnum.Enable
            Case Else
                Return ClientTestDbConnectionModeIdEnum.Disable
        End Select
    End Function

    ''' <summary>
    ''' Every member has an explicit value, so its position in the list does not affect the number
    ''' it carries.
    ''' </summary>
    Public Enum EDbDataTypeEnum
        '   WARNING: This code must match MDbDataTypeEnum in MDD Reporting module!
        Array = &H2000                   ' 8192      //  see DbDataTypeEnumConstants enum.
        BigInt = 20                          '       //  see DbDataTypeEnumConstants enum.
        Binary = &H80                    ' 128       //  see DbDataTypeEnumConstants enum.
        [Boolean] = 11                       '     //  see DbDataTypeEnumConstants enum.
        BSTR = 8                               '     //  see DbDataTypeEnumConstants enum.
        Chapter = &H88                  ' 136       //  see DbDataTypeEnumConstants enum.
        [Char] = &H81                         ' 129     //  see DbDataTypeEnumConstants enum.
        Currency = 6                           '   //  see DbDataTypeEnumConstants enum.
        [Date] = 7                                 '     //  see DbDataTypeEnumConstants enum.
        DBDate = &H85                    ' 133     //  see DbDataTypeEnumConstants enum.
        DBTime = &H86                   ' 134       //  see DbDataTypeEnumConstants enum.
        DBTimeStamp = &H87         ' 135       //  see DbDataTypeEnumConstants enum.
        [Decimal] = 14                             '     //  see DbDataTypeEnumConstants enum.
        [Double] = 5                             '     //  see DbDataTypeEnumConstants enum.
        Empty = 0                               '    //  see DbDataTypeEnumConstants enum.
        [Error] = 10                             '     //  see DbDataTypeEnumConstants enum.
        FileTime = &H40                '  64       //  see DbDataTypeEnumConstants enum.
        GUID = &H48                        '  72     //  see DbDataTypeEnumConstants enum.
        IDispatch = 9                         '   //  see DbDataTypeEnumConstants enum.
        [Integer] = 3                             '    //  see DbDataTypeEnumConstants enum.
        IUnknown = 13                         '     //  see DbDataTypeEnumConstants enum.
        LongVarBinary = &HCD    ' 205       //  see DbDataTypeEnumConstants enum.
        LongVarChar = &HC9         ' 201    //  see DbDataTypeEnumConstants enum.
        LongVarWChar = &HCB     ' 203 //  see DbDataTypeEnumConstants enum.
        Numeric = &H83                  ' 131        //  see DbDataTypeEnumConstants enum.
        PropVariant = &H8A         ' 138       //  see DbDataTypeEnumConstants enum.
        [Single] = 4                           '   //  see DbDataTypeEnumConstants enum.
        SmallInt = 2                           '    //  see DbDataTypeEnumConstants enum.
        TinyInt = 16                           '      //  see DbDataTypeEnumConstants enum.
        UnsignedBigInt = 21         '       //  see DbDataTypeEnumConstants enum.
        UnsignedInt = 19             '    //  see DbDataTypeEnumConstants enum.
        UnsignedSmallInt = 18  '       //  see DbDataTypeEnumConstants enum.
        UnsignedTinyInt = 17      '      //  see DbDataTypeEnumConstants enum.
        UserDefined = &H84           ' 132          //  see DbDataTypeEnumConstants enum.
        VarBinary = &HCC            ' 204         //  see DbDataTypeEnumConstants enum.
        VarChar = &HC8                 ' 200      //  see DbDataTypeEnumConstants enum.
        [Variant] = 12                           '     //  see DbDataTypeEnumConstants enum.
        VarNumeric = &H8B          ' 139 //  see DbDataTypeEnumConstants enum.
        VarWChar = &HCA              ' 202  //  see DbDataTypeEnumConstants enum.
        WChar = &H82                    '  130 //  see DbDataTypeEnumConstants enum.
        ''' <summary>
        ''' These aliases reuse existing values: cciDataTypeInteger is SmallInt (2), cciDataTypeLong
        ''' is [Integer] (3) and cciDataTypeString is BSTR (8). Because the values are shared,
        ''' ToString on such a value may return either name.
        ''' </summary>
        cciDataTypeBoolean = [Boolean]
        cciDataTypeInteger = SmallInt
        cciDataTypeLong = [Integer]
        cciDataTypeString = BSTR
        cciDataTypeTimeStamp = DBTimeStamp
    End Enum

End Class
