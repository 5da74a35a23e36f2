''' <summary>
''' Represents a workstation by id and name and ties it to its database registration and to the
''' running program instances that belong to it. UpdateRegistration must run before UpdateInstances,
''' because instances are matched against RegistrationKey and an unregistered workstation keeps
''' none. Create is the public factory and enforces a nonzero id and a nonblank name.
''' </summary>
Public Class Workstation

#Region "State Data"

    Public Property Name As String
        Get
            Return _name
        End Get
        Private Set(ByVal value As String)
            _name = value
        End Set
    End Property
    Private _name As String = ""

    Public Property Id As Integer
        Get
            Return _id
        End Get
        Private Set(ByVal value As Integer)
            _id = value
        End Set
    End Property
    Private _id As Integer = 0

    Public ReadOnly Property Key As String
        Get
            Return IdToKey(Id)
        End Get
    End Property
    ''' <summary>
    ''' Id 42 gives "WKST:42".
    ''' </summary>
    Public Shared Function IdToKey(ByVal intId As Integer) As String
        Return "WKST:" & intId
    End Function

    Public Property Registration As SfRegistration
        Get
            Return _Registration
        End Get
        Private Set(ByVal value As SfRegistration)
            _Registration = value
        End Set
    End Property
    Dim _Registration As SfRegistration = Nothing

    ''' <summary>
    ''' A registered workstation uses its host.client key, such as "PLANT01.Console"; otherwise the
    ''' key falls back to the WKST form.
    ''' </summary>
    Public ReadOnly Property RegistrationKey As String
        Get
            If IsRegistered Then
                Return Registration.LoginSessionKey
            Else
                Return Key
            End If
        End Get
    End Property

    Public ReadOnly Property IsRegistered As Boolean
        Get
            Return Registration IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' A failed lookup clears any previous registration rather than keeping the old one.
    ''' </summary>
    Public Sub UpdateRegistration(ByVal connectionString As String)
        Dim reg As SfRegistration = Nothing
        If SfRegistration.TryGetWorkstationRegistration(Me, connectionString, reg) Then
            Me.Registration = reg
        Else
            Me.Registration = Nothing
        End If
    End Sub

#End Region

#Region "Initialization"
    Private Sub New()

    End Sub

    Protected Sub New(ByVal id As Integer, ByVal name As String)
        Me.Id = id
        Me.Name = name
    End Sub

    ''' <summary>
    ''' Invalid input throws rather than returning Nothing; the stored name is trimmed, so " LATHE1
    ''' " becomes "LATHE1".
    ''' </summary>
    Public Shared Function Create(ByVal id As Integer, ByVal name As String) As Workstation
        If id = 0 Then
            Throw New ArgumentOutOfRangeException("id", "zero valie not supported")
        Else
            Dim extName As String = name.Trim
            If extName.Length = 0 Then
                Throw New ArgumentException("all whitespace not supported", "name")
            End If

            '### All other validations are done on the structure fields 
            Return New Workstation(id, extName)
        End If
    End Function

    Public ReadOnly Property ActiveInstances As ObjectModel.ReadOnlyCollection(Of ProgramInstance)
        Get
            ' Returns a read-only copy of the current values, so later UpdateInstances calls do
            ' not alter a list already handed out.
            Return MyInstances.Values.ToList.AsReadOnly
        End Get
    End Property
    Private ReadOnly MyInstances As New Dictionary(Of ProgramInstance.ProcessId, ProgramInstance)

#End Region

#Region "Public Interface"

    Private Sub ClearInstances()
        MyInstances.Clear()

    End Sub
    ''' <summary>
    ''' Replaces the whole set on each call. Keys compare ignoring case, so "plant01.console"
    ''' matches "PLANT01.Console". The Debug.Print trace runs only in debug builds.
    ''' </summary>
    Public Sub UpdateInstances(ByVal items As ObjectModel.ReadOnlyCollection(Of ProgramInstance))
        ClearInstances()

        If Me.IsRegistered Then
            Debug.Print("UpdateInstances: " & Name & " is registered, key = " & RegistrationKey)

            Dim count As Integer = 0
            For Each curr As ProgramInstance In items
                count += 1
                Debug.Print(Chr(9) & count.ToString & "." & Chr(9) & curr.LoginSessionKey)
                If RegistrationKey.Equals(curr.LoginSessionKey, StringComparison.CurrentCultureIgnoreCase) Then
                    Debug.Print(Chr(9) & Chr(9) & "Matched: " & curr.InstanceKey)
                    ' If two matching instances share a ProcessType, the later one replaces the
                    ' earlier one, and the rest of the loop still runs.
                    MyInstances(curr.ProcessType) = curr
                Else
                    Debug.Print(Chr(9) & Chr(9) & "Not matched: " & curr.InstanceKey)
                End If
            Next
        Else
            Debug.Print("UpdateInstances: " & Name & " is not registered")
        End If

    End Sub

#End Region

End Class
