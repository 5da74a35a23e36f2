' Supplies configuration property metadata and per-property value entries, all built on demand,
' and exposes the remote request default enabling flag for each index. A read of
' RrcDefaultEnabling goes through IndexedProperty to PropertyEntryCollection.GetIndexedEntry,
' which asks PropertyDefinitionCollection.GetItemByPropertyId for the definition. That lookup
' calls PropertyDefinition.CreateByPropertyId, which takes the field name, data type and default
' from the TryGetSettings table and validates them in Create. Both collections are dictionaries
' owned by one Configuration instance and created on first read; definitions are cached by enum
' member name, and entries by field name or by field name plus index. Invalid or unbuildable
' properties come back as Nothing rather than an exception, and an unset entry reads as its
' definition's default.
Option Strict Off
Imports System.Collections.Generic
Imports ShopFloorManagerMDI.MachineEvent
Imports ShopFloorManagerMDI.Crystal

Namespace ShopFloorManager
''' <summary>
''' Instances come only from Create because the constructor is private, and each instance owns its
''' own pair of definition and entry caches, so two Configuration objects never share a cached
''' entry.
''' </summary>
Public Class Configuration
#Region "Constants"
	''' <summary>
	''' These public interval defaults, and the private queue default below, are also the defaults
	''' that TryGetSettings assigns to the matching Comm Engine, Comm Helper and Check Queue
	''' definitions, so changing a constant changes the stored default as well.
	''' </summary>
	Public Const CommEngineStatusCheckIntervalDefault As Integer = 1500
	Public Const CommHelperStatusCheckIntervalDefault As Integer = 1500
	Private Const CheckQueueIntervalDefault As Integer = 5
	''' <summary>
	''' In Visual Basic 2 ^ 20 is a floating-point power; the constant declaration converts the
	''' result to the Integer 1048576.
	''' </summary>
	Private Const DbSizeThresholdWarningMin As Integer = 2 ^ 20               ' 1 MB
	''' <summary>
	''' Besides the e-mail timeout default, this value of 10 also seeds the Automatic Import Machine
	''' Event Excel Interval and Operations Import Interval defaults, so changing it moves all
	''' three.
	''' </summary>
	Private Const EMailRemoteServiceTimeoutMin As Integer = 10							' time in MINUTES
	''' <summary>
	''' Seeds both the NcFile and the Document minimum generated name width defaults, giving each a
	''' default of 4.
	''' </summary>
	Private Const GenerateMinimumNameWidthMin As Integer = 4

	''' <summary>
	''' Each report filter constant equals the default that the matching ReportFilter case in
	''' TryGetSettings assigns, but those cases name the enum member directly instead of using these
	''' constants, so the two places have to be kept in step by hand.
	''' </summary>
	Public Const ReportFilterStartOfDayTimeStyleDefault As ReportFilterStartOfDayTimeStyleIdEnum = ReportFilterStartOfDayTimeStyleIdEnum.Standard
	Public Const ReportFilterFirstDayOfWeekDefault As ReportFilterDayOfWeekIdEnum = ReportFilterDayOfWeekIdEnum.Sunday
	Public Const ReportFilterYearQuarterMonthStyleDefault As ReportFilterYearQuarterMonthStyleIdEnum = ReportFilterYearQuarterMonthStyleIdEnum.Calendar
	Public Const ReportFilterFiscalYearNumberRuleDefault As ReportFilterFiscalYearNumberRuleIdEnum = ReportFilterFiscalYearNumberRuleIdEnum.FirstMonth
	Public Const ReportFilterFiscalYearPeriodDefault As ReportFilterFiscalYearPeriodIdEnum = ReportFilterFiscalYearPeriodIdEnum.JanuaryToDecember
	Public Const ReportFilterFiscalYearStyleDefault As ReportFilterFiscalYearStyleIdEnum = ReportFilterFiscalYearStyleIdEnum.StartWithNamedMonthFirstDayOfMonth
	Public Const ReportFilterFiscalQuarterMonthLengthsDefault As ReportFilterFiscalQuarterMonthLengthsIdEnum = ReportFilterFiscalQuarterMonthLengthsIdEnum.Weeks_4_4_5
	Public Const ReportFilterLongFiscal4thQuarterMonthLengthsDefault As ReportFilterLongFiscal4thQuarterMonthLengthsIdEnum = ReportFilterLongFiscal4thQuarterMonthLengthsIdEnum.Weeks_4_5_5
#End Region
#Region "Enumerations"
	''' <summary>
	''' Undefined (-1) sits below the zero-based members and is the default that TryGetSettings
	''' assigns to the Brand Type definition.
	''' </summary>
	Public Enum ActivationIntervalTypeEnum As Integer
		Undefined = -1

		NewDb = 0
		MovedDb = 1
		RestrictedDb = 2
	End Enum

	''' <summary>
	''' Keep (2) is the default for both the NcFile and the Document manual file disposition
	''' definitions.
	''' </summary>
	Public Enum AfterImportActionEnum As Integer
		Delete = 0
		Move = 1
		Keep = 2
	End Enum

	''' <summary>
	''' RemoteSmtpService (0) is the default that TryGetSettings assigns to E-Mail Delivery Mode;
	''' StandardZIP (0) plays the same role for E-Mail Compress Rule below.
	''' </summary>
	Public Enum EMailDeliveryModeEnum As Integer
		RemoteSmtpService = 0
		LocalPickupDirectory = 1
	End Enum

	Public Enum EMailCompressRuleEnum As Integer
		StandardZIP = 0
		SelfExtracting = 1
	End Enum

	''' <summary>
	''' Values 1 and 2 carry the same names as in NcFileSystemAfterDownloadRuleEnum below; only
	''' value 0 differs between the two enums.
	''' </summary>
	Public Enum NcFileAfterDownloadRuleEnum As Integer
		NoAction = 0
		MarkItemAsNotAvailableForDownload = 1
		DeleteItemAutomatically = 2
	End Enum

	''' <summary>
	''' CreateNextVersion (0) is the default for NcFile Generate Name Mode.
	''' </summary>
	Public Enum NcFileGenerateNameModeEnum As Integer
		CreateNextVersion = 0
		GenerateNewName = 1
		PromptUser = 2
	End Enum

	''' <summary>
	''' The system rule defaults to value 0, which defers to the resource collection's own
	''' after-download rule.
	''' </summary>
	Public Enum NcFileSystemAfterDownloadRuleEnum As Integer
		cciSADR_EvaluateResourceCollectionAfterDownloadRule = 0
		cciSADR_MarkItemAsNotAvailableForDownload = 1
		cciSADR_DeleteItemAutomatically = 2
	End Enum

	''' <summary>
	''' Each member's ToString name is the key under which PropertyDefinitionCollection caches its
	''' definition, and any member without its own case in TryGetSettings also uses that name as its
	''' field name, so renaming a member changes both. CustomProperty (0) is refused by
	''' TryGetSettings and can only appear in definitions built by CreateCustomProperty.
	''' </summary>
	Private Enum PropertyIdEnum As Integer
		CustomProperty = 0
		HistoryEnabled = 1
		AutoImportReadInterval = 2
		AutoImportReportCharSepSeparator = 3
		AutoImportReportCharSepQuote = 4
		AutoImportReportEnabled = 5
		AutoImportReportFile = 6
		AutoImportReportIncremental = 7
		AutoImportReportInterval = 8
		AutoImportReportType = 9
		AutoImportReportUseDateFmt = 10
		AutoImportReportUseNumberFmt = 11
		DbSizeThresholdWarning = 12
		DncCommCloseWithMainUI = 13
		NcFileForceNamesToUpperCase = 14
		NcFileGenerateMinimumNameWidth = 15
		DocumentGenerateMinimumNameWidth = 16
		NcFileGenerateNameMode = 17
		NcFileGenerateNames = 18
		DocumentGenerateNames = 19
		NcFileImportAutoTruncateExtension = 20				' NcFile Imports Automatically
		NcFileImportManualTruncateExtension = 21				' NcFile Imports Manually
		NcFileImportManualGenerateName = 22				' NcFile Imports Manually
		DocumentImportManualTruncateExtension = 23				' Document Imports Manually
		DocumentImportManualGenerateName = 24				' Document Imports Manually
		NcFileImportUseImportObjectId = 25
		NcFileRequireSingleVersion = 26
		NcFileSingleVersionKeep = 27
		NcFilePrintCustomHeaderFirstPageOnly = 28
		NcFilePrintCustomHeaderText = 29
		NcFilePrintIncludeCustomHeader = 30
		NcFilePrintIncludeSearchCriteria = 31
		NcFilePrintSearchCriteriaFirstPageOnly = 32
		OperationsAllowNcFiles = 33
		OperationsRequireSingleDocumentVersion = 34
		OperationsRequireSingleOperationVersion = 35
		OperationsAllowUncontrolled = 36
		OperationsDisplayMode = 37
		OperationsDocumentSingleVersionKeep = 38
		OperationsImportInterval = 39
		OperationsImportTruncateExtension = 40
		OperationsImportUseImportObjectId = 41
		OperationsStartAutoVueAtStartup = 42
		OperationsUseAutoVue = 43
		DbVersion = 44
		CheckQueueInterval = 45
		CommEngineStatusCheckInterval = 46
		CommHelperStatusCheckInterval = 47
		DbMajor = 48
		DbMinor = 49
		DbRevision = 50
		CompatibleMajor = 51
		CompatibleMinor = 52
		CompatibleRevision = 53
		NcFileImportManualFileDisposition = 54
		DocumentImportManualFileDisposition = 55
		NcFileFilenames = 56
		NcFileArchiveFilenames = 57
		DocumentFilenames = 58
		DocumentArchiveFilenames = 59
		DocumentForceNamesToUpperCase = 60
		OperationForceNamesToUpperCase = 61
		ApprovalEnabled = 62
		RRCVersionDownloadMode = 63
		RRCSendOnlyApproved = 64
		NcFileRightsIntersect = 65
		DocumentRightsIntersect = 66
		OperationRightsIntersect = 67
		AllowEditMachineParametersWhileQueueFull = 68
		RemoteCommandRequiresOperatorId = 69
		EMailLocalPickupDirectory = 70
		EMailDeliveryMode = 71
		EMailRemoteServiceName = 72
		EMailRemoteServiceTimeout = 73
		RRCEmailEnabled = 74
		EMailDefaultSender = 75
		RRCDefaultEnablingPropertyId = 76
		BrandType = 77
		BrandTimestampUTC = 78
		BrandHostDiskSerialNumberCurrent = 79
		BrandLicenseValid = 80
		BrandLicenseId = 81
		BrandLicensedTimestampUTC = 82
		BrandLicenseValidationCode = 83
		BrandActivationKey = 84
		BrandValue = 85
		BrandHostDiskSerialNumberOriginal = 86
		IsCleanConversion = 87
		ActivationValidation = 88
		OperationAllowAssignToResourceCollection = 89
		NcFileAllowDeleteOrPurgeFromArchive = 90
		DocumentAllowDeleteOrPurgeFromArchive = 91
		NcFileSystemAfterDownloadRule = 92
		SerialPortControlType = 93
		NcFileImportManualRule = 94
		MachineEventMonitorStatusEnabled = 95
		MachineEventMonitorStatusDataItemId = 96
		OperationsAllowChildOperations = 97
		EMailSubjectHeaderOpenDelimiter = 98
		EMailSubjectHeaderCloseDelimiter = 99
		EMailCompressRule = 100
		AutoImportMachineEventExcelInterval = 101
		EMailSendAuthenticationRequired = 102
		EMailSendAuthenticationUsesSPA = 103
		EMailSendAuthenticationUserName = 104
		EMailSendAuthenticationPassword = 105
		NcFileEnableFileTransferLogging = 106
		ReportFilterPreferredStartOfDayTimeStyle = 107
		ReportFilterStartOfDayTime = 108
		ReportFilterFirstDayOfWeek = 109
		ReportFilterYearQuarterMonthPreferredStyle = 110
		ReportFilterFiscalYearNumberRule = 111
		ReportFilterFiscalYearPeriod = 112
		ReportFilterFiscalYearStyle = 113
		ReportFilterFiscalQuarterMonthLengths = 114
		ReportFilterLongFiscal4thQuarterMonthLengths = 115
		DatabaseCreatedUTC = 116
		DatabaseCreatedValidationCode = 117
	End Enum

	''' <summary>
	''' LastAbsolute (0) is the default for the version download mode definition.
	''' </summary>
	Public Enum RRCVersionDownloadModeEnum As Integer
		LastAbsolute = 0
		LastAssigned = 1
	End Enum

	''' <summary>
	''' Numbered Sunday = 0 through Saturday = 6, the same order and values as System.DayOfWeek.
	''' </summary>
	Public Enum ReportFilterDayOfWeekIdEnum As Integer
		Sunday = 0
		Monday = 1
		Tuesday = 2
		Wednesday = 3
		Thursday = 4
		Friday = 5
		Saturday = 6
	End Enum

	Public Enum ReportFilterFiscalQuarterMonthLengthsIdEnum As Integer
		Weeks_4_4_5 = 0
		Weeks_4_5_4 = 1
		Weeks_5_4_4 = 2
	End Enum

	Public Enum ReportFilterFiscalYearNumberRuleIdEnum As Integer
		FirstMonth = 0
		LastMonth = 1
	End Enum

	''' <summary>
	''' Each value is the starting month number minus one: JanuaryToDecember is 0, MarchToFebruary
	''' is 2 and DecemberToNovember is 11.
	''' </summary>
	Public Enum ReportFilterFiscalYearPeriodIdEnum As Integer
		JanuaryToDecember = 0
		FebruaryToJanuary = 1
		MarchToFebruary = 2
		AprilToMarch = 3
		MayToApril = 4
		JuneToMay = 5
		JulyToJune = 6
		AugustToJuly = 7
		SeptemberToAugust = 8
		OctoberToSeptember = 9
		NovemberToOctober = 10
		DecemberToNovember = 11
	End Enum

	Public Enum ReportFilterFiscalYearStyleIdEnum As Integer
		StartWithNamedMonthFirstDayOfMonth = 0
		StartWithNamedMonthFirstWeekContaining4Days = 1
		StartWithNamedMonthFirstFullWeek = 2
		EndWithNamedMonthLastWeekDay = 3
		EndWithNamedMonthNearestWeekDay = 4
	End Enum

	Public Enum ReportFilterLongFiscal4thQuarterMonthLengthsIdEnum As Integer
		Weeks_4_5_5 = 0
		Weeks_5_4_5 = 1
		Weeks_5_5_4 = 2
	End Enum

	Public Enum ReportFilterStartOfDayTimeStyleIdEnum As Integer
		Standard = 0
		ReportStartOfDay = 1
	End Enum

	Public Enum ReportFilterYearQuarterMonthStyleIdEnum As Integer ' NOTE: Styles map to queries in SQL file
		Calendar = 0
		Fiscal = 1
	End Enum

	''' <summary>
	''' No member has the value 0, so a zero read back as this type matches no named member;
	''' SaxCommStudio (1) is the default that TryGetSettings assigns.
	''' </summary>
	Public Enum SerialPortControlTypeEnum As Integer
		' SPC - Serial Port Control
		' SPCT - Serial Port Control Type
		SaxCommStudio = 1			' Use SAX Comm Studio or equivalent
		SaxComm8 = 2
	End Enum

	''' <summary>
	''' ShowDialog (2) is the default for the NcFile Import Manual Rule definition.
	''' </summary>
	Public Enum SystemImportManualRuleEnum As Integer
		UseResourceCollectionConfiguration = 0
		AcceptDefault = 1
		ShowDialog = 2
	End Enum
#End Region
#Region "Nested Classes"
	''' <summary>
	''' Describes one configuration property by id, field name, data type, default, always-fetch
	''' flag and entry type. Every setter is private, and the only public ways in are
	''' CreateCustomProperty and CreateByPropertyId, both of which go through Create's validation.
	''' </summary>
	Private Class PropertyDefinition
#Region "Enumerations"
		''' <summary>
		''' Normal entries are keyed by field name alone and Indexed entries by field name plus an
		''' index; each entry subclass's Create refuses a definition of the other type.
		''' </summary>
		Public Enum EntryTypeEnum As Integer
			Normal = 0
			Indexed = 1
		End Enum
#End Region
#Region "Constructors"
		Private Sub New()
			' prevents public default
		End Sub

		''' <summary>
		''' Assigns through the private setters, so the TypeId setter's fallback still applies,
		''' although Create has already refused undefined type ids by the time this runs.
		''' </summary>
		Private Sub New(ByVal newPropertyId As PropertyIdEnum, ByVal newFieldName As String, ByVal newTypeId As Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum, ByVal newDefaultValue As Object, ByVal newAlwaysFetch As Boolean, ByVal newEntryType As EntryTypeEnum)
			PropertyId = newPropertyId
			FieldName = newFieldName
			TypeId = newTypeId
			DefaultValue = newDefaultValue
			AlwaysFetch = newAlwaysFetch
			EntryType = newEntryType
		End Sub

		''' <summary>
		''' Returns Nothing instead of throwing when an input is invalid: an undefined property id,
		''' type id or entry type, a whitespace-only field name, or a default that is Nothing or
		''' DBNull. Callers must therefore check for Nothing, and any property whose TryGetSettings
		''' default is Nothing yields no definition at all.
		''' </summary>
		Private Shared Function Create(ByVal propertyId As PropertyIdEnum, ByVal fieldName As String, ByVal typeId As Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum, ByVal defaultValue As Object, ByVal alwaysFetch As Boolean, ByVal entryType As EntryTypeEnum) As PropertyDefinition
			If Not System.Enum.IsDefined(GetType(PropertyIdEnum), propertyId) Then Return Nothing
			If fieldName.Trim().Length = 0 Then Return Nothing
			If Not System.Enum.IsDefined(GetType(Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum), typeId) Then Return Nothing
			' Keeping Nothing out matters to PropertyEntry: its Value getter returns DefaultValue
			' when no value is stored, and its ToString calls Value.ToString(), which would throw
			' on Nothing.
			If defaultValue Is Nothing Then Return Nothing
			If IsDBNull(defaultValue) Then Return Nothing
			If Not System.Enum.IsDefined(GetType(EntryTypeEnum), entryType) Then Return Nothing

			Return New PropertyDefinition(propertyId, fieldName, typeId, defaultValue, alwaysFetch, entryType)
		End Function

		''' <summary>
		''' Builds a definition tagged CustomProperty from settings supplied by the caller.
		''' CreateByPropertyId can never produce such a definition, because TryGetSettings refuses
		''' that id.
		''' </summary>
		Public Shared Function CreateCustomProperty(ByVal fieldName As String, ByVal typeId As Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum, ByVal defaultValue As Object, ByVal alwaysFetch As Boolean, ByVal entryType As EntryTypeEnum) As PropertyDefinition
			Return Create(PropertyIdEnum.CustomProperty, fieldName, typeId, defaultValue, alwaysFetch, entryType)
		End Function

		''' <summary>
		''' Seeds the locals with string type, DBNull default, no always-fetch and a Normal entry,
		''' lets TryGetSettings overwrite whichever of them its case sets, then validates the result
		''' through Create. A case that sets no type id keeps the string type seeded here.
		''' </summary>
		Public Shared Function CreateByPropertyId(ByVal pid As PropertyIdEnum) As PropertyDefinition
			Dim fieldName As String = String.Empty
			Dim typeId As Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeString
			Dim defaultValue As Object = DBNull.Value			' The default "unintialized" value for a Config member
			Dim alwaysFetch As Boolean = False
			Dim entryType As EntryTypeEnum = EntryTypeEnum.Normal

			' TryGetSettings is False only for undefined ids and CustomProperty; in that case
			' Nothing is returned without calling Create.
			If TryGetSettings(pid, fieldName, typeId, defaultValue, alwaysFetch, entryType) Then
				Return Create(pid, fieldName, typeId, defaultValue, alwaysFetch, entryType)
			End If

			Return Nothing
		End Function
#End Region
#Region "Class Methods"
		''' <summary>
		''' Fills the ByRef settings for one built-in id from the Select Case table below. Only the
		''' assignments a case makes reach the caller, and any output it leaves alone keeps the
		''' value the caller passed in. alwaysFetch is never assigned here, and entryType is set
		''' only by the indexed case at the end.
		''' </summary>
		Private Shared Function TryGetSettings(ByVal propertyId As PropertyIdEnum, ByRef fieldName As String, ByRef typeId As Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum, ByRef defaultValue As Object, ByRef alwaysFetch As Boolean, ByRef entryType As EntryTypeEnum) As Boolean
			Dim falseReturnValue As Boolean = False
			If Not System.Enum.IsDefined(GetType(PropertyIdEnum), propertyId) Then Return falseReturnValue
			' CustomProperty has no fixed settings; its definitions come only from
			' CreateCustomProperty.
			If propertyId = PropertyIdEnum.CustomProperty Then Return falseReturnValue

			' Each case sets the field name, the data type id and the default. For normal entries
			' the field name becomes the entry key, so editing a string here changes which cached
			' entry a lookup reaches. Field names do not always echo the member name, for example
			' HistoryEnabled uses Activity Logging Enabled.
			Select Case propertyId
				Case PropertyIdEnum.DbMajor : fieldName = "Database Major" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeInteger : defaultValue = 0
				Case PropertyIdEnum.DbMinor : fieldName = "Database Minor" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeInteger : defaultValue = 0
				Case PropertyIdEnum.DbRevision : fieldName = "Database Revision" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeInteger : defaultValue = 0
				Case PropertyIdEnum.CompatibleMajor : fieldName = "Compatible Major" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeInteger : defaultValue = 0
				Case PropertyIdEnum.CompatibleMinor : fieldName = "Compatible Minor" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeInteger : defaultValue = 0
				Case PropertyIdEnum.CompatibleRevision : fieldName = "Compatible Revision" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeInteger : defaultValue = 0
				' The constants are Integer while the type id is Long, so the default is stored as
				' a boxed Integer.
				Case PropertyIdEnum.CommEngineStatusCheckInterval : fieldName = "Comm Engine Status Check Interval" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeLong : defaultValue = CommEngineStatusCheckIntervalDefault
				Case PropertyIdEnum.CommHelperStatusCheckInterval : fieldName = "Comm Helper Status Check Interval" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeLong : defaultValue = CommHelperStatusCheckIntervalDefault
				Case PropertyIdEnum.CheckQueueInterval : fieldName = "Check Queue Interval" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeLong : defaultValue = CheckQueueIntervalDefault
				Case PropertyIdEnum.DbVersion : fieldName = "DNC Database Version" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeString : defaultValue = Nothing

				Case PropertyIdEnum.HistoryEnabled : fieldName = "Activity Logging Enabled" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = False
				Case PropertyIdEnum.ApprovalEnabled : fieldName = "Approval Enabled" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = True

				Case PropertyIdEnum.AutoImportReadInterval : fieldName = "Automatic Import Read Interval" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeLong : defaultValue = 0 '  In seconds
				Case PropertyIdEnum.AutoImportReportCharSepSeparator : fieldName = "Automatic Import Report Separator-Character Separator" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeString : defaultValue = ","
				' The Visual Basic literal """" is a single double-quote character, used as the
				' default quote for separated report files.
				Case PropertyIdEnum.AutoImportReportCharSepQuote : fieldName = "Automatic Import Report Separator-Character Quote" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeString : defaultValue = """"
				Case PropertyIdEnum.AutoImportReportEnabled : fieldName = "Automatic Import Report Enabled" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = False
				Case PropertyIdEnum.AutoImportReportFile : fieldName = "Automatic Import Report File" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeString : defaultValue = vbNullString
				Case PropertyIdEnum.AutoImportReportIncremental : fieldName = "Automatic Import Report Incremental" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = False
				' 10 * 60 gives a default of 600 seconds, that is ten minutes.
				Case PropertyIdEnum.AutoImportReportInterval : fieldName = "Automatic Import Report Interval" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeLong : defaultValue = 10 * 60 '  In seconds
				Case PropertyIdEnum.AutoImportMachineEventExcelInterval : fieldName = "Automatic Import Machine Event Excel Interval" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeLong : defaultValue = EMailRemoteServiceTimeoutMin
				' The default comes from PrintFileTypeConstants, reached through the imported
				' Crystal namespace.
				Case PropertyIdEnum.AutoImportReportType : fieldName = "Automatic Import Report Type" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeInteger : defaultValue = PrintFileTypeConstants.crptText
				Case PropertyIdEnum.AutoImportReportUseDateFmt : fieldName = "Automatic Import Report Use Date Format" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = True
				Case PropertyIdEnum.AutoImportReportUseNumberFmt : fieldName = "Automatic Import Report Use Number Format" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = True
				' 20 times the 1048576 constant gives a default of 20971520.
				Case PropertyIdEnum.DbSizeThresholdWarning : fieldName = "Database Size Threshold Warning" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeLong : defaultValue = 20 * DbSizeThresholdWarningMin

				Case PropertyIdEnum.DncCommCloseWithMainUI : fieldName = "DncComm Closes When Main User Interface Closes" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = True
				Case PropertyIdEnum.AllowEditMachineParametersWhileQueueFull : fieldName = "Allow Edit Machine Parameters While Queue Full" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = False
				Case PropertyIdEnum.RemoteCommandRequiresOperatorId : fieldName = "Remote Command Requires Operator Id" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = False

				' Defaults assigned from enum members are boxed with their enum type, not as plain
				' integers, so a type test against Integer on such a default does not match.
				Case PropertyIdEnum.EMailDeliveryMode : fieldName = "E-Mail Delivery Mode" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeLong : defaultValue = EMailDeliveryModeEnum.RemoteSmtpService
				Case PropertyIdEnum.EMailCompressRule : fieldName = "E-Mail Compress Rule" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeLong : defaultValue = EMailCompressRuleEnum.StandardZIP
				Case PropertyIdEnum.EMailRemoteServiceName : fieldName = "E-Mail Remote Service Name" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeString : defaultValue = Nothing
				Case PropertyIdEnum.EMailLocalPickupDirectory : fieldName = "E-Mail Local Pickup Directory" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeString : defaultValue = Nothing
				Case PropertyIdEnum.EMailRemoteServiceTimeout : fieldName = "E-Mail Remote Service Timeout" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeLong : defaultValue = EMailRemoteServiceTimeoutMin
				Case PropertyIdEnum.RRCEmailEnabled : fieldName = "Remote Command Email Enabled" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = False
				Case PropertyIdEnum.EMailDefaultSender : fieldName = "E-Mail Default Sender" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeString : defaultValue = Nothing

				Case PropertyIdEnum.NcFileForceNamesToUpperCase : fieldName = "NcFile Force Names To Upper Case" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = True
				Case PropertyIdEnum.NcFileGenerateMinimumNameWidth : fieldName = "NcFile Generate Minimum Name Width" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeLong : defaultValue = GenerateMinimumNameWidthMin
				Case PropertyIdEnum.DocumentGenerateMinimumNameWidth : fieldName = "Document Generate Minimum Name Width" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeLong : defaultValue = GenerateMinimumNameWidthMin
				Case PropertyIdEnum.NcFileGenerateNameMode : fieldName = "NcFile Generate Name Mode" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeInteger : defaultValue = NcFileGenerateNameModeEnum.CreateNextVersion

				Case PropertyIdEnum.NcFileImportManualFileDisposition : fieldName = "NcFile Import Manual File Disposition" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeInteger : defaultValue = AfterImportActionEnum.Keep
				Case PropertyIdEnum.DocumentImportManualFileDisposition : fieldName = "Document Import Manual File Disposition" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeInteger : defaultValue = AfterImportActionEnum.Keep

				Case PropertyIdEnum.NcFileGenerateNames : fieldName = "NcFile Generate Names" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = False
				Case PropertyIdEnum.DocumentGenerateNames : fieldName = "Document Generate Names" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = False

				Case PropertyIdEnum.NcFileImportAutoTruncateExtension : fieldName = "NcFile Import Truncates Extension" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = False
				Case PropertyIdEnum.NcFileImportManualTruncateExtension : fieldName = "NcFile Import Manual Truncates Extension" : defaultValue = False
				Case PropertyIdEnum.NcFileImportManualGenerateName : fieldName = "NcFile Import Manual Generates Name" : defaultValue = False

				Case PropertyIdEnum.DocumentImportManualTruncateExtension : fieldName = "Document Import Manual Truncates Extension" : defaultValue = False
				Case PropertyIdEnum.DocumentImportManualGenerateName : fieldName = "Document Import Manual Generates Name" : defaultValue = False

				Case PropertyIdEnum.NcFileImportUseImportObjectId : fieldName = "NcFile Import Uses Import Object Id" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = False

				Case PropertyIdEnum.NcFileRequireSingleVersion : fieldName = "NcFile Require Single Version" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = False
				Case PropertyIdEnum.NcFileSingleVersionKeep : fieldName = "NcFile Single Version Keep" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = False

				Case PropertyIdEnum.NcFilePrintCustomHeaderFirstPageOnly : fieldName = "NcFile Print Custom Header First Page Only" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = False
				Case PropertyIdEnum.NcFilePrintCustomHeaderText : fieldName = "NcFile Print Custom Header Text" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeString : defaultValue = Nothing

				Case PropertyIdEnum.EMailSubjectHeaderOpenDelimiter : fieldName = "E-Mail Subject Header Open Delimiter" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeString : defaultValue = "["
				Case PropertyIdEnum.EMailSubjectHeaderCloseDelimiter : fieldName = "E-Mail Subject Header Close Delimiter" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeString : defaultValue = "]"

				Case PropertyIdEnum.NcFilePrintIncludeCustomHeader : fieldName = "NcFile Print Include Custom Header" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = False
				Case PropertyIdEnum.NcFilePrintIncludeSearchCriteria : fieldName = "NcFile Print Include Search Criteria" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = False
				Case PropertyIdEnum.NcFilePrintSearchCriteriaFirstPageOnly : fieldName = "NcFile Print Search Criteria First Page Only" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = False

				Case PropertyIdEnum.OperationsAllowNcFiles : fieldName = "Operations Allow NcFiles" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = False
				Case PropertyIdEnum.OperationsAllowChildOperations : fieldName = "Operations Allow Child Operations" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = False
				Case PropertyIdEnum.OperationsRequireSingleDocumentVersion : fieldName = "Operations Require Single Document Version" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = False
				Case PropertyIdEnum.OperationsRequireSingleOperationVersion : fieldName = "Operations Require Single Operation Version" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = False
				Case PropertyIdEnum.OperationsAllowUncontrolled : fieldName = "Operations Allow Uncontrolled Files" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = False
				Case PropertyIdEnum.OperationsDisplayMode : fieldName = "Operations Display Mode" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeInteger : defaultValue = -1
				Case PropertyIdEnum.OperationsDocumentSingleVersionKeep : fieldName = "Operations Document Single Version Keep" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = False
				Case PropertyIdEnum.OperationsImportInterval : fieldName = "Operations Import Interval" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeInteger : defaultValue = EMailRemoteServiceTimeoutMin
				Case PropertyIdEnum.OperationsImportTruncateExtension : fieldName = "Operations Import Truncates Extension" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = False
				Case PropertyIdEnum.OperationsImportUseImportObjectId : fieldName = "Operations Import Uses Import Object Id" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = False
				Case PropertyIdEnum.OperationsStartAutoVueAtStartup : fieldName = "Operations Start AutoVue At Startup" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = False
				Case PropertyIdEnum.OperationsUseAutoVue : fieldName = "Operations Use AutoVue" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = False

				Case PropertyIdEnum.NcFileFilenames : fieldName = "NcFile Filenames" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeString : defaultValue = Nothing
				Case PropertyIdEnum.NcFileArchiveFilenames : fieldName = "NcFile Archive Filenames" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeString : defaultValue = Nothing
				Case PropertyIdEnum.DocumentFilenames : fieldName = "Document Filenames" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeString : defaultValue = Nothing
				Case PropertyIdEnum.DocumentArchiveFilenames : fieldName = "Document Archive Filenames" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeString : defaultValue = Nothing
				Case PropertyIdEnum.DocumentForceNamesToUpperCase : fieldName = "Document Force Names To Uppercase" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = True
				Case PropertyIdEnum.OperationForceNamesToUpperCase : fieldName = "Operation Force Names To Uppercase" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = True

				' The version download and send-only-approved ids are stored under field names
				' that begin with CCL, so a search for the enum member name will not find them.
				Case PropertyIdEnum.RRCVersionDownloadMode : fieldName = "CCL Version Download Mode" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeLong : defaultValue = RRCVersionDownloadModeEnum.LastAbsolute
				Case PropertyIdEnum.RRCSendOnlyApproved : fieldName = "CCL Send Only Approved" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = False
				Case PropertyIdEnum.NcFileRightsIntersect : fieldName = "NcFile Rights Intersect" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = False
				Case PropertyIdEnum.NcFileEnableFileTransferLogging : fieldName = "NcFile Enable File Transfer Logging" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = False
				Case PropertyIdEnum.DocumentRightsIntersect : fieldName = "Document Rights Intersect" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = False
				Case PropertyIdEnum.NcFileAllowDeleteOrPurgeFromArchive : fieldName = "NcFile Allow Delete Or Purge From Archive" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = False
				Case PropertyIdEnum.DocumentAllowDeleteOrPurgeFromArchive : fieldName = "Document Allow Delete Or Purge From Archive" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = False
				Case PropertyIdEnum.OperationRightsIntersect : fieldName = "Operation Rights Intersect" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = False
				Case PropertyIdEnum.OperationAllowAssignToResourceCollection : fieldName = "Operation Allow Assign To Resource Collection" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = True

				Case PropertyIdEnum.BrandType : fieldName = "Brand Type" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeLong : defaultValue = ActivationIntervalTypeEnum.Undefined
				' DateTime.FromBinary(0) is the zero-tick DateTime. PropertyEntry.ToDateTime
				' returns the same value for non-dates, so a reader cannot tell an unset timestamp
				' from a failed conversion.
				Case PropertyIdEnum.BrandTimestampUTC : fieldName = "Brand Timestamp UTC" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeTimeStamp : defaultValue = DateTime.FromBinary(0)
				Case PropertyIdEnum.DatabaseCreatedUTC : fieldName = "Database Created UTC" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeTimeStamp : defaultValue = DateTime.FromBinary(0)
				Case PropertyIdEnum.BrandHostDiskSerialNumberCurrent : fieldName = "Brand Host Disk Serial Number" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeString : defaultValue = Nothing
				Case PropertyIdEnum.BrandHostDiskSerialNumberOriginal : fieldName = "Brand Original Host Disk Serial Number" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeString : defaultValue = Nothing
				Case PropertyIdEnum.BrandLicenseValid : fieldName = "Brand License Valid" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = False
				Case PropertyIdEnum.BrandLicenseId : fieldName = "Brand License Id" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeLong : defaultValue = 0
				Case PropertyIdEnum.BrandLicensedTimestampUTC : fieldName = "Brand License Date" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeTimeStamp : defaultValue = DateTime.FromBinary(0)
				Case PropertyIdEnum.BrandLicenseValidationCode : fieldName = "Brand Validation Code" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeString : defaultValue = Nothing
				Case PropertyIdEnum.DatabaseCreatedValidationCode : fieldName = "Database Created Validation Code" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeString : defaultValue = Nothing
				Case PropertyIdEnum.BrandActivationKey : fieldName = "Brand Activation Key" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeString : defaultValue = Nothing
				Case PropertyIdEnum.BrandValue : fieldName = "Brand Value" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeString : defaultValue = Nothing
				Case PropertyIdEnum.IsCleanConversion : fieldName = "Is Clean Conversion" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = False
				Case PropertyIdEnum.ActivationValidation : fieldName = "ActivationValidation" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeString : defaultValue = Nothing
				Case PropertyIdEnum.NcFileSystemAfterDownloadRule : fieldName = "NcFile System After Download Rule" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeLong : defaultValue = NcFileSystemAfterDownloadRuleEnum.cciSADR_EvaluateResourceCollectionAfterDownloadRule
				Case PropertyIdEnum.SerialPortControlType : fieldName = "Serial Port Control Type" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeLong : defaultValue = SerialPortControlTypeEnum.SaxCommStudio
				Case PropertyIdEnum.NcFileImportManualRule : fieldName = "NcFile Import Manual Rule" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeLong : defaultValue = SystemImportManualRuleEnum.ShowDialog

				Case PropertyIdEnum.MachineEventMonitorStatusEnabled : fieldName = "Machine Event Monitor Status Enabled" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = True
				' The default data item id comes from StandardDataItemEnum.Run in the imported
				' MachineEvent namespace.
				Case PropertyIdEnum.MachineEventMonitorStatusDataItemId : fieldName = "Machine Event Monitor Status Data Item Id" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeLong : defaultValue = DataItems.StandardDataItemEnum.Run

				Case PropertyIdEnum.EMailSendAuthenticationRequired : fieldName = "E-Mail Send Authentication Required" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = False
				Case PropertyIdEnum.EMailSendAuthenticationUsesSPA : fieldName = "E-Mail Send Authentication Uses SPA" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = False
				Case PropertyIdEnum.EMailSendAuthenticationUserName : fieldName = "E-Mail Send Authentication User Name" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeString : defaultValue = Nothing
				Case PropertyIdEnum.EMailSendAuthenticationPassword : fieldName = "E-Mail Send Authentication Password" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeString : defaultValue = Nothing

				Case PropertyIdEnum.ReportFilterPreferredStartOfDayTimeStyle : fieldName = "Report Filter Preferred Start Of Day Time" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeLong : defaultValue = ReportFilterStartOfDayTimeStyleIdEnum.Standard
				' The start-of-day time is typed as a timestamp, and its zero-tick default has a
				' time part of midnight.
				Case PropertyIdEnum.ReportFilterStartOfDayTime : fieldName = "Report Filter Start Time Of Day" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeTimeStamp : defaultValue = DateTime.FromBinary(0)
				Case PropertyIdEnum.ReportFilterFirstDayOfWeek : fieldName = "Report Filter First Day Of Week" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeLong : defaultValue = ReportFilterDayOfWeekIdEnum.Sunday
				Case PropertyIdEnum.ReportFilterYearQuarterMonthPreferredStyle : fieldName = "Report Filter Year-Quarter-Month Preferred Style" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeLong : defaultValue = ReportFilterYearQuarterMonthStyleIdEnum.Calendar
				Case PropertyIdEnum.ReportFilterFiscalYearNumberRule : fieldName = "Report Filter Fiscal Year Number Rule" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeLong : defaultValue = ReportFilterFiscalYearNumberRuleIdEnum.FirstMonth
				Case PropertyIdEnum.ReportFilterFiscalYearPeriod : fieldName = "Report Filter Fiscal Year Period" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeLong : defaultValue = ReportFilterFiscalYearPeriodIdEnum.JanuaryToDecember
				Case PropertyIdEnum.ReportFilterFiscalYearStyle : fieldName = "Report Filter Fiscal Year Style" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeLong : defaultValue = ReportFilterFiscalYearStyleIdEnum.StartWithNamedMonthFirstDayOfMonth
				Case PropertyIdEnum.ReportFilterFiscalQuarterMonthLengths : fieldName = "Report Filter Fiscal Quarter Month Lengths" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeLong : defaultValue = ReportFilterFiscalQuarterMonthLengthsIdEnum.Weeks_4_4_5
				Case PropertyIdEnum.ReportFilterLongFiscal4thQuarterMonthLengths : fieldName = "Report Filter Long Fiscal 4th Quarter Month Lengths" : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeLong : defaultValue = ReportFilterLongFiscal4thQuarterMonthLengthsIdEnum.Weeks_4_5_5

					' INDEXED PROPERTIES
				Case PropertyIdEnum.RRCDefaultEnablingPropertyId : fieldName = "Remote Request Default Enabling" : entryType = EntryTypeEnum.Indexed : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeBoolean : defaultValue = True
				' An id without a case above ends up here: its enum name from ToString becomes the
				' field name, with a string type and an empty-string default. Create accepts that
				' default because it is neither Nothing nor DBNull.
				Case Else
					fieldName = propertyId.ToString() : typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeString : defaultValue = String.Empty
			End Select
			' Reached for every defined id except CustomProperty, so True says nothing about
			' whether Create will accept the settings that were filled in.
			Return True
		End Function
#End Region
#Region "Class Properties"
		Public Property PropertyId As PropertyIdEnum
			Get
				Return _propertyid
			End Get
			Private Set(value As PropertyIdEnum)
				_propertyid = value
			End Set
		End Property
		''' <summary>
		''' CustomProperty is the starting value, and it is also the id that CreateCustomProperty
		''' stamps on its definitions.
		''' </summary>
		Private _propertyid As PropertyIdEnum = PropertyIdEnum.CustomProperty

		Public Property EntryType As EntryTypeEnum
			Get
				Return _entryType
			End Get
			Private Set(value As EntryTypeEnum)
				_entryType = value
			End Set
		End Property
		Private _entryType As EntryTypeEnum = EntryTypeEnum.Normal

		Public Property FieldName As String
			Get
				Return _fieldName
			End Get
			Private Set(value As String)
				_fieldName = value
			End Set
		End Property
		Private _fieldName As String = String.Empty

		Public Property TypeId As Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum
			Get
				Return _typeId
			End Get
			Private Set(value As Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum)
				' An undefined type id is replaced with the string type rather than rejected.
				If System.Enum.IsDefined(GetType(Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum), value) Then
					_typeId = value
				Else
					_typeId = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeString
				End If
			End Set
		End Property
		Private _typeId As Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum = Sfm800DbRules.DbRulesWrapper.EDbDataTypeEnum.cciDataTypeString

		Public Property DefaultValue As Object
			Get
				Return _defaultValue
			End Get
			Private Set(value As Object)
				_defaultValue = value
			End Set
		End Property
		''' <summary>
		''' DBNull marks an unset default until the constructor assigns the validated one.
		''' </summary>
		Private _defaultValue As Object = DBNull.Value

		''' <summary>
		''' TryGetSettings never sets this flag, so each built-in definition carries False; only
		''' CreateCustomProperty can produce True.
		''' </summary>
		Public Property AlwaysFetch As Boolean
			Get
				Return _alwaysFetch
			End Get
			Private Set(value As Boolean)
				_alwaysFetch = value
			End Set
		End Property
		Private _alwaysFetch As Boolean = False
#End Region
	End Class

	''' <summary>
	''' A dictionary keyed by PropertyIdEnum.ToString(), so each built-in id has at most one cached
	''' definition per collection.
	''' </summary>
	Private Class PropertyDefinitionCollection
		Inherits Dictionary(Of String, PropertyDefinition)
#Region "Constructors"
		Public Sub New()
			MyBase.New()
		End Sub
#End Region
#Region "Class Methods"
		' pid : named with hungarian abbreviation
		Public Function GetItemByPropertyId(ByVal pid As PropertyIdEnum) As PropertyDefinition
			' Undefined ids return Nothing before any lookup. On a cache miss the definition is
			' built with CreateByPropertyId and cached. A build that returns Nothing is not
			' cached, so every later call for that id repeats the build and again returns Nothing.
			If Not System.Enum.IsDefined(GetType(PropertyIdEnum), pid) Then Return Nothing

			Dim returnValue As PropertyDefinition = Nothing
			Dim hasError As Boolean = False
			' A miss shows up as the exception that Item throws for an absent key, and any
			' exception raised here is treated as a miss.
			Try
				' assume value exists
				returnValue = Me.Item(pid.ToString())
			Catch ex As Exception
				hasError = True
			End Try

			If hasError Then
				returnValue = PropertyDefinition.CreateByPropertyId(pid)
				If returnValue IsNot Nothing Then
					' Added under the same ToString key that the lookup uses, so the next call for
					' this id finds it.
					Me.Add(pid.ToString(), returnValue)
				End If
			End If

			Return returnValue
		End Function
#End Region
	End Class

	''' <summary>
	''' Pairs a definition with a value. The two subclasses differ only in how Name, the key in
	''' PropertyEntryCollection, is formed.
	''' </summary>
	Private MustInherit Class PropertyEntry
#Region "Constructors"
		Private Sub New()
			' prevents public default
		End Sub

		Protected Sub New(ByVal entryDefinition As PropertyDefinition)
			Definition = entryDefinition
		End Sub
#End Region
#Region "MustOverride Properties"
		''' <summary>
		''' Name must equal the key the entry is stored under, because both Get methods in
		''' PropertyEntryCollection add entries under returnValue.Name and look them up with the
		''' same formula.
		''' </summary>
		Public MustOverride ReadOnly Property Name As String
#End Region
#Region "Class Properties"
		Public Property Definition As PropertyDefinition
			Get
				Return _definition
			End Get
			Private Set(value As PropertyDefinition)
				_definition = value
			End Set
		End Property
		Private _definition As PropertyDefinition = Nothing

		Public Property Value As Object
			Get
				' The getter substitutes Definition.DefaultValue and keeps it in _value, so later
				' reads return it directly. Definition is never Nothing here, because both
				' subclass Create methods refuse a Nothing definition.
				If (_value Is Nothing) OrElse IsDBNull(_value) Then _value = Me.Definition.DefaultValue
				Return _value
			End Get
			Private Set(value As Object)
				_value = value
			End Set
		End Property
		''' <summary>
		''' Starts as DBNull, so the first read of Value substitutes the definition's default.
		''' </summary>
		Private _value As Object = DBNull.Value
#End Region
#Region "Class Methods"
		Public Overrides Function ToString() As String
			' Relies on Value not being Nothing, which holds for entries whose definitions passed
			' Create's default checks.
			Return Value.ToString()
		End Function

		''' <summary>
		''' Non-dates, including strings that IsDate rejects, give the zero-tick DateTime instead of
		''' an exception; a date string that IsDate accepts is converted by CType.
		''' </summary>
		Public Function ToDateTime() As DateTime
			If IsDate(Value) Then
				Return CType(Value, DateTime)
			Else
				Return DateTime.FromBinary(0)
			End If
		End Function

		''' <summary>
		''' CInt rounds halves to even, so 2.5 gives 2 and 3.5 gives 4, and non-numeric values give
		''' 0. A numeric value beyond the Integer range passes IsNumeric but throws
		''' OverflowException in CInt.
		''' </summary>
		Public Function ToInteger() As Integer
			If IsNumeric(Value) Then
				Return CInt(Value)
			Else
				Return 0
			End If
		End Function

		''' <summary>
		''' Non-numeric values give 0.0 instead of throwing.
		''' </summary>
		Public Function ToDouble() As Double
			If IsNumeric(Value) Then
				Return CDbl(Value)
			Else
				Return 0.0
			End If
		End Function

		''' <summary>
		''' Only a value whose runtime type is Boolean converts; the string "True" or the number 1
		''' gives False. For the remote request default enabling definition the default is the
		''' Boolean True, so an unset entry reads True.
		''' </summary>
		Public Function ToBoolean() As Boolean
			If TypeOf Value Is Boolean Then
				Return CBool(Value)
			Else
				Return False
			End If
		End Function
#End Region
	End Class

	''' <summary>
	''' Entry for a non-indexed property, keyed by its definition's field name alone.
	''' </summary>
	Private Class PropertyEntryNormal
		Inherits PropertyEntry
#Region "Constructors"
		Private Sub New(ByVal definition As PropertyDefinition)
			MyBase.New(definition)
		End Sub

		''' <summary>
		''' Returns Nothing for a missing definition or one marked Indexed, so an indexed id can
		''' never get a normal entry.
		''' </summary>
		Public Shared Function Create(ByVal definition As PropertyDefinition) As PropertyEntryNormal
			If definition Is Nothing Then Return Nothing
			If definition.EntryType <> PropertyDefinition.EntryTypeEnum.Normal Then Return Nothing

			Return New PropertyEntryNormal(definition)
		End Function
#End Region
#Region "Class Properties"
		Public Overrides ReadOnly Property Name As String
			Get
				Return MyBase.Definition.FieldName
			End Get
		End Property
#End Region
	End Class

	''' <summary>
	''' One entry per index of an indexed definition; each index holds its own value under a name
	''' built from the field name and the index.
	''' </summary>
	Private Class PropertyEntryIndexed
		Inherits PropertyEntry
#Region "Constructors"
		Private Sub New(ByVal definition As PropertyDefinition, ByVal entryIndex As Integer)
			MyBase.New(definition)

			IndexValue = entryIndex
		End Sub

		''' <summary>
		''' Any Integer index is accepted, including zero and negative values, and each distinct
		''' index creates and caches a separate entry.
		''' </summary>
		Public Shared Function Create(ByVal definition As PropertyDefinition, ByVal index As Integer) As PropertyEntryIndexed
			If definition Is Nothing Then Return Nothing
			If definition.EntryType <> PropertyDefinition.EntryTypeEnum.Indexed Then Return Nothing

			Return New PropertyEntryIndexed(definition, index)
		End Function
#End Region
#Region "Class Properties"
		Public Overrides ReadOnly Property Name As String
			Get
				Return IndexedEntryName(Definition, IndexValue)
			End Get
		End Property

		''' <summary>
		''' Shared so that PropertyEntryCollection can compute a key before the entry exists. For
		''' example, the field name Remote Request Default Enabling with index 3 gives "Remote
		''' Request Default Enabling 3", and index -1 gives "Remote Request Default Enabling -1".
		''' </summary>
		Public Shared Function IndexedEntryName(ByVal definition As PropertyDefinition, ByVal index As Integer) As String
			If definition Is Nothing Then Return Nothing
			Return String.Format("{0} {1}", definition.FieldName, index)
		End Function

		Public Property IndexValue As Integer
			Get
				Return _indexValue
			End Get
			Private Set(value As Integer)
				_indexValue = value
			End Set
		End Property
		Private _indexValue As Integer = 0
#End Region
	End Class

	''' <summary>
	''' Caches entries by Name and keeps the definition collection it was created with, so its
	''' lookups can resolve and build definitions on demand.
	''' </summary>
	Private Class PropertyEntryCollection
		Inherits Dictionary(Of String, PropertyEntry)
#Region "Constructors"
		Private Sub New()
			MyBase.New()
		End Sub

		Private Sub New(ByVal definitions As PropertyDefinitionCollection)
			MyBase.New()
			PropertyDefinitions = definitions
		End Sub

		''' <summary>
		''' Returns Nothing for a Nothing definition collection, so every collection it builds has
		''' PropertyDefinitions set, which both Get methods dereference without checking.
		''' </summary>
		Public Shared Function Create(ByVal propertyDefinitions As PropertyDefinitionCollection) As PropertyEntryCollection
			If propertyDefinitions Is Nothing Then Return Nothing
			Return New PropertyEntryCollection(propertyDefinitions)
		End Function
#End Region
#Region "Class Properties"
		Public Property PropertyDefinitions As PropertyDefinitionCollection
			Get
				Return _propertyDefinitions
			End Get
			Private Set(value As PropertyDefinitionCollection)
				_propertyDefinitions = value
			End Set
		End Property
		Private _propertyDefinitions As PropertyDefinitionCollection = Nothing
#End Region
#Region "Class Methods"
		''' <summary>
		''' Resolves the definition, refuses ids that are not Indexed, then looks up the entry under
		''' IndexedEntryName and creates and caches it on a miss. Returns Nothing when the id has no
		''' valid definition or is not indexed.
		''' </summary>
		Public Function GetIndexedEntry(ByVal propertyId As PropertyIdEnum, ByVal index As Integer) As PropertyEntryIndexed
			Dim definition As PropertyDefinition = PropertyDefinitions.GetItemByPropertyId(propertyId)
			If definition Is Nothing Then Return Nothing
			If definition.EntryType <> PropertyDefinition.EntryTypeEnum.Indexed Then Return Nothing

			Dim hasError As Boolean = False
			Dim returnValue As PropertyEntryIndexed = Nothing
			Try
				' A missing key throws and counts as a miss. An entry found under the key but
				' belonging to the other subclass makes TryCast return Nothing with no rebuild, so
				' this method then returns Nothing.
				Dim entry As PropertyEntry = Me(PropertyEntryIndexed.IndexedEntryName(definition, index))
				If entry Is Nothing Then
					hasError = True
				Else
					returnValue = TryCast(entry, PropertyEntryIndexed)
				End If
			Catch ex As Exception
				hasError = True
			End Try

			If hasError Then
				returnValue = PropertyEntryIndexed.Create(definition, index)
				If returnValue IsNot Nothing Then
					' Stored under returnValue.Name, which equals the IndexedEntryName key used in
					' the lookup, so a later call with the same index hits the cache.
					Me.Add(returnValue.Name, returnValue)
				End If
			End If

			Return returnValue
		End Function

		''' <summary>
		''' Follows the same pattern as GetIndexedEntry but is keyed by field name and limited to
		''' Normal definitions. Two ids whose cases gave the same field name would therefore share
		''' one entry.
		''' </summary>
		Public Function GetNormalEntry(ByVal propertyId As PropertyIdEnum) As PropertyEntryNormal
			Dim definition As PropertyDefinition = PropertyDefinitions.GetItemByPropertyId(propertyId)
			If definition Is Nothing Then Return Nothing
			If definition.EntryType <> PropertyDefinition.EntryTypeEnum.Normal Then Return Nothing

			Dim hasError As Boolean = False
			Dim returnValue As PropertyEntryNormal = Nothing
			Try
				' A missing key throws and counts as a miss; an entry of the other subclass under
				' this name makes TryCast return Nothing.
				Dim entry As PropertyEntry = Me(definition.FieldName)
				If entry Is Nothing Then
					hasError = True
				Else
					returnValue = TryCast(entry, PropertyEntryNormal)
				End If
			Catch ex As Exception
				hasError = True
			End Try

			If hasError Then
				returnValue = PropertyEntryNormal.Create(definition)
				If returnValue IsNot Nothing Then
					' Stored under Name, which is the definition's field name, the same key the
					' lookup above uses.
					Me.Add(returnValue.Name, returnValue)
				End If
			End If

			Return returnValue
		End Function
#End Region
	End Class
#End Region
#Region "Constructors"
	''' <summary>
	''' Private so that instances can only be obtained through Create.
	''' </summary>
	Private Sub New()
	End Sub
#End Region
#Region "Class Methods"
	''' <summary>
	''' Returns a new instance with empty caches; nothing is built until a property is read.
	''' </summary>
	Public Shared Function Create() As Configuration
		Return New Configuration()
	End Function
#End Region
#Region "Class Properties"
	Private ReadOnly Property PropertyDefinitions As PropertyDefinitionCollection
		Get
			' Created on first access, so a Configuration that is never read allocates no
			' definition cache.
			If _propertyDefinitions Is Nothing Then _propertyDefinitions = New PropertyDefinitionCollection()
			Return _propertyDefinitions
		End Get
	End Property
	Private _propertyDefinitions As PropertyDefinitionCollection = Nothing

	Private ReadOnly Property PropertyEntries As PropertyEntryCollection
		Get
			' Created on first access from PropertyDefinitions, which the line itself creates
			' first if needed; both caches live as long as this instance.
			If _propertyEntries Is Nothing Then _propertyEntries = PropertyEntryCollection.Create(PropertyDefinitions)
			Return _propertyEntries
		End Get
	End Property
	Private _propertyEntries As PropertyEntryCollection = Nothing
#End Region
#Region "Class Methods"	'' Portions of persistent state that have NOT been moved out of the database
	''' <summary>
	''' Returns the entry as the base type; the result is Nothing when the id is not indexed or its
	''' definition cannot be built.
	''' </summary>
	Private Function IndexedProperty(ByVal propertyId As PropertyIdEnum, ByVal index As Integer) As PropertyEntry
		Return PropertyEntries.GetIndexedEntry(propertyId, index)
	End Function
#End Region
#Region "Class Properties"
	''' <summary>
	''' Default property, so a Configuration can be indexed directly as config(index). Trace for
	''' index 2: GetIndexedEntry finds no entry and builds the definition "Remote Request Default
	''' Enabling" (Indexed, Boolean, default True). It caches the entry "Remote Request Default
	''' Enabling 2", whose Value falls back to True, so ToBoolean returns True.
	''' </summary>
	Public Default ReadOnly Property RrcDefaultEnabling(ByVal index As Integer) As Boolean
		Get
			Dim entry As PropertyEntry = IndexedProperty(PropertyIdEnum.RRCDefaultEnablingPropertyId, index)
			' True when no entry is available, which matches the definition's own default, so a
			' failed lookup and an unset entry read the same.
			If entry Is Nothing Then Return True

			Return entry.ToBoolean()
		End Get
	End Property
#End Region
End Class
End Namespace
