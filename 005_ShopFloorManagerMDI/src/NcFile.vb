' Holds one NC file record as loaded from the file table, and lets that record act as an
' identifier object in machine events. NcFiles.FetchData reads a database row, converts each
' column and passes every value to the public constructor. The constructor copies them into
' properties with private setters, so callers can read a record but cannot change it once it is
' built. The enums name integer codes stored in the table. FetchData assigns the raw numbers, so a
' stored code with no matching member is kept as that number. The identifier members find the
' handler lazily from the global data, and show the record as text or as its Id.
Imports Sfm800ToolsCommon
Imports ShopFloorManagerMDI.MachineEvent
Public Class NcFile
    Implements IdentifierObjectInterface
    ''' <summary>
    ''' Format codes for the file's content. FetchData keeps GenericASCII when the FormatId column
    ''' is absent, null or not numeric, so Unknown appears only when the table actually stores 0.
    ''' </summary>
    Public Enum DataFormatEnum
        Unknown = 0
        GenericASCII = 1 'This is raw text -- no printers?
        Mazak_M1M2 = 2   '(can't have this name) = "Mazak M1/M2" 'M1/M2 and now M200
        Mazak_T2T3 = 3   '(can't have this name) = "Mazak T2/T3"
        Mazak_T32 = 4    '(can't have this name) = "Mazak T32"
        Mazak_TPlus = 5  '(can't have this name) = "Mazak T+" includes Mazatrol 400
        Mazak_Fusion640T = 6 '(can't have this name) = "Mazak Fusion 640(T)"
        Mazak_M32 = 7
        Mazak_MPlus = 8
        Mazak_Fusion640M = 9
        Mazak_Old = 10
        Mazak_T4 = 11
        HelpTopic = 12 'Used for in-house help text
        GenericBinary = 13
    End Enum
    ''' <summary>
    ''' Availability flag stored as 0 or 1. A record defaults to AvailableForSending when the column
    ''' gives no usable value.
    ''' </summary>
    Public Enum FileStatusEnum
        AvailableForSending = 0
        NotAvailableForSending = 1
    End Enum
    ''' <summary>
    ''' The codes are not contiguous (0, then 8 to 11, then 13), so a new member must take the
    ''' number the table uses rather than the next one in sequence. NcFiles.SqlQueryText leaves
    ''' RrcCommandResponse rows out of the selection query.
    ''' </summary>
    Public Enum FileTypeEnum
        GCode = 0 'gcode and grips
        RrcCommandResponse = 8 'Used for request for list of halt or M01 keys
        MazakCMT = 9
        MazakOld = 10
        HelpTopic = 11
        Binary = 13 'used in some downloadable apps
    End Enum
    ''' <summary>
    ''' Newline handling flag stored as 0 or 1. AssumeNormalized is the default when the column
    ''' gives no usable value.
    ''' </summary>
    Public Enum NewlineStatusEnum
        AssumeNormalized = 0
        RequireNormalization = 1
    End Enum

    ''' <summary>
    ''' Cached handler; it stays Nothing until Handler is first read.
    ''' </summary>
    Private _handler As MachineEvent.IdentifierHandlerInterface = Nothing
    ''' <summary>
    ''' Private, so code outside the class must use the full constructor below.
    ''' </summary>
    Private Sub New()
    End Sub
    ''' <summary>
    ''' Copies each argument into its property, in the same order as NcFiles.ColumnEnum, without
    ''' checking anything. NcFiles.FetchData calls it only once Id and Version are nonzero and Name
    ''' is not empty. With this constructor every field initialiser below is overwritten.
    ''' </summary>
    Public Sub New(ByVal id As Integer, ByVal fileCabinetId As Integer, ByVal name As String, ByVal version As Integer, ByVal FileType As FileTypeEnum, ByVal master As YesNo, ByVal deleted As Boolean, ByVal checkedOut As YesNo, ByVal checkInQueryDelete As YesNo, ByVal checkedOutUserId As Integer, ByVal checkedOutWorkstationId As Integer, ByVal lastAccess As DateTime, ByVal lastModified As DateTime, ByVal size As Integer, ByVal ext As String, ByVal formatId As DataFormatEnum, ByVal importSourcePath As String, ByVal importSourceFilename As String, ByVal importSourceModified As DateTime, ByVal importSourceSize As Integer, ByVal importSourceComputer As String, ByVal importTime As DateTime, ByVal lastDownload As DateTime, ByVal status As FileStatusEnum, ByVal newlineStatus As NewlineStatusEnum, ByVal checkedOutUserName As String, ByVal isApproved As YesNo, ByVal flowChartId As Integer, ByVal currentSignOffStateId As SignOffState.StandardIdEnum, ByVal currentSignOffStateName As String, ByVal useApprovalStartDate As Boolean, ByVal approvalStartDate As DateTime, ByVal useApprovalEndDate As Boolean, ByVal approvalEndDate As DateTime)
        Me.Id = id
        Me.FileCabinetId = fileCabinetId
        Me.Name = name
        Me.Version = version
        Me.FileType = FileType
        Me.Master = master
        Me.Deleted = deleted
        Me.CheckedOut = checkedOut
        Me.CheckInQueryDelete = checkInQueryDelete
        Me.CheckedOutUserId = checkedOutUserId
        Me.CheckedOutWorkstationId = checkedOutWorkstationId
        Me.LastAccess = lastAccess
        Me.LastModified = lastModified
        Me.Size = size
        Me.Ext = ext
        Me.FormatId = formatId
        Me.ImportSourcePath = importSourcePath
        Me.ImportSourceFilename = importSourceFilename
        Me.ImportSourceModified = importSourceModified
        Me.ImportSourceSize = importSourceSize
        Me.ImportSourceComputer = importSourceComputer
        Me.ImportTime = importTime
        Me.LastDownload = lastDownload
        Me.Status = status
        Me.NewlineStatus = newlineStatus
        Me.CheckedOutUserName = checkedOutUserName
        Me.IsApproved = isApproved
        Me.FlowChartId = flowChartId
        Me.CurrentSignOffStateId = currentSignOffStateId
        Me.CurrentSignOffStateName = currentSignOffStateName
        Me.UseApprovalStartDate = useApprovalStartDate
        Me.ApprovalStartDate = approvalStartDate
        Me.UseApprovalEndDate = useApprovalEndDate
        Me.ApprovalEndDate = approvalEndDate
    End Sub


#Region "IdentifierObjectInterface"
    ''' <summary>
    ''' On the first read, takes the NcFiles handler from GlobalData.MyData and keeps it in
    ''' _handler, so later reads return the same object without going back to the global data. If
    ''' the global value is still Nothing at that moment, Nothing is returned and the next read
    ''' tries again.
    ''' </summary>
    Public ReadOnly Property Handler As IdentifierHandlerInterface Implements IdentifierObjectInterface.Handler
        Get
            If _handler Is Nothing Then
                _handler = GlobalData.MyData.NcFiles
            End If
            Return _handler
        End Get
    End Property
    ''' <summary>
    ''' Returns the instance itself, so code that holds only the interface can get back the concrete
    ''' object.
    ''' </summary>
    Public ReadOnly Property Self As IdentifierObjectInterface Implements IdentifierObjectInterface.Self
        Get
            Return Me
        End Get
    End Property
    ''' <summary>
    ''' Constant type tag: every NcFile reports TypeIdEnum.NcFile whatever its FileType.
    ''' </summary>
    Public ReadOnly Property TypeId As IdentifierObjectInterface.TypeIdEnum Implements IdentifierObjectInterface.TypeId
        Get
            Return IdentifierObjectInterface.TypeIdEnum.NcFile
        End Get
    End Property
    ''' <summary>
    ''' Builds two lines of display text: Name, a newline, then the Version resource string with its
    ''' placeholder filled by Version. For Name "PART1" and Version 3, the first line is PART1 and
    ''' the second is that resource with 3 substituted.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Name & vbNewLine & String.Format(My.Resources.Version, Version)
    End Function
    ''' <summary>
    ''' Only the Id mode is supported, and it gives the Id in decimal, e.g. "42". Any other mode
    ''' throws ApplicationException, so callers must not ask an NcFile for other identifier modes.
    ''' </summary>
    Public Overloads Function ToString(ByVal modeId As IdentifierObjectInterface.ModeIdEnum) As String Implements IdentifierObjectInterface.ToString
        Select Case modeId
            Case IdentifierObjectInterface.ModeIdEnum.Id
                Return Id.ToString()
            Case Else
                Throw New ApplicationException(String.Format("ShopNCFile does not support identifier mode {0}", modeId.ToString()))
        End Select
    End Function
#End Region


#Region "Data Fields"
    ''' <summary>
    ''' Record key from the ID column; FetchData never builds a record whose Id is 0.
    ''' </summary>
    Public Property Id As Integer
        Private Set(value As Integer)
            _id = value
        End Set
        Get
            Return _id
        End Get
    End Property
    ''' <summary>
    ''' Int32 and Integer are the same type, so this field matches the Integer property exactly.
    ''' </summary>
    Private _id As Int32 = 0
    Public Property FileCabinetId As Integer
        Private Set(value As Integer)
            _fileCabinetId = value
        End Set
        Get
            Return _fileCabinetId
        End Get
    End Property
    Private _fileCabinetId As Integer = 0
    Public Property Name As String
        Private Set(value As String)
            _name = value
        End Set
        Get
            Return _name
        End Get
    End Property
    Private _name As String = ""
    ''' <summary>
    ''' Version and Name together give the display text and the sort order of the selection query;
    ''' FetchData rejects a Version of 0.
    ''' </summary>
    Public Property Version As Integer
        Private Set(value As Integer)
            _version = value
        End Set
        Get
            Return _version
        End Get
    End Property
    Private _version As Int32 = 0
    Public Property FileType As FileTypeEnum
        Private Set(value As FileTypeEnum)
            _fileType = value
        End Set
        Get
            Return _fileType
        End Get
    End Property
    Private _fileType As FileTypeEnum = FileTypeEnum.GCode
    ''' <summary>
    ''' YesNo values come from YesNo.FromDbValue in FetchData. Each instance gets its own default
    ''' YesNo(False) object from the field initialiser.
    ''' </summary>
    Public Property Master As YesNo
        Private Set(value As YesNo)
            _master = value
        End Set
        Get
            Return _master
        End Get
    End Property
    Private _master As New YesNo(False)
    ''' <summary>
    ''' Deleted is a plain Boolean converted straight from the column, unlike the YesNo flags around
    ''' it.
    ''' </summary>
    Public Property Deleted As Boolean
        Private Set(value As Boolean)
            _deleted = value
        End Set
        Get
            Return _deleted
        End Get
    End Property
    Private _deleted As Boolean = False
    Public Property CheckedOut As YesNo
        Private Set(value As YesNo)
            _checkedOut = value
        End Set
        Get
            Return _checkedOut
        End Get
    End Property
    Private _checkedOut As New YesNo(False)
    Public Property CheckInQueryDelete As YesNo
        Private Set(value As YesNo)
            _checkInQueryDelete = value
        End Set
        Get
            Return _checkInQueryDelete
        End Get
    End Property
    Private _checkInQueryDelete As New YesNo(False)
    ''' <summary>
    ''' CheckedOutUserId and CheckedOutWorkstationId stay 0 when the column is null or not numeric.
    ''' </summary>
    Public Property CheckedOutUserId As Int32
        Private Set(value As Int32)
            _checkedOutUserId = value
        End Set
        Get
            Return _checkedOutUserId
        End Get
    End Property
    Private _checkedOutUserId As Int32 = 0
    Public Property CheckedOutWorkstationId As Int32
        Private Set(value As Int32)
            _checkedOutWorkstationId = value
        End Set
        Get
            Return _checkedOutWorkstationId
        End Get
    End Property
    Private _checkedOutWorkstationId As Int32 = 0
    ''' <summary>
    ''' Every Date field defaults to Date.FromBinary(0), which equals DateTime.MinValue. The field
    ''' keeps that value when its column is null or not a date, so comparing with DateTime.MinValue
    ''' tells whether a date was loaded.
    ''' </summary>
    Public Property LastAccess As Date
        Private Set(value As Date)
            _lastAccess = value
        End Set
        Get
            Return _lastAccess
        End Get
    End Property
    Private _lastAccess As Date = Date.FromBinary(0)
    Public Property LastModified As Date
        Private Set(value As Date)
            _lastModified = value
        End Set
        Get
            Return _lastModified
        End Get
    End Property
    Private _lastModified As Date = Date.FromBinary(0)
    ''' <summary>
    ''' Size and ImportSourceSize are Int32, so a stored number outside that range makes the
    ''' implicit conversion in FetchData throw OverflowException.
    ''' </summary>
    Public Property Size As Int32
        Private Set(value As Int32)
            _size = value
        End Set
        Get
            Return _size
        End Get
    End Property
    Private _size As Int32 = 0
    ''' <summary>
    ''' Ext and the other String fields start as empty strings and stay empty when their column is
    ''' null, so readers never get Nothing from FetchData-built records.
    ''' </summary>
    Public Property Ext As String
        Private Set(value As String)
            _ext = value
        End Set
        Get
            Return _ext
        End Get
    End Property
    Private _ext As String = ""
    Public Property FormatId As DataFormatEnum
        Private Set(value As DataFormatEnum)
            _formatId = value
        End Set
        Get
            Return _formatId
        End Get
    End Property
    Private _formatId As DataFormatEnum = DataFormatEnum.GenericASCII
    ''' <summary>
    ''' The import source path, filename, modified time, size and computer are stored as loaded.
    ''' Nothing here checks that they still describe an existing file.
    ''' </summary>
    Public Property ImportSourcePath As String
        Private Set(value As String)
            _importSourcePath = value
        End Set
        Get
            Return _importSourcePath
        End Get
    End Property
    Private _importSourcePath As String = ""
    Public Property ImportSourceFilename As String
        Private Set(value As String)
            _importSourceFilename = value
        End Set
        Get
            Return _importSourceFilename
        End Get
    End Property
    Private _importSourceFilename As String = ""
    Public Property ImportSourceModified As Date
        Private Set(value As Date)
            _importSourceModified = value
        End Set
        Get
            Return _importSourceModified
        End Get
    End Property
    Private _importSourceModified As Date = Date.FromBinary(0)
    Public Property ImportSourceSize As Int32
        Private Set(value As Int32)
            _importSourceSize = value
        End Set
        Get
            Return _importSourceSize
        End Get
    End Property
    Private _importSourceSize As Int32 = 0
    Public Property ImportSourceComputer As String
        Private Set(value As String)
            _importSourceComputer = value
        End Set
        Get
            Return _importSourceComputer
        End Get
    End Property
    Private _importSourceComputer As String = ""
    ''' <summary>
    ''' ImportTime and LastDownload follow the same default rule as the other dates.
    ''' </summary>
    Public Property ImportTime As Date
        Private Set(value As Date)
            _importTime = value
        End Set
        Get
            Return _importTime
        End Get
    End Property
    Private _importTime As Date = Date.FromBinary(0)
    Public Property LastDownload As Date
        Private Set(value As Date)
            _lastDownload = value
        End Set
        Get
            Return _lastDownload
        End Get
    End Property
    Private _lastDownload As Date = Date.FromBinary(0)
    ''' <summary>
    ''' Status is loaded from its numeric column; a non-numeric cell leaves AvailableForSending.
    ''' </summary>
    Public Property Status As FileStatusEnum
        Private Set(value As FileStatusEnum)
            _status = value
        End Set
        Get
            Return _status
        End Get
    End Property
    Private _status As FileStatusEnum = FileStatusEnum.AvailableForSending
    ''' <summary>
    ''' NewlineStatus is loaded the same way as Status, with AssumeNormalized as the fallback.
    ''' </summary>
    Public Property NewlineStatus As NewlineStatusEnum
        Private Set(value As NewlineStatusEnum)
            _newlineStatus = value
        End Set
        Get
            Return _newlineStatus
        End Get
    End Property
    Private _newlineStatus As NewlineStatusEnum = NewlineStatusEnum.AssumeNormalized
    'CheckedOutUserName: is derived, not a database field
    Public Property CheckedOutUserName As String
        Private Set(value As String)
            _checkedOutUserName = value
        End Set
        Get
            Return _checkedOutUserName
        End Get
    End Property
    Private _checkedOutUserName As String = ""
    ''' <summary>
    ''' IsApproved is read through YesNo.FromDbValue without a numeric check first.
    ''' </summary>
    Public Property IsApproved As YesNo
        Private Set(value As YesNo)
            _isApproved = value
        End Set
        Get
            Return _isApproved
        End Get
    End Property
    Private _isApproved As New YesNo(False)
    ''' <summary>
    ''' FlowChartId stays 0 when the column is null or not numeric.
    ''' </summary>
    Public Property FlowChartId As Int32
        Private Set(value As Int32)
            _flowChartId = value
        End Set
        Get
            Return _flowChartId
        End Get
    End Property
    Private _flowChartId As Int32 = 0
    ''' <summary>
    ''' CurrentSignOffStateId defaults to Unapproved. CurrentSignOffStateName is loaded from its own
    ''' column, not looked up from the Id here, so the two can differ if the table has them out of
    ''' step.
    ''' </summary>
    Public Property CurrentSignOffStateId As SignOffState.StandardIdEnum
        Private Set(value As SignOffState.StandardIdEnum)
            _currentSignOffStateId = value
        End Set
        Get
            Return _currentSignOffStateId
        End Get
    End Property
    Private _currentSignOffStateId As SignOffState.StandardIdEnum = SignOffState.StandardIdEnum.Unapproved
    Public Property CurrentSignOffStateName As String
        Private Set(value As String)
            _currentSignOffStateName = value
        End Set
        Get
            Return _currentSignOffStateName
        End Get
    End Property
    Private _currentSignOffStateName As String = ""
    ''' <summary>
    ''' Each approval date has its own Boolean flag. The class stores flag and date exactly as
    ''' loaded and applies no check between them.
    ''' </summary>
    Public Property UseApprovalStartDate As Boolean
        Private Set(value As Boolean)
            _useApprovalStartDate = value
        End Set
        Get
            Return _useApprovalStartDate
        End Get
    End Property
    Private _useApprovalStartDate As Boolean = False
    Public Property ApprovalStartDate As Date
        Private Set(value As Date)
            _approvalStartDate = value
        End Set
        Get
            Return _approvalStartDate
        End Get
    End Property
    Private _approvalStartDate As Date = Date.FromBinary(0)
    Public Property UseApprovalEndDate As Boolean
        Private Set(value As Boolean)
            _useApprovalEndDate = value
        End Set
        Get
            Return _useApprovalEndDate
        End Get
    End Property
    Private _useApprovalEndDate As Boolean = False
    ''' <summary>
    ''' ApprovalEndDate is the last constructor argument and the last ColumnEnum member; a new field
    ''' needs a matching entry in both, plus a Case in FetchData.
    ''' </summary>
    Public Property ApprovalEndDate As Date
        Private Set(value As Date)
            _approvalEndDate = value
        End Set
        Get
            Return _approvalEndDate
        End Get
    End Property
    Private _approvalEndDate As Date = Date.FromBinary(0)
#End Region

End Class
