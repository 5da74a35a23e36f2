''' <summary>
''' represents one running instance of a program that maintain a connection to the database
''' </summary>
''' <remarks></remarks>
Public Class ProgramInstance

  'stored in the database
  Private Const TableName As String = "InstanceData"

  ''' <summary>
  ''' Instances are created only by FromDB and FromXML, which is why every property setter stays
  ''' private.
  ''' </summary>
  Private Sub New()
  End Sub

  'unique instance identifier, bases on LoginSessionKey and ProgramId
  Private _InstanceName As String = ""					'primary key
  Public Property InstanceName() As String
    Get
      Return _InstanceName
    End Get
    Private Set(ByVal value As String)
      _InstanceName = value
    End Set
  End Property

  'is this instance active?
  Private _IsActive As Boolean = False					'(bit) 
  Public Property IsActive() As Boolean
    Get
      Return _IsActive
    End Get
    Private Set(ByVal value As Boolean)
      _IsActive = value
    End Set
  End Property
  Private _WorkstationId As Integer = 0								'(int) foreign key to Workstation
  Public Property WorkstationId() As Integer
    Get
      Return _WorkstationId
    End Get
    Private Set(ByVal value As Integer)
      _WorkstationId = value
    End Set
  End Property
  Private _WorkstationName As String = ""						'(varchar(128)) foreign key to Workstation
  Public Property WorkstationName() As String
    Get
      Return _WorkstationName
    End Get
    Private Set(ByVal value As String)
      _WorkstationName = value
    End Set
  End Property
  '''<summary>Program type Id.</summary>
  Public Enum ProcessId
    Licenser = 100
    UserRuntime
    AutoImport
    CommEngine
    NcEditor
    CustomImport
    CommHelper
    X_ImportAssistant
    X_Monitor
    X_MessageManager
    MDI
  End Enum
  Private _ProcessType As ProcessId				'(int) PK
  Public Property ProcessType() As ProcessId
    Get
      Return _ProcessType
    End Get
    Private Set(ByVal value As ProcessId)
      _ProcessType = value
    End Set
  End Property
	''' <summary>Process type grouped for legacy capacity.</summary>
	''' <remarks></remarks>
	Public Enum NormalizedProcessId
		''' <summary>
		''' Values follow ProcessId one for one. Licenser and UserRuntime are pinned to 100 and 101
		''' and the rest count on, so AutoImport is 102 in both. Adding or reordering a member in
		''' one enum but not the other makes the numbers drift apart.
		''' </summary>
		Licenser = ProcessId.Licenser
		UserRuntime = ProcessId.UserRuntime
		AutoImport
		CommEngine
		NcEditor
		CustomImport
		CommHelper
		X_ImportAssistant
		X_Monitor
		X_MessageManager
    MDI
  End Enum
	'normalized to match the Id's assigned by AresCommon.ProgramId
	Public ReadOnly Property NormalizedProcessType() As NormalizedProcessId
		Get
			' ProcessType defaults to 0, which no member defines. An instance whose program id was
			' missing, or any undefined id read from the database, reaches Case Else and throws.
			Select Case ProcessType
				Case ProcessId.Licenser
					Return NormalizedProcessId.Licenser
				Case ProcessId.UserRuntime
					Return NormalizedProcessId.UserRuntime
				Case ProcessId.AutoImport
					Return NormalizedProcessId.AutoImport
				Case ProcessId.CommEngine
					Return NormalizedProcessId.CommEngine
				Case ProcessId.CustomImport
					Return NormalizedProcessId.CustomImport

				Case ProcessId.NcEditor
					Return NormalizedProcessId.NcEditor
				Case ProcessId.CommHelper
					Return NormalizedProcessId.CommHelper

				Case ProcessId.X_ImportAssistant
					Return NormalizedProcessId.X_ImportAssistant
				Case ProcessId.X_Monitor
					Return NormalizedProcessId.X_Monitor
				Case ProcessId.X_MessageManager
          Return NormalizedProcessId.X_MessageManager

        Case ProcessId.MDI
          Return NormalizedProcessId.MDI
        Case Else	'no Case statement covered this Id
          Throw New InvalidOperationException(String.Format("invalid process type id {0}", ProcessType.ToString))
      End Select
    End Get
  End Property

  Private _ProcessName As String = ""			'(variant) 
  Public Property ProcessName() As String
    Get
      Return _ProcessName
    End Get
    Private Set(ByVal value As String)
      _ProcessName = value
    End Set
  End Property

  Private _ComputerName As String = ""		'(variant) PK
  Public Property ComputerName() As String
    Get
      Return _ComputerName
    End Get
    Private Set(ByVal value As String)
      _ComputerName = value
    End Set
  End Property
  Private _ClientName As String = ""			'(variant) PK
  Public Property ClientName() As String
    Get
      Return _ClientName
    End Get
    Private Set(ByVal value As String)
      _ClientName = value
    End Set
  End Property

  Private _WinStationName As String = ""	'(variant) PK or/and foreign key to workstation instance id for the server farm
  Public Property WinStationName() As String
    Get
      Return _WinStationName
    End Get
    Private Set(ByVal value As String)
      _WinStationName = value
    End Set
  End Property

  'unique process identifier
  Private _ProcessUUID As String = ""			'set when the instance starts, could be PK
  Public Property ProcessUUID() As String
    Get
      Return _ProcessUUID
    End Get
    Private Set(ByVal value As String)
      _ProcessUUID = value
    End Set
  End Property
	'this process' main thread Id
	Private _ThreadId As Integer = 0				'(int) set when the instance starts
  Public Property ThreadId() As Integer
    Get
      Return _ThreadId
    End Get
    Private Set(ByVal value As Integer)
      _ThreadId = value
    End Set
  End Property
  Private _StartTime As Date = Nothing		'(datetime) Date time the instance started !runtime
  Public Property StartTime() As Date
    Get
      Return _StartTime
    End Get
    Private Set(ByVal value As Date)
      _StartTime = value
    End Set
  End Property
  'id of the user logged in when this instance started
  Private _LoggedInUserId As Integer = 0			'(int)
  Public Property LoggedInUserId() As Integer
    Get
      Return _LoggedInUserId
    End Get
    Private Set(ByVal value As Integer)
      _LoggedInUserId = value
    End Set
  End Property
  Private _LoggedInUserName As String = ""	'(varchar(128)) 
  Public Property LoggedInUserName() As String
    Get
      Return _LoggedInUserName
    End Get
    Private Set(ByVal value As String)
      _LoggedInUserName = value
    End Set
  End Property
  Private _RunningTime As Date = Nothing		'(datetime) last time the program instance was checked for liveness !runtime
  Public Property RunningTime() As Date
    Get
      Return _RunningTime
    End Get
    Private Set(ByVal value As Date)
      _RunningTime = value
    End Set
  End Property
  'set to true when the client is connecting the the server farm, false when connecting normally
  Private _IsServerFarmLogin As Boolean = False	'(bit) set when the instance starts
  Public Property IsServerFarmLogin() As Boolean
    Get
      Return _IsServerFarmLogin
    End Get
    Private Set(ByVal value As Boolean)
      _IsServerFarmLogin = value
    End Set
  End Property
  ''' <summary>
  ''' Concatenation of ComputerName, ClientName, WinstationName.  Corresponds to Workstations_Data.InstanceName
  ''' </summary>
  ''' <value>A string.</value>
	''' <remarks>
	''' Runtime may set the ClientName the same as the computer name when it's runnning on the actual workstation/computer, which is not the terminal server.
	''' </remarks>
  Public ReadOnly Property LoginSessionKey() As String
    Get
      ' Example: ComputerName "PC1" with ClientName "TERM7" gives "PC1.TERM7". With ClientName
      ' empty and WinStationName "RDP-Tcp#2" it gives "PC1.RDP-Tcp#2", and with both empty it
      ' gives "PC1.Console". ClientName wins when both are set.
      Dim oName As String = ComputerName
      Dim nameOrWinStation As String = ""
      If ClientName.Length > 0 Then
        nameOrWinStation = ClientName
      Else
        If WinStationName.Length > 0 Then
          nameOrWinStation = WinStationName
        Else
          nameOrWinStation = "Console"
        End If
      End If
      Return String.Format("{0}.{1}", oName, nameOrWinStation)
    End Get
  End Property
  ''' <summary>Id for the program instance, this is used to create a Dictionary in class ProgramInstances.
  ''' Corresponds to Workstations_Data.InstanceUuid.</summary>	
  Public ReadOnly Property InstanceKey() As String
    Get
      ' The enum is formatted by name, e.g. "PC1.Console.UserRuntime", while an undefined value
      ' formats as its number, e.g. "PC1.Console.0". Two copies of the same program in the same
      ' session give the same key.
      Return String.Format("{0}.{1}", LoginSessionKey, ProcessType)
    End Get
  End Property
  Public Overloads Shared Function DbMakeSelectQuery() As String
    ' Every column is selected and FromDB maps them by name, so column order does not matter.
    Return String.Format("SELECT * FROM {0}", Sfm800DbStructure.Common.SQLDelimit(TableName))
  End Function
  '''<summary>Create a ProgramInstance object from a ResultSet</summary>
  '''<remarks>It's important to read all fields in the result set to avoid a bug in the OleDbDataReader, in which
  ''' it makes a cached copy of the reader. If all fields are not read, re-reading causes cached values to be
  '''  returned for some fields.</remarks>
  Private Enum EDbFieldId
    InstanceName
    ProcessUUID
    ProgramId
    ComputerName
    ClientName
    IsActive
    ProgramName
    RunningTime
    StartTime
    WinStationName
    WorkstationId
    WorkstationName
    LoggedInUserId
    LoggedInUserName
    ThreadId
    IsServerFarmLogin
  End Enum
  Public Shared Function FromDB(ByVal dr As OleDb.OleDbDataReader) As ProgramInstance
    If dr Is Nothing Then
      Return Nothing
    End If
    Dim o As New ProgramInstance
    Dim nullValue As Boolean
    Dim fieldName As String
    Dim e As Exception
    ' Every field is visited, as the remark above requires. A null field is skipped and its
    ' property keeps its default. A column with no matching member, or a value of the wrong type
    ' for its Get call, throws inside the Try and only that field is dropped.
    For index = 0 To dr.FieldCount - 1
      nullValue = dr.IsDBNull(index)
      fieldName = dr.GetName(index)
      If Not nullValue Then
        Try
          Dim fieldId = CType([Enum].Parse(GetType(EDbFieldId), fieldName, True), EDbFieldId)
          Select Case fieldId
            Case EDbFieldId.InstanceName
              o.InstanceName = dr.GetString(index).Trim
            Case EDbFieldId.ProcessUUID
              o.ProcessUUID = dr.GetString(index).Trim
            Case EDbFieldId.ProgramId
              ' The integer is stored without checking it against ProcessId, unlike FromXML.
              o.ProcessType = dr.GetInt32(index)
            Case EDbFieldId.ComputerName
              o.ComputerName = dr.GetString(index).Trim
            Case EDbFieldId.ClientName
              o.ClientName = dr.GetString(index).Trim

            Case EDbFieldId.IsActive
              o.IsActive = dr.GetBoolean(index)
            Case EDbFieldId.ProgramName
              o.ProcessName = dr.GetString(index)
            Case EDbFieldId.RunningTime
              o.RunningTime = dr.GetDateTime(index)
            Case EDbFieldId.StartTime
              o.StartTime = dr.GetDateTime(index)
            Case EDbFieldId.WinStationName
              o.WinStationName = dr.GetString(index).Trim
            Case EDbFieldId.WorkstationId
              o.WorkstationId = dr.GetInt32(index)
            Case EDbFieldId.WorkstationName
              o.WorkstationName = dr.GetString(index)

            Case EDbFieldId.LoggedInUserId
              o.LoggedInUserId = dr.GetInt32(index)
            Case EDbFieldId.LoggedInUserName
              o.LoggedInUserName = dr.GetString(index)

            Case EDbFieldId.ThreadId
              o.ThreadId = dr.GetInt32(index)
            Case EDbFieldId.IsServerFarmLogin
              o.IsServerFarmLogin = dr.GetBoolean(index)
          End Select
        Catch ex As Exception
          e = ex
        End Try
      End If
    Next	'read the next field
    Return o
  End Function
  ''' <summary>
  ''' Names must match the child element names exactly, including case, and without an XML
  ''' namespace. There is no InstanceName or IsServerFarmLogin element, so XML instances keep their
  ''' defaults for those.
  ''' </summary>
  Private Enum EXmlFieldId
    IsActive
    WorkstationId
    WorkstationName
    ProcessType
    ProcessName
    ComputerName
    ClientName
    WinStationName
    ProcessUUID
    ThreadId
    StartTime
    LoggedInUserId
    LoggedInUserName
    RunningTime
  End Enum
	Public Shared Function FromXML(ByVal instanceFile As String,ByVal uf As UserFeedback) As ProgramInstance
		Dim doc = OpenInstanceFile(instanceFile, uf)
		If doc Is Nothing Then
			Return Nothing
		End If
		' A well-formed file with any other root element is ignored without a message.
		If Not doc.Root.Name.ToString.Equals("SfInstanceData", StringComparison.InvariantCultureIgnoreCase) Then
			Return Nothing
		End If
		Dim i As New ProgramInstance
    Dim intOut As Integer = 0
    Dim boolOut As Boolean = False
    Dim dateOut As Date = Nothing
		Dim fieldId As EXmlFieldId
    ' Only direct children of the root are read. A value that fails to parse leaves the property
    ' at its default, and a repeated element overwrites the earlier one.
    For Each xElement In doc.Root.Elements
			If (FromXMLGetFieldId(xElement, fieldId)) Then
        Select Case fieldId
          Case EXmlFieldId.ClientName
            i.ClientName = xElement.Value.Trim
          Case EXmlFieldId.ComputerName
            i.ComputerName = xElement.Value.Trim
          Case EXmlFieldId.IsActive
            If Boolean.TryParse(xElement.Value, boolOut) Then
              i.IsActive = boolOut
            End If
          Case EXmlFieldId.LoggedInUserId
            If integer.TryParse(xElement.Value,intOut)
              i.LoggedInUserId = intOut
            End If
          Case EXmlFieldId.LoggedInUserName
            i.LoggedInUserName = xElement.Value.Trim
          Case EXmlFieldId.ProcessName
            i.ProcessName = xElement.Value.Trim
          Case EXmlFieldId.ProcessType
            If Integer.TryParse(xElement.Value, intOut) Then
              ' Ids outside ProcessId are ignored, leaving ProcessType at 0.
              If [Enum].IsDefined(GetType(ProcessId), intOut) Then
                i.ProcessType = intOut
              End If
            End If
          Case EXmlFieldId.ProcessUUID
            i.ProcessUUID = xElement.Value.Trim
          Case EXmlFieldId.RunningTime
            ' Date.TryParse uses the current culture, so a date written in another culture's
            ' format may fail and leave the property at its default.
            If Date.TryParse(xElement.Value, dateOut) Then
              i.RunningTime = dateOut
            End If
          Case EXmlFieldId.StartTime
            If Date.TryParse(xElement.Value, dateOut) Then
              i.StartTime = dateOut
            End If
          Case EXmlFieldId.ThreadId
            If int32.TryParse(xElement.Value, intOut)
              i.ThreadId = intOut
            End If
          Case EXmlFieldId.WinStationName
            i.WinStationName = xElement.Value.Trim
          Case EXmlFieldId.WorkstationId
            If int32.TryParse(xElement.Value, intOut)
              i.WorkstationId = intOut
            End If
          Case EXmlFieldId.WorkstationName
            i.WorkstationName = xElement.Value
        End Select
			End If
		Next
    Return i
  End Function
	Private Shared Function OpenInstanceFile(ByVal strName As String,ByVal uf As UserFeedback) As System.Xml.Linq.XDocument
		Dim msg As String = ""
		Dim badFile As Boolean = False
		Dim instanceFile As System.Xml.Linq.XDocument = Nothing
		' An empty path returns Nothing without reporting anything.
		If (strName.Length > 0) Then
			Try
				Dim settings As New System.Xml.XmlReaderSettings()
				' A file containing a DOCTYPE raises XmlException and is reported as a bad file.
				' With no resolver, no external resources are fetched while loading.
				settings.DtdProcessing = System.Xml.DtdProcessing.Prohibit
				settings.XmlResolver = Nothing
				Using reader = System.Xml.XmlReader.Create(strName, settings)
					instanceFile = System.Xml.Linq.XDocument.Load(reader)
				End Using
			Catch ex As System.Xml.XmlException
				badFile = True
        msg = "Cannot load instance file: " & ex.SourceUri.ToString & vbCrLf & vbCrLf & ex.Message & vbCrLf
      Catch ex As Exception
				badFile = True
        msg = "Cannot load instance file: " & strName & vbCrLf & vbCrLf & ex.Message & vbCrLf
			End Try
			' uf is used only here, so it must not be Nothing whenever a file fails to load.
			If (badFile) Then
				'The instance file has problems and can't be processed. The software will show the message below, but won't
				'notify the user that there is a problem with the file. This problem was found in a file that couldn't be opened.
				uf.Message(msg,"")
				TryToLogCommandFileError(strName,msg)
			End If
		End If
		Return instanceFile
	End Function
	Private Shared Function FromXMLGetFieldId(ByVal e As System.Xml.Linq.XElement,ByRef fid As EXmlFieldId) As Boolean
		Try
			' Parse is called without ignoreCase, so element names match case-sensitively; an
			' unknown name throws and the element is skipped.
			fid = [Enum].Parse(GetType(EXmlFieldId), e.Name.ToString)
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function
End Class
