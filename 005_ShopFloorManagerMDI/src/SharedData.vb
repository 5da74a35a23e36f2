' Gives the application one place to reach shared objects: configuration, machine-event
' collections, machine tools, NcFiles, users and the signed-in user, each created on first access
' and then kept. It also hands out per-timestamp sequence numbers and resolves the output data
' folder under the configured status folder. Its picker wrappers return an Unspecified result when
' the rule set is missing or the dialog fails. Only NextSequenceNumber reads and writes the
' sequence state, which lives in two private properties.
Option Explicit On
Option Infer Off
Imports System.Windows
Imports ShopFloorManagerMDI.ShopFloorManager
Imports Sfm800DbStructure
Imports Sfm800DbRules

Public Class SharedData
    Private _appConfiguration As AppConfiguration = Nothing
    Public ReadOnly Property AppConfiguration() As AppConfiguration
        Get
            If _appConfiguration Is Nothing Then
                ' The configuration object is cached after the first read, so a later replacement
                ' of the root configuration object is not seen here.
                _appConfiguration = GlobalData.MyRoot.Configuration
            End If
            Return _appConfiguration
        End Get
    End Property
    Private _dataItems As MachineEvent.DataItems = Nothing
    Public ReadOnly Property DataItems() As MachineEvent.DataItems
        Get
            If _dataItems Is Nothing Then
                _dataItems = MachineEvent.DataItems.Create
            End If
            Return _dataItems
        End Get
    End Property
    Private _ncFiles As NcFiles = Nothing
    Public ReadOnly Property NcFiles() As NcFiles
        Get
            If _ncFiles Is Nothing Then
                _ncFiles = NcFiles.Create
            End If
            Return _ncFiles
        End Get
    End Property
    Private _machineTools As MachineTools = Nothing
    Public ReadOnly Property MachineTools() As MachineTools
        Get
            If _machineTools Is Nothing Then
                _machineTools = MachineTools.Create
            End If
            Return _machineTools
        End Get
    End Property
    Private _picklists As MachineEvent.Picklists
    Public ReadOnly Property Picklists() As MachineEvent.Picklists
        Get
            If _picklists Is Nothing Then
                _picklists = MachineEvent.Picklists.Create
            End If
            Return _picklists
        End Get
    End Property
    Private _sessionLists As MachineEvent.SessionLists = Nothing
    Public ReadOnly Property SessionLists() As MachineEvent.SessionLists
        Get
            If _sessionLists Is Nothing Then
                _sessionLists = MachineEvent.SessionLists.Create
            End If
            Return _sessionLists
        End Get
    End Property
    Private _sessionValues As MachineEvent.SessionValues
    Public ReadOnly Property SessionValues() As MachineEvent.SessionValues
        Get
            If _sessionValues Is Nothing Then
                _sessionValues = MachineEvent.SessionValues.Create(Nothing)
            End If
            Return _sessionValues
        End Get
    End Property
    Private _stateLists As MachineEvent.StateLists = Nothing
    Public ReadOnly Property StateLists() As MachineEvent.StateLists
        Get
            If _stateLists Is Nothing Then
                _stateLists = MachineEvent.StateLists.Create
            End If
            Return _stateLists
        End Get
    End Property
    Private _stateValues As MachineEvent.StateValues
    Public ReadOnly Property StateValues() As MachineEvent.StateValues
        Get
            If _stateValues Is Nothing Then
                ' Created with no owner, so calling Refresh on this shared collection empties it
                ' and loads no rows.
                _stateValues = MachineEvent.StateValues.Create(Nothing)
            End If
            Return _stateValues
        End Get
    End Property
    Private _users As Users = Nothing
    Public ReadOnly Property Users() As Users
        Get
            If _users Is Nothing Then
                ' Unlike the other collections, users are loaded as soon as the collection is
                ' created.
                _users = Users.Create
                _users.Refresh()
            End If
            Return _users
        End Get
    End Property
    Private _sfmConfiguration As Configuration = Nothing
    Public ReadOnly Property SfmConfiguration() As Configuration
        Get
            If _sfmConfiguration Is Nothing Then
                _sfmConfiguration = Configuration.Create
            End If
            Return _sfmConfiguration
        End Get
    End Property
    Private _isActiveUserRetrieved As Boolean = False
    Public ReadOnly Property ActiveUser() As User
        Get
            If Not IsActiveUserRetrieved Then
                ' The flag is set before the lookup, so a failed lookup shows its message once,
                ' and later reads return Nothing without retrying.
                IsActiveUserRetrieved = True
                ' Refresh runs here even on the first access, right after the Users property has
                ' already refreshed the new collection.
                Users.Refresh()
                Try
                    _activeUser = Users.ById.Item(Me.AppConfiguration.UserId)
                Catch ex As Exception
                    MessageBox.Show("cannot find active user information")
                End Try
            End If
            Return _activeUser
        End Get
    End Property
    Private _activeUser As User = Nothing
    Private Property IsActiveUserRetrieved() As Boolean
        Get
            Return _isActiveUserRetrieved
        End Get
        Set(ByVal value As Boolean)
            _isActiveUserRetrieved = value
        End Set
    End Property
    ''' <summary>
    ''' Starts at binary value 0, so the first call starts a new sequence unless its timestamp
    ''' equals that value.
    ''' </summary>
    Private Property PreviousSequenceNumberTimestamp() As DateTime = DateTime.FromBinary(0)
    Function NextSequenceNumber(ByVal timestamp As DateTime) As String
        'the sequence number is expected to return "0" except when the system
        'runs so fast that other "machine events" occur with exactly 
        'the same timestamp created here.
        With Me.PreviousSequenceNumberTimestamp
            Dim newSequence As Boolean = False
            'Date will be a Date value with a zero time portion.
            'Hour will return 24HR formatted hours (as a Integer)
            'minutes and seconds will return two digits including leading zero.
            If .Date <> timestamp.Date OrElse
                .Hour <> timestamp.Hour OrElse
                .Minute <> timestamp.Minute OrElse
                .Second <> timestamp.Second OrElse
                .Millisecond <> timestamp.Millisecond Then
                newSequence = True
            End If
            If newSequence Then
                SequenceNumber = 0
            ElseIf SequenceNumber < Integer.MaxValue Then
                SequenceNumber += 1
            End If
            ' Stored after every call, so the next call compares against the most recent timestamp
            ' rather than the start of the sequence.
            Me.PreviousSequenceNumberTimestamp = timestamp
            Return SequenceNumber.ToString
        End With
    End Function
    Private Property SequenceNumber() As Integer
    Private Const MdiDataSubfolderName As String = "MdiData"
    Function MdiDataFolderName() As String
        ' The status folder path is read from configuration on each call, so the result follows
        ' configuration changes.
        Dim folderFullName As String = My.Computer.FileSystem.CombinePath(StatusFolderName, MdiDataSubfolderName)
        With My.Computer.FileSystem
            If Not .DirectoryExists(folderFullName) Then
                Try
                    .CreateDirectory(folderFullName)
                Catch ex As Exception
                    ' A creation failure is rethrown with the folder path in the message, and the
                    ' original exception is kept as the inner exception.
                    Throw New ApplicationException(String.Format("Cannot create data output folder '{0}'", folderFullName), ex)
                End Try
            End If
        End With
        Return folderFullName
    End Function
    Function PickDateTime(ByVal r As DateTimePickerForm.PickerRules) As PickDateTimeResult
        ' With no rules there is nothing to show, so the dialog is skipped and the current time is
        ' returned as an Unspecified result.
        If r Is Nothing Then
            Return PickDateTimeResult.Create(SpecifyValueResult.StatusCode.Unspecified, Date.Now)
        End If
        Try
            Return DateTimePickerForm.Pick(r)
        Catch ex As Exception
            ' Any dialog failure is shown to the user and falls through to an Unspecified result
            ' carrying the rule's initial value.
            MsgBox(ex.Message)
        End Try
        Return PickDateTimeResult.Create(SpecifyValueResult.StatusCode.Unspecified, r.InitialValue)
    End Function
    Function PickTimeSpan(ByVal r As PickTimeSpanForm.PickerRules) As PickTimeSpanResult
        If r Is Nothing Then
            Return PickTimeSpanResult.Create(SpecifyValueResult.StatusCode.Unspecified, New TimeSpan(0))
        End If
        Try
            Return PickTimeSpanForm.Pick(r)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return PickTimeSpanResult.Create(SpecifyValueResult.StatusCode.Unspecified, r.InitialValue)
    End Function
    Function EditBadParts(ByVal r As SelectIntegerFromRangeForm.SelectRules) As SelectIntegerFromRangeResult
        ' Same pattern as the date and time-span pickers, with 0 as the fallback value when no
        ' rules are given.
        If r Is Nothing Then
            Return SelectIntegerFromRangeResult.Create(SpecifyValueResult.StatusCode.Unspecified, 0)
        End If
        Try
            Return SelectIntegerFromRangeForm.SelectInteger(r)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return SelectIntegerFromRangeResult.Create(SpecifyValueResult.StatusCode.Unspecified, r.InitialValue)
    End Function

    Public ReadOnly Property StatusFolderName() As String
        Get
            Return GlobalData.MyRoot.Configuration.DbConfig.StatusFolderName
        End Get
    End Property

    Public ReadOnly Property UserLoginFolderBase() As String
        Get
            Return GlobalData.MyRoot.Configuration.DbConfig.UserLoginFolderBase
        End Get
    End Property

End Class
