''' <summary>
''' Base of the process-wide database configuration (Common.DbConfig). A subclass names the
''' provider and serves the connection string of each kind of database it knows.
''' </summary>
Public MustInherit Class DbConfiguration

    ''' <summary>
    ''' 0 is undefined. Jet4OleDb and SqlServerClient are other names of Jet40 and SqlServer.
    ''' </summary>
    Public Enum EProvider
        Undefined = 0
        Jet40 = 1
        SqlServer = 2
        MySqlClient = 3
        DbProviderToolsCommon = 4
        DbProviderStoredProcedures = 5
        Jet4OleDb = Jet40
        SqlServerClient = SqlServer
    End Enum

    ''' <summary>
    ''' The kind of database. Primary holds configuration, machines and users; History holds
    ''' the machine events; TargetDb1 and TargetDb2 are the preprocess targets. The other names
    ''' are the callers' names for these four.
    ''' </summary>
    Public Enum EDbType
        Primary = 0
        History = 1
        TargetDb1 = 2
        TargetDb2 = 3
        PrimaryDb = Primary
        DataCollection = Primary
        EMainDatabase = Primary
        Main = Primary
        Mpp = Primary
        Sfm = Primary
        Sfm800 = Primary
        ShopFloor = Primary
        HistoryDb = History
        SourceAndData = History
        Production = History
        ModalSfmAccess = History
        NC = History
        Oee = TargetDb1
        Performance = TargetDb2
    End Enum

    Protected Sub New()

    End Sub

#Region "Public properties"
    Public MustOverride ReadOnly Property IsValid() As Boolean

    Public MustOverride ReadOnly Property ConnectionString(ByVal typeId As EDbType) As String

    ''' <summary>
    ''' The connection string of the primary database.
    ''' </summary>
    Public ReadOnly Property ConnectionString() As String
        Get
            Return Me.ConnectionString(EDbType.Primary)
        End Get
    End Property

    ''' <summary>
    ''' Decides the form of the SQL literals that Common builds.
    ''' </summary>
    Public MustOverride ReadOnly Property BaseDbProviderId() As EProvider

    Public MustOverride ReadOnly Property DatabaseSupportFolder() As String

    ''' <summary>
    ''' &lt;DatabaseSupportFolder&gt;\Status, or "" when no support folder is configured.
    ''' </summary>
    Public ReadOnly Property StatusFolderName() As String
        Get
            If Len(Me.DatabaseSupportFolder) = 0 Then Return ""
            Return System.IO.Path.Combine(Me.DatabaseSupportFolder, "Status")
        End Get
    End Property

    ''' <summary>
    ''' &lt;StatusFolderName&gt;\UserLogin, or "" when no support folder is configured. Each
    ''' machine has a subfolder named by its id, holding a file per logged-in user.
    ''' </summary>
    Public ReadOnly Property UserLoginFolderBase() As String
        Get
            If Len(Me.StatusFolderName) = 0 Then Return ""
            Return System.IO.Path.Combine(Me.StatusFolderName, "UserLogin")
        End Get
    End Property
#End Region

End Class
