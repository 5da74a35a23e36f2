' Describes a machine tool by an id, a name and two flags fixed at construction, and FetchData
' builds instances from database rows. It finds the user logged in at the machine by looking in a
' per-machine login folder for a file whose name starts with a numeric user id, and caches the
' answer for 30 seconds. ToString and LoggedInUserName both read through that cache. It also
' composes names for MDI output and signal files and creates their folders when missing. In those
' names the machine id is written in hexadecimal, while the login folder path uses it in decimal.
Imports System.Data
Imports Microsoft.VisualBasic

Partial Public Class MachineTool
    Inherits Sfm800ToolsCommon.MachineToolBase

    ''' <summary>
    ''' Backs the Id override; only the constructor sets it, and it stays 0 on an instance made by
    ''' the parameterless constructor.
    ''' </summary>
    Private Property MachineId() As Integer
        Get
            Return _machineId
        End Get
        Set(ByVal value As Integer)
            _machineId = value
        End Set
    End Property
    Private _machineId As Integer = 0

    ''' <summary>
    ''' Backs IsRemoteRequestCommandEnabled; FetchData fills it from the CCLMode column.
    ''' </summary>
    Private Property MachineIsRemoteRequestCommandEnabled As Boolean
        Get
            Return _machineIsRemoteRequestCommandEnabled
        End Get
        Set(value As Boolean)
            _machineIsRemoteRequestCommandEnabled = value
        End Set
    End Property
    Private _machineIsRemoteRequestCommandEnabled As Boolean = False

    Private Property MachineName() As String
        Get
            Return _machineName
        End Get
        Set(ByVal value As String)
            _machineName = value
        End Set
    End Property
    Private _machineName As String = ""

#Region "props"
    ''' <summary>
    ''' Only the constructor sets this; FetchData reads it from the column of the same name.
    ''' </summary>
    Public Property RRCMdiWarnsOnManualProductionEvent As Boolean
        Get
            Return _RRCMdiWarnsOnManualProductionEvent
        End Get
        Private Set(value As Boolean)
            _RRCMdiWarnsOnManualProductionEvent = value
        End Set
    End Property
    Private _RRCMdiWarnsOnManualProductionEvent As Boolean = False

    ''' <summary>
    ''' Name of last logged in user
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property LoggedInUserName As String
        Get
            ' Reading this may start a folder scan when the 30 second cache has run out.
            Dim currentUser As User = GetLoggedInUser()
            If currentUser Is Nothing Then
                Return My.Resources.Resources.NotLoggedIn
            Else
                Return currentUser.UserName
            End If
        End Get
    End Property
#End Region


    Public Overrides Function ToString() As String
        Dim currentUser As User = GetLoggedInUser()
        Dim s As String = My.Resources.Resources.NotLoggedIn
        If currentUser IsNot Nothing Then
            s = String.Format(My.Resources.Resources.LoggedInUserFormat, currentUser.Name)
        End If
        ' The countdown is the ceiling of the seconds left until the next scan, at most 30 because
        ' GetLoggedInUser has just refreshed if due. For example, a scan 12.4 seconds ago leaves
        ' 17.6 seconds, shown as 18.
        Return String.Concat(String.Format(My.Resources.Resources.MachineNameUserNameFormat, Name, s), ControlChars.NewLine, "Checking in ", Math.Ceiling(CType(GetLoggedInUserLastUpdateTimeout().Subtract(Now).TotalSeconds, Decimal)), " seconds")
    End Function

    Private Function GetLoggedInUserLastUpdateTimeout() As DateTime
        ' Adds 30 seconds to the time of the last scan; with the initial DateTime.MinValue the
        ' timeout is already past, so the first call scans.
        Return DateAdd("s", 30.0, CType(GetLoggedInUserLastUpdate, Object))
    End Function

    ''' <summary>
    ''' Together with LoggedInUser below, this forms the 30 second cache: the time of the last scan
    ''' and the user that scan found.
    ''' </summary>
    Private GetLoggedInUserLastUpdate As DateTime = DateTime.MinValue
    Private LoggedInUser As User = Nothing

    ''' <summary>
    ''' Returns the cached user unless 30 seconds have passed since the last scan.
    ''' </summary>
    Public Function GetLoggedInUser() As User
        Dim result As User = Nothing
        Dim currentTime As DateTime = Now

        If GetLoggedInUserLastUpdateTimeout() < currentTime Then
            ' The time is stored before scanning, so a scan that finds nobody, or no folder, still
            ' caches Nothing and holds off the next scan for 30 seconds.
            GetLoggedInUserLastUpdate = currentTime
            Dim loginFolder As String = UserLoginFolderName()

            If loginFolder.Length > 0 Then
                With My.Computer.FileSystem
                    If .DirectoryExists(loginFolder) Then
                        For Each f As String In .GetFiles(loginFolder)
                            Dim fi As System.IO.FileInfo = .GetFileInfo(f)
                            ' For a file named "42.login", InStr gives 3, so Left takes "42" and
                            ' user id 42 is looked up; names without a dot or with a non-numeric
                            ' prefix are skipped.
                            Dim i As Integer = InStr(fi.Name, ".")
                            If i > 0 Then
                                Dim s As String = Left(fi.Name, i - 1)
                                If IsNumeric(s) Then
                                    Dim userId As Integer = 0
                                    If Integer.TryParse(s, userId) Then
                                        Dim userTable As Users.UsersById = GlobalData.MyData.Users.ById
                                        If (userTable.ContainsKey(userId)) Then
                                            result = userTable(userId)
                                            ' The first file that maps to a known user wins, in
                                            ' the order GetFiles returns them.
                                            Exit For
                                        End If
                                        userTable = Nothing
                                    End If
                                End If
                            End If
                        Next
                    End If
                End With
            End If

            LoggedInUser = result

        End If
        Return LoggedInUser

    End Function

    ''' <summary>
    ''' Gives &lt;UserLoginFolderBase&gt;\&lt;MachineId in decimal&gt;, or an empty string when no
    ''' base is set, which makes GetLoggedInUser skip scanning.
    ''' </summary>
    Private Function UserLoginFolderName() As String
        Dim userLoginFolderBase As String
        userLoginFolderBase = GlobalData.MyData.UserLoginFolderBase

        If Len(userLoginFolderBase) > 0 Then
            Return My.Computer.FileSystem.CombinePath(userLoginFolderBase, MachineId.ToString)
        Else
            Return ""
        End If
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        ' Equality depends only on Id; Nothing or any other type compares unequal.
        Return If(TypeOf obj Is MachineTool AndAlso CType(obj, MachineTool).Id = Me.Id, True, False)
    End Function

    Public ReadOnly Property RemoteRequestCommands() As RemoteRequestCommands
        Get
            ' Created on first access and reused for the life of this instance.
            If _RemoteRequestCommands Is Nothing Then
                _RemoteRequestCommands = ShopFloorManagerMDI.RemoteRequestCommands.Create(Me)
            End If
            Return _RemoteRequestCommands
        End Get
    End Property
    Private _RemoteRequestCommands As RemoteRequestCommands = Nothing

    ''' <summary>
    ''' The member names double as the column names FetchData looks for.
    ''' </summary>
    Public Enum ColumnEnum
        ID
        Name
        CCLMode
        RRCMdiWarnsOnManualProductionEvent
    End Enum

    Public Shared Function ColumnName(ByVal ec As ColumnEnum) As String
        Return ec.ToString
    End Function

    ''' <summary>
    ''' Columns whose names match no ColumnEnum member, ignoring case, are skipped, as are DBNull
    ''' values and a non-numeric ID. A CCLMode or flag value that CBool cannot convert throws
    ''' InvalidCastException.
    ''' </summary>
    Public Shared Function FetchData(ByVal dr As DataRow, ByVal dcc As DataColumnCollection) As MachineTool
        Dim result As MachineTool

        If dr Is Nothing Then
            Return Nothing
        End If
        If dcc Is Nothing Then
            Return Nothing
        End If

        Dim fetchedId As Integer
        Dim fetchedName As String = ""
        Dim fetchedRemoteEnabled As Boolean = False
        Dim fetchedWarnsOnManual As Boolean = False

        For Each c As DataColumn In dcc
            For Each ec As ColumnEnum In [System].Enum.GetValues(GetType(ColumnEnum))
                If ec.ToString.Equals(c.ColumnName, System.StringComparison.InvariantCultureIgnoreCase) Then
                    Dim v As Object = dr(c)
                    If Not IsDBNull(v) Then

                        Select Case ec
                            Case ColumnEnum.ID
                                If IsNumeric(v) Then
                                    fetchedId = CInt(v)
                                End If
                            Case ColumnEnum.Name
                                fetchedName = v.ToString.Trim
                            Case ColumnEnum.CCLMode
                                fetchedRemoteEnabled = CBool(v)
                            Case ColumnEnum.RRCMdiWarnsOnManualProductionEvent
                                fetchedWarnsOnManual = CBool(v)
                        End Select
                    End If
                End If
            Next
        Next

        ' A row without a nonzero ID, or whose name is empty after trimming, gives Nothing, so
        ' callers get only machines with both.
        If (fetchedId <> 0) AndAlso fetchedName.Length > 0 Then
            result = New MachineTool(fetchedId, fetchedName, fetchedRemoteEnabled, fetchedWarnsOnManual)
        Else
            result = Nothing
        End If

        Return result

    End Function

#Region "Directories and Files"
    Public Function MdiDataOutputFileName(ByVal timestamp As DateTime) As String
        Return MdiDataOutputFileName(Me, timestamp)
    End Function

    Public Function MdiDataSignalFileName(ByVal timestamp As DateTime) As String
        Return MdiDataSignalFileName(Me, timestamp)
    End Function

    Private Const MdiSignalFileTypeExtension As String = "sfmdis"
    ''' <summary>
    ''' Yields &lt;signal folder&gt;\&lt;hex Id&gt;.&lt;timestamp&gt;_&lt;sequence&gt;.sfmdis, so
    ''' for Id 26 the name starts with "1A."; each call invokes GlobalData.MyData.NextSequenceNumber
    ''' once.
    ''' </summary>
    Public Shared Function MdiDataSignalFileName(machineTool As MachineTool, ByVal timestamp As DateTime) As String
        Dim result As String = My.Computer.FileSystem.CombinePath(MdiDataSignalFolderName(),
                                                                  String.Format("{0}.{1}_{2}.{3}",
                                                                                machineTool.Id.ToString("X"),
                                                                                timestamp.ToString(TimestampFormatString),
                                                                                GlobalData.MyData.NextSequenceNumber(timestamp),
                                                                                MdiSignalFileTypeExtension))
        Return result
    End Function
    ''' <summary>
    ''' The "signal" folder sits under MdiDataFolderName and is shared by all machines; it is
    ''' created on demand, and a failure to create it is rethrown as ApplicationException naming the
    ''' path.
    ''' </summary>
    Private Shared Function MdiDataSignalFolderName() As String
        Dim result As String = My.Computer.FileSystem.CombinePath(GlobalData.MyData.MdiDataFolderName(), "signal")
        With My.Computer.FileSystem
            If Not .DirectoryExists(result) Then
                Try
                    .CreateDirectory(result)
                Catch ex As System.Exception
                    Throw New System.ApplicationException(String.Format("Cannot create machine-specific output folder '{0}'", result), ex)
                End Try
            End If
        End With
        Return result
    End Function

    Public Function MdiDataOutputFolderName() As String
        Return MachineTool.MdiDataOutputFolderName(Me)
    End Function
    Private Const MdiOutputFileTypeExtension As String = "sfmdid"
    ''' <summary>
    ''' Yields &lt;hex Id folder&gt;\&lt;timestamp&gt;_&lt;sequence&gt;.sfmdid; here the folder
    ''' identifies the machine, whereas signal files carry the id in the file name.
    ''' </summary>
    Public Shared Function MdiDataOutputFileName(machineTool As MachineTool, ByVal timestamp As DateTime) As String
        Dim result As String = My.Computer.FileSystem.CombinePath(machineTool.MdiDataOutputFolderName(),
                                                                  String.Format("{0}_{1}.{2}",
                                                                                timestamp.ToString(TimestampFormatString),
                                                                                GlobalData.MyData.NextSequenceNumber(timestamp),
                                                                                MdiOutputFileTypeExtension))
        Return result
    End Function
    ''' <summary>
    ''' Returns the name of the machine-specific MDI output folder.
    ''' Also creates the folder if it doesn't yet exist.
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function MdiDataOutputFolderName(machineTool As MachineTool) As String
        ' Id 26 gives a folder named "1A" under MdiDataFolderName.
        Dim result As String = My.Computer.FileSystem.CombinePath(GlobalData.MyData.MdiDataFolderName(), machineTool.Id.ToString("X"))
        With My.Computer.FileSystem
            If Not .DirectoryExists(result) Then
                Try
                    .CreateDirectory(result)
                Catch ex As System.Exception
                    Throw New System.ApplicationException(String.Format("Cannot create machine-specific output folder '{0}'", result), ex)
                End Try
            End If
        End With
        Return result
    End Function

#End Region 'Directories and files

#Region " MachineToolBase Overrides "

    ''' <summary>
    ''' Read-only views of the private backing properties, which only the constructor assigns.
    ''' </summary>
    Public Overrides ReadOnly Property Id As Integer
        Get
            Return MachineId
        End Get
    End Property

    Public Overrides ReadOnly Property IsRemoteRequestCommandEnabled As Boolean
        Get
            Return MachineIsRemoteRequestCommandEnabled
        End Get
    End Property

    Public Overrides ReadOnly Property Name As String
        Get
            Return MachineName
        End Get
    End Property

#End Region 'MachineToolBase Overrides

End Class


''' <summary>
''' Represents a machine tool reporting to an MDI agent.
''' </summary>
''' <remarks></remarks>
Partial Class MachineTool

    ''' <summary>
    ''' This format is 24-hour, has millisecond precision and a fixed width, so names built with it
    ''' sort in time order.
    ''' </summary>
    Const TimestampFormatString As String = "yyyyMMdd_HHmmss_fff"

    ''' <summary>
    ''' Leaves Id 0 and Name empty; only code inside the class can call it.
    ''' </summary>
    Private Sub New() : End Sub

    Public Sub New(ByVal intId As Integer, ByVal strName As String, isRemoteRequestCommandEnabled As Boolean, ByVal rrcMdiWarnsOnManualProductionEvent As Boolean)
        MachineId = intId
        MachineName = strName
        MachineIsRemoteRequestCommandEnabled = isRemoteRequestCommandEnabled
        Me.RRCMdiWarnsOnManualProductionEvent = rrcMdiWarnsOnManualProductionEvent
    End Sub

End Class
