''' <summary>
''' Callback contract through which a client receives connection-failure and error notifications.
''' </summary>
Public Interface DebugCallbackClientInterface
  Sub NotifyConnectionFailure()
  Sub NotifyError(ByVal strMessage As String, ByVal strLogged As String)
End Interface
