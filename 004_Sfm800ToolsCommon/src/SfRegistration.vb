' Binds a Workstation to its row in the ComputerRegistration table and to the HostComputer that
' row points to, and turns the pair into a login session key. TryGetWorkstationRegistration is the
' only way to build one. It looks up the registration by workstation id, then the host by the
' registration's host id. It constructs the object only when both lookups succeed. The three
' properties are set once in the constructor and never change afterwards.
Partial Public Class SfRegistration

#Region "State Data"

    Public Property Workstation As Workstation
        Get
            Return _workstation
        End Get
        Private Set(ByVal value As Workstation)
            _workstation = value
        End Set
    End Property
    Private _workstation As Workstation = Nothing

    ''' <summary>
    ''' Joins host name and client name with a dot: host PLANT01 with client Console gives
    ''' "PLANT01.Console". A missing host falls back to "LocalHost", and a missing registration
    ''' drops the client suffix. Workstation.UpdateInstances compares this key, ignoring case, with
    ''' each program instance's key.
    ''' </summary>
    Public ReadOnly Property LoginSessionKey As String
        Get
            If Host IsNot Nothing Then
                If Registration IsNot Nothing Then
                    Return String.Format("{0}.{1}", Host.Name, Registration.ClientName)
                Else
                    Return Host.Name
                End If
            Else
                If Registration IsNot Nothing Then
                    Return String.Format("{0}.{1}", "LocalHost", Registration.ClientName)
                Else
                    Return "LocalHost"
                End If
            End If
        End Get
    End Property

    Public Property Registration As ComputerRegistration
        Get
            Return _registration
        End Get
        Private Set(ByVal value As ComputerRegistration)
            _registration = value
        End Set
    End Property
    Private _registration As ComputerRegistration = Nothing

    Public Property Host As HostComputer
        Get
            Return _host
        End Get
        Private Set(ByVal value As HostComputer)
            _host = value
        End Set
    End Property
    Private _host As HostComputer = Nothing

#End Region

#Region "Initialization"

    Private Sub New()

    End Sub

    Private Sub New(ByVal workstation As Workstation, ByVal registration As ComputerRegistration, ByVal host As HostComputer)
        Me.Workstation = workstation
        Me.Registration = registration
        Me.Host = host
    End Sub

    '### For now, assume that there's a one entry per logical workstation to registrations,
    '### though registers currently only give machine name.
    Public Shared Function TryGetWorkstationRegistration(ByVal workstation As Workstation, ByVal connectionString As String, ByRef result As SfRegistration) As Boolean
        ' Cleared first so every False path leaves result Nothing, including exceptions such as a
        ' Nothing workstation.
        result = Nothing
        Try
            Dim regWorkstation As ComputerRegistration = Nothing
            If ComputerRegistration.TryGet(workstation.Id, connectionString, regWorkstation) Then
                Dim regHost As HostComputer = Nothing
                If HostComputer.TryGet(regWorkstation.HostComputerId, connectionString, regHost) Then
                    result = New SfRegistration(workstation, regWorkstation, regHost)
                End If
            End If

        Catch ex As Exception
            result = Nothing

        End Try

        Return (result IsNot Nothing)

    End Function

#End Region

End Class
