' Reads an XML settings file into a database configuration object and judges whether it is
' complete enough to run. The constructor loads the file, finds the root element named ShopMDI
' (matched without regard to case) and hands its children to ExtractValues. ExtractValues matches
' each child's name against PropertyEnum and routes the text to a typed property setter. Setters
' for required settings also record, through the default IsPropertyInitialized property, whether
' the stored value is usable. IsValid later scans those flags once and caches the verdict,
' IsVersionValid separately demands an exact file version, and the overrides at the end expose the
' parsed values to the DbConfiguration base.
Imports System.Xml.Linq
Imports System.Windows

Imports Sfm800DbStructure
Imports Sfm800DbStructure.Common

Imports Sfm800DbRules

Public Class AppConfiguration
    Inherits DbConfiguration

#Region "Constant(s)"
    ''' <summary>
    ''' Compared for exact equality, ignoring case, with the file's Version element, so a file
    ''' marked 7.3.267 or 7.3 is rejected just as an older one is.
    ''' </summary>
    Private Const strcRequiredConfigurationFileVersion As String = "7.3.266"
#End Region
#Region "Enumeration(s)"
    ''' <summary>
    ''' Each member name doubles as the expected XML element name under the root, compared without
    ''' regard to case, and its numeric value indexes _isPropertyInitialized.
    ''' </summary>
    Friend Enum PropertyEnum
        Version
        ShopFloorManagerVersion
        Login
        PrimaryConnectionString
        HistoryConnectionString
        DatabaseDataPath
        WorkstationId
        UserId
        SetupTracing
        CCILogEnabled
        FioLogEnabled
        ObjectLogEnabled
        InstanceLogEnabled
        SemLogEnabled
        HelperLogEnabled
        DaysToKeepLogs
        DbLogEnabled
        DbConnectionMode
        TestDbConnectionMode
        DbLogCallstackMode
        DbProviderId
    End Enum
#End Region
#Region "Constructors"
    ''' <summary>
    ''' Private, so outside code can only build an instance from a file path.
    ''' </summary>
    Private Sub New()
    End Sub
    Public Sub New(fileName As String)

        ' All parsing happens here. A missing or malformed file leaves every field at its default,
        ' and IsValid then reports False because the required flags were never set.
        ParseConfiguration(fileName)
    End Sub
#End Region
#Region "Public Properties"
    ''' <summary>
    ''' Holds the result of the IsValid scan and means something only once _initializedIsValid is
    ''' True.
    ''' </summary>
    Private _isValid As Boolean = False
    Private _initializedIsValid As Boolean = False
    Public Overrides ReadOnly Property IsValid As Boolean
    Get
        ' The scan runs on the first read only, so flags changed afterwards do not alter the
        ' answer.
        If _initializedIsValid = False Then
            For Each ep As PropertyEnum In [Enum].GetValues(GetType(PropertyEnum))
                Select Case ep
                    ' These settings are optional and never fail validation. Only Version,
                    ' ShopFloorManagerVersion, the two connection strings, DatabaseDataPath,
                    ' WorkstationId, UserId and DbProviderId reach the Case Else check.
                    Case PropertyEnum.Login,
                         PropertyEnum.SetupTracing,
                         PropertyEnum.CCILogEnabled,
                         PropertyEnum.FioLogEnabled,
                         PropertyEnum.ObjectLogEnabled,
                         PropertyEnum.InstanceLogEnabled,
                         PropertyEnum.SemLogEnabled,
                         PropertyEnum.HelperLogEnabled,
                         PropertyEnum.DaysToKeepLogs,
                         PropertyEnum.DbLogEnabled,
                         PropertyEnum.DbConnectionMode,
                         PropertyEnum.TestDbConnectionMode,
                         PropertyEnum.DbLogCallstackMode
                        _isValid = True
                    Case Else
                        ' Reads the flag through the default IsPropertyInitialized property. The
                        ' loop stops at the first unset flag and leaves _isValid False; if none
                        ' fails, the last case visited leaves it True.
                        _isValid = Me(ep)
                        If (_isValid = False) Then
                            Debug.Print("Invalid configuration property: " & ep.ToString)
                            Exit For
                        End If
                End Select
            Next ep
            _initializedIsValid = True
        End If
        Return _isValid
    End Get
    End Property
    Public ReadOnly Property IsVersionValid As Boolean
        Get
            ' A missing Version element leaves the empty default, which fails here before the
            ' comparison.
            If Me.Version.Trim.Length = 0 Then
                'ERROR!
                Return False
            End If
            Return strcRequiredConfigurationFileVersion.Equals(Me.Version.Trim, StringComparison.InvariantCultureIgnoreCase)
        End Get
    End Property
#End Region
#Region "Private Properties"
#End Region
#Region "Public Shared Properties"
#End Region
#Region "Private Methods"

    ''' <summary>
    ''' VB sizes arrays by upper bound, so with the 21 PropertyEnum values this array runs from 0 to
    ''' 21 and every member indexes within range.
    ''' </summary>
    Private _isPropertyInitialized(GetType(PropertyEnum).GetEnumValues.Length) As Boolean
    Private Sub ParseConfiguration(fileName As String)
        Dim doc As XDocument = OpenConfiguration(fileName)
        Debug.Print("Parsing Configuration file: " & fileName)
        If (Not (doc Is Nothing)) Then
            ' An XDocument has at most one root element, so this loop handles only that root, and
            ' only if its name matches ShopMDI; any other root name yields no values.
            For Each elem As XElement In doc.Elements
                Debug.Print("Compare element name = " & elem.Name.ToString)
                Debug.Print("to expected root name = " & strcRootName)
                If (elem.Name.ToString.ToLower = strcRootName.ToLower) Then
                    ExtractValues(elem)
                End If
            Next
        End If
        Debug.Print("Parsed Configuration file: " & fileName)
    End Sub

    Private Const strcRootName As String = "ShopMDI"
    ''' <summary>
    ''' Any load failure, whether a missing file or malformed XML, is caught and shown in a message
    ''' box, and Nothing is returned, which ParseConfiguration skips.
    ''' </summary>
    Private Function OpenConfiguration(fileName As String) As XDocument
        Dim doc As XDocument = Nothing
        Try
            doc = XDocument.Load(fileName)
        Catch ex As Exception
            MessageBox.Show($"Cannnot start {My.Application.Info.Title}: missing or invalid configuration file")
        End Try
        Return doc
    End Function

    Private Sub ExtractValues(parent As XElement)
        ' Child elements are visited in document order, so a setting repeated in the file keeps
        ' its last value. Names that match no PropertyEnum member are ignored.
        For Each elem As XElement In parent.Elements
            Dim propertyName As String = elem.Name.ToString.ToLower
            For Each ep As PropertyEnum In [Enum].GetValues(GetType(PropertyEnum))
                If (ep.ToString.Equals(propertyName, StringComparison.InvariantCultureIgnoreCase)) Then
                    Dim blnValue As Boolean
                    Dim intValue As Int32

                    ' Login is stored without a validity flag. SetupTracing matches a member but
                    ' has no case here, so its value is discarded.
                    Select Case ep
                        Case PropertyEnum.Version
                            Me.Version = elem.Value

                        Case PropertyEnum.ShopFloorManagerVersion
                            Me.ShopFloorManagerVersion = elem.Value

                        Case PropertyEnum.Login
                            Me.LoginName = elem.Value

                        Case PropertyEnum.PrimaryConnectionString
                            Me.PrimaryConnectionString = elem.Value

                        Case PropertyEnum.HistoryConnectionString
                            Me.HistoryConnectionString = elem.Value

                        Case PropertyEnum.DatabaseDataPath
                            Me.DatabaseDataPath = elem.Value

                        Case PropertyEnum.UserId
                            ' A value that is not a whole number leaves the property and its
                            ' validity flag untouched. For example, <UserId>abc</UserId> keeps
                            ' UserId at 0, so IsValid reports False.
                            If Int32.TryParse(elem.Value, intValue) Then
                                Me.UserId = intValue
                            End If
                        Case PropertyEnum.WorkstationId
                            If Int32.TryParse(elem.Value, intValue) Then
                                Me.WorkstationId = intValue
                            End If
                        Case PropertyEnum.CCILogEnabled
                            ' Boolean.TryParse accepts only True or False, in any case. A value
                            ' such as 1 or yes leaves the switch at its default of False.
                            If Boolean.TryParse(elem.Value, blnValue) Then
                                Me.CCILogEnabled = blnValue
                            End If
                        Case PropertyEnum.FioLogEnabled
                            If Boolean.TryParse(elem.Value, blnValue) Then
                                Me.FioLogEnabled = blnValue
                            End If
                        Case PropertyEnum.DaysToKeepLogs
                            If Int32.TryParse(elem.Value, intValue) Then
                                Me.DaysToKeepLogs = intValue
                            End If

                        Case PropertyEnum.DbLogEnabled
                            If Boolean.TryParse(elem.Value, blnValue) Then
                                Me.DbLogEnabled = blnValue
                            End If
                        Case PropertyEnum.DbLogCallstackMode
                            ' Conversion of the text is left to the rules wrapper held by the
                            ' application, so My.Application.DbRulesWrapper must already exist
                            ' when the configuration is parsed.
                            Me.DbLogCallstackMode = My.Application.DbRulesWrapper.ParseDbLogCallstackMode(elem.Value)
                        Case PropertyEnum.DbProviderId
                            If Int32.TryParse(elem.Value, intValue) Then
                                Try
                                    ' Whatever number is stored, the DbProviderId setter marks
                                    ' only the two named providers as valid. For example, 99 is
                                    ' kept but fails IsValid.
                                    Me.DbProviderId = CType(intValue, EProvider)
                                Catch ex As Exception
                                    'undefined DbProvider
                                    Me.DbProviderId = EProvider.Undefined
                                End Try
                            End If
                        Case PropertyEnum.DbConnectionMode
                            Me.DbConnectionMode = My.Application.DbRulesWrapper.ParseDbConnectionMode(elem.Value)
                        Case PropertyEnum.TestDbConnectionMode
                            Me.TestDbConnectionMode = My.Application.DbRulesWrapper.ParseTestDbConnectionMode(elem.Value)

                        Case PropertyEnum.ObjectLogEnabled
                            If Boolean.TryParse(elem.Value, blnValue) Then
                                Me.ObjectLogEnabled = blnValue
                            End If
                        Case PropertyEnum.InstanceLogEnabled
                            If Boolean.TryParse(elem.Value, blnValue) Then
                                Me.InstanceLogEnabled = blnValue
                            End If
                        Case PropertyEnum.SemLogEnabled
                            If Boolean.TryParse(elem.Value, blnValue) Then
                                Me.SemLogEnabled = blnValue
                            End If
                        Case PropertyEnum.HelperLogEnabled
                            If Boolean.TryParse(elem.Value, blnValue) Then
                                Me.HelperLogEnabled = blnValue
                            End If
                    End Select
                    Exit For
                End If
            Next ep
        Next

    End Sub
#End Region
#Region "Public methods"
#End Region
#Region "Private Shared methods"
#End Region
#Region "Public Shared methods"

    Private _CCILogEnabled As Boolean = False
    ''' <summary>
    ''' Logging switches like this one are public to read but are set only while parsing, and they
    ''' never touch validity flags.
    ''' </summary>
    Public Property CCILogEnabled As Boolean
    Get
        Return _CCILogEnabled
    End Get
    Private set (value As Boolean)
        _CCILogEnabled = value
    End Set
    End Property

    Private _primaryConnectionString As String = ""
    Private Property PrimaryConnectionString As String
    Get
        Return _primaryConnectionString
    End Get
    Set(value As String)
        ' Trimming before the length test means a value made only of spaces counts as missing.
        _primaryConnectionString = value.Trim
        Me(PropertyEnum.PrimaryConnectionString) = (Me.PrimaryConnectionString.Length > 0)
    End Set
    End Property

    Private _historyConnectionString As String = ""
    Private Property HistoryConnectionString As String
    Get
        Return _historyConnectionString
    End Get
    Set(value As String)
        _historyConnectionString = value.Trim
        Me(PropertyEnum.HistoryConnectionString) = (Me.HistoryConnectionString.Length > 0)
    End Set
    End Property

    Private _databaseDataPath As String = ""
    Public Property DatabaseDataPath As String
    Get
        Return _databaseDataPath
    End Get
    Private Set(value As String)
        _databaseDataPath = value.Trim
        Me(PropertyEnum.DatabaseDataPath) = (Me.DatabaseDataPath.Length > 0)
    End Set
    End Property

    Private _FioLogEnabled As Boolean = false
    Public Property FioLogEnabled As Boolean
    Get
        Return _FioLogEnabled
    End Get
    Private set (value As Boolean)
        _FioLogEnabled = value
    End Set
    End Property

    Private _InstanceLogEnabled As Boolean = false
    Public Property InstanceLogEnabled As Boolean
    Get
        Return _InstanceLogEnabled
    End Get
    Private set (value As Boolean)
        _InstanceLogEnabled = value
    End Set
    End Property

    ''' <summary>
    ''' Used when the file omits DaysToKeepLogs or its value cannot be parsed.
    ''' </summary>
    Private _daysToKeepLogs As Integer = 7
    Public Property DaysToKeepLogs As Integer
    Get
        Return _daysToKeepLogs
    End Get
    Private set (value As Integer)
        _daysToKeepLogs = value
    End Set
    End Property

    Private _DbLogEnabled As Boolean = false
    Public Property DbLogEnabled As Boolean
    Get
        Return _DbLogEnabled
    End Get
    Private set (value As Boolean)
        _DbLogEnabled = value
    End Set
    End Property

    Private _dbConnectionMode As DbRulesWrapper.ClientDbConnectionModeIdEnum
    Public Property DbConnectionMode As DbRulesWrapper.ClientDbConnectionModeIdEnum
    Get
        Return _dbConnectionMode
    End Get
    Private set (value As DbRulesWrapper.ClientDbConnectionModeIdEnum)
        _dbConnectionMode = value
    End Set
    End Property

    Private _DbLogCallstackMode As DbRulesWrapper.ClientDbLogCallstackModeIdEnum
    Public Property DbLogCallstackMode As DbRulesWrapper.ClientDbLogCallstackModeIdEnum
    Get
        Return _DbLogCallstackMode
    End Get
    Private set (value As DbRulesWrapper.ClientDbLogCallstackModeIdEnum)
        _DbLogCallstackMode = value
    End Set
    End Property

    Private _dbProviderId As EProvider
    Public Property DbProviderId As EProvider
    Get
        Return _dbProviderId
    End Get
    Private set (value As EProvider)
        _dbProviderId = value
        'assume valid as long as the enumeration has defined values
        Select Case _dbProviderId
            ' Only these two providers mark the setting as valid. EProvider.Undefined and every
            ' other value clear the flag.
            Case EProvider.DbProviderToolsCommon, EProvider.DbProviderStoredProcedures
                Me(PropertyEnum.DbProviderId) = True
            Case Else
                Me(PropertyEnum.DbProviderId) = False
        End Select
    End Set
    End Property

    Private _testDbConnectionMode As DbRulesWrapper.ClientTestDbConnectionModeIdEnum
    Public Property TestDbConnectionMode As DbRulesWrapper.ClientTestDbConnectionModeIdEnum
    Get
        Return _testDbConnectionMode
    End Get
    set (value As DbRulesWrapper.ClientTestDbConnectionModeIdEnum)
        _testDbConnectionMode = value
    End Set
    End Property

    Private _ObjectLogEnabled As Boolean = false
    Public Property ObjectLogEnabled As Boolean
    Get
        Return _ObjectLogEnabled
    End Get
    Private set (value As Boolean)
        _ObjectLogEnabled = value
    End Set
    End Property

    Private _semLogEnabled As Boolean = False
    Public Property SemLogEnabled As Boolean
    Get
        Return _semLogEnabled
    End Get
    Private set (value As Boolean)
        _semLogEnabled = value
    End Set
    End Property

    Private _helperLogEnabled As Boolean = False
    Public Property HelperLogEnabled As Boolean
    Get
        Return _helperLogEnabled
    End Get
    set (value As Boolean)
        _helperLogEnabled = value
    End set
    End Property

    Private _dragLogEnabled As Boolean = False
    ''' <summary>
    ''' No element in the file sets this. It stays False unless outside code assigns it, and
    ''' Application passes it on to the rules setup.
    ''' </summary>
    Public Property DragLogEnabled As Boolean
    Get
        Return _dragLogEnabled
    End Get
    set (value As Boolean)
        _dragLogEnabled = value
    End set
    End Property

    Private _userId As Integer = 0
    Public Property UserId As Integer
    Get
        Return _userId
    End Get
    Private set (value As Integer)
        _userId = value
        ' Zero is treated as not configured. Any other value, negative ones included, marks UserId
        ' as set.
        Me(PropertyEnum.UserId) = (Not (Me.UserId = 0))
    End set
    End Property

    Private _workstationId As Integer = 0
    Public Property WorkstationId As Integer
    Get
        Return _workstationId
    End Get
    Private set (value As Integer)
        _workstationId = value
        Me(PropertyEnum.WorkstationId) = (Me.WorkstationId <> 0)
    End set
    End Property

    Private _version As String = ""
    Public Property Version As String
    Get
        Return _version
    End Get
    Private set (value As String)
        ' The raw text is stored untrimmed, but both the validity flag and IsVersionValid judge
        ' the trimmed text.
        _version = value
        Me(PropertyEnum.Version) = (Me.Version.Trim.Length > 0)
    End Set
    End Property

    Private _shopFloorManagerVersion As String = ""
    Public Property ShopFloorManagerVersion As String
    Get
        Return _shopFloorManagerVersion
    End Get
    Private set (value As String)
        _shopFloorManagerVersion = value
        Me(PropertyEnum.ShopFloorManagerVersion) = (Me.ShopFloorManagerVersion.Trim.Length > 0)
    End Set
    End Property

    ''' <summary>
    ''' Default property, so Me(ep) in this class reads and writes these flags.
    ''' </summary>
    Friend Default Property IsPropertyInitialized(ep As PropertyEnum) As Boolean
    Get
        ' An enum variable can hold any integer, so out-of-range values read as not initialized
        ' and are ignored on write.
        If ((ep >= _isPropertyInitialized.GetLowerBound(0)) And (ep <= _isPropertyInitialized.GetUpperBound(0))) Then

            Select Case ep
                ' SetupTracing always reports as initialized, although no setter stores a flag for
                ' it.
                Case PropertyEnum.SetupTracing
                    Return True
            End Select

            Return _isPropertyInitialized(ep)
        Else
            Return False
        End If
    End GET
    set (value As Boolean)
        If ((ep >= _isPropertyInitialized.GetLowerBound(0)) And (ep <= _isPropertyInitialized.GetUpperBound(0))) Then
            _isPropertyInitialized(ep) = value
        End If
    End set
    End Property

    Private _loginName As String = ""
    ''' <summary>
    ''' Stored as given and never flagged, so an empty login does not affect IsValid. Application
    ''' passes it to SetupSfmFactoryDLL.
    ''' </summary>
    Public Property LoginName As String
    Get
        Return _loginName
    End Get
    Private set (value As String)
        _loginName = value
    End set
    End Property

    Public ReadOnly Property DbConfig As DbConfiguration
    Get
        Return Me
    End Get
    End Property

    Public ReadOnly Overrides Property BaseDbProviderId As EProvider
    Get
        Return DbProviderId
    End Get
    End Property

    ''' <summary>
    ''' Only Primary and History are served; any other EDbType throws ArgumentOutOfRangeException.
    ''' </summary>
    Public Overrides ReadOnly Property ConnectionString(typeId As EDbType) As String
    Get
        Select Case typeId
            Case EDbType.History
                Return HistoryConnectionString
            Case EDbType.Primary
                Return PrimaryConnectionString
            Case Else
                Throw New ArgumentOutOfRangeException("typeId", typeId, "undefined enumeration value")
        End Select
    End Get
    End Property
    ''' <summary>
    ''' The base class's support folder is the trimmed DatabaseDataPath from the file.
    ''' </summary>
    Public Overrides ReadOnly Property DatabaseSupportFolder As String
    Get
        Return DatabaseDataPath
    End Get
    End Property

#End Region
End Class
