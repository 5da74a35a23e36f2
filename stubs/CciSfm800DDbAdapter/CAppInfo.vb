' Stand-in for the outside COM rules adapter (CciSfm800DDbAdapter), which can't be had here:
' the client's description (MakeAppInfo) and its setup data (MakeAppSetupData_). The stand-in
' keeps only what it uses: the application name, which names the folder of its log and profiles.

Public Class CAppInfo
    Friend Sub New(ByVal appName As String)
        Me.AppName = appName
    End Sub

    Friend ReadOnly Property AppName As String
End Class

Public Class CAppSetupData
    Friend Sub New(ByVal appInfo As CAppInfo)
        Me.AppInfo = appInfo
    End Sub

    Friend ReadOnly Property AppInfo As CAppInfo
End Class
