' Loads NC file records from the DncFiles table and supplies them to the identifier-selection UI.
' SqlQueryText gives the list query. ItemById runs a single-row query, and FetchData turns a
' DataRow into an NcFile by matching each column caption to a ColumnEnum name.
' SelectIdentifierObject asks the database-rules component to let the user choose a file for a
' machine, then loads that file by Id through ItemById. Instances are obtained only through
' Create.
Imports System.Data.OleDb
Imports ShopFloorManagerMDI.MachineEvent
Imports Sfm800DbRules
Imports Sfm800DbStructure
Public Class NcFiles
    Implements IdentifierHandlerInterface
    ''' <summary>
    ''' Table name used by both queries here, always wrapped in square brackets.
    ''' </summary>
    Public Const TableName As String = "DncFiles"
    ''' <summary>
    ''' Member names must match the table's column captions exactly, because FetchData maps columns
    ''' with Enum.Parse on the caption. Enum.Parse is case-sensitive, so a caption "id" would not
    ''' match ID, and any column whose caption matches no member is skipped. The order mirrors the
    ''' NcFile constructor's parameters.
    ''' </summary>
    Public Enum ColumnEnum
        ID = 0
        FileCabinetId
        Name
        Version
        FileType
        Master
        Deleted
        CheckedOut
        CheckInQueryDelete
        CheckedOutUserId
        CheckedOutWorkstationId
        LastAccess
        LastModified
        Size
        Ext
        FormatId
        ImportSourcePath
        ImportSourceFilename
        ImportSourceModified
        ImportSourceSize
        ImportSourceComputer
        ImportTime
        LastDownload
        Status
        NewlineStatus
        CheckedOutUserName
        IsApproved
        FlowChartId
        CurrentSignOffStateId
        CurrentSignOffStateName
        UseApprovalStartDate
        ApprovalStartDate
        UseApprovalEndDate
        ApprovalEndDate
    End Enum
    ''' <summary>
    ''' Private, so callers get instances through Create.
    ''' </summary>
    Private Sub New()
    End Sub
    Public Shared Function Create() As NcFiles
        Return New NcFiles()
    End Function
    ''' <summary>
    ''' The caption and tooltip come from resources, so their text can change without touching this
    ''' code.
    ''' </summary>
    Public ReadOnly Property SelectButtonCaption As String Implements IdentifierHandlerInterface.SelectButtonCaption
        Get
            Return My.Resources.SelectIdentifierButtonCaptionNcFile
        End Get
    End Property
    Public ReadOnly Property SelectButtonTooltip As String Implements IdentifierHandlerInterface.SelectButtonTooltip
        Get
            Return My.Resources.SelectIdentifierButtonTooltipNcFile
        End Get
    End Property
    ''' <summary>
    ''' Yields: SELECT * FROM [DncFiles] WHERE NOT [FileType] = 8 ORDER BY [Name], [Version]; The
    ''' "D" format writes the enum as its number, while Name and Version format as their member
    ''' names. Under SQL null comparison, rows with a null FileType are also left out. All versions
    ''' of one name sort together.
    ''' </summary>
    Public Function SqlQueryText() As String Implements IdentifierHandlerInterface.SqlQueryText
        Return String.Format("SELECT * FROM [{0}] WHERE NOT [{1}] = {2} ORDER BY [{3}], [{4}];",
                             TableName,
                             ColumnEnum.FileType.ToString(), NcFile.FileTypeEnum.RrcCommandResponse.ToString("D"),
                             ColumnEnum.Name, ColumnEnum.Version)
    End Function
    ''' <summary>
    ''' Returns Nothing when row or cols is Nothing.
    ''' </summary>
    Public Function FetchData(ByVal row As DataRow, ByVal cols As DataColumnCollection) As NcFile
        'init variables
        Dim bFetchOk As Boolean = ((row IsNot Nothing) AndAlso (cols IsNot Nothing))
        If (Not bFetchOk) Then
            Return Nothing
        End If
        'than fetch values
        Dim _id As Int32 = 0
        Dim _fileCabinetId As Int32 = 0
        Dim _name As String = ""
        Dim _version As Int32 = 0
        Dim _fileType As NcFile.FileTypeEnum = NcFile.FileTypeEnum.GCode
        Dim _master As New YesNo(False)
        Dim _deleted As Boolean = False
        Dim _checkedOut As New YesNo(False)
        Dim _checkInQueryDelete As New YesNo(False)
        Dim _checkedOutUserId As Int32 = 0
        Dim _checkedOutWorkstationId As Int32 = 0
        Dim _lastAccess As Date = Date.FromBinary(0)
        Dim _lastModified As Date = Date.FromBinary(0)
        Dim _size As Int32 = 0
        Dim _ext As String = ""
        Dim _formatId As NcFile.DataFormatEnum = NcFile.DataFormatEnum.GenericASCII
        Dim _importSourcePath As String = ""
        Dim _importSourceFilename As String = ""
        Dim _importSourceModified As Date = Date.FromBinary(0)
        Dim _importSourceSize As Int32 = 0
        Dim _importSourceComputer As String = ""
        Dim _importTime As Date = Date.FromBinary(0)
        Dim _lastDownload As Date = Date.FromBinary(0)
        Dim _status As NcFile.FileStatusEnum = NcFile.FileStatusEnum.AvailableForSending
        Dim _newlineStatus As NcFile.NewlineStatusEnum = NcFile.NewlineStatusEnum.AssumeNormalized
        Dim _checkedOutUserName As String = ""
        Dim _isApproved As New YesNo(False)
        Dim _flowChartId As Int32 = 0
        Dim _currentSignOffStateId As SignOffState.StandardIdEnum = SignOffState.StandardIdEnum.Unapproved
        Dim _currentSignOffStateName As String = ""
        Dim _useApprovalStartDate As Boolean = False
        Dim _approvalStartDate As Date = Date.FromBinary(0)
        Dim _useApprovalEndDate As Boolean = False
        Dim _approvalEndDate As Date = Date.FromBinary(0)

        'cycle through all fields in structure to read their values
        For Each col As DataColumn In cols
            Dim colId As ColumnEnum
            Dim bException As Boolean = False
            Try
                ' A caption that is not a member name throws, and the column is then skipped.
                ' Enum.Parse also accepts a numeric string, so a caption such as "3" would map to
                ' Version.
                colId = System.Enum.Parse(GetType(ColumnEnum), col.Caption)
            Catch ex As Exception
                bException = True
            End Try
            If (Not bException) Then
                Dim UnboxedValue As Object = row(col)
                ' Null cells are skipped, so the default set above remains.
                If (Not IsDBNull(UnboxedValue)) Then
                    Select Case colId
                        Case ColumnEnum.ID
                            ' IsNumeric also accepts numeric strings. The late-bound assignment
                            ' then converts them, so a cell holding "12" becomes 12.
                            If IsNumeric(UnboxedValue) Then
                                _id = UnboxedValue
                            End If
                        Case ColumnEnum.FileCabinetId
                            If IsNumeric(UnboxedValue) Then
                                _fileCabinetId = UnboxedValue
                            End If
                        Case ColumnEnum.Name
                            _name = UnboxedValue.ToString()
                        Case ColumnEnum.Version
                            If IsNumeric(UnboxedValue) Then
                                _version = UnboxedValue
                            End If
                        Case ColumnEnum.FileType
                            If IsNumeric(UnboxedValue) Then
                                _fileType = UnboxedValue
                            End If
                        Case ColumnEnum.Master
                            ' Master and IsApproved pass the cell straight to YesNo.FromDbValue.
                            ' CheckedOut and CheckInQueryDelete require a numeric cell first.
                            _master = YesNo.FromDbValue(row, col)
                        Case ColumnEnum.Deleted
                            ' Deleted, UseApprovalStartDate and UseApprovalEndDate convert to
                            ' Boolean without a check. A number becomes True when nonzero, and a
                            ' value that cannot convert throws out of FetchData.
                            _deleted = UnboxedValue
                        Case ColumnEnum.CheckedOut
                            If IsNumeric(UnboxedValue) Then
                                _checkedOut = YesNo.FromDbValue(row, col)
                            End If
                        Case ColumnEnum.CheckInQueryDelete
                            If IsNumeric(UnboxedValue) Then
                                _checkInQueryDelete = YesNo.FromDbValue(row, col)
                            End If
                        Case ColumnEnum.CheckedOutUserId
                            If IsNumeric(UnboxedValue) Then
                                _checkedOutUserId = UnboxedValue
                            End If
                        Case ColumnEnum.CheckedOutWorkstationId
                            If IsNumeric(UnboxedValue) Then
                                _checkedOutWorkstationId = UnboxedValue
                            End If
                        Case ColumnEnum.LastAccess
                            ' IsDate also accepts date strings, which the assignment then parses.
                            If IsDate(UnboxedValue) Then
                                _lastAccess = UnboxedValue
                            End If
                        Case ColumnEnum.LastModified
                            If IsDate(UnboxedValue) Then
                                _lastModified = UnboxedValue
                            End If
                        Case ColumnEnum.Size
                            If IsNumeric(UnboxedValue) Then
                                _size = UnboxedValue
                            End If
                        Case ColumnEnum.Ext
                            _ext = UnboxedValue.ToString()
                        Case ColumnEnum.FormatId
                            If IsNumeric(UnboxedValue) Then
                                ' The raw number goes into the enum without range checking, e.g.
                                ' 99 is kept as FormatId 99.
                                _formatId = UnboxedValue
                            End If
                        Case ColumnEnum.ImportSourcePath
                            _importSourcePath = UnboxedValue.ToString()
                        Case ColumnEnum.ImportSourceFilename
                            _importSourceFilename = UnboxedValue.ToString()
                        Case ColumnEnum.ImportSourceModified
                            If IsDate(UnboxedValue) Then
                                _importSourceModified = UnboxedValue
                            End If
                        Case ColumnEnum.ImportSourceSize
                            If IsNumeric(UnboxedValue) Then
                                _importSourceSize = UnboxedValue
                            End If
                        Case ColumnEnum.ImportSourceComputer
                            _importSourceComputer = UnboxedValue.ToString()
                        Case ColumnEnum.ImportTime
                            If IsDate(UnboxedValue) Then
                                _importTime = UnboxedValue
                            End If
                        Case ColumnEnum.LastDownload
                            If IsDate(UnboxedValue) Then
                                _lastDownload = UnboxedValue
                            End If
                        Case ColumnEnum.Status
                            If IsNumeric(UnboxedValue) Then
                                _status = UnboxedValue
                            End If
                        Case ColumnEnum.NewlineStatus
                            If IsNumeric(UnboxedValue) Then
                                _newlineStatus = UnboxedValue
                            End If
                        Case ColumnEnum.CheckedOutUserName
                            _checkedOutUserName = UnboxedValue.ToString()
                        Case ColumnEnum.IsApproved
                            _isApproved = YesNo.FromDbValue(row, col)
                        Case ColumnEnum.FlowChartId
                            If IsNumeric(UnboxedValue) Then
                                ' CInt rounds a fraction to the nearest even integer, e.g. 2.5
                                ' becomes 2. The implicit conversions above round the same way.
                                _flowChartId = CInt(UnboxedValue)
                            End If
                        Case ColumnEnum.CurrentSignOffStateId
                            If IsNumeric(UnboxedValue) Then
                                _currentSignOffStateId = UnboxedValue
                            End If
                        Case ColumnEnum.CurrentSignOffStateName
                            _currentSignOffStateName = UnboxedValue.ToString()
                        Case ColumnEnum.UseApprovalStartDate
                            _useApprovalStartDate = UnboxedValue
                        Case ColumnEnum.ApprovalStartDate
                            If IsDate(UnboxedValue) Then
                                _approvalStartDate = UnboxedValue
                            End If
                        Case ColumnEnum.UseApprovalEndDate
                            _useApprovalEndDate = UnboxedValue
                        Case ColumnEnum.ApprovalEndDate
                            If IsDate(UnboxedValue) Then
                                _approvalEndDate = UnboxedValue
                            End If
                    End Select
                End If
            End If
        Next
        'return structure just filled
        If ((_id <> 0) AndAlso (_version <> 0) AndAlso (_name.Length > 0)) Then
            Return New NcFile(_id, _fileCabinetId, _name, _version, _fileType, _master, _deleted, _checkedOut, _checkInQueryDelete, _checkedOutUserId, _checkedOutWorkstationId, _lastAccess, _lastModified, _size, _ext, _formatId, _importSourcePath, _importSourceFilename, _importSourceModified, _importSourceSize, _importSourceComputer, _importTime, _lastDownload, _status, _newlineStatus, _checkedOutUserName, _isApproved, _flowChartId, _currentSignOffStateId, _currentSignOffStateName, _useApprovalStartDate, _approvalStartDate, _useApprovalEndDate, _approvalEndDate)
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Formats the Id with "D", so 42 gives [ID] = 42 and -3 gives [ID] = -3. Returns Nothing when
    ''' no row matches or when FetchData rejects the row.
    ''' </summary>
    Public Function ItemById(ByVal ncFileId As Integer) As NcFile
        Dim sql As String = String.Format("SELECT * FROM [{0}] WHERE [{1}] = {2};", NcFiles.TableName, ColumnEnum.ID.ToString(), ncFileId.ToString("D"))
        Using conn As New OleDbConnection(GlobalData.MyRoot.Configuration.DbConfig.ConnectionString(DbConfiguration.EDbType.ShopFloor))
            Debug.Print("Query = " & sql)
            Using SfmAdapter As New OleDbDataAdapter(sql, conn)
                Using ds As New DataSet
                    ' Fill opens and closes the connection itself; the Usings dispose everything
                    ' even on the early Return.
                    SfmAdapter.Fill(ds, "NcFiles")
                    Dim dt As DataTable = ds.Tables(0)
                    Dim cols As DataColumnCollection = dt.Columns
                    Dim rows As DataRowCollection = dt.Rows
                    ' Only the first row is used; any further rows with the same ID are ignored.
                    If (rows.Count > 0) Then
                        Dim row As DataRow = rows(0)
                        Return FetchData(row, cols)
                    End If
                End Using
            End Using
        End Using
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns Nothing when no DbRulesWrapper is available. Otherwise it returns whatever ItemById
    ''' finds for the chosen Id, which is Nothing when that Id has no valid row.
    ''' </summary>
    Public Function SelectIdentifierObject(ByVal owner As System.Windows.Window, ByVal defaultObject As MachineEvent.IdentifierObjectInterface, ByVal oMachine As MachineTool) As MachineEvent.IdentifierObjectInterface Implements IdentifierHandlerInterface.SelectIdentifierObject
        Dim result As IdentifierObjectInterface = Nothing
        Dim dbRules As DbRulesWrapper = My.Application.DbRulesWrapper
        If (dbRules IsNot Nothing) Then
            Dim machineId As Integer = 0
            ' With no machine, 0 is passed as the machine Id.
            If (oMachine IsNot Nothing) Then
                machineId = oMachine.Id
            End If
            Dim recId As Integer = dbRules.ChooseNcFile(FormInfoClient.Create(owner), machineId)
            result = ItemById(recId)
        End If
        Return result
    End Function

End Class
