' Provides the data records behind registrations, users and status reports. ComputerRegistration
' and HostComputer each read a single row by id over OleDb, and SfRegistration chains the two
' lookups. Both map columns onto fields by matching column names to their FieldId enums. SfUser
' holds one user row whose identity rests on UserId, and User is a lighter id/name pair.
' StatusPayload lets a subclass list name/value pairs through AddEntry and rebuilds them into a
' JSON-style object on every ToString; SaveRow writes a status row by checking for it and then
' updating or inserting.
Imports Sfm800ToolsCommon.MEvDataRecords
Imports MEvDataRecords.DBCommon

Partial Public Class SfRegistration

#Region "Classes"
    ''' <summary>
    ''' One registration row, read-only to callers; instances come only from TryGet, so each field
    ''' holds either a database value or its default when the column is missing or null.
    ''' </summary>
    Public Class ComputerRegistration

#Region "State Data"

        Public Const TableName As String = "ComputerRegistration"

        ''' <summary>
        ''' Member names must equal the column names exactly, because CreateFromRecord matches them
        ''' with Enum.IsDefined, which is case-sensitive; GetQuery also uses WorkstationId's name as
        ''' the filter column.
        ''' </summary>
        Public Enum FieldId
            WorkstationId
            HostComputerId
            ClientName
            DateRegistered
        End Enum
#End Region

#Region "Initialization"
        Private Sub New()

        End Sub

        Private Sub New(ByVal workstationId As Integer, ByVal hostComputerId As Integer, ByVal clientName As String, ByVal dateRegistered As Date)
            Me.WorkstationId = workstationId
            Me.HostComputerId = hostComputerId
            Me.ClientName = clientName
            Me.DateRegistered = dateRegistered
        End Sub

#End Region

#Region "Public Interface"

        Public Property WorkstationId As Integer
            Get
                Return _workstationId
            End Get
            Private Set(ByVal value As Integer)
                _workstationId = value
            End Set
        End Property
        Private _workstationId As Integer = 0

        Public Property HostComputerId As Integer
            Get
                Return _hostComputerId
            End Get
            Private Set(ByVal value As Integer)
                _hostComputerId = value
            End Set
        End Property
        Private _hostComputerId As Integer = 0

        Public Property ClientName As String
            Get
                Return _clientName
            End Get
            Private Set(ByVal value As String)
                _clientName = value
            End Set
        End Property
        Private _clientName As String = ""

        Public Property DateRegistered As Date
            Get
                Return _dateRegistered
            End Get
            Private Set(ByVal value As Date)
                _dateRegistered = value
            End Set
        End Property
        Private _dateRegistered As Date = Nothing

        Public Shared Function TryGet(ByVal workstationId As Integer, ByVal connectionString As String,
                                          ByRef result As ComputerRegistration) As Boolean
            ' A blank connection string returns False before any connection is tried; result keeps
            ' whatever value the caller passed in, as it also does when Open fails below.
            If connectionString.Trim.Length = 0 Then
                Return False
            End If

            Try
                ' Errors from the query or the reader fall to the outer handler, which sets result
                ' to Nothing so the method returns False.
                Using dbConnection As New OleDb.OleDbConnection(connectionString)
                    Try
                        '### For now, assume that there's a one entry per logical workstation to registrations,
                        '### though registers currently only give machine name
                        dbConnection.Open()
                    Catch ex As Exception
                        '### Failed to open connection to database
                        Return False
                    End Try

                    Using cmdCurr As OleDb.OleDbCommand = dbConnection.CreateCommand()
                        cmdCurr.CommandText = GetQuery(workstationId)

                        Using DataReader = cmdCurr.ExecuteReader()
                            ' Only the first row returned is used; an empty result gives Nothing
                            ' and hence False.
                            result = CreateFromRecord(DataReader)
                        End Using
                    End Using
                End Using
            Catch ex As Exception
                result = Nothing

            End Try

            Return (result IsNot Nothing)
        End Function

        ''' <summary>
        ''' Builds text such as SELECT * FROM &lt;table&gt; WHERE &lt;WorkstationId&gt; = 12, with
        ''' the names passed through SQLDelimit and the integer written directly into the statement.
        ''' </summary>
        Private Shared Function GetQuery(ByVal workstationId As Integer) As String

            Return String.Format(
                "SELECT * FROM {0} WHERE {1} = {2}",
                Sfm800DbStructure.Common.SQLDelimit(TableName),
                Sfm800DbStructure.Common.SQLDelimit(FieldId.WorkstationId.ToString),
                workstationId)

        End Function

        Private Shared Function CreateFromRecord(ByVal dr As OleDb.OleDbDataReader) As ComputerRegistration
            Dim clientName As String = ""
            Dim dateRegistered As Date = Nothing
            Dim hostComputerId As Integer = 0
            Dim workstationId As Integer = 0

            ' Columns that are null, or whose names are not FieldId members, leave the matching
            ' local at its default: 0, an empty name or an unset date.
            If dr.Read Then
                For ix As Integer = 0 To dr.FieldCount - 1
                    Dim strColName As String = dr.GetName(ix)
                    If Not dr.IsDBNull(ix) Then
                        If [Enum].IsDefined(GetType(FieldId), strColName) Then
                            Dim eCol As FieldId = [Enum].Parse(GetType(FieldId), strColName)
                            Select Case eCol
                                Case FieldId.ClientName
                                    ' Trimmed so that a padded or all-space value counts as empty
                                    ' in the check below.
                                    clientName = dr.GetString(ix).Trim

                                Case FieldId.DateRegistered
                                    dateRegistered = dr.GetDateTime(ix)

                                Case FieldId.HostComputerId
                                    hostComputerId = dr.GetInt32(ix)

                                Case FieldId.WorkstationId
                                    workstationId = dr.GetInt32(ix)
                            End Select
                        End If
                    End If
                Next

            Else
                '### No results
                Return Nothing

            End If

            ' An empty client name becomes "Console", so LoginSessionKey for host PLANT01 becomes
            ' "PLANT01.Console" instead of ending in a bare dot.
            If clientName.Length = 0 Then
                '### What to do for local connectivity?
                clientName = "Console"
            End If

            Return New ComputerRegistration(workstationId, hostComputerId, clientName, dateRegistered)
        End Function

#End Region

    End Class

    ''' <summary>
    ''' One row of the HostComputer table, looked up by its Id column; its Name becomes the first
    ''' part of SfRegistration.LoginSessionKey.
    ''' </summary>
    Public Class HostComputer

#Region "State Data"
        Private Const TableName As String = "HostComputer"

        ''' <summary>
        ''' Names must equal column names exactly, as in ComputerRegistration; Id is also the filter
        ''' column in GetQuery.
        ''' </summary>
        Private Enum FieldId
            Id
            Name
        End Enum
#End Region

#Region "Initialization"
        Private Sub New()

        End Sub

        Private Sub New(ByVal id As Integer, ByVal name As String)
            Me.Id = id
            Me.Name = name
        End Sub

#End Region

#Region "Public Interface"

        Public ReadOnly Property IsValid As Boolean
            Get
                Return True
            End Get
        End Property

        Public Property Id As Integer
            Get
                Return _id
            End Get
            Private Set(ByVal value As Integer)
                _id = value
            End Set
        End Property
        Private _id As Integer = 0

        Public Property Name As String
            Get
                Return _name
            End Get
            Private Set(ByVal value As String)
                _name = value
            End Set
        End Property
        Private _name As String = ""

        Public Shared Function TryGet(ByVal hostId As Integer, ByVal connectionString As String,
                                          ByRef result As HostComputer) As Boolean
            ' Same guard as ComputerRegistration.TryGet: a blank connection string or a failed
            ' Open returns False without touching result.
            If connectionString.Trim.Length = 0 Then
                Return False
            End If

            Try
                Using dbConnection As New OleDb.OleDbConnection(connectionString)
                    Try
                        dbConnection.Open()
                    Catch ex As Exception
                        '### Failed to open connection to database
                        Return False
                    End Try

                    Using cmdCurr As OleDb.OleDbCommand = dbConnection.CreateCommand()
                        cmdCurr.CommandText = GetQuery(hostId)

                        Using DataReader = cmdCurr.ExecuteReader()
                            ' First row only; no row gives Nothing.
                            result = CreateFromRecord(DataReader)
                        End Using
                    End Using
                End Using
            Catch ex As Exception

                result = Nothing
            End Try
            ' The outcome follows IsValid when a row was read, and is False when no row was read
            ' or an error occurred.
            If result IsNot Nothing Then
                Return result.IsValid
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Produces SELECT * FROM &lt;table&gt; WHERE &lt;Id&gt; = 7 for host id 7.
        ''' </summary>
        Private Shared Function GetQuery(ByVal hostId As Integer) As String

            Return String.Format(
                "SELECT * FROM {0} WHERE {1} = {2}",
                Sfm800DbStructure.Common.SQLDelimit(TableName),
                Sfm800DbStructure.Common.SQLDelimit(FieldId.Id.ToString),
                hostId)

        End Function

        Private Shared Function CreateFromRecord(ByVal dr As OleDb.OleDbDataReader) As HostComputer
            Dim id As Integer = 0
            Dim name As String = ""

            If dr.Read Then
                For ix As Integer = 0 To dr.FieldCount - 1
                    Dim strColName As String = dr.GetName(ix)
                    If Not dr.IsDBNull(ix) Then
                        If [Enum].IsDefined(GetType(FieldId), strColName) Then
                            Dim eCol As FieldId = [Enum].Parse(GetType(FieldId), strColName)
                            Select Case eCol
                                Case FieldId.Id
                                    id = dr.GetInt32(ix)

                                Case FieldId.Name
                                    ' Kept as read, without trimming, so it appears verbatim in
                                    ' LoginSessionKey.
                                    name = dr.GetString(ix)
                            End Select
                        End If
                    End If
                Next

            Else
                '### No results
                Return Nothing

            End If

            Return New HostComputer(id, name)
        End Function

#End Region

    End Class

#End Region

End Class

''' <summary>
''' One user account row as loaded by SfUsers, also usable through IUser via Id and Name.
''' </summary>
Public Class SfUser
    Implements IUser

#Region "State Data"

    ''' <summary>
    ''' SfUsers.FetchData assigns the stored integer straight onto these, so NotSet is 0, Manual 1
    ''' and AtLogin 2.
    ''' </summary>
    Public Enum AcquireSessionModeEnum
        NotSet
        Manual
        AtLogin
    End Enum

    ''' <summary>
    ''' SfUsers loads only rows whose Status equals Active's numeric value 0; Disabled is 1 and is
    ''' the field default.
    ''' </summary>
    Public Enum StatusEnum
        Active
        Disabled
    End Enum

#End Region

#Region "Initialization"

    Private Sub New()

    End Sub

    ''' <summary>
    ''' The only public way to build a user; all setters are private, so every field is fixed here.
    ''' </summary>
    Sub New(ByVal userId As Integer, ByVal userName As String, ByVal codedPassword As String, ByVal newStylePassword As Boolean,
            ByVal requestDncSession As AcquireSessionModeEnum, ByVal requestPacketSession As AcquireSessionModeEnum,
            ByVal status As StatusEnum, ByVal shareLayout As Boolean, ByVal entityId As Integer)
        Me.UserId = userId
        Me.UserName = userName
        Me.CodedPassword = codedPassword
        Me.NewStylePassword = newStylePassword
        Me.RequestDncSession = requestDncSession
        Me.RequestPacketSession = requestPacketSession
        Me.Status = status
        Me.ShareLayout = shareLayout
        Me.EntityId = entityId
    End Sub

    ''' <summary>
    ''' Lets IsValid compute its answer once; the fields it reads cannot change after construction.
    ''' </summary>
    Private Validated As Boolean = False
    Private _isValid As Boolean = False

    Public Overrides Function ToString() As String
        Return UserName
    End Function

    ''' <summary>
    ''' Identity rests on UserId alone, matching GetHashCode, so two users with the same id but
    ''' different names are equal and share a hash bucket.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        Dim castObj As SfUser = TryCast(obj, SfUser)
        If castObj Is Nothing Then
            Return False
        End If
        Return (castObj.UserId = UserId)
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return UserId.GetHashCode()
    End Function

#End Region

#Region "Public Interface"

    Public ReadOnly Property IsValid As Boolean
        Get
            If Not Validated Then
                ' Valid means a nonzero UserId and a nonblank name; id 5 with name "  " trims to
                ' empty and is invalid.
                _isValid = (UserId <> 0)
                If _isValid Then
                    _isValid = (UserName.Length > 0)
                End If
                Validated = True
            End If
            Return _isValid
        End Get
    End Property

    Public Property UserId As Integer
        Get
            Return _userId
        End Get
        Private Set(ByVal value As Integer)
            _userId = value
        End Set
    End Property
    Private _userId As Integer = 0

    Public Property UserName As String
        Get
            Return _userName
        End Get
        Private Set(ByVal value As String)
            ' Trimming here keeps padding out of ByName keys and ToString.
            _userName = value.Trim
        End Set
    End Property
    Private _userName As String = ""

    Public Property CodedPassword As String
        Get
            Return _codedPassword
        End Get
        Private Set(ByVal value As String)
            _codedPassword = value
        End Set
    End Property
    Private _codedPassword As String = ""

    Public Property NewStylePassword As Boolean
        Get
            Return _newStylePassword
        End Get
        Private Set(ByVal value As Boolean)
            _newStylePassword = value
        End Set
    End Property
    Private _newStylePassword As Boolean = False

    Public Property RequestDncSession As AcquireSessionModeEnum
        Get
            Return _requestDncSession
        End Get
        Private Set(ByVal value As AcquireSessionModeEnum)
            _requestDncSession = value
        End Set
    End Property
    Private _requestDncSession As AcquireSessionModeEnum = AcquireSessionModeEnum.NotSet

    Public Property RequestPacketSession As AcquireSessionModeEnum
        Get
            Return _requestPacketSession
        End Get
        Private Set(ByVal value As AcquireSessionModeEnum)
            _requestPacketSession = value
        End Set
    End Property
    Private _requestPacketSession As AcquireSessionModeEnum = AcquireSessionModeEnum.NotSet

    Public Property Status As StatusEnum
        Get
            Return _status
        End Get
        Private Set(ByVal value As StatusEnum)
            _status = value
        End Set
    End Property
    Private _status As StatusEnum = StatusEnum.Disabled

    Public Property ShareLayout As Boolean
        Get
            Return _shareLayout
        End Get
        Private Set(ByVal value As Boolean)
            _shareLayout = value
        End Set
    End Property
    Private _shareLayout As Boolean = False

    Public Property EntityId As Integer
        Get
            Return _entityId
        End Get
        Private Set(ByVal value As Integer)
            _entityId = value
        End Set
    End Property
    Private _entityId As Integer = 0

    ''' <summary>
    ''' The IUser members forward to UserId and UserName.
    ''' </summary>
    Public ReadOnly Property Id As Integer Implements IUser.Id
        Get
            Return UserId
        End Get
    End Property

    Public ReadOnly Property Name As String Implements IUser.Name
        Get
            Return UserName
        End Get
    End Property

#End Region

End Class

''' <summary>
''' Base for status reports that serialize to a JSON-style object. A subclass supplies ProgramName
''' and fills the entries in GeneratePayloadEntries through AddEntry.
''' </summary>
Public MustInherit Class StatusPayload
    ''' <summary>
    ''' Owned by this base class; subclasses add to it only through AddEntry.
    ''' </summary>
    Private Entries As New List(Of PayloadEntry)

#Region "Classes"
    Private Class PayloadEntry
        Private Sub New()
            Throw New ApplicationException("missing required name/value pair")

        End Sub

        Private Sub New(ByVal name As String, ByVal value As String)
            Me.Name = name
            Me.Value = value
        End Sub

        Public Overrides Function ToString() As String
            ' Only the name gets quotes and the value is written verbatim, so string values must
            ' arrive already wrapped by Quote, while numbers and booleans go in bare.
            Return String.Format("""{0}"":{1}", Name, Value)
        End Function

        ''' <summary>
        ''' Returns Nothing when either name or value is blank after trimming, and AddEntry then
        ''' drops the pair; the stored strings keep their original spacing.
        ''' </summary>
        Public Shared Function Create(ByVal name As String, ByVal value As String) As PayloadEntry
            If (name.Trim.Length > 0 And value.Trim.Length > 0) Then
                Return New PayloadEntry(name, value)
            End If
            Return Nothing
        End Function

        Public Property Name As String
            Get
                Return _name
            End Get
            Private Set(ByVal value As String)
                _name = value
            End Set
        End Property
        Private _name As String = ""

        Public Property Value As String
            Get
                Return _value
            End Get
            Private Set(ByVal value As String)
                _value = value
            End Set
        End Property
        Private _value As String = ""
    End Class

#End Region

    Private Sub New()

    End Sub

    ''' <summary>
    ''' UpdateTime is fixed here and has no public setter.
    ''' </summary>
    Protected Sub New(ByVal updateTime As DateTime)
        Me.UpdateTime = updateTime
    End Sub

    ''' <summary>
    ''' For use inside GeneratePayloadEntries; blank pairs are skipped without error.
    ''' </summary>
    Protected Sub AddEntry(ByVal name As String, ByVal value As String)
        Dim curr As PayloadEntry = PayloadEntry.Create(name, value)
        If curr IsNot Nothing Then
            Entries.Add(curr)
        End If
    End Sub

#Region "Public Interface"

    Public Property UpdateTime As DateTime
        Get
            Return _updateTime
        End Get
        Private Set(ByVal value As DateTime)
            _updateTime = value
        End Set
    End Property
    Private _updateTime As DateTime = Nothing

    Public MustOverride ReadOnly Property ProgramName As String

    ''' <summary>
    ''' Entries Program with value Quote("Tool") and Count with value 3 give
    ''' {"Program":"Tool","Count":3}; no entries give {}.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim hasEntry As Boolean = False
        Dim sb As New System.Text.StringBuilder

        ' Must run before the loop so the output reflects the subclass's current state.
        GeneratePayload()

        For Each curr As PayloadEntry In Entries
            If hasEntry Then
                sb.Append(",")
            Else
                hasEntry = True
            End If
            sb.Append(curr.ToString)
        Next

        Return "{" & sb.ToString & "}"
    End Function

    ''' <summary>
    ''' The text a\b"c becomes "a\\b\"c". Backslashes are doubled first so that the backslash added
    ''' before each quote is not doubled again.
    ''' </summary>
    Protected Shared Function Quote(text As String) As String
        ' Adds surrounding quotes and escapes backslashes and quotes in the text.
        Return """" & text.Replace("\", "\\").Replace("""", "\""") & """"
    End Function

    ''' <summary>
    ''' Writes one status row to the primary database: the update when queryExists finds the row,
    ''' the insert otherwise. True when a row was written.
    ''' </summary>
    Friend Shared Function SaveRow(ByVal queryExists As String, ByVal queryInsert As String, ByVal queryUpdate As String) As Boolean
        ' Errors from opening the connection or running either query are not caught here and reach
        ' the caller.
        Using cnn As New System.Data.OleDb.OleDbConnection(Sfm800DbStructure.Common.DbConfig.ConnectionString(Sfm800DbStructure.DbConfiguration.EDbType.Primary))
            cnn.Open()
            Dim cmd As System.Data.OleDb.OleDbCommand = cnn.CreateCommand
            Dim exists As Boolean
            cmd.CommandText = queryExists
            Using dr As System.Data.OleDb.OleDbDataReader = cmd.ExecuteReader
                ' exists is True when the check query returns at least one row; the reader is
                ' closed before the same command runs again.
                exists = dr.Read
            End Using
            ' The same command object is reused with whichever statement was chosen.
            cmd.CommandText = If(exists, queryUpdate, queryInsert)
            ' Success is judged by affected rows, so an update that matches nothing returns False.
            Return cmd.ExecuteNonQuery() > 0
        End Using
    End Function

#End Region

    ''' <summary>
    ''' Clearing before the subclass adds its pairs keeps repeated ToString calls from duplicating
    ''' entries.
    ''' </summary>
    Private Sub GeneratePayload()
        Entries.Clear()
        GeneratePayloadEntries()

    End Sub

    ''' <summary>
    ''' Called on each ToString; overrides should add every current pair through AddEntry and quote
    ''' string values.
    ''' </summary>
    Friend MustOverride Sub GeneratePayloadEntries()

End Class

''' <summary>
''' Lightweight id/name pair; Create is the only public way to make one.
''' </summary>
Public Class User

#Region "Initialization"

    Private Sub New()

    End Sub

    Private Sub New(ByVal id As Integer, ByVal name As String)
        Me.Id = id
        Me.Name = name
    End Sub

    Public Shared Function Create(ByVal id As Integer, ByVal name As String) As User
        ' Returns Nothing for a blank or all-space name. The id is not checked, so 0 is accepted.
        ' (3, "  ops ") gives Id 3 and Name "ops".
        Dim extName As String = name.Trim
        If extName.Length > 0 Then
            Return New User(id, extName)
        End If
        Return Nothing

    End Function

#End Region

#Region "State Data"

    Public Property Id As Integer
        Get
            Return _id
        End Get
        Private Set(ByVal value As Integer)
            _id = value
        End Set
    End Property
    Private _id As Integer = 0

    Public Property Name As String
        Get
            Return _name
        End Get
        Private Set(ByVal value As String)
            _name = value.Trim
        End Set
    End Property
    Private _name As String = ""

#End Region

End Class
