' Stand-in for the outside COM rules adapter (CciSfm800DDbAdapter), which can't be had here:
' the client instance. Instance control and DNC sessions are the host's services; here starting
' and stopping only set IsStarted, and a DNC session is always granted.

Public Class CInstanceControl
    Private _isStarted As Boolean = False

    Public Sub StartInstance(ByVal mode As EInstanceStartMode)
        _isStarted = True
    End Sub

    Public ReadOnly Property IsStarted As Boolean
        Get
            Return _isStarted
        End Get
    End Property

    Public Function GetSessions(ByVal mode As EGetSessionMode) As EGetSessionResult
        Return EGetSessionResult.DNC
    End Function

    ''' <summary>
    ''' The host keeps the instance alive here; the stand-in has nothing to refresh.
    ''' </summary>
    Public Sub Update(ByVal isChangingConnectionMode As Boolean)
    End Sub

    Public Sub StopInstance()
        _isStarted = False
    End Sub
End Class
