' Adapts a client object to the adapter library's IDebugAdapter interface. It forwards
' connection-failure and error notifications to the client and reports that it is never in design
' mode. Instances come only from Create.
Imports CciSfm800DDbAdapter

Friend Class DebugCallback
    Implements CciSfm800DDbAdapter.IDebugAdapter

#Region " Constructor Create "
    Private Sub New()

    End Sub

    Private Sub New(ByVal oClient As DebugCallbackClientInterface)
        Client = oClient
    End Sub

    ''' <summary>
    ''' Returns Nothing for a Nothing client, so every instance that exists holds a client for its
    ''' forwarding methods.
    ''' </summary>
    Public Shared Function Create(ByVal oClient As DebugCallbackClientInterface) As DebugCallback
        If oClient Is Nothing Then
            Return Nothing
        Else
            Return New DebugCallback(oClient)
        End If
    End Function
#End Region

#Region " Client "
    Private _client As DebugCallbackClientInterface = Nothing
    Private Property Client() As DebugCallbackClientInterface
        Get
            Return _client
        End Get
        Set(ByVal AssignedValue As DebugCallbackClientInterface)
            _client = AssignedValue
        End Set
    End Property
#End Region

#Region " IDebug "
    '   Implements IDebug from DNC_Rules.dll 
    Public ReadOnly Property InDesign() As Boolean Implements CciSfm800DDbAdapter.IDebugAdapter.InDesign
        Get
            '   No access to MDD rules in DNCRules. Rules do not function in MDD.
            Return False
        End Get
    End Property

    Public Sub NotifyConnectionFailure() Implements CciSfm800DDbAdapter.IDebugAdapter.NotifyConnectionFailure
        Client.NotifyConnectionFailure()
    End Sub

    ''' <summary>
    ''' The warn mode is not passed on; the client receives only the two strings.
    ''' </summary>
    Public Sub NotifyError(ByVal strMessage As String, _
                           ByVal strLogged As String, _
                           ByVal enmWarnMode As EErrorWarnMode) Implements CciSfm800DDbAdapter.IDebugAdapter.NotifyError
        Client.NotifyError(strMessage, strLogged)
    End Sub
#End Region

End Class
