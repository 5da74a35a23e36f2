' Stand-in for the outside COM rules adapter (CciSfm800DDbAdapter), which can't be had here:
' the callback the client hands to SetupDll.

Public Interface IDebugAdapter
    ReadOnly Property InDesign As Boolean
    Sub NotifyConnectionFailure()
    Sub NotifyError(ByVal strMessage As String, ByVal strLogged As String, ByVal enmWarnMode As EErrorWarnMode)
End Interface
