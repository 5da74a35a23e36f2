' Models one row of the file event log as a record that callers can only read: ReadFromDataRecord
' is the sole way to build one, matching each non-null column name of a data reader row to
' EDbFields and copying the value into a property whose setter is private. The DateTimeStamp and
' FileTransferStartTime setters each recompute the transfer's elapsed time, so the result is the
' same whichever of the two columns comes first. EActionId holds the stored action numbers, with
' aliases that give other names to the data-transfer values. ActionName turns an action into
' display text, and FormatForDisplay builds a short multi-line summary from it and the file
' fields.
Imports System.Text
Imports Sfm800ToolsCommon.ChtDataRecord

Public Class NcFileHistoryRecord

    Inherits ChtDataRecord

    Public Const TableName As String = "LogDncFiles"
    ''' <summary>
    ''' ReadFromDataRecord turns each column name into a member of this enum with a case-sensitive
    ''' parse, so a name here must match its result-set column exactly, and a column whose name is
    ''' not listed makes the whole read fail. Members carry no explicit values, so Action is 0,
    ''' DncFileId 1 and so on, which FieldName's numeric fallback relies on.
    ''' </summary>
    Public Enum EDbFields

        Action
        DncFileId
        DncFileName
        DncFileVersion
        ReferenceId
        ReferenceName
        ReferenceVersion
        LocationId
        LocationName
        MachineId
        MachineName
        Serial
        UserId
        UserName
        Ext
        FileCabId
        FileCabPath
        ResourceCollectionId
        ResourceCollectionName
        PacketId
        PacketName
        PacketVersion
        OSFileName
        ReasonId
        ReasonText
        ReasonComment
        Master
        DateTimeStamp
        ''' <summary>
        ''' DateOnly and TimeOnly, like the elapsed-time members and SortPosition below, have no
        ''' case in ReadFromDataRecord, so such columns parse but are ignored; the record derives
        ''' DateOnly and TimeOnly from DateTimeStamp instead.
        ''' </summary>
        DateOnly
        TimeOnly

        FileTransferCreateTime
        FileTransferId
        FileTransferStartPosition
        FileTransferStartText

        'Fields not read directly from the Log table in the db.
        FileTransferElaspedSeconds
        FileTransferElaspedDays
        FileTransferElaspedTime
        FileTransferStartTime
        SortPosition

    End Enum

    ''' <summary>
    ''' The Action column stores these as numbers counted implicitly from Unknown = 0, so Archive is
    ''' 1, ImportAutomatic 2 and CopyFrom 3; inserting or reordering a member shifts every later
    ''' value and changes the meaning of rows already stored. Each alias at the end reuses an
    ''' existing value rather than adding one.
    ''' </summary>
    Public Enum EActionId

        Unknown = 0
        Archive
        ImportAutomatic
        CopyFrom
        DeleteNormal
        DownloadDnc
        CreateEdit
        Edit
        ImportManual
        RenameFrom
        RenameTo
        UploadDnc
        Export
        CopyTo
        UploadNetwork
        DownloadNetwork
        ToggleMasterOn
        ToggleMasterOff
        ModifyFileExtension
        EditApprovalSignoff
        SignOff
        Print
        Move
        View
        Compare
        AssignmentAdd
        AssignmentClear
        EditSearch
        AddToPacket
        RemoveFromPacket
        ToolExportEdit 'export started with Check Out  
        ToolCheckout 'by Edit or Use commands
        ToolRefreshEdit 'Edit results of RefreshEdit command via a 3rd-part tool.
        ToolEdit 'Edit between checkout and checkin.
        ToolCheckin
        ToolUndoCheckout
        CreateCopyFrom
        CreateImportAutomaticFrom
        CreateUploadNetworkFrom
        CreateImportManualFrom
        CreateQueue
        CreateAddPacketPage
        CreateCCL
        CreateImportAutomaticTo
        CreateImportManualTo
        CreateUploadNetworkTo
        CreateCopyTo

        'Delete
        DeleteCancelCopyRename
        DeleteAbortUpload
        DeleteCopyFailed
        DeleteGenerateNameFailed
        DeleteImportFailed
        DeleteCreateEditFailed
        DeleteUploadFailed
        DeleteCreateNewFailed
        DeleteAfterExport

        ModifyFileType
        CreateEditHelpTopic
        ModifyStatusManual
        ModifyStatusAfterDownload
        DeleteAutomaticallyAfterDownload

        QueueToSendUserRuntimeOnceMemory
        QueueToSendUserRuntimeOnceDripFeed
        QueueToSendUserRuntimeLoop
        QueueToSendRemoteRequestOnceMemory
        QueueToSendRemoteRequestOnceDripfeed
        QueueToSendRemoteRequestLoop
        QueueToReceiveUserRuntime
        QueueToReceiveRemoteRequest
        FileTransferSendStart
        FileTransferReceiveStart
        FileTransferSaveReceivedDncFile
        FileTransferSendRestart
        FileTransferSendSearchRestart
        FileTransferReceiveRestart
        FileTransferEndAbort
        FileTransferEndCancelled
        FileTransferEndFinished
        FileTransferPrepareFailure 'Equivalent to End Failed in Trans
        FileTransferEndError
        InsertEventMacro
        FileCabinetCopyTo
        FileCabinetCopyFrom
        ImportPacketManual
        ImportPacketAutomatic
        FixEventMacro
        ConvertBinaryToText

        ' Steps of a data transfer, in this order: requests (queue), begins, the steps between,
        ' completions, aborts and the cancel. The names below are other names of these values.
        DataTransferDownloadMemoryRequested
        DataTransferDownloadDripfeedRequested
        DataTransferUploadRequested
        DataTransferDownloadOtherMemoryStarted
        DataTransferDownloadOtherDripfeedStarted
        DataTransferUploadOtherStarted
        DataTransferDownloadMemoryInProgress
        DataTransferDownloadOtherMemoryInProgress
        DataTransferDownloadMemoryFinished
        DataTransferDownloadDripfeedInProgress
        DataTransferUploadInProgress
        DataTransferUploadOtherInProgress
        DataTransferUploadFinished
        DataTransferDownloadCompleted
        DataTransferDownloadOtherMemoryCompleted
        DataTransferDownloadOtherDripfeedCompleted
        DataTransferUploadCompleted
        DataTransferUploadOtherCompleted
        DataTransferDownloadOtherMemoryAborted
        DataTransferDownloadOtherDripfeedAborted
        DataTransferUploadOtherAborted
        DataTransferCancelled

        ' The step names of the 7-day file transfer chart: completions, and the first and last
        ' step of the request, begin and abort blocks above (ranges run in this numeric order).
        DownloadThisCompleted = DataTransferDownloadCompleted
        DownloadOtherCompleted = DataTransferDownloadOtherMemoryCompleted
        UploadOtherCompleted = DataTransferUploadOtherCompleted
        ''' <summary>
        ''' Because the three request values are consecutive, the range QueueJobBegin to
        ''' QueueJobEndCompleted takes exactly DataTransferDownloadMemoryRequested,
        ''' DataTransferDownloadDripfeedRequested and DataTransferUploadRequested.
        ''' </summary>
        QueueJobBegin = DataTransferDownloadMemoryRequested
        QueueJobEndCompleted = DataTransferUploadRequested
        ''' <summary>
        ''' Likewise PingBegin to TransferJobBeginAttempt spans the three Started values, and
        ''' PingFailed to CanceledByOperator spans the three Aborted values plus
        ''' DataTransferCancelled, four values in all.
        ''' </summary>
        PingBegin = DataTransferDownloadOtherMemoryStarted
        TransferJobBeginAttempt = DataTransferUploadOtherStarted
        PingFailed = DataTransferDownloadOtherMemoryAborted
        CanceledByOperator = DataTransferCancelled

        ' The actions of the machine transfer protocol that the file transfer queries filter on,
        ' on the side the queries put them: downloads (the connection start is the request, the
        ' other-file receive the begin, the sends the completion), uploads (the other-file send is
        ' the begin, the gets the completion), and the directory and list actions, which both
        ' queries take, as steps between. The 1-day query takes the begin and the NC program
        ' completion of each side.
        ConnectionStarted = DataTransferDownloadMemoryRequested
        ReceiveOtherFile = DataTransferDownloadOtherMemoryStarted
        NcProgramSend = DataTransferDownloadCompleted
        LadderSend = DataTransferDownloadOtherMemoryCompleted
        LineProgramSend = DataTransferDownloadOtherMemoryCompleted
        ParameterSend = DataTransferDownloadOtherMemoryCompleted
        MacroSend = DataTransferDownloadOtherMemoryCompleted
        LadderActivate = DataTransferDownloadMemoryInProgress
        DirectoryMake = DataTransferDownloadMemoryInProgress
        DirectoryDelete = DataTransferDownloadMemoryInProgress
        FileDelete = DataTransferDownloadMemoryInProgress
        SendOtherFile = DataTransferUploadOtherStarted
        NcProgramGet = DataTransferUploadOtherCompleted
        LadderGet = DataTransferUploadOtherCompleted
        LineProgramGet = DataTransferUploadOtherCompleted
        ParameterGet = DataTransferUploadOtherCompleted
        MacroGet = DataTransferUploadOtherCompleted
        LogGet = DataTransferUploadOtherCompleted
        NcProgramList = DataTransferUploadInProgress
        ParameterList = DataTransferUploadInProgress
        DirectoryList = DataTransferUploadInProgress
        DirectoryComplete = DataTransferUploadInProgress
        SimpleFileList = DataTransferUploadInProgress

    End Enum

    ''' <summary>
    ''' Filled from the Master column: 0 reads as Normal and 1 as Master; any other number is kept
    ''' as an unnamed value.
    ''' </summary>
    Public Enum EFileStatusId

        Normal
        Master

    End Enum

#Region "Instance Declarations"

    Private m_enmAction As EActionId = EActionId.Unknown
    Private m_dtmDateTimeStamp As Date
    ''' <summary>
    ''' Set only by the DateTimeStamp setter; together with HasFileTransferStartTime it gates the
    ''' elapsed-time calculation, because a Date left unset is indistinguishable from a real minimum
    ''' date.
    ''' </summary>
    Private HasDateTimeStamp As Boolean = False
    ''' <summary>
    ''' True only when a non-null DncFileId column was read, even if its value is 0;
    ''' FormatForDisplay uses it to decide whether to print the file lines.
    ''' </summary>
    Private m_blnHasDncFile As Boolean = False
    Private m_intDncFileId As Integer = 0
    Private m_strDncFileExtension As String = ""
    Private m_strDncFileName As String = ""
    Private m_enmDncFileStatusId As EFileStatusId = EFileStatusId.Normal
    Private m_intDncFileVersion As Integer = 0
    Private m_intFileCabId As Integer = 0
    Private m_strFileCabPath As String = ""
    Private m_dtmFileTransferCreateTime As Date
    Private m_strFileTransferId As String = ""
    Private m_intFileTransferStartPosition As Integer = 0
    Private m_strFileTransferStartText As String = ""
    Private m_dtmFileTransferStartTime As Date
    Private m_blnHasFileTransferStartTime As Boolean = False
    ''' <summary>
    ''' Stays TimeSpan.Zero until both the event time and the transfer start time have been set.
    ''' </summary>
    Private m_tsFileTransferElapsedTime As TimeSpan = TimeSpan.Zero
    Private m_intLocationId As Integer = 0
    Private m_strLocationName As String = ""
    Private m_intMachineId As Integer = 0
    Private m_strMachineName As String = ""
    Private m_strOSFileName As String = ""
    Private m_intPacketId As Integer = 0
    Private m_strPacketName As String = ""
    Private m_intPacketVersion As Integer = 0
    Private m_intReasonId As Integer = 0
    Private m_strReasonText As String = ""
    Private m_strReasonComment As String = ""
    Private m_intReferenceId As Integer = 0
    Private m_strReferenceName As String = ""
    Private m_intReferenceVersion As Integer = 0
    Private m_intResourceCollectionId As Integer = 0
    Private m_strResourceCollectionName As String = ""
    Private m_intSerialPosition As Integer = 0
    Private m_intUserId As Integer = 0
    Private m_strUserName As String = ""

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Private so that ReadFromDataRecord is the only way to create a record; together with the
    ''' private setters this keeps every value as read from the database.
    ''' </summary>
    Private Sub New()

    End Sub

    ''' <summary>
    ''' Returns Nothing for a null reader. Otherwise it walks every column, skipping nulls, so a
    ''' null column leaves its property at the default (empty string, 0, Normal, Unknown, unset
    ''' date).
    ''' </summary>
    Public Shared Function ReadFromDataRecord(ByVal d As IDataRecord) As NcFileHistoryRecord

        If d Is Nothing Then Return Nothing

        Try

            Dim r As New NcFileHistoryRecord

            Dim x As EDbFields
            ' Column order does not matter: each column is dispatched by its name, and the two
            ' time setters recompute the elapsed time whenever either one arrives.
            For i = 0 To d.FieldCount - 1

                ' Testing for DBNull before the typed getters is needed because GetInt32,
                ' GetString and GetDateTime throw on a null value.
                If Not d.IsDBNull(i) Then

                    ' Enum.Parse throws for a column name that is not an EDbFields member, which
                    ' sends control to the Catch block and abandons the whole row.
                    x = CInt([Enum].Parse(GetType(EDbFields), d.GetName(i)))

                    Select Case x

                        ' The Serial column becomes SerialPosition, which the Key property turns
                        ' into the record's identity string.
                        Case EDbFields.Serial : r.SerialPosition = d.GetInt32(i)
                        Case EDbFields.UserId : r.UserId = d.GetInt32(i)
                        Case EDbFields.UserName : r.UserName = d.GetString(i)
                        ' CType converts the boxed numeric value to EActionId; a number with no
                        ' member name is still kept, and ActionName then shows its digits.
                        Case EDbFields.Action : r.ActionId = CType(d.GetValue(i), EActionId)
                        ' Goes through the property setter, not the field, so HasDateTimeStamp is
                        ' raised and the elapsed time is refreshed.
                        Case EDbFields.DateTimeStamp : r.DateTimeStamp = d.GetDateTime(i)

                        ' Two statements on one line: the id is stored and the record is flagged
                        ' as tied to a file.
                        Case EDbFields.DncFileId : r.DncFileId = d.GetInt32(i) : r.HasDncFile = True
                        Case EDbFields.DncFileName : r.DncFileName = d.GetString(i)
                        Case EDbFields.DncFileVersion : r.DncFileVersion = d.GetInt32(i)
                        Case EDbFields.Ext : r.DncFileExtension = d.GetString(i)
                        ' Master is read as an integer and reinterpreted as the file status, 0 for
                        ' Normal and 1 for Master.
                        Case EDbFields.Master : r.DncFileStatusId = DirectCast(d.GetInt32(i), EFileStatusId)
                        Case EDbFields.FileCabId : r.FileCabId = d.GetInt32(i)
                        Case EDbFields.FileCabPath : r.FileCabPath = d.GetString(i)

                        Case EDbFields.ReferenceId : r.ReferenceId = d.GetInt32(i)
                        Case EDbFields.ReferenceName : r.ReferenceName = d.GetString(i)
                        Case EDbFields.ReferenceVersion : r.ReferenceVersion = d.GetInt32(i)
                        Case EDbFields.LocationId : r.LocationId = d.GetInt32(i)
                        Case EDbFields.LocationName : r.LocationName = d.GetString(i)
                        Case EDbFields.MachineId : r.MachineId = d.GetInt32(i)
                        Case EDbFields.MachineName : r.MachineName = d.GetString(i)

                        Case EDbFields.ResourceCollectionId : r.ResourceCollectionId = d.GetInt32(i)
                        Case EDbFields.ResourceCollectionName : r.ResourceCollectionName = d.GetString(i)
                        Case EDbFields.PacketId : r.PacketId = d.GetInt32(i)
                        Case EDbFields.PacketName : r.PacketName = d.GetString(i)
                        Case EDbFields.PacketVersion : r.PacketVersion = d.GetInt32(i)

                        Case EDbFields.OSFileName : r.OSFileName = d.GetString(i)
                        Case EDbFields.ReasonId : r.ReasonId = d.GetInt32(i)
                        Case EDbFields.ReasonText : r.ReasonText = d.GetString(i)
                        Case EDbFields.ReasonComment : r.ReasonComment = d.GetString(i)

                        Case EDbFields.FileTransferCreateTime : r.FileTransferCreateTime = d.GetDateTime(i)
                        Case EDbFields.FileTransferId : r.FileTransferId = d.GetString(i)
                        Case EDbFields.FileTransferStartPosition : r.FileTransferStartPosition = d.GetInt32(i)
                        Case EDbFields.FileTransferStartText : r.FileTransferStartText = d.GetString(i)
                        ' Setting the start time also flags it as present and refreshes the
                        ' elapsed time, so a row carrying both times gets FileTransferElapsedTime
                        ' filled without further calls.
                        Case EDbFields.FileTransferStartTime : r.FileTransferStartTime = d.GetDateTime(i) : r.HasFileTransferStartTime = True

                    End Select

                End If

            Next i

            ' Reached only when every non-null column matched a known name and its typed getter
            ' succeeded.
            Return r

        Catch ex As Exception

            ' Any failure, whether an unknown column name or a value of the wrong type, is shown
            ' in a message box, and the function then ends without a Return, so the caller
            ' receives Nothing.
            MsgBox(ex.ToString)

        End Try

    End Function


#End Region

#Region "Instance Properties"

    ''' <summary>
    ''' Like every settable property in this class, the setter is private, so values are assigned
    ''' only inside the class, chiefly by ReadFromDataRecord.
    ''' </summary>
    Public Property ActionId() As EActionId

        Get
            Return m_enmAction
        End Get

        Private Set(ByVal value As EActionId)
            m_enmAction = value
        End Set

    End Property

    ''' <summary>
    ''' Calendar part of the event time with the clock set to midnight; when no stamp was read this
    ''' is the minimum Date value.
    ''' </summary>
    Public ReadOnly Property DateOnly() As Date

        Get
            Return DateTimeStamp.Date
        End Get

    End Property

    Public Property DateTimeStamp() As Date

        Get
            Return m_dtmDateTimeStamp
        End Get

        Private Set(ByVal value As Date)

            ' Storing the stamp, flagging it and recomputing must happen together so that the
            ' elapsed time is right whether this column or the start-time column is read first.
            m_dtmDateTimeStamp = value
            HasDateTimeStamp = True
            UpdateFileTransferElapsedTime()

        End Set
    End Property

    Public Property DncFileId() As Integer

        Get
            Return m_intDncFileId
        End Get

        Private Set(ByVal value As Integer)

            m_intDncFileId = value

        End Set
    End Property

    Public Property DncFileExtension() As String

        Get
            Return m_strDncFileExtension
        End Get

        Private Set(ByVal value As String)
            m_strDncFileExtension = value
        End Set

    End Property

    Public Property DncFileName() As String

        Get
            Return m_strDncFileName
        End Get

        Private Set(ByVal value As String)
            m_strDncFileName = value
        End Set

    End Property

    Public Property DncFileStatusId() As EFileStatusId

        Get
            Return m_enmDncFileStatusId
        End Get

        Private Set(ByVal value As EFileStatusId)
            m_enmDncFileStatusId = value
        End Set

    End Property

    Public Property DncFileVersion() As Integer

        Get
            Return m_intDncFileVersion
        End Get

        Private Set(ByVal value As Integer)
            m_intDncFileVersion = value
        End Set

    End Property

    Public Property FileCabId() As Integer

        Get
            Return m_intFileCabId
        End Get

        Private Set(ByVal value As Integer)
            m_intFileCabId = value
        End Set

    End Property

    Public Property FileCabPath() As String

        Get
            Return m_strFileCabPath
        End Get

        Private Set(ByVal value As String)
            m_strFileCabPath = value
        End Set

    End Property

    Public Property FileTransferCreateTime() As Date

        Get
            Return m_dtmFileTransferCreateTime
        End Get

        Private Set(ByVal value As Date)
            m_dtmFileTransferCreateTime = value
        End Set

    End Property

    ''' <summary>
    ''' For UploadDnc and UploadNetwork events with no stored id, the trimmed file name stands in as
    ''' the id; every other action returns the stored value, possibly empty.
    ''' </summary>
    Public Property FileTransferId() As String

        Get
            Select Case Me.ActionId

                Case EActionId.UploadDnc, EActionId.UploadNetwork
                    'When no FileTransferId was stored for the event,
                    'it is approximated from the file name.

                    If m_strFileTransferId.Length = 0 Then

                        ' For example, a file name of "PART1 " with no stored id yields "PART1".
                        Return Me.DncFileName.Trim

                    Else

                        Return m_strFileTransferId

                    End If
                Case Else

                    Return m_strFileTransferId

            End Select

        End Get

        Private Set(ByVal value As String)
            ' Trimming here means an id made only of spaces is stored as empty, so the getter's
            ' fallback to the file name applies to it too.
            m_strFileTransferId = value.Trim
        End Set

    End Property

    Public Property FileTransferStartPosition() As Integer

        Get
            Return m_intFileTransferStartPosition
        End Get

        Private Set(ByVal value As Integer)
            m_intFileTransferStartPosition = value
        End Set

    End Property

    Public Property FileTransferStartText() As String

        Get
            Return m_strFileTransferStartText
        End Get

        Private Set(ByVal value As String)
            m_strFileTransferStartText = value
        End Set

    End Property

    Public Property FileTransferStartTime() As Date

        Get
            Return m_dtmFileTransferStartTime
        End Get

        Private Set(ByVal value As Date)

            ' Same pattern as DateTimeStamp: store, flag as present, then recompute the elapsed
            ' time.
            m_dtmFileTransferStartTime = value
            HasFileTransferStartTime = True
            UpdateFileTransferElapsedTime()

        End Set

    End Property

    ''' <summary>
    ''' Event time minus transfer start time, filled by UpdateFileTransferElapsedTime; it stays zero
    ''' unless both times were read.
    ''' </summary>
    Public Property FileTransferElapsedTime() As TimeSpan

        Get
            Return m_tsFileTransferElapsedTime
        End Get

        Private Set(ByVal value As TimeSpan)
            m_tsFileTransferElapsedTime = value
        End Set

    End Property

    Public Property LocationId() As Integer

        Get
            Return m_intLocationId
        End Get

        Private Set(ByVal value As Integer)
            m_intLocationId = value
        End Set

    End Property

    Public Property LocationName() As String

        Get
            Return m_strLocationName
        End Get

        Private Set(ByVal value As String)
            m_strLocationName = value
        End Set

    End Property

    Public Property MachineId() As Integer

        Get
            Return m_intMachineId
        End Get

        Private Set(ByVal value As Integer)
            m_intMachineId = value
        End Set

    End Property

    Public Property MachineName() As String

        Get
            Return m_strMachineName
        End Get

        Private Set(ByVal value As String)
            m_strMachineName = value
        End Set

    End Property

    Public Property OSFileName() As String

        Get
            Return m_strOSFileName
        End Get

        Private Set(ByVal value As String)
            m_strOSFileName = value
        End Set

    End Property

    Public Property PacketId() As Integer

        Get
            Return m_intPacketId
        End Get

        Private Set(ByVal value As Integer)
            m_intPacketId = value
        End Set

    End Property

    Public Property PacketName() As String

        Get
            Return m_strPacketName
        End Get

        Private Set(ByVal value As String)
            m_strPacketName = value
        End Set

    End Property

    Public Property PacketVersion() As Integer

        Get
            Return m_intPacketVersion
        End Get

        Private Set(ByVal value As Integer)
            m_intPacketVersion = value
        End Set

    End Property

    Public Property ReasonId() As Integer

        Get
            Return m_intReasonId
        End Get

        Private Set(ByVal value As Integer)
            m_intReasonId = value
        End Set

    End Property

    Public Property ReasonText() As String

        Get
            Return m_strReasonText
        End Get

        Private Set(ByVal value As String)
            m_strReasonText = value
        End Set

    End Property

    Public Property ReasonComment() As String

        Get
            Return m_strReasonComment
        End Get

        Private Set(ByVal value As String)
            m_strReasonComment = value
        End Set

    End Property

    Public Property ReferenceId() As Integer

        Get
            Return m_intReferenceId
        End Get

        Private Set(ByVal value As Integer)
            m_intReferenceId = value
        End Set

    End Property

    Public Property ReferenceName() As String

        Get
            Return m_strReferenceName
        End Get

        Private Set(ByVal value As String)
            m_strReferenceName = value
        End Set

    End Property

    Public Property ReferenceVersion() As Integer

        Get
            Return m_intReferenceVersion
        End Get

        Private Set(ByVal value As Integer)
            m_intReferenceVersion = value
        End Set

    End Property

    Public Property ResourceCollectionId() As Integer

        Get
            Return m_intResourceCollectionId
        End Get

        Private Set(ByVal value As Integer)
            m_intResourceCollectionId = value
        End Set

    End Property

    Public Property ResourceCollectionName() As String

        Get
            Return m_strResourceCollectionName
        End Get

        Private Set(ByVal value As String)
            m_strResourceCollectionName = value
        End Set

    End Property

    Public Property SerialPosition() As Integer

        Get
            Return m_intSerialPosition
        End Get

        Private Set(ByVal value As Integer)
            m_intSerialPosition = value
        End Set

    End Property

    ''' <summary>
    ''' Clock part of the event time; a stamp at 14:30 gives 14:30:00, and with no stamp read it is
    ''' zero.
    ''' </summary>
    Public ReadOnly Property TimeOnly() As TimeSpan

        Get
            Return DateTimeStamp.TimeOfDay
        End Get

    End Property

    Public Property UserId() As Integer

        Get
            Return m_intUserId
        End Get

        Private Set(ByVal value As Integer)
            m_intUserId = value
        End Set

    End Property

    Public Property UserName() As String

        Get
            Return m_strUserName
        End Get

        Private Set(ByVal value As String)
            m_strUserName = value
        End Set

    End Property

    ''' <summary>
    ''' Called from both time setters; it does nothing until both flags are true, so the first of
    ''' the two columns read never produces a partial result.
    ''' </summary>
    Private Sub UpdateFileTransferElapsedTime()

        If HasDateTimeStamp And HasFileTransferStartTime Then

            ' For example, a start at 10:00:00 and an event stamp at 10:05:30 give 00:05:30; a
            ' stamp earlier than the start gives a negative span.
            FileTransferElapsedTime = DateTimeStamp - FileTransferStartTime

        End If

    End Sub

#End Region

#Region "Instance Methods"

    ''' <summary>
    ''' Each line is preceded by a line break, so the text starts with a newline. MostRecentData
    ''' shows only a fixed heading, every other format names the event, and the file name and
    ''' version follow only when a file id was read.
    ''' </summary>
    Public Overrides Function FormatForDisplay(ByVal enmFormat As EFormat, ByVal context As FormatContext) As String

        Dim s As New StringBuilder

        Select Case enmFormat
            Case EFormat.MostRecentData
                s.AppendLine()
                s.Append("Last downloaded:")
            Case Else
                s.AppendLine()
                s.AppendFormat("Event: {0}", ActionName)
        End Select

        ' HasDncFile is set only when the DncFileId column was non-null, so events without a file
        ' show just the heading line.
        If HasDncFile Then
            s.AppendLine()
            s.AppendFormat("ShopNCFile: {0}", DncFileName)
            s.AppendLine()
            s.AppendFormat("Version: {0}", DncFileVersion)
        End If

        ' Debug.Print writes to the debug output only in debug builds, so release builds just
        ' return the text.
        Debug.Print(s.ToString)

        Return s.ToString

    End Function

    Public Function ActionName() As String
        ' Delegates to the shared overload with this record's action, so both always give the same
        ' text.
        Return ActionName(ActionId)
    End Function

    ''' <summary>
    ''' Maps each action to a display label; any action without its own case, including Unknown and
    ''' all the data-transfer values and aliases, falls to the enum's own name.
    ''' </summary>
    Public Shared Function ActionName(ByVal enmId As EActionId) As String

        Select Case enmId
            Case EActionId.DownloadDnc : Return "Download"
            Case EActionId.DownloadNetwork : Return "Download Network"
            Case EActionId.UploadDnc : Return "Upload"
            Case EActionId.UploadNetwork : Return "Upload Network"
            Case EActionId.FileTransferEndAbort : Return "File Transfer Ended by Aborting"
            Case EActionId.FileTransferEndCancelled : Return "File Transfer Ended by Cancelling"
            Case EActionId.FileTransferEndError : Return "File Transfer Ended due to Error"
            Case EActionId.FileTransferEndFinished : Return "File Transfer Ended by Finishing"
            Case EActionId.FileTransferPrepareFailure : Return "File Transfer Failed, Prepare Failure"
            Case EActionId.FileTransferReceiveRestart : Return "Receive Restart"
            Case EActionId.FileTransferReceiveStart : Return "Receive Start"
            Case EActionId.FileTransferSaveReceivedDncFile : Return "File Transfer Succeeded, Save Received ShopNCFile"
            Case EActionId.FileTransferSendRestart : Return "Send Restart"
            Case EActionId.FileTransferSendSearchRestart : Return "Send Search/Restart"
            Case EActionId.FileTransferSendStart : Return "Send Start"
            Case EActionId.QueueToReceiveRemoteRequest : Return "Queue to Receive by Remote Request"
            Case EActionId.QueueToReceiveUserRuntime : Return "Queue to Receive"
            Case EActionId.QueueToSendRemoteRequestLoop : Return "Queue to Send by Dripfeeding by Remote Request"
            Case EActionId.QueueToSendRemoteRequestOnceDripfeed : Return "Queue to Send Once by Dripfeeding by Remote Request"
            Case EActionId.QueueToSendRemoteRequestOnceMemory : Return "Queue to Send by Remote Request"
            Case EActionId.QueueToSendUserRuntimeLoop : Return "Queue to Send by Dripfeeding"
            Case EActionId.QueueToSendUserRuntimeOnceDripFeed : Return "Queue to Send Once by Dripfeeding"
            Case EActionId.QueueToSendUserRuntimeOnceMemory : Return "Queue to Send"


            Case EActionId.AddToPacket : Return "Add to Packet"
            Case EActionId.AssignmentAdd : Return "Add Assignment"
            Case EActionId.AssignmentClear : Return "Clear Assignment"

            Case EActionId.ConvertBinaryToText : Return "Convert Binary to Text"
            Case EActionId.CopyFrom : Return "Copy From"
            Case EActionId.CopyTo : Return "Copy"
            Case EActionId.CreateAddPacketPage : Return "Create by Adding Packet Page"
            Case EActionId.CreateCCL : Return "Create by Remote Request Command"
            Case EActionId.CreateCopyFrom : Return "Create by Copy From"
            Case EActionId.CreateCopyTo : Return "Create by Copy To"
            Case EActionId.CreateEdit : Return "Create by Editing"
            Case EActionId.CreateEditHelpTopic : Return "Create by Editing Help Topic"
            Case EActionId.CreateImportAutomaticFrom : Return "Create by Import Automatic From"
            Case EActionId.CreateImportAutomaticTo : Return "Create by Import Automatic To"
            Case EActionId.CreateImportManualFrom : Return "Create by Import Manual From"
            Case EActionId.CreateImportManualTo : Return "Create by Import Manual To"
            Case EActionId.CreateQueue : Return "Create by Queuing"
            Case EActionId.CreateUploadNetworkFrom : Return "Create by Upload Network From"
            Case EActionId.CreateUploadNetworkTo : Return "Create by Upload Network To"


            Case EActionId.DeleteAbortUpload : Return "Delete by Aborting Upload"
            Case EActionId.DeleteAfterExport : Return "Delete After Export"
            Case EActionId.DeleteAutomaticallyAfterDownload : Return "Delete Automatically After Download"
            Case EActionId.DeleteCancelCopyRename : Return "Delete by Cancel Copy/Rename"
            Case EActionId.DeleteCopyFailed : Return "Delete by Copy Failed"
            Case EActionId.DeleteCreateEditFailed : Return "Delete by Create Edit Failed"
            Case EActionId.DeleteCreateNewFailed : Return "Delete by Create New Failed"
            Case EActionId.DeleteGenerateNameFailed : Return "Delete by Generate Name Failed"
            Case EActionId.DeleteImportFailed : Return "Delete by Import Failed"
            Case EActionId.DeleteNormal : Return "Delete"
            Case EActionId.DeleteUploadFailed : Return "Delete by Upload Failed"

            Case EActionId.EditApprovalSignoff
                Return "Edit Approval & Sign-Off"

            Case EActionId.EditSearch
                Return "Edit Search"

            Case EActionId.FileCabinetCopyFrom
                Return "File Cabinet Copy From"

            Case EActionId.FileCabinetCopyTo
                Return "File Cabinet Copy To"

            Case EActionId.FixEventMacro
                Return "Fix Event Macro"

            Case EActionId.ImportAutomatic
                Return "Import Automatic"

            Case EActionId.ImportManual
                Return "Import Manual"

            Case EActionId.ImportPacketAutomatic
                Return "Import Packet Automatic"

            Case EActionId.ImportPacketManual
                Return "Import Packet Manual"

            Case EActionId.InsertEventMacro
                Return "Import Event Macro"

            Case EActionId.ModifyFileExtension
                Return "Modify File Extention"

            Case EActionId.ModifyFileType
                Return "Modify File Type"

            Case EActionId.ModifyStatusAfterDownload
                Return "Modify Status After Download"

            Case EActionId.ModifyStatusManual
                Return "Modify Status Manual"

            Case EActionId.RemoveFromPacket
                Return "Remove from Packet"

            Case EActionId.RenameFrom
                Return "Rename From"

            Case EActionId.RenameTo
                Return "Rename To"

            Case EActionId.SignOff
                Return "Sign Off"

            Case EActionId.ToggleMasterOff
                Return "Toggle Master Off"

            Case EActionId.ToggleMasterOn
                Return "Toggle Master On"

            ' All six tool actions share one outer case and are told apart by the inner Select,
            ' which covers each of the six, so every path through here returns.
            Case EActionId.ToolCheckin, EActionId.ToolCheckout, EActionId.ToolEdit, _
                EActionId.ToolExportEdit, EActionId.ToolRefreshEdit, EActionId.ToolUndoCheckout

                Select Case enmId
                    Case EActionId.ToolCheckin
                        Return "Check In from 3rd-Party Tool"
                    Case EActionId.ToolCheckout
                        Return "Check Out to 3rd-Party Tool"
                    Case EActionId.ToolEdit
                        Return "Edit by 3rd-Party Tool"
                    Case EActionId.ToolExportEdit
                        Return "Export to 3rd-Party Tool"
                    Case EActionId.ToolRefreshEdit
                        Return "Replace Copy Checkted Out to 3rd-Party Tool"
                    Case EActionId.ToolUndoCheckout
                        Return "Undo Check-out to 3rd-Party Tool"
                End Select

            Case Else
                ' For a value that several names share, the name returned is whichever one the
                ' enum formatter picks, and a number with no name comes back as its digits.
                Return enmId.ToString

        End Select

    End Function

    ''' <summary>
    ''' Gives the member name for a defined field, for example "Serial", and the digits otherwise,
    ''' so CType(99, EDbFields) yields "99".
    ''' </summary>
    Public Shared Function FieldName(ByVal enmField As EDbFields) As String

        ' Checking IsDefined first keeps a defined member's name from being printed as its number.
        If [Enum].IsDefined(GetType(EDbFields), enmField) Then

            Return enmField.ToString

        Else

            ' The "D" format prints the underlying integer.
            Return enmField.ToString("D")

        End If

    End Function

    ''' <summary>
    ''' Raised by the FileTransferStartTime setter; callers can use it to tell a real start time
    ''' from an unset Date.
    ''' </summary>
    Public Property HasFileTransferStartTime() As Boolean

        Get
            Return m_blnHasFileTransferStartTime
        End Get

        Private Set(ByVal value As Boolean)
            m_blnHasFileTransferStartTime = value
        End Set

    End Property

    ''' <summary>
    ''' Lets callers and FormatForDisplay tell an event tied to a file from one whose DncFileId
    ''' column was null.
    ''' </summary>
    Public Property HasDncFile() As Boolean

        Get
            Return m_blnHasDncFile
        End Get

        Private Set(ByVal value As Boolean)
            m_blnHasDncFile = value
        End Set

    End Property


    ''' <summary>
    ''' Built from the Serial column alone, so a row with serial 42 gives "K:42", and a row whose
    ''' Serial was null gives "K:0".
    ''' </summary>
    Public Overrides ReadOnly Property Key() As String
        Get
            Return "K:" & SerialPosition
        End Get
    End Property
#End Region

End Class
